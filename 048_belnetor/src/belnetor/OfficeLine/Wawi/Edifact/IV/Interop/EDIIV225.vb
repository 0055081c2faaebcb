' Makes IV.EDI_IV225 and its list IV.EDI_IV225col usable from COM through wrapper classes with
' fixed ProgIds and GUIDs. Each wrapper forwards its calls to the single underlying object in
' _realObject, and IV_Pos_Nr is mapped to the underlying IV_Pos_Nummer. The collection stores
' unwrapped elements from Add and re-wraps them on each Item read. UserProperties is wrapped and
' unwrapped through Interop90.UserPropertyCollection.
Imports System.Runtime.InteropServices

Namespace belnetor.OfficeLine.Wawi.Edifact.IV.Interop

''' <summary>
''' COM clients see the default interface _EDI_IV225, and they find the class through this ProgId
''' and Guid, which therefore must not change.
''' </summary>
<ProgId("selroDex.EDI_IV225"), _
ComDefaultInterface(GetType(selroDex._EDI_IV225)), _
Guid("9da7dbd7-2074-4636-b708-748223ca4a40"), _
ClassInterface(ClassInterfaceType.None)> _
Public Class EDI_IV225
    Implements selroDex.EDI_IV225

#Region "Members"
    ''' <summary>
    ''' The one object that all members forward to; only the constructors assign it.
    ''' </summary>
    Private _realObject As IV.EDI_IV225
#End Region
#Region "Constructors//destructors"
    ''' <summary>
    ''' Wraps an existing object without a null check; Nothing leads to a NullReferenceException on
    ''' the first property or Clear call.
    ''' </summary>
    Public Sub New(ByVal realObject As IV.EDI_IV225)
        _realObject = realObject
    End Sub

    ''' <summary>
    ''' Parameterless constructor for COM creation; it allocates a new underlying object.
    ''' </summary>
    Public Sub New()
        _realObject = New IV.EDI_IV225
    End Sub
#End Region
#Region "Functions"
    ''' <summary>
    ''' Exposes the inner object so EDI_IV225col.Add can store it directly.
    ''' </summary>
    Public Function GetRealObject() As IV.EDI_IV225
        Return _realObject
    End Function
#End Region

    ''' <summary>
    ''' Reset behaviour belongs entirely to IV.EDI_IV225.Clear.
    ''' </summary>
    Public Sub Clear() Implements selroDex.EDI_IV225.Clear
        _realObject.Clear()
    End Sub

    Public Property IV_VERSION() As System.String Implements selroDex.EDI_IV225.IV_VERSION
        Get
            Return _realObject.IV_VERSION
        End Get
        Set(ByVal Value As System.String)
            _realObject.IV_VERSION = Value
        End Set
    End Property

    Public Property IV_MENGEN_QUALI() As System.String Implements selroDex.EDI_IV225.IV_MENGEN_QUALI
        Get
            Return _realObject.IV_MENGEN_QUALI
        End Get
        Set(ByVal Value As System.String)
            _realObject.IV_MENGEN_QUALI = Value
        End Set
    End Property

    ''' <summary>
    ''' The quantity is a String here, unlike the Double quantities of EDI_IV200. A value such as
    ''' 2.5 therefore travels as text, and no parsing happens in this wrapper.
    ''' </summary>
    Public Property IV_MENGE() As System.String Implements selroDex.EDI_IV225.IV_MENGE
        Get
            Return _realObject.IV_MENGE
        End Get
        Set(ByVal Value As System.String)
            _realObject.IV_MENGE = Value
        End Set
    End Property

    Public Property IV_ME() As System.String Implements selroDex.EDI_IV225.IV_ME
        Get
            Return _realObject.IV_ME
        End Get
        Set(ByVal Value As System.String)
            _realObject.IV_ME = Value
        End Set
    End Property

    Public Property IV_EAN_NR() As System.String Implements selroDex.EDI_IV225.IV_EAN_NR
        Get
            Return _realObject.IV_EAN_NR
        End Get
        Set(ByVal Value As System.String)
            _realObject.IV_EAN_NR = Value
        End Set
    End Property

    ''' <summary>
    ''' COM name IV_Pos_Nr, underlying name IV_Pos_Nummer; both are Int32.
    ''' </summary>
    Public Property IV_Pos_Nr() As System.Int32 Implements selroDex.EDI_IV225.IV_Pos_Nr
        Get
            Return _realObject.IV_Pos_Nummer
        End Get
        Set(ByVal Value As System.Int32)
            _realObject.IV_Pos_Nummer = Value
        End Set
    End Property

    Public Property IV_Fehlernummer() As System.Int32 Implements selroDex.EDI_IV225.IV_Fehlernummer
        Get
            Return _realObject.IV_Fehlernummer
        End Get
        Set(ByVal Value As System.Int32)
            _realObject.IV_Fehlernummer = Value
        End Set
    End Property

    Public Property IV_Fehlertext() As System.String Implements selroDex.EDI_IV225.IV_Fehlertext
        Get
            Return _realObject.IV_Fehlertext
        End Get
        Set(ByVal Value As System.String)
            _realObject.IV_Fehlertext = Value
        End Set
    End Property

    Public Property UserProperties() As OLSysIInterop90.UserPropertyCollection Implements selroDex.EDI_IV225.UserProperties
        Get
            ' Returns Nothing when the underlying object has no collection.
            If (_realObject.UserProperties Is Nothing) Then Return Nothing
            ' Wraps anew on every read, so callers get distinct wrapper objects.
            Return New Sagede.OfficeLine.Interop90.UserPropertyCollection(_realObject.UserProperties)
        End Get
        Set(ByVal value As OLSysIInterop90.UserPropertyCollection)
            If (value Is Nothing) Then
                _realObject.UserProperties = Nothing
            Else
                ' Requires the concrete Interop90.UserPropertyCollection; other interface
                ' implementations throw InvalidCastException before anything is assigned.
                _realObject.UserProperties = CType(value, Sagede.OfficeLine.Interop90.UserPropertyCollection).GetRealObject()
            End If
        End Set
    End Property

    Public Property UserDefinedProperty(ByVal name As String) As Object Implements selroDex.EDI_IV225.UserDefinedProperty
        Get
            Return _realObject.UserDefinedProperty(name)
        End Get
        Set(ByVal value As Object)
            ' Only writes pass the name through COMInteropHelper.HandleString.
            Sagede.Core.Tools.COMInteropHelper.HandleString(name)
            _realObject.UserDefinedProperty(name) = value
        End Set
    End Property
End Class

''' <summary>
''' Collection wrapper whose base class reaches the stored IV.EDI_IV225 objects through the GetReal*
''' overrides.
''' </summary>
<ProgId("selroDex.EDI_IV225col"), _
ComDefaultInterface(GetType(selroDex._EDI_IV225col)), _
Guid("e199b9ae-4d67-4296-bba3-10fd2855962d"), _
ClassInterface(ClassInterfaceType.None)> _
Public Class EDI_IV225col
    Inherits Sagede.OfficeLine.Interop90.VBCollectionBase(Of EDI_IV225, IV.EDI_IV225)
    Implements selroDex.EDI_IV225col

#Region "Members"
    Private _realObject As IV.EDI_IV225col
#End Region

#Region "Constructors//destructors"
    Public Sub New(ByVal realObject As IV.EDI_IV225col)
        _realObject = realObject
    End Sub

    Public Sub New()
        _realObject = New IV.EDI_IV225col
    End Sub
#End Region
#Region "Functions"
    Public Function GetRealObject() As IV.EDI_IV225col
        Return _realObject
    End Function
#End Region

    Public Sub Add(ByRef IVx As selroDex.EDI_IV225) Implements selroDex.EDI_IV225col.Add
        ' Casts to EDI_IV225, so other implementations of the interface throw
        ' InvalidCastException. It stores only the inner object.
        _realObject.Add(CType(IVx, EDI_IV225).GetRealObject)
    End Sub

    Public Sub Remove(ByVal index As Int32) Implements selroDex.EDI_IV225col.Remove
        ' Passes the index straight to RemoveAt, with the underlying list's numbering and bounds
        ' handling.
        _realObject.RemoveAt(index)
    End Sub

    Public Function Count() As Int32 Implements selroDex.EDI_IV225col.Count
        Return _realObject.Count
    End Function

    Public Sub Clear() Implements selroDex.EDI_IV225col.Clear
        _realObject.Clear()
    End Sub

    Protected Overrides ReadOnly Property GetRealList() As System.Collections.Generic.IList(Of IV.EDI_IV225)
        Get
            Return _realObject
        End Get
    End Property

    Protected Overrides ReadOnly Property GetRealEnumerator() As System.Collections.IEnumerator
        Get
            Return _realObject.GetEnumerator
        End Get
    End Property

    Public Overloads ReadOnly Property Item(ByVal Index As Integer) As selroDex.EDI_IV225 Implements selroDex.EDI_IV225col.Item
        Get
            ' Each read returns a new wrapper around the stored element.
            Return New EDI_IV225(_realObject.Item(Index))
        End Get
    End Property

    Protected Overloads Overrides ReadOnly Property GetRealItem(ByVal key As String) As IV.EDI_IV225
        Get
            Throw New Exception("not implemented")
        End Get
    End Property

    '-----------------------------------------------------------
    'gemeinsame universelle Funktion für Collections und Objekte
    '-----------------------------------------------------------
    Public Function vntUniversal _
            (ByVal vlngFunction As Int32, _
             ByRef rvntParams As System.Array) As Object Implements selroDex.EDI_IV225col.vntUniversal

        Dim vntRet As Object = Nothing                  'Default
        ' Setzen von variablen Parametern
        Select Case vlngFunction
            ' With no other Case present, any function number raises VB error 5 here. The message
            ' carries the number trimmed by LTrim, so 7 gives "Nicht unterstützte Funktion 7!".
            Case Else
                Err.Raise(5, "obvetorEDIFACT (vntUniversal)", _
                          "Nicht unterstützte Funktion " & LTrim(Str(vlngFunction)) & "!")
        End Select
        '
        vntUniversal = vntRet
    End Function

    Public Function NewEnum() As Object Implements selroDex.EDI_IV225col.NewEnum
        Return Nothing

    End Function

End Class
End Namespace
