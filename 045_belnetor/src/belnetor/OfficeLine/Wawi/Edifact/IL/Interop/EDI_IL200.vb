' Exposes the EDI_IL200 record and its list to COM by forwarding wrappers that hold only a
' reference to the .NET object. Every property of EDI_IL200 reads or writes the matching member of
' the wrapped record, with one COM name mapped onto a differently named member. EDI_IL200Col
' stores unwrapped records in the underlying list and wraps them again on each indexed read.
' Either wrapper can be created empty by COM or around an existing object by .NET code, and
' GetRealObject returns that shared object.
Imports Sagede.Core.Tools
Imports System.Runtime.InteropServices

Namespace belnetor.OfficeLine.Wawi.Edifact.IL.Interop
    
    ''' <summary>
    ''' With ClassInterfaceType.None, only the selreLio interface members are reachable from COM,
    ''' with _EDI_IL200 as the default interface. The ProgId and Guid must stay stable for
    ''' registered clients to keep finding this class.
    ''' </summary>
    <ProgId("selreLio.EDI_IL200")>
    <Guid("aed97fe5-20b9-42ed-8c30-a00c7ad85dc0")>
    <ClassInterface(ClassInterfaceType.None)>
    <ComDefaultInterface(GetType(selreLio._EDI_IL200))>
    Public Class EDI_IL200
        Implements selreLio.EDI_IL200
        ''' <summary>
        ''' Only state of the wrapper; if a Nothing record is passed to the first constructor, every
        ''' member then throws a NullReferenceException.
        ''' </summary>
        Private _realObject As OfficeLine.Wawi.Edifact.IL.EDI_IL200
        ''' <summary>
        ''' Shares the given record instead of creating one, so writes through COM land directly in
        ''' the object the .NET caller holds.
        ''' </summary>
        Public Sub New(realObject As OfficeLine.Wawi.Edifact.IL.EDI_IL200)
            _realObject = realObject
        End Sub

        ''' <summary>
        ''' Called by COM activation; creates a fresh record owned by this wrapper until
        ''' GetRealObject exposes it.
        ''' </summary>
        Public Sub New()
            _realObject = New OfficeLine.Wawi.Edifact.IL.EDI_IL200
        End Sub

        Public Function GetRealObject() As OfficeLine.Wawi.Edifact.IL.EDI_IL200
            Return _realObject
        End Function

        ''' <summary>
        ''' Delegates to the record's own clear; this wrapper resets nothing itself.
        ''' </summary>
        Public Sub Clear() Implements selreLio.EDI_IL200.Clear
            _realObject.clear()
        End Sub

        ''' <summary>
        ''' Short on both sides, so COM values must fit -32768 through 32767, and nothing is
        ''' converted.
        ''' </summary>
        Public Property IL_Belegezaehler As Short Implements selreLio.EDI_IL200.IL_Belegezaehler
            Get
                Return _realObject.IL_Belegezaehler
            End Get
            Set
                _realObject.IL_Belegezaehler = Value
            End Set
        End Property

        Public Property IL_HierarchieID As String Implements selreLio.EDI_IL200.IL_HierarchieID
            Get
                Return _realObject.IL_HierarchieID
            End Get
            Set
                _realObject.IL_HierarchieID = Value
            End Set
        End Property

        Public Property IL_HierarchieStammID As String Implements selreLio.EDI_IL200.IL_HierarchieStammID
            Get
                Return _realObject.IL_HierarchieStammID
            End Get
            Set
                _realObject.IL_HierarchieStammID = Value
            End Set
        End Property

        Public Property IL_VERSION As String Implements selreLio.EDI_IL200.IL_VERSION
            Get
                Return _realObject.IL_VERSION
            End Get
            Set
                _realObject.IL_VERSION = Value
            End Set
        End Property

        ''' <summary>
        ''' Integer here and on the record, passed through with no range check.
        ''' </summary>
        Public Property IL_Positionsnummer As Integer Implements selreLio.EDI_IL200.IL_Positionsnummer
            Get
                Return _realObject.IL_Positionsnummer
            End Get
            Set
                _realObject.IL_Positionsnummer = Value
            End Set
        End Property

        ''' <summary>
        ''' The COM name IL_PosNrAuftrag maps to the record member IL_PosNummerAuftrag, so a rename
        ''' on either side must keep this pairing; it is the only property in this class whose names
        ''' differ.
        ''' </summary>
        Public Property IL_PosNrAuftrag As Integer Implements selreLio.EDI_IL200.IL_PosNrAuftrag
            Get
                Return _realObject.IL_PosNummerAuftrag
            End Get
            Set(value As Integer)
                _realObject.IL_PosNummerAuftrag = value
            End Set
        End Property

        Public Property IL_EAN As String Implements selreLio.EDI_IL200.IL_EAN
            Get
                Return _realObject.IL_EAN
            End Get
            Set
                _realObject.IL_EAN = Value
            End Set
        End Property

        Public Property IL_UPC As String Implements selreLio.EDI_IL200.IL_UPC
            Get
                Return _realObject.IL_UPC
            End Get
            Set
                _realObject.IL_UPC = Value
            End Set
        End Property

        Public Property IL_ArtikelnummerKunde As String Implements selreLio.EDI_IL200.IL_ArtikelnummerKunde
            Get
                Return _realObject.IL_ArtikelnummerKunde
            End Get
            Set
                _realObject.IL_ArtikelnummerKunde = Value
            End Set
        End Property

        Public Property IL_ArtikelnummerLieferant As String Implements selreLio.EDI_IL200.IL_ArtikelnummerLieferant
            Get
                Return _realObject.IL_ArtikelnummerLieferant
            End Get
            Set
                _realObject.IL_ArtikelnummerLieferant = Value
            End Set
        End Property

        Public Property IL_Artikelbezeichnung1 As String Implements selreLio.EDI_IL200.IL_Artikelbezeichnung1
            Get
                Return _realObject.IL_Artikelbezeichnung1
            End Get
            Set
                _realObject.IL_Artikelbezeichnung1 = Value
            End Set
        End Property

        Public Property IL_Artikelbezeichnung2 As String Implements selreLio.EDI_IL200.IL_Artikelbezeichnung2
            Get
                Return _realObject.IL_Artikelbezeichnung2
            End Get
            Set
                _realObject.IL_Artikelbezeichnung2 = Value
            End Set
        End Property

        ''' <summary>
        ''' Double, unlike the string quantities in IL_MengeJeGebinde, so a COM caller passes a
        ''' number here and text there, and neither is converted by the wrapper.
        ''' </summary>
        Public Property IL_Menge As Double Implements selreLio.EDI_IL200.IL_Menge
            Get
                Return _realObject.IL_Menge
            End Get
            Set
                _realObject.IL_Menge = Value
            End Set
        End Property

        Public Property IL_Mengeneinheit As String Implements selreLio.EDI_IL200.IL_Mengeneinheit
            Get
                Return _realObject.IL_Mengeneinheit
            End Get
            Set
                _realObject.IL_Mengeneinheit = Value
            End Set
        End Property

        Public Property IL_Mengenart As Short Implements selreLio.EDI_IL200.IL_Mengenart
            Get
                Return _realObject.IL_Mengenart
            End Get
            Set
                _realObject.IL_Mengenart = Value
            End Set
        End Property

        Public Property IL_MengeJeGebinde As String Implements selreLio.EDI_IL200.IL_MengeJeGebinde
            Get
                Return _realObject.IL_MengeJeGebinde
            End Get
            Set
                _realObject.IL_MengeJeGebinde = Value
            End Set
        End Property

        ''' <summary>
        ''' Double passed through as is; rounding or currency handling, if any, happens outside this
        ''' wrapper.
        ''' </summary>
        Public Property IL_Verkaufspreis As Double Implements selreLio.EDI_IL200.IL_Verkaufspreis
            Get
                Return _realObject.IL_Verkaufspreis
            End Get
            Set
                _realObject.IL_Verkaufspreis = Value
            End Set
        End Property

        ''' <summary>
        ''' The COM name IL_Artikelvarinate is spelled identically on the record, so both sides must
        ''' change together.
        ''' </summary>
        Public Property IL_Artikelvarinate As Integer Implements selreLio.EDI_IL200.IL_Artikelvarinate
            Get
                Return _realObject.IL_Artikelvarinate
            End Get
            Set
                _realObject.IL_Artikelvarinate = Value
            End Set
        End Property

        Public Property IL_Fehlernummer As Integer Implements selreLio.EDI_IL200.IL_Fehlernummer
            Get
                Return _realObject.IL_Fehlernummer
            End Get
            Set
                _realObject.IL_Fehlernummer = Value
            End Set
        End Property

        Public Property IL_Fehlertext As String Implements selreLio.EDI_IL200.IL_Fehlertext
            Get
                Return _realObject.IL_Fehlertext
            End Get
            Set
                _realObject.IL_Fehlertext = Value
            End Set
        End Property

        ''' <summary>
        ''' A new UserPropertyCollection wrapper is built on every read around the record's
        ''' collection, and Nothing is returned when the record has none.
        ''' </summary>
        Public Property UserProperties As OLSysIInterop90.UserPropertyCollection Implements selreLio.EDI_IL200.UserProperties
            Get
                If _realObject.UserProperties Is Nothing Then
                    Return Nothing
                Else
                    Return New Sagede.OfficeLine.Interop90.UserPropertyCollection(_realObject.UserProperties)
                End If
            End Get
            Set
                If Value Is Nothing Then
                    _realObject.UserProperties = Nothing
                Else
                    ' Stores the collection unwrapped from the interop UserPropertyCollection
                    ' wrapper; any other implementation of the COM type fails this cast with an
                    ' InvalidCastException.
                    _realObject.UserProperties = CType(Value, Sagede.OfficeLine.Interop90.UserPropertyCollection).GetRealObject
                End If
            End Set
        End Property

        ''' <summary>
        ''' Only the setter runs COMInteropHelper.HandleString on name before assigning; reads use
        ''' the name exactly as received.
        ''' </summary>
        Public Property UserDefinedProperty(name As String) As Object Implements selreLio.EDI_IL200.UserDefinedProperty
            Get
                Return _realObject.UserDefinedProperty(name)
            End Get
            Set
                COMInteropHelper.HandleString(name)
                _realObject.UserDefinedProperty(name) = Value
            End Set
        End Property
    End Class
    
    ''' <summary>
    ''' List wrapper whose base class works through GetRealList and GetRealEnumerator, both of which
    ''' expose the same underlying list.
    ''' </summary>
    <ProgId("selreLio.EDI_IL200Col")>
    <Guid("b636b521-f07e-47c2-aaaf-471e5476f62d")>
    <ClassInterface(ClassInterfaceType.None)>
    <ComDefaultInterface(GetType(selreLio._EDI_IL200Col))>
    Public Class EDI_IL200Col
        Inherits Sagede.OfficeLine.Interop90.VBCollectionBase(Of EDI_IL200, OfficeLine.Wawi.Edifact.IL.EDI_IL200)
        Implements selreLio.EDI_IL200Col
        Private _realObject As OfficeLine.Wawi.Edifact.IL.EDI_IL200Col
        Public Sub New(realObject As OfficeLine.Wawi.Edifact.IL.EDI_IL200Col)
            _realObject = realObject
        End Sub

        Public Sub New()
            _realObject = New OfficeLine.Wawi.Edifact.IL.EDI_IL200Col
        End Sub

        Public Function GetRealObject() As OfficeLine.Wawi.Edifact.IL.EDI_IL200Col
            Return _realObject
        End Function

        ''' <summary>
        ''' The cast accepts only the concrete EDI_IL200 wrapper; its record is stored, so later
        ''' edits to that wrapper also change the stored item. IVx is ByRef but left unchanged.
        ''' </summary>
        Public Sub Add(ByRef IVx As selreLio.EDI_IL200) Implements selreLio.EDI_IL200Col.Add
            _realObject.Add(CType(IVx, EDI_IL200).GetRealObject)
        End Sub

        ''' <summary>
        ''' Forwards the index to RemoveAt without adjustment, so it follows the underlying list's
        ''' indexing.
        ''' </summary>
        Public Sub Remove(index As Int32) Implements selreLio.EDI_IL200Col.Remove
            _realObject.RemoveAt(index)
        End Sub

        Public Function Count() As Int32 Implements selreLio.EDI_IL200Col.Count
            Return _realObject.Count
        End Function

        Public Sub Clear() Implements selreLio.EDI_IL200Col.Clear
            _realObject.Clear()
        End Sub

        ''' <summary>
        ''' Returns the underlying list itself, so the base class sees every change made by Add,
        ''' Remove and Clear.
        ''' </summary>
        Protected Overrides ReadOnly Property GetRealList As System.Collections.Generic.IList(Of OfficeLine.Wawi.Edifact.IL.EDI_IL200)
            Get
                Return _realObject
            End Get
        End Property

        Protected Overrides ReadOnly Property GetRealEnumerator As System.Collections.IEnumerator
            Get
                Return _realObject.GetEnumerator
            End Get
        End Property

        ''' <summary>
        ''' Each read creates a new EDI_IL200 wrapper over the stored record, so wrapper identity
        ''' differs between reads while the data is shared.
        ''' </summary>
        Public ReadOnly Property Item(Index As Int32) As selreLio.EDI_IL200 Implements selreLio.EDI_IL200Col.Item
            Get
                Return New EDI_IL200(_realObject.Item(Index))
            End Get
        End Property

        Protected Overrides ReadOnly Property GetRealItem(key As String) As OfficeLine.Wawi.Edifact.IL.EDI_IL200
            Get
                Throw New Exception("not implemented")
            End Get
        End Property

        ''' <summary>
        ''' Every function code falls to Case Else and raises VB error 5, so vntResult is never
        ''' returned. For example, function 12 gives the message "Nicht unterstützte Funktion 12!"
        ''' after LTrim removes the space that Str puts before positive numbers.
        ''' </summary>
        Public Function vntUniversal(ByVal vlngFunction As Integer, ByRef rvntParams As System.Array) As Object Implements selreLio.EDI_IL200Col.vntUniversal
            Dim vntResult As Object = Nothing

            Select Case vlngFunction

                Case Else
                    Err.Raise(5, "abaEDIFACT (vntUniversal)", "Nicht unterstützte Funktion " + LTrim(Str(vlngFunction)) + "!")
            End Select

            Return vntResult
        End Function

        Public Function NewEnum() As Object Implements selreLio.EDI_IL200Col.NewEnum
            Return Nothing
        End Function
    End Class
End Namespace
