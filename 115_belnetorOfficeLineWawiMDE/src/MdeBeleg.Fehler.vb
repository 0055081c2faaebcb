' Errors and warnings of an MDE document and its positions (their ApplicationStateInfo), and the errors
' saved as an error entry of the MDE protocol for the document.
Imports Sagede.OfficeLine.Shared

Namespace belnetor.OfficeLine.Wawi.MDE

    Partial Public Class MdeBeleg

        Friend Shared Function Meldungen(errors As ApplicationStateInfo, schwere As ApplicationStateSeverity, del As String) As String
            If errors Is Nothing Then Return ""
            Return String.Join(del, errors.Where(Function(e) e.Severity = schwere).Select(Function(e) e.Description))
        End Function

        Friend Shared Function Hat(errors As ApplicationStateInfo, schwere As ApplicationStateSeverity) As Boolean
            Return errors IsNot Nothing AndAlso errors.Any(Function(e) e.Severity = schwere)
        End Function

        Private Function Positionen() As IEnumerable(Of MdeBelegPosition)
            Return If(MdePositionenAll, New List(Of MdeBelegPosition)())
        End Function

        Public ReadOnly Property istFehler As Boolean
            Get
                Return Hat(Errors, ApplicationStateSeverity.Error)
            End Get
        End Property

        Public ReadOnly Property istWarnung As Boolean
            Get
                Return Hat(Errors, ApplicationStateSeverity.Warning)
            End Get
        End Property

        Public Function Fehler(del As String) As String
            Return Meldungen(Errors, ApplicationStateSeverity.Error, del)
        End Function

        Public Function Warnungen(del As String) As String
            Return Meldungen(Errors, ApplicationStateSeverity.Warning, del)
        End Function

        Public Sub ClearFehler(unterobjekte As Boolean)
            If Errors IsNot Nothing Then Errors.Clear()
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

        Public ReadOnly Property istFehler As Boolean
            Get
                Return MdeBeleg.Hat(Errors, ApplicationStateSeverity.Error)
            End Get
        End Property

        Public ReadOnly Property istWarnung As Boolean
            Get
                Return MdeBeleg.Hat(Errors, ApplicationStateSeverity.Warning)
            End Get
        End Property

        Public Function Fehler(del As String) As String
            Return MdeBeleg.Meldungen(Errors, ApplicationStateSeverity.Error, del)
        End Function

        Public Function Warnungen(del As String) As String
            Return MdeBeleg.Meldungen(Errors, ApplicationStateSeverity.Warning, del)
        End Function

        Public Sub ClearFehler(unterobjekte As Boolean)
            If Errors IsNot Nothing Then Errors.Clear()
        End Sub

    End Class

End Namespace
