' Stand-in for the ERP host SDK's customizing hooks (Sagede.OfficeLine.Shared.Customizing): the
' callback and context interfaces and the host's list of registered callbacks per hook list.
' The host's own registration is configuration; here a callback is registered in code.
Namespace Sagede.OfficeLine.Shared.Customizing

    Public Interface IDcmCallback
        ''' <summary>True when the callback handled the call.</summary>
        Function Entry(context As IDcmContext) As Boolean
    End Interface

    Public Interface IDcmContext
        ReadOnly Property ListId As DcmDefinitionManager.DcmListId
        ReadOnly Property Listname As String
    End Interface

    Public Class DcmDefinitionManager

        ''' <summary>The host's own hook lists; lists of add-ons run as Unknown and go by name.</summary>
        Public Enum DcmListId
            Unknown = 0
        End Enum

        Private Shared ReadOnly _callbacks As New Dictionary(Of String, List(Of IDcmCallback))(StringComparer.OrdinalIgnoreCase)

        Public Shared Sub Register(listName As String, callback As IDcmCallback)
            SyncLock _callbacks
                If Not _callbacks.ContainsKey(listName) Then _callbacks(listName) = New List(Of IDcmCallback)
                _callbacks(listName).Add(callback)
            End SyncLock
        End Sub

        Public Shared Function GetCallbacks(listName As String) As IList(Of IDcmCallback)
            SyncLock _callbacks
                If _callbacks.ContainsKey(listName) Then Return _callbacks(listName).ToList()
                Return New List(Of IDcmCallback)
            End SyncLock
        End Function

    End Class

End Namespace
