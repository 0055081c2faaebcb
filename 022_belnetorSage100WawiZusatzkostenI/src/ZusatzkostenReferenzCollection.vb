' Exposes a collection of ZusatzkostenReferenz entities to COM on top of VBCollectionBase. Indexed
' and keyed reads, RemoveByIndex and enumeration go through the base class. Count, Add, Clear,
' RemoveByKey and Dispose act on the entity collection directly. The three protected overrides at
' the end give the base class the entity collection's enumerator, keyed item and list.
Imports System.Runtime.InteropServices
Imports OLSysIInterop90
Imports Sagede.OfficeLine.Interop90
Imports belnetor.Sage100.Wawi.Zusatzkosten.Entities

<ProgId("zalreTec.abaZkReferenzCol")>
<ComDefaultInterface(GetType(zalreTec._abaZkReferenzCol))>
<Guid("ad509ad2-2b58-487a-85e3-16ef01d82206")>
<ClassInterface(ClassInterfaceType.None)>
Public Class ZusatzkostenReferenzCollection
    Inherits VBCollectionBase(Of ZusatzkostenReferenz, Entities.ZusatzkostenReferenz)
    Implements zalreTec.abaZkReferenzCol

    ''' <summary>
    ''' The parameterless constructor always creates the entity collection. The other constructor
    ''' stores whatever it is given, and GetRealList turns Nothing into Nothing.
    ''' </summary>
    Private _realObject As Entities.ZusatzkostenReferenzCollection

#Region "Constructors"

    Public Sub New()
        MyBase.New()
        _realObject = New Entities.ZusatzkostenReferenzCollection
    End Sub

    Public Sub New(ByVal realobject As Entities.ZusatzkostenReferenzCollection)
        _realObject = realobject
    End Sub

#End Region

    Public Function GetRealObject() As Entities.ZusatzkostenReferenzCollection

        Return _realObject

    End Function

    Public ReadOnly Property Count As Integer Implements zalreTec.abaZkReferenzCol.Count
        Get
            Return _realObject.Count
        End Get
    End Property

    ''' <summary>
    ''' Contains is public but is not part of the COM interface. It passes the type, Beleg id and
    ''' position id to the entity collection's lookup.
    ''' </summary>
    Public Function Contains(typ As String, belId As Integer, belPosId As Integer) As Boolean
        Sagede.Core.Tools.COMInteropHelper.HandleString(typ)
        Return _realObject.Contains(typ, belId, belPosId)
    End Function

    Public ReadOnly Property ItemByIndex(lIndex As Int32) As zalreTec.abaZkReferenz Implements zalreTec.abaZkReferenzCol.ItemByIndex
        Get
            Return MyBase.Item(lIndex)
        End Get
    End Property

    Public ReadOnly Property ItemByKey(sKey As String) As zalreTec.abaZkReferenz Implements zalreTec.abaZkReferenzCol.ItemByKey
        Get
            Sagede.Core.Tools.COMInteropHelper.HandleString(sKey)
            Return MyBase.Item(sKey)
        End Get
    End Property

    Public Sub Add(oItem As zalreTec.abaZkReferenz) Implements zalreTec.abaZkReferenzCol.Add
        ' Add unwraps the interop reference, so only instances of this library's reference class
        ' can be added.
        _realObject.Add(DirectCast(oItem, ZusatzkostenReferenz).GetRealObject)
    End Sub

    Public Sub Clear() Implements zalreTec.abaZkReferenzCol.Clear
        _realObject.Clear()
    End Sub

    Public Sub RemoveByIndex(lIndex As Int32) Implements zalreTec.abaZkReferenzCol.RemoveByIndex
        ' Removal by index uses the base class's RemoveAt, while removal by key goes straight to
        ' the entity collection.
        RemoveAt(lIndex)
    End Sub

    Public Sub RemoveByKey(sKey As String) Implements zalreTec.abaZkReferenzCol.RemoveByKey
        Sagede.Core.Tools.COMInteropHelper.HandleString(sKey)
        _realObject.RemoveByKey(sKey)
    End Sub

    Public Sub Dispose() Implements zalreTec.abaZkReferenzCol.Dispose
        _realObject.Dispose()
    End Sub

    Public Overloads Function GetEnumerator() As IEnumerator Implements zalreTec.abaZkReferenzCol.GetEnumerator
        ' The COM interface's GetEnumerator and IEnumerable.GetEnumerator both end in the base
        ' class's enumerator.
        Return GetEnumerator1()
    End Function

    Public Function GetEnumerator1() As IEnumerator Implements IEnumerable.GetEnumerator
        Return MyBase.GetEnumerator
    End Function

    Protected Overrides ReadOnly Property GetRealEnumerator As IEnumerator
        Get
            Return _realObject.GetEnumerator
        End Get
    End Property

    Protected Overrides ReadOnly Property GetRealItem(key As String) As Entities.ZusatzkostenReferenz
        Get
            Sagede.Core.Tools.COMInteropHelper.HandleString(key)
            Return _realObject.Item(key)
        End Get
    End Property

    Protected Overrides ReadOnly Property GetRealList As IList(Of Entities.ZusatzkostenReferenz)
        Get
            If _realObject Is Nothing Then Return Nothing

            ' The entity collection must implement IList of the entity type; otherwise this cast
            ' fails.
            Return CType(_realObject, IList(Of Entities.ZusatzkostenReferenz))
        End Get
    End Property

End Class
