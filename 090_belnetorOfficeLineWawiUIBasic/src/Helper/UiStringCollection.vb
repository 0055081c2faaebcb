Imports System.Collections.ObjectModel

Namespace belnetor.OfficeLine.Wawi.UI.Basic.Helper

    ''' <summary>One string of a UiStringCollection under its key.</summary>
    Public Class UiStringCollectionItem
        Public Property CollectionKey As String
        Public Property Item As String
    End Class

    ''' <summary>List of strings, also reachable by key. An item added without key gets the next free number (1, 2, ...) as key.</summary>
    Public Class UiStringCollection
        Inherits KeyedCollection(Of String, UiStringCollectionItem)

        Private _nextKey As Integer

        Public Overloads Sub Add(key As String, value As String)
            Add(New UiStringCollectionItem With {.CollectionKey = key, .Item = value})
        End Sub

        Protected Overrides Sub InsertItem(index As Integer, item As UiStringCollectionItem)
            If String.IsNullOrEmpty(item.CollectionKey) Then
                Do
                    _nextKey += 1
                Loop While Contains(CStr(_nextKey))
                item.CollectionKey = CStr(_nextKey)
            End If
            MyBase.InsertItem(index, item)
        End Sub

        Protected Overrides Function GetKeyForItem(item As UiStringCollectionItem) As String
            Return item.CollectionKey
        End Function

    End Class

End Namespace
