' Engine of the MDE documents (belnetor.OfficeLine.Wawi.MDE): MdeProtokoll.
Namespace belnetor.OfficeLine.Wawi.MDE

    Partial Public Class MdeProtokoll
        Inherits List(Of MdeProtokollItem)

        Public Overloads Sub Remove(key As String)
            RemoveAll(Function(i) i.Key = key)
        End Sub

        Public Property JobID As Integer
        Public Property lProtokollTyp As MdeEnum.MDE_PROTOKOLL_TYPEN
        Public Function AddItem(mdeMachineID As String, mdeSessionID As Integer, longMdeBelegID As Object, mdeBelegArt As String, mdeBelegKennzeichen As String, wkz As String, betrag1 As Decimal, betrag2 As Decimal, anzahl1 As Integer, anzahl2 As Integer, empfaenger As String, matchcode As String, belegjahr As Short, belegdatum As Date, belegID As Integer, belegnummer As String, belegkennzeichen As String, belegart As String, fehlerText As String) As Object
            Throw New NotImplementedException()
        End Function
        Public Function Initialize(man As Sagede.OfficeLine.Engine.Mandant) As Boolean
            Throw New NotImplementedException()
        End Function
        Public Function Save() As Boolean
            Throw New NotImplementedException()
        End Function

    End Class

End Namespace
