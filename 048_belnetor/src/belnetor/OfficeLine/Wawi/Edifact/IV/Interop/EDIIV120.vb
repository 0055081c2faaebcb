' Exposes the types IV.EDI_IV120 and IV.EDI_IV120col to COM callers through two thin wrapper
' classes with fixed ProgIds and GUIDs. Each wrapper keeps one underlying object in _realObject.
' It hands every scalar property read, every write and every Clear call straight to that object,
' with no checks or conversion. The collection wrapper stores only underlying objects: Add unwraps
' the incoming element with GetRealObject, and Item wraps the stored element again in a new
' EDI_IV120. UserProperties crosses the boundary the same way, wrapped on read and unwrapped on
' write.
Imports System.Runtime.InteropServices

Namespace belnetor.OfficeLine.Wawi.Edifact.IV.Interop

''' <summary>
''' With ClassInterface None, no class interface is generated, so COM clients bind through the
''' default interface _EDI_IV120 named here. The ProgId and Guid are what COM registration records,
''' so clients that create or bind the class by these values stop finding it if they change.
''' </summary>
<ProgId("selroDex.EDI_IV120"), _
ComDefaultInterface(GetType(selroDex._EDI_IV120)), _
Guid("8b6bf808-73ca-4cb0-b8f2-957d5f9ab1bd"), _
ClassInterface(ClassInterfaceType.None)> _
Public Class EDI_IV120
    Implements selroDex.EDI_IV120

#Region "Members"
    ''' <summary>
    ''' Every member reads or writes this one instance. It is assigned only in the two constructors,
    ''' so a wrapper never switches to another object during its life.
    ''' </summary>
    Private _realObject As IV.EDI_IV120
#End Region
#Region "Constructors//destructors"
    ''' <summary>
    ''' Wraps an object that already exists, as the collection's Item does. realObject is stored
    ''' without a check, so passing Nothing makes each later property or Clear call fail with a
    ''' NullReferenceException.
    ''' </summary>
    Public Sub New(ByVal realObject As IV.EDI_IV120)
        _realObject = realObject
    End Sub

    ''' <summary>
    ''' COM needs this parameterless constructor to create the class from its ProgId. It starts the
    ''' wrapper on a freshly created underlying object.
    ''' </summary>
    Public Sub New()
        _realObject = New IV.EDI_IV120
    End Sub
#End Region
#Region "Functions"
    ''' <summary>
    ''' Returns the wrapped instance itself, so .NET code such as EDI_IV120col.Add can reach the
    ''' object behind a COM reference.
    ''' </summary>
    Public Function GetRealObject() As IV.EDI_IV120
        Return _realObject
    End Function
#End Region

    ''' <summary>
    ''' Resets the underlying object; which fields are reset is decided by IV.EDI_IV120.Clear, not
    ''' by this wrapper.
    ''' </summary>
    Public Sub Clear() Implements selroDex.EDI_IV120.Clear
        _realObject.Clear()
    End Sub

    ''' <summary>
    ''' Like each scalar property below, the getter and setter pass the value through unchanged.
    ''' Nulls, empty strings and length limits are therefore whatever the underlying property
    ''' accepts.
    ''' </summary>
    Public Property IV_VERSION() As System.String Implements selroDex.EDI_IV120.IV_VERSION
        Get
            Return _realObject.IV_VERSION
        End Get
        Set(ByVal Value As System.String)
            _realObject.IV_VERSION = Value
        End Set
    End Property

    Public Property IV_ADRCode() As System.String Implements selroDex.EDI_IV120.IV_ADRCode
        Get
            Return _realObject.IV_ADRCode
        End Get
        Set(ByVal Value As System.String)
            _realObject.IV_ADRCode = Value
        End Set
    End Property

    Public Property IV_ILN() As System.String Implements selroDex.EDI_IV120.IV_ILN
        Get
            Return _realObject.IV_ILN
        End Get
        Set(ByVal Value As System.String)
            _realObject.IV_ILN = Value
        End Set
    End Property

    Public Property IV_Name1() As System.String Implements selroDex.EDI_IV120.IV_Name1
        Get
            Return _realObject.IV_Name1
        End Get
        Set(ByVal Value As System.String)
            _realObject.IV_Name1 = Value
        End Set
    End Property

    Public Property IV_Name2() As System.String Implements selroDex.EDI_IV120.IV_Name2
        Get
            Return _realObject.IV_Name2
        End Get
        Set(ByVal Value As System.String)
            _realObject.IV_Name2 = Value
        End Set
    End Property

    Public Property IV_Name3() As System.String Implements selroDex.EDI_IV120.IV_Name3
        Get
            Return _realObject.IV_Name3
        End Get
        Set(ByVal Value As System.String)
            _realObject.IV_Name3 = Value
        End Set
    End Property

    Public Property IV_Strasse1() As System.String Implements selroDex.EDI_IV120.IV_Strasse1
        Get
            Return _realObject.IV_Strasse1
        End Get
        Set(ByVal Value As System.String)
            _realObject.IV_Strasse1 = Value
        End Set
    End Property

    Public Property IV_Strasse2() As System.String Implements selroDex.EDI_IV120.IV_Strasse2
        Get
            Return _realObject.IV_Strasse2
        End Get
        Set(ByVal Value As System.String)
            _realObject.IV_Strasse2 = Value
        End Set
    End Property

    Public Property IV_Strasse3() As System.String Implements selroDex.EDI_IV120.IV_Strasse3
        Get
            Return _realObject.IV_Strasse3
        End Get
        Set(ByVal Value As System.String)
            _realObject.IV_Strasse3 = Value
        End Set
    End Property

    Public Property IV_Plz() As System.String Implements selroDex.EDI_IV120.IV_Plz
        Get
            Return _realObject.IV_Plz
        End Get
        Set(ByVal Value As System.String)
            _realObject.IV_Plz = Value
        End Set
    End Property

    Public Property IV_Ort() As System.String Implements selroDex.EDI_IV120.IV_Ort
        Get
            Return _realObject.IV_Ort
        End Get
        Set(ByVal Value As System.String)
            _realObject.IV_Ort = Value
        End Set
    End Property

    Public Property IV_Region() As System.String Implements selroDex.EDI_IV120.IV_Region
        Get
            Return _realObject.IV_Region
        End Get
        Set(ByVal Value As System.String)
            _realObject.IV_Region = Value
        End Set
    End Property

    Public Property IV_Land() As System.String Implements selroDex.EDI_IV120.IV_Land
        Get
            Return _realObject.IV_Land
        End Get
        Set(ByVal Value As System.String)
            _realObject.IV_Land = Value
        End Set
    End Property

    Public Property IV_Abteilung() As System.String Implements selroDex.EDI_IV120.IV_Abteilung
        Get
            Return _realObject.IV_Abteilung
        End Get
        Set(ByVal Value As System.String)
            _realObject.IV_Abteilung = Value
        End Set
    End Property

    Public Property IV_Bearbeiter() As System.String Implements selroDex.EDI_IV120.IV_Bearbeiter
        Get
            Return _realObject.IV_Bearbeiter
        End Get
        Set(ByVal Value As System.String)
            _realObject.IV_Bearbeiter = Value
        End Set
    End Property

    Public Property IV_ZUS_PARTNER_ID() As System.String Implements selroDex.EDI_IV120.IV_ZUS_PARTNER_ID
        Get
            Return _realObject.IV_ZUS_PARTNER_ID
        End Get
        Set(ByVal Value As System.String)
            _realObject.IV_ZUS_PARTNER_ID = Value
        End Set
    End Property

    Public Property IV_INTERNE_KD_ID() As System.String Implements selroDex.EDI_IV120.IV_INTERNE_KD_ID
        Get
            Return _realObject.IV_INTERNE_KD_ID
        End Get
        Set(ByVal Value As System.String)
            _realObject.IV_INTERNE_KD_ID = Value
        End Set
    End Property

    Public Property IV_INTERNE_LF_ID() As System.String Implements selroDex.EDI_IV120.IV_INTERNE_LF_ID
        Get
            Return _realObject.IV_INTERNE_LF_ID
        End Get
        Set(ByVal Value As System.String)
            _realObject.IV_INTERNE_LF_ID = Value
        End Set
    End Property

    ''' <summary>
    ''' This is the one numeric scalar in the class; the rest are strings. It is Int32 on both
    ''' sides, so a COM caller must supply a whole number that fits Int32.
    ''' </summary>
    Public Property IV_Fehlernummer() As System.Int32 Implements selroDex.EDI_IV120.IV_Fehlernummer
        Get
            Return _realObject.IV_Fehlernummer
        End Get
        Set(ByVal Value As System.Int32)
            _realObject.IV_Fehlernummer = Value
        End Set
    End Property

    Public Property IV_KTO() As System.String Implements selroDex.EDI_IV120.IV_KTO
        Get
            Return _realObject.IV_KTO
        End Get
        Set(ByVal Value As System.String)
            _realObject.IV_KTO = Value
        End Set
    End Property

    Public Property IV_UIDNR() As System.String Implements selroDex.EDI_IV120.IV_UIDNR
        Get
            Return _realObject.IV_UIDNR
        End Get
        Set(ByVal Value As System.String)
            _realObject.IV_UIDNR = Value
        End Set
    End Property

    Public Property IV_Fehlertext() As System.String Implements selroDex.EDI_IV120.IV_Fehlertext
        Get
            Return _realObject.IV_Fehlertext
        End Get
        Set(ByVal Value As System.String)
            _realObject.IV_Fehlertext = Value
        End Set
    End Property

    ''' <summary>
    ''' The interface exposes OLSysIInterop90.UserPropertyCollection, while the underlying object
    ''' holds its own unwrapped collection. The getter therefore wraps and the setter unwraps.
    ''' </summary>
    Public Property UserProperties() As OLSysIInterop90.UserPropertyCollection Implements selroDex.EDI_IV120.UserProperties
        Get
            ' A missing collection comes back as Nothing instead of a wrapper around an empty
            ' reference.
            If (_realObject.UserProperties Is Nothing) Then Return Nothing
            ' Each read builds a new wrapper, so two reads give two distinct wrapper objects.
            Return New Sagede.OfficeLine.Interop90.UserPropertyCollection(_realObject.UserProperties)
        End Get
        Set(ByVal value As OLSysIInterop90.UserPropertyCollection)
            ' Assigning Nothing is accepted and clears the reference on the underlying object.
            If (value Is Nothing) Then
                _realObject.UserProperties = Nothing
            Else
                ' The cast needs the concrete Interop90.UserPropertyCollection. Any other
                ' implementation of the interface throws InvalidCastException here, before the
                ' underlying object is touched.
                _realObject.UserProperties = CType(value, Sagede.OfficeLine.Interop90.UserPropertyCollection).GetRealObject()
            End If
        End Set
    End Property

    ''' <summary>
    ''' The name selects a value kept by the underlying object; reads and writes both go to
    ''' IV.EDI_IV120.UserDefinedProperty.
    ''' </summary>
    Public Property UserDefinedProperty(ByVal name As String) As Object Implements selroDex.EDI_IV120.UserDefinedProperty
        Get
            Return _realObject.UserDefinedProperty(name)
        End Get
        Set(ByVal value As Object)
            ' Before a write, the name is passed to COMInteropHelper.HandleString; the getter
            ' above makes no such call.
            Sagede.Core.Tools.COMInteropHelper.HandleString(name)
            _realObject.UserDefinedProperty(name) = value
        End Set
    End Property
End Class

''' <summary>
''' Collection wrapper for COM. VBCollectionBase, typed with the wrapper and the underlying element
''' type, reaches the data through the GetReal* overrides below.
''' </summary>
<ProgId("selroDex.EDI_IV120col"), _
ComDefaultInterface(GetType(selroDex._EDI_IV120col)), _
Guid("0ec6c6ef-6db0-4de6-8c74-0afe8ea2e089"), _
ClassInterface(ClassInterfaceType.None)> _
Public Class EDI_IV120col
    Inherits Sagede.OfficeLine.Interop90.VBCollectionBase(Of EDI_IV120, IV.EDI_IV120)
    Implements selroDex.EDI_IV120col


#Region "Members"
    ''' <summary>
    ''' The list that Add, Remove, Count, Clear and Item work on; it holds IV.EDI_IV120 objects,
    ''' never wrappers.
    ''' </summary>
    Private _realObject As IV.EDI_IV120col
#End Region

    ''' <summary>
    ''' Wraps an existing list, so every Add, Remove or Clear made here changes that same list
    ''' object.
    ''' </summary>
    Public Sub New(ByVal realObject As IV.EDI_IV120col)
        _realObject = realObject
    End Sub

    ''' <summary>
    ''' Used when COM creates the collection; the wrapper then works on a newly created underlying
    ''' list.
    ''' </summary>
    Public Sub New()
        _realObject = New IV.EDI_IV120col
    End Sub

    Public Function GetRealObject() As IV.EDI_IV120col
        Return _realObject
    End Function

    Public Sub Add(ByRef IVx As selroDex.EDI_IV120) Implements selroDex.EDI_IV120col.Add
        ' The cast accepts only an EDI_IV120 wrapper, and only its inner object is stored, so the
        ' wrapper passed in is not kept. A later Item read returns a different wrapper around the
        ' stored element.
        _realObject.Add(CType(IVx, EDI_IV120).GetRealObject)
    End Sub

    Public Sub Remove(ByVal index As Int32) Implements selroDex.EDI_IV120col.Remove
        ' index is passed on unchanged, so it follows the underlying list's numbering and its
        ' handling of out-of-range values.
        _realObject.RemoveAt(index)
    End Sub

    ''' <summary>
    ''' Reads the count from the underlying list on every call, so it reflects Add, Remove and Clear
    ''' at once.
    ''' </summary>
    Public Function Count() As Int32 Implements selroDex.EDI_IV120col.Count
        Return _realObject.Count
    End Function

    Public Sub Clear() Implements selroDex.EDI_IV120col.Clear
        _realObject.Clear()
    End Sub

    ''' <summary>
    ''' Gives the base class the underlying list of IV.EDI_IV120 objects, matching the second type
    ''' argument of VBCollectionBase.
    ''' </summary>
    Protected Overrides ReadOnly Property GetRealList() As System.Collections.Generic.IList(Of IV.EDI_IV120)
        Get
            Return _realObject
        End Get
    End Property

    ''' <summary>
    ''' The enumerator yields underlying IV.EDI_IV120 objects, not EDI_IV120 wrappers.
    ''' </summary>
    Protected Overrides ReadOnly Property GetRealEnumerator() As System.Collections.IEnumerator
        Get
            Return _realObject.GetEnumerator
        End Get
    End Property

    Public Overloads ReadOnly Property Item(ByVal Index As Integer) As selroDex.EDI_IV120 Implements selroDex.EDI_IV120col.Item
        Get
            ' Every read wraps the element in a new EDI_IV120, so two reads of one index are
            ' different objects by reference. A property set through either one still reaches the
            ' same stored element.
            Return New EDI_IV120(_realObject.Item(Index))
        End Get
    End Property

    Protected Overloads Overrides ReadOnly Property GetRealItem(ByVal key As String) As IV.EDI_IV120
        Get
            Throw New Exception("not implemented")
        End Get
    End Property

    '-----------------------------------------------------------
    'gemeinsame universelle Funktion für Collections und Objekte
    '-----------------------------------------------------------
    Public Function vntUniversal _
            (ByVal vlngFunction As Int32, _
             ByRef rvntParams As System.Array) As Object Implements selroDex.EDI_IV120col.vntUniversal

        Dim vntRet As Object = Nothing                  'Default
        ' Setzen von variablen Parametern
        Select Case vlngFunction
            ' No function number has its own Case, so every value lands here and raises VB error 5
            ' with source obvetorEDIFACT (vntUniversal); rvntParams is never read. Str puts a
            ' leading space before a non-negative number and LTrim removes it, so 12 gives "Nicht
            ' unterstützte Funktion 12!", while -3 gives "Nicht unterstützte Funktion -3!".
            Case Else
                Err.Raise(5, "obvetorEDIFACT (vntUniversal)", _
                          "Nicht unterstützte Funktion " & LTrim(Str(vlngFunction)) & "!")
        End Select
        '
        vntUniversal = vntRet
    End Function

    Public Function NewEnum() As Object Implements selroDex.EDI_IV120col.NewEnum
        Return Nothing

    End Function

End Class
End Namespace
