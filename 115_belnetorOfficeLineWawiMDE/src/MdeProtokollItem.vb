' Engine of the MDE documents (belnetor.OfficeLine.Wawi.MDE): MdeProtokollItem.
Namespace belnetor.OfficeLine.Wawi.MDE

    Partial Public Class MdeProtokollItem

        Public Property Key As String

        Public Property Parent As MdeProtokoll
        Public Property lProtokollTyp As MdeEnum.MDE_PROTOKOLL_TYPEN
        Public Function Initialize(man As Sagede.OfficeLine.Engine.Mandant) As Boolean
            Throw New NotImplementedException()
        End Function
        Public Function Save() As Boolean
            Throw New NotImplementedException()
        End Function
        Public Property Betrag1 As Decimal
        Public Property Betrag2 As Decimal
        Public Property Belegdatum As Date
        Public Property Anzahl1 As Integer
        Public Property Anzahl2 As Integer
        Public Property BelegID As Integer
        Public Property ID As Integer
        Public Property JobID As Integer
        Public Property MdeBelegID As Object
        Public Property MdeSessionId As Integer
        Public Property Belegjahr As Short
        Public Property Belegart As String
        Public Property Belegkennzeichen As String
        Public Property Belegnummer As String
        Public Property Empfaenger As String
        Public Property FehlerText As String
        Public Property Matchcode As String
        Public Property MdeBelegArt As String
        Public Property MdeBelegKennzeichen As String
        Public Property MdeMachineID As String
        Public Property Wkz As String

    End Class

End Namespace
