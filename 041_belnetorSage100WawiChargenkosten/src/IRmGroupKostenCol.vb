' COM collection that exposes a list of RmKosten entities as IRMKosten items through
' VBCollectionBase. The overrides hand the base class the underlying list and its enumerator.
' Count, Item and both GetEnumerator methods then go through the base class or GetRealList.
Imports System.Runtime.InteropServices
Imports abaIChargenKostenA90
Imports belnetor.Sage100.Wawi.Chargenkosten.Entities
Imports Sagede.Core.Tools

<ProgId("abaIChargenKostenA90.IRmGroupKostenCol")>
<ComDefaultInterface(GetType(_IRmGroupKostenCol))>
<Guid("93c76390-3de6-4917-946b-f0845f502e94")>
<ClassInterface(ClassInterfaceType.None)>
Public Class [IRmGroupKostenCol]
    Inherits Sagede.OfficeLine.Interop90.VBCollectionBase(Of [IRMKosten], RmKosten)
    Implements _IRmGroupKostenCol

    ''' <summary>
    ''' Holds the very list passed to the constructor, not a copy, so changes made through either
    ''' reference are seen by both.
    ''' </summary>
    Private _realobject As System.Collections.Generic.List(Of RmKosten)

    Public Sub New()
        _realobject = New System.Collections.Generic.List(Of RmKosten)()
    End Sub

    Public Sub New(ByVal realObject As System.Collections.Generic.List(Of RmKosten))
        _realobject = realObject
    End Sub

    Public ReadOnly Property GetRealObject As System.Collections.Generic.List(Of RmKosten)
        Get
            Return _realobject
        End Get
    End Property

    Protected Overrides ReadOnly Property GetRealEnumerator As System.Collections.IEnumerator
        Get
            ' Enumerates the stored list directly, without the Nothing check that GetRealList
            ' performs.
            Return _realobject.GetEnumerator()
        End Get
    End Property

    Protected Overrides ReadOnly Property GetRealItem(ByVal key As String) As RmKosten
        Get
            COMInteropHelper.HandleString(key)
            Return Nothing
        End Get
    End Property

    Protected Overrides ReadOnly Property GetRealList As System.Collections.Generic.IList(Of RmKosten)
        Get
            ' Replaces a Nothing list, for example after New(Nothing), with an empty one, so Count
            ' returns 0 instead of throwing.
            If (_realobject Is Nothing) Then
                _realobject = New System.Collections.Generic.List(Of RmKosten)()
            End If

            Return _realobject
        End Get
    End Property

    Public ReadOnly Property Count As Integer Implements _IRmGroupKostenCol.Count
        Get
            Return GetRealList.Count
        End Get
    End Property

    Public Function GetEnumerator() As System.Collections.IEnumerator Implements _IRmGroupKostenCol.GetEnumerator
        Return MyBase.GetEnumerator()
    End Function

    ''' <summary>
    ''' Private implementation, so COM's Item member is reached by index through the base indexer.
    ''' </summary>
    Private ReadOnly Property _IRmGroupKostenCol_Item(ByVal Index As Integer) As abaIChargenKostenA90.IRMKosten Implements _IRmGroupKostenCol.Item
        Get
            Return MyBase.Item(Index)
        End Get
    End Property

    Public Sub Remove(ByVal lIndex As Integer) Implements _IRmGroupKostenCol.Remove
    End Sub

    ''' <summary>
    ''' Implements IEnumerable.GetEnumerator under another name, because GetEnumerator already
    ''' implements the COM interface member; both return the base enumerator.
    ''' </summary>
    Public Function GetEnumerator2() As System.Collections.IEnumerator Implements System.Collections.IEnumerable.GetEnumerator
        Return MyBase.GetEnumerator()
    End Function
End Class
