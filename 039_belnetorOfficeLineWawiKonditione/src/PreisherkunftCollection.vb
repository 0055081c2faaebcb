Imports System.Runtime.InteropServices
Imports belnetor.Sage100.Wawi.Konditionen.Preisherkunft

''' <summary>COM list of a price origin's rows; each row adds itself in PreisherkunftItem.Create.</summary>
<ProgId("fenvaTor.PreisherkunftCol"), ClassInterface(ClassInterfaceType.None)>
Public Class PreisherkunftCollection
    Inherits Sagede.OfficeLine.Interop90.VBCollectionBase(Of PreisherkunftItem, PreisherkunftItemAccess)
    Implements fenvaTor.PreisherkunftCol

    ''' <summary>
    ''' This is a plain List, ReadOnly and set only by a constructor. The base class reads and
    ''' enumerates it through GetRealList and GetRealEnumerator.
    ''' </summary>
    Private ReadOnly _realObject As List(Of PreisherkunftItemAccess)

    ''' <summary>
    ''' This is parameterless so COM can create the collection from its ProgId, and it starts with
    ''' an empty list.
    ''' </summary>
    Public Sub New()
        _realObject = New List(Of PreisherkunftItemAccess)()
    End Sub

    ''' <summary>
    ''' Takes an existing list of PreisherkunftItemAccess entries instead of a new one.
    ''' </summary>
    Public Sub New(realObject As List(Of PreisherkunftItemAccess))
        _realObject = realObject
    End Sub

    Public Function GetRealObject() As List(Of PreisherkunftItemAccess)
        Return _realObject
    End Function

    Protected Overrides ReadOnly Property GetRealList As IList(Of PreisherkunftItemAccess)
        Get
            Return _realObject
        End Get
    End Property

    Protected Overrides ReadOnly Property GetRealEnumerator As IEnumerator
        Get
            Return _realObject.GetEnumerator()
        End Get
    End Property

    ''' <summary>
    ''' Returns the first entry whose CollectionKey equals key, or Nothing when none matches. With
    ''' keys A, B, A, a lookup of A yields the first entry.
    ''' </summary>
    Protected Overrides ReadOnly Property GetRealItem(key As String) As PreisherkunftItemAccess
        Get
            Return _realObject.FirstOrDefault(Function(i) i.CollectionKey = key)
        End Get
    End Property

    Public ReadOnly Property Count As Integer Implements fenvaTor.PreisherkunftCol.Count
        Get
            Return _realObject.Count
        End Get
    End Property

    ''' <summary>
    ''' This property is Private, yet COM clients reach it through PreisherkunftCol.Item. The index
    ''' goes unchanged to MyBase.Item.
    ''' </summary>
    Private ReadOnly Property PreisherkunftCol_Item(index As Integer) As fenvaTor.PreisherkunftItem Implements fenvaTor.PreisherkunftCol.Item
        Get
            Return MyBase.Item(index)
        End Get
    End Property

End Class
