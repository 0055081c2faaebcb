' Puts IV.EDI_IV200 and its list IV.EDI_IV200Col in front of COM callers as wrapper classes with
' fixed ProgIds and GUIDs. Each wrapper owns one underlying object in _realObject and forwards
' calls to it, mostly under the same name. The one renamed member is IV_Pos_Nr, which maps onto
' IV_Pos_Nummer. The collection keeps only underlying objects: Add unwraps through
' EDI_IV200.GetRealObject, and Item wraps again with the constructor that takes an object.
' UserProperties is wrapped on read and unwrapped on write through
' Interop90.UserPropertyCollection.
Imports System.Runtime.InteropServices

Namespace belnetor.OfficeLine.Wawi.Edifact.IV.Interop

''' <summary>
''' ClassInterface None leaves _EDI_IV200 as the interface COM sees by default. The ProgId and Guid
''' are the registration identity, so they must stay as they are for clients that already use them.
''' </summary>
<ProgId("selroDex.EDI_IV200"), _
ComDefaultInterface(GetType(selroDex._EDI_IV200)), _
Guid("cead5376-cfba-4ee7-a12e-1e1003326be6"), _
ClassInterface(ClassInterfaceType.None)> _
Public Class EDI_IV200
    Implements selroDex.EDI_IV200

#Region "Members"
    ''' <summary>
    ''' Assigned only by the constructors; every property and Clear_pos go through this single
    ''' instance.
    ''' </summary>
    Private _realObject As IV.EDI_IV200
#End Region
#Region "Constructors//destructors"
    ''' <summary>
    ''' The collection's Item uses this constructor to wrap a stored element. realObject is not
    ''' checked, so Nothing makes later property access fail with a NullReferenceException.
    ''' </summary>
    Public Sub New(ByVal realObject As IV.EDI_IV200)
        _realObject = realObject
    End Sub

    ''' <summary>
    ''' COM activation through the ProgId calls this parameterless constructor, which creates a new
    ''' underlying object.
    ''' </summary>
    Public Sub New()
        _realObject = New IV.EDI_IV200
    End Sub
#End Region
#Region "Functions"
    ''' <summary>
    ''' Lets .NET code unwrap a COM reference; EDI_IV200Col.Add depends on it to store the inner
    ''' object.
    ''' </summary>
    Public Function GetRealObject() As IV.EDI_IV200
        Return _realObject
    End Function
#End Region
    ''' <summary>
    ''' Forwards to Clear_pos on the underlying object. Unlike EDI_IV120 and EDI_IV225, this class
    ''' exposes no plain Clear, so COM callers must use this name.
    ''' </summary>
    Public Sub Clear_pos() Implements selroDex.EDI_IV200.Clear_pos
        _realObject.Clear_pos()
    End Sub

    ''' <summary>
    ''' The scalar properties here pass values through unchanged in both directions; any range or
    ''' null rule lives in IV.EDI_IV200.
    ''' </summary>
    Public Property IV_VERSION() As System.String Implements selroDex.EDI_IV200.IV_VERSION
        Get
            Return _realObject.IV_VERSION
        End Get
        Set(ByVal Value As System.String)
            _realObject.IV_VERSION = Value
        End Set
    End Property

    ''' <summary>
    ''' The COM name IV_Pos_Nr differs from the underlying IV_Pos_Nummer, so a rename on either side
    ''' must keep this mapping. The value stays Int32 both ways.
    ''' </summary>
    Public Property IV_Pos_Nr() As System.Int32 Implements selroDex.EDI_IV200.IV_Pos_Nr
        Get
            Return _realObject.IV_Pos_Nummer
        End Get
        Set(ByVal Value As System.Int32)
            _realObject.IV_Pos_Nummer = Value
        End Set
    End Property

    Public Property IV_U_POS_ANZEIGER() As System.String Implements selroDex.EDI_IV200.IV_U_POS_ANZEIGER
        Get
            Return _realObject.IV_U_POS_ANZEIGER
        End Get
        Set(ByVal Value As System.String)
            _realObject.IV_U_POS_ANZEIGER = Value
        End Set
    End Property

    Public Property IV_U_POS_NR() As System.String Implements selroDex.EDI_IV200.IV_U_POS_NR
        Get
            Return _realObject.IV_U_POS_NR
        End Get
        Set(ByVal Value As System.String)
            _realObject.IV_U_POS_NR = Value
        End Set
    End Property

    Public Property IV_U_POS_ZUORDNUNG() As System.String Implements selroDex.EDI_IV200.IV_U_POS_ZUORDNUNG
        Get
            Return _realObject.IV_U_POS_ZUORDNUNG
        End Get
        Set(ByVal Value As System.String)
            _realObject.IV_U_POS_ZUORDNUNG = Value
        End Set
    End Property

    Public Property IV_EAN_NR() As System.String Implements selroDex.EDI_IV200.IV_EAN_NR
        Get
            Return _realObject.IV_EAN_NR
        End Get
        Set(ByVal Value As System.String)
            _realObject.IV_EAN_NR = Value
        End Set
    End Property

    Public Property IV_UPC_NR() As System.String Implements selroDex.EDI_IV200.IV_UPC_NR
        Get
            Return _realObject.IV_UPC_NR
        End Get
        Set(ByVal Value As System.String)
            _realObject.IV_UPC_NR = Value
        End Set
    End Property

    Public Property IV_BY_ARTIKEL_NR() As System.String Implements selroDex.EDI_IV200.IV_BY_ARTIKEL_NR
        Get
            Return _realObject.IV_BY_ARTIKEL_NR
        End Get
        Set(ByVal Value As System.String)
            _realObject.IV_BY_ARTIKEL_NR = Value
        End Set
    End Property

    Public Property IV_SU_ARTIKEL_NR() As System.String Implements selroDex.EDI_IV200.IV_SU_ARTIKEL_NR
        Get
            Return _realObject.IV_SU_ARTIKEL_NR
        End Get
        Set(ByVal Value As System.String)
            _realObject.IV_SU_ARTIKEL_NR = Value
        End Set
    End Property

    Public Property IV_ISBN_NR() As System.String Implements selroDex.EDI_IV200.IV_ISBN_NR
        Get
            Return _realObject.IV_ISBN_NR
        End Get
        Set(ByVal Value As System.String)
            _realObject.IV_ISBN_NR = Value
        End Set
    End Property

    Public Property IV_Artikelbezeichnung1() As System.String Implements selroDex.EDI_IV200.IV_Artikelbezeichnung1
        Get
            Return _realObject.IV_Artikelbezeichnung1
        End Get
        Set(ByVal Value As System.String)
            _realObject.IV_Artikelbezeichnung1 = Value
        End Set
    End Property

    Public Property IV_Artikelbezeichnung2() As System.String Implements selroDex.EDI_IV200.IV_Artikelbezeichnung2
        Get
            Return _realObject.IV_Artikelbezeichnung2
        End Get
        Set(ByVal Value As System.String)
            _realObject.IV_Artikelbezeichnung2 = Value
        End Set
    End Property

    ''' <summary>
    ''' Quantities are Double on both sides, so a fractional amount such as 2.5 passes through
    ''' without rounding.
    ''' </summary>
    Public Property IV_MENGE_BESTELL() As System.Double Implements selroDex.EDI_IV200.IV_MENGE_BESTELL
        Get
            Return _realObject.IV_MENGE_BESTELL
        End Get
        Set(ByVal Value As System.Double)
            _realObject.IV_MENGE_BESTELL = Value
        End Set
    End Property

    Public Property IV_MENGEN_EINHEIT() As System.String Implements selroDex.EDI_IV200.IV_MENGEN_EINHEIT
        Get
            Return _realObject.IV_MENGEN_EINHEIT
        End Get
        Set(ByVal Value As System.String)
            _realObject.IV_MENGEN_EINHEIT = Value
        End Set
    End Property

    ''' <summary>
    ''' Int16 on both sides, so a caller cannot send a value outside -32768 to 32767 through this
    ''' signature.
    ''' </summary>
    Public Property IV_MENGEN_ART() As System.Int16 Implements selroDex.EDI_IV200.IV_MENGEN_ART
        Get
            Return _realObject.IV_MENGEN_ART
        End Get
        Set(ByVal Value As System.Int16)
            _realObject.IV_MENGEN_ART = Value
        End Set
    End Property

    Public Property IV_MENGE_GRATIS() As System.Double Implements selroDex.EDI_IV200.IV_MENGE_GRATIS
        Get
            Return _realObject.IV_MENGE_GRATIS
        End Get
        Set(ByVal Value As System.Double)
            _realObject.IV_MENGE_GRATIS = Value
        End Set
    End Property

    Public Property IV_MENGE_GELIEF() As System.Double Implements selroDex.EDI_IV200.IV_MENGE_GELIEF
        Get
            Return _realObject.IV_MENGE_GELIEF
        End Get
        Set(ByVal Value As System.Double)
            _realObject.IV_MENGE_GELIEF = Value
        End Set
    End Property

    Public Property IV_MENGE_QUALIF() As System.String Implements selroDex.EDI_IV200.IV_MENGE_QUALIF
        Get
            Return _realObject.IV_MENGE_QUALIF
        End Get
        Set(ByVal Value As System.String)
            _realObject.IV_MENGE_QUALIF = Value
        End Set
    End Property

    ''' <summary>
    ''' An Int32 pass-through, read and written exactly as the underlying object holds it.
    ''' </summary>
    Public Property IV_Fehlernummer() As System.Int32 Implements selroDex.EDI_IV200.IV_Fehlernummer
        Get
            Return _realObject.IV_Fehlernummer
        End Get
        Set(ByVal Value As System.Int32)
            _realObject.IV_Fehlernummer = Value
        End Set
    End Property

    Public Property IV_Fehlertext() As System.String Implements selroDex.EDI_IV200.IV_Fehlertext
        Get
            Return _realObject.IV_Fehlertext
        End Get
        Set(ByVal Value As System.String)
            _realObject.IV_Fehlertext = Value
        End Set
    End Property

    ''' <summary>
    ''' The getter wraps the underlying collection for COM, and the setter unwraps what COM hands
    ''' in.
    ''' </summary>
    Public Property UserProperties() As OLSysIInterop90.UserPropertyCollection Implements selroDex.EDI_IV200.UserProperties
        Get
            ' No collection on the underlying object means Nothing for the caller, not an empty
            ' wrapper.
            If (_realObject.UserProperties Is Nothing) Then Return Nothing
            ' A fresh wrapper is created per read, so reference comparisons between reads never
            ' match.
            Return New Sagede.OfficeLine.Interop90.UserPropertyCollection(_realObject.UserProperties)
        End Get
        Set(ByVal value As OLSysIInterop90.UserPropertyCollection)
            ' Nothing is passed on as Nothing, clearing the underlying reference.
            If (value Is Nothing) Then
                _realObject.UserProperties = Nothing
            Else
                ' Only the concrete Interop90.UserPropertyCollection is accepted. Another
                ' implementation of the interface fails the cast with InvalidCastException, and
                ' the underlying value is then left as it was.
                _realObject.UserProperties = CType(value, Sagede.OfficeLine.Interop90.UserPropertyCollection).GetRealObject()
            End If
        End Set
    End Property

    ''' <summary>
    ''' Named values are read and written on the underlying object; the name is not checked here.
    ''' </summary>
    Public Property UserDefinedProperty(ByVal name As String) As Object Implements selroDex.EDI_IV200.UserDefinedProperty
        Get
            Return _realObject.UserDefinedProperty(name)
        End Get
        Set(ByVal value As Object)
            ' The write path passes the name to COMInteropHelper.HandleString first; reads skip
            ' this step.
            Sagede.Core.Tools.COMInteropHelper.HandleString(name)
            _realObject.UserDefinedProperty(name) = value
        End Set
    End Property
End Class

''' <summary>
''' COM collection wrapper built on VBCollectionBase. The base class reaches the stored IV.EDI_IV200
''' objects through GetRealList, GetRealEnumerator and GetRealItem.
''' </summary>
<ProgId("selroDex.EDI_IV200Col"), _
ComDefaultInterface(GetType(selroDex._EDI_IV200Col)), _
Guid("1f829f9c-e124-441e-82cf-07f5a4f3ed80"), _
ClassInterface(ClassInterfaceType.None)> _
Public Class EDI_IV200Col
    Inherits Sagede.OfficeLine.Interop90.VBCollectionBase(Of EDI_IV200, IV.EDI_IV200)
    Implements selroDex.EDI_IV200Col

#Region "Members"
    ''' <summary>
    ''' Holds underlying IV.EDI_IV200 objects only; wrappers are created on demand by Item.
    ''' </summary>
    Private _realObject As IV.EDI_IV200Col
#End Region

#Region "Constructors//destructors"
    ''' <summary>
    ''' Shares the given list, so changes through this wrapper show up for every other holder of
    ''' that list.
    ''' </summary>
    Public Sub New(ByVal realObject As IV.EDI_IV200Col)
        _realObject = realObject
    End Sub

    ''' <summary>
    ''' COM creation path; starts the wrapper on a newly created underlying list.
    ''' </summary>
    Public Sub New()
        _realObject = New IV.EDI_IV200Col
    End Sub
#End Region
#Region "Functions"
    Public Function GetRealObject() As IV.EDI_IV200Col
        Return _realObject
    End Function
#End Region

    Public Sub Add(ByRef IVx As selroDex.EDI_IV200) Implements selroDex.EDI_IV200Col.Add
        ' Only an EDI_IV200 wrapper survives the cast, and its inner object is what the list
        ' receives. The wrapper instance itself is dropped.
        _realObject.Add(CType(IVx, EDI_IV200).GetRealObject)
    End Sub

    Public Sub Remove(ByVal index As Int32) Implements selroDex.EDI_IV200Col.Remove
        ' The index goes to RemoveAt as is; this code does not shift it from COM-style numbering.
        _realObject.RemoveAt(index)
    End Sub

    Public Function Count() As Int32 Implements selroDex.EDI_IV200Col.Count
        ' Counted live from the underlying list on every call.
        Return _realObject.Count
    End Function

    Public Sub Clear() Implements selroDex.EDI_IV200Col.Clear
        _realObject.Clear()
    End Sub

    ''' <summary>
    ''' Supplies the base class with the underlying typed list.
    ''' </summary>
    Protected Overrides ReadOnly Property GetRealList() As System.Collections.Generic.IList(Of IV.EDI_IV200)
        Get
            Return _realObject
        End Get
    End Property

    ''' <summary>
    ''' Enumeration runs over underlying objects rather than EDI_IV200 wrappers.
    ''' </summary>
    Protected Overrides ReadOnly Property GetRealEnumerator() As System.Collections.IEnumerator
        Get
            Return _realObject.GetEnumerator
        End Get
    End Property

    Public Overloads ReadOnly Property Item(ByVal Index As Integer) As selroDex.EDI_IV200 Implements selroDex.EDI_IV200col.Item
        Get
            ' Builds a new EDI_IV200 around the stored element on every read. Edits through the
            ' returned wrapper change the element held in the list.
            Return New EDI_IV200(_realObject.Item(Index))
        End Get
    End Property

    Protected Overloads Overrides ReadOnly Property GetRealItem(ByVal key As String) As IV.EDI_IV200
        Get
            Throw New Exception("not implemented")
        End Get
    End Property

    '-----------------------------------------------------------
    'gemeinsame universelle Funktion für Collections und Objekte
    '-----------------------------------------------------------
    Public Function vntUniversal _
            (ByVal vlngFunction As Int32, _
             ByRef rvntParams As System.Array) As Object Implements selroDex.EDI_IV200Col.vntUniversal

        Dim vntRet As Object = Nothing                  'Default
        ' Setzen von variablen Parametern
        Select Case vlngFunction
            ' Every function number falls to Case Else, which raises VB error 5, so vntRet is
            ' never returned to a caller. LTrim strips the space that Str adds before a
            ' non-negative number, so 4 becomes "Nicht unterstützte Funktion 4!".
            Case Else
                Err.Raise(5, "obvetorEDIFACT (vntUniversal)", _
                          "Nicht unterstützte Funktion " & LTrim(Str(vlngFunction)) & "!")
        End Select
        '
        vntUniversal = vntRet
    End Function

    Public Function NewEnum() As Object Implements selroDex.EDI_IV200Col.NewEnum
        Return Nothing

    End Function

End Class
End Namespace
