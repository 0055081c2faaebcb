' Wraps one UiStringCollectionItem for COM, exposing its Item text as value and its CollectionKey
' as a read-only Key. abaUIStringCollection manages these items, and its Add fills only Item, so
' any key is assigned outside this wrapper.
Imports System.Runtime.InteropServices
Imports Sagede.Core.Tools
Imports belnetor.OfficeLine.Wawi.UI.Basic.Helper

Namespace belnetor.OfficeLine.Wawi.UI.Basic.Interop
    <ProgId("drareLia.abaUIStringCollectionItem")>
    <ComDefaultInterface(GetType(drareLia._abaUIStringCollectionItem))>
    <Guid("45f3b6f5-ddd2-447a-a95f-e5e37190ba06")>
    <ClassInterface(ClassInterfaceType.None)>
    Public Class abaUIStringCollectionItem
        Implements drareLia.abaUIStringCollectionItem

#Region " Internal Fields and Properties "

        ''' <summary>
        ''' The constructors either create a fresh item or share the item passed in.
        ''' </summary>
        Private _realObject As UiStringCollectionItem

        Public Sub New()
            _realObject = New UiStringCollectionItem
        End Sub

        Public Sub New(ByVal realObject As UiStringCollectionItem)
            _realObject = realObject
        End Sub

        Public Function GetRealObject() As UiStringCollectionItem
            Return _realObject
        End Function

#End Region

#Region " Properties "

        ''' <summary>
        ''' Liefert den Key (Identifier) des Items
        ''' </summary>
        Public ReadOnly Property Key() As String Implements drareLia.abaUIStringCollectionItem.Key
            Get
                ' This property is read-only, and nothing in this class sets CollectionKey.
                Return _realObject.CollectionKey
            End Get
        End Property

        ''' <summary>
        ''' Setzt/liefert den Wert des Items
        ''' </summary>
        Property value() As String Implements drareLia.abaUIStringCollectionItem.value
            Get
                Return _realObject.Item
            End Get
            Set(ByVal newValue As String)
                ' The new text passes through HandleString before it replaces Item, as in
                ' abaUIStringCollection.Add.
                Call COMInteropHelper.HandleString(newValue)

                _realObject.Item = newValue
            End Set
        End Property

#End Region

    End Class
End Namespace
