' Keyed collection of RegistrySubKey objects, indexed by each item's CollectionKey. Adding a
' second item with an equal key throws ArgumentException, so callers give each item a distinct Id.
Imports System.Collections.ObjectModel

Public Class RegistrySubKeyCol
    Inherits KeyedCollection(Of String, RegistrySubKey)

    Public Overloads Sub Add(ByVal item As RegistrySubKey)
        MyBase.Add(item)
    End Sub

    Public Overloads Sub Clear()
        MyBase.Clear()
    End Sub

    Protected Overrides Function GetKeyForItem(ByVal item As RegistrySubKey) As String
        Return item.CollectionKey
    End Function

    Public Sub Exists(ByVal key As String)
        Dim RegistrySubKey As RegistrySubKey

        For Each RegistrySubKey In Me
            If RegistrySubKey.CollectionKey = key Then
            End If
        Next
    End Sub

End Class
