' Engine of the MDE documents (belnetor.OfficeLine.Wawi.MDE): MdeProtokollItem, one row of abaMdeProtokoll.
Namespace belnetor.OfficeLine.Wawi.MDE

    Partial Public Class MdeProtokollItem

        ''' <summary>
        ''' One protocol row in memory. Save writes it through MdeProtokoll.Schreiben and stores the
        ''' returned identity in ID. Mandant must be set before Save; Parent is optional and links
        ''' the item to its run.
        ''' </summary>
        Public Property Key As String

        Public Property Parent As MdeProtokoll
        Public Property lProtokollTyp As MdeEnum.MDE_PROTOKOLL_TYPEN
        Public Property Mandant As Sagede.OfficeLine.Engine.Mandant
        Public Function Initialize(man As Sagede.OfficeLine.Engine.Mandant) As Boolean
            Mandant = man
            Return True
        End Function
        Public Function Save() As Boolean
            ' The JobID comes from the item itself, else from the parent, else from NeueJobID;
            ' e.g. a parent at 0 with 7 as the highest stored JobID gives 8.
            If JobID = 0 Then JobID = If(Parent Is Nothing OrElse Parent.JobID = 0, MdeProtokoll.NeueJobID(Mandant), Parent.JobID)
            ' Writing the JobID back to the parent makes the next item of the same run reuse it
            ' instead of drawing another.
            If Parent IsNot Nothing Then Parent.JobID = JobID
            ' Save always returns True; errors from the insert leave as exceptions from Schreiben.
            ID = MdeProtokoll.Schreiben(Mandant, JobID, lProtokollTyp, MdeMachineID, MdeSessionId, MdeBelegID, MdeBelegKennzeichen, MdeBelegArt,
                Belegkennzeichen, Belegart, BelegID, Belegnummer, Belegdatum, Belegjahr, Empfaenger, Matchcode, Anzahl1, Anzahl2, Betrag1, Betrag2, Wkz, FehlerText)
            Return True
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
