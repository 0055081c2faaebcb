' Errors and warnings of an MDE document and its positions (their ApplicationStateInfo), and the errors
' saved as an error entry of the MDE protocol for the document.
Imports Sagede.OfficeLine.Shared

Namespace belnetor.OfficeLine.Wawi.MDE

    Partial Public Class MdeBeleg
        Inherits MdeMeldungen

        Private Function Positionen() As IEnumerable(Of MdeBelegPosition)
            Return If(MdePositionenAll, New List(Of MdeBelegPosition)())
        End Function

        Protected Overrides ReadOnly Property Meldungsliste As ApplicationStateInfo
            Get
                Return Errors
            End Get
        End Property

        Public Sub ClearFehler(unterobjekte As Boolean)
            MeldungenLeeren()
            If Not unterobjekte Then Return
            For Each p In Positionen()
                p.ClearFehler(True)
            Next
        End Sub

        ''' <summary>
        ''' Writes the errors (with unterobjekte those of the positions too) as one error entry of the MDE protocol
        ''' for the document; overwrite removes its earlier error entries first. Nothing is written without errors.
        ''' </summary>
        Public Function SaveFehler(unterobjekte As Boolean, overwrite As Boolean) As Boolean
            If overwrite Then
                Dim del = Command("DELETE FROM abaMdeProtokoll WHERE Mandant = @Mandant AND MdeMachineID = @MachineID AND MdeSessionID = @SessionID AND MdeBelID = @MdeBelID AND ProtokollTyp = @Typ")
                del.AppendInParameter("Typ", GetType(Short), CShort(MdeEnum.MDE_PROTOKOLL_TYPEN.MDE_PROTOKOLL_TYP_FEHLER))
                del.ExecuteNonQuery()
            End If
            Dim texte As New List(Of String) From {Fehler(vbCrLf)}
            If unterobjekte Then texte.AddRange(Positionen().Select(Function(p) p.Fehler(vbCrLf)))
            Dim text = String.Join(vbCrLf, texte.Where(Function(t) t <> ""))
            If text = "" Then Return True
            Return MdeBasicFunctions.MdeProtokollAddRecord(Mandant, 0, MdeEnum.MDE_PROTOKOLL_TYPEN.MDE_PROTOKOLL_TYP_FEHLER, MachineID, SessionId, MdeBelID, MdeBelegKennzeichen, MdeBelegArt,
                                                           Belegkennzeichen, Belegart, 0, "", Belegdatum, Belegjahr, Empfaenger, Matchcode, 0, 0, 0, 0, "", text)
        End Function

    End Class

    Partial Public Class MdeBelegPosition
        Inherits MdeMeldungen

        Protected Overrides ReadOnly Property Meldungsliste As ApplicationStateInfo
            Get
                Return Errors
            End Get
        End Property

        Public Sub ClearFehler(unterobjekte As Boolean)
            MeldungenLeeren()
        End Sub

    End Class

End Namespace
