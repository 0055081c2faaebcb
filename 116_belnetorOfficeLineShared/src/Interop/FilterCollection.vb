' COM wrapper of the own filter list.
Namespace belnetor.OfficeLine.Shared.Interop

    Public Class FilterCollection
        Implements abaIShared90.abaFilterCol

        ''' <summary>
        ''' The wrapped dictionary; Add and Clear change it directly, and GetRealObject hands out
        ''' that same instance.
        ''' </summary>
        Private ReadOnly _realObject As belnetor.OfficeLine.Shared.FilterCollection

        Public Sub New(realObject As belnetor.OfficeLine.Shared.FilterCollection)
            _realObject = realObject
        End Sub

        Public Function GetRealObject() As belnetor.OfficeLine.Shared.FilterCollection
            Return _realObject
        End Function

        Public ReadOnly Property Count As Integer Implements abaIShared90.abaFilterCol.Count
            Get
                Return _realObject.Count
            End Get
        End Property

        Public Sub Add(sFeld As String, vntWert As Object) Implements abaIShared90.abaFilterCol.Add
            ' Assigns through the indexer, so a field that already exists is matched
            ' case-insensitively by the dictionary's comparer and its value replaced, where
            ' Dictionary.Add would throw.
            _realObject(sFeld) = vntWert
        End Sub

        Public Sub Clear() Implements abaIShared90.abaFilterCol.Clear
            _realObject.Clear()
        End Sub

    End Class

End Namespace
