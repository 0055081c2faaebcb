Imports System.Collections.ObjectModel

Namespace belnetor.Sage100.Wawi.Zusatzkosten.Entities

    ''' <summary>An entity that a keyed collection files under its key.</summary>
    Public Interface IKeyedItem
        ReadOnly Property CollectionKey As String
    End Interface

    ''' <summary>A list of entities that can also be reached by their key.</summary>
    Public Class KeyedItemCollection(Of T As IKeyedItem)
        Inherits KeyedCollection(Of String, T)

        Protected Overrides Function GetKeyForItem(item As T) As String
            Return item.CollectionKey
        End Function

        Public Sub RemoveByKey(key As String)
            Me.Remove(key)
        End Sub

        Public Overridable Sub Dispose()
            Me.Clear()
        End Sub

    End Class

    ''' <summary>
    ''' A master-data record of one company: the id the table keys it by (0 until saved) and whether
    ''' it was changed since loading or saving.
    ''' </summary>
    Public MustInherit Class StammdatenItem

        Public Property Mandant As Short
        Public Property Id As Integer
        Public Property Dirty As Boolean

        Public Sub Initialize(mandantId As Short)
            Mandant = mandantId
            Id = 0
            Dirty = True
        End Sub

        Public Sub SetId(newId As Integer)
            Id = newId
        End Sub

        Public Sub Dispose()
        End Sub

    End Class

End Namespace
