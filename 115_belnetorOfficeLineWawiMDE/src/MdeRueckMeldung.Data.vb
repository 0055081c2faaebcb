' Production feedback of the handhelds: load, save and delete one row of abaMdeRueckMeldungen, its errors and
' warnings, and turning it into the host's production feedback (KHKPpsRueckmeldungen) behind the licence.
Imports System.Data.SqlClient
Imports Sagede.OfficeLine.Engine
Imports Sagede.OfficeLine.Shared

Namespace belnetor.OfficeLine.Wawi.MDE

    Partial Public Class MdeRueckMeldung
        Inherits MdeMeldungen

        ''' <summary>
        ''' Keeps one production feedback captured on a handheld in abaMdeRueckMeldungen and posts
        ''' it to the host's production feedback. Each row is addressed by client, MachineID,
        ''' MdeRueckMeldungID, ReferenzBelID and ReferenzBelPosID. Load, the update in Save and
        ''' Delete filter on the current values of these properties through Command, on the client's
        ''' connection and transaction. Initialize must come first, since it sets Mandant and a new
        ''' Errors list. InPpsRueckmeldung writes the host feedback, marks the row processed and
        ''' saves it again; Save2PPSRueckmeldung puts a licence check in front.
        ''' </summary>
        Public Property Mandant As Mandant
        Public Property SessionId As Integer
        Public Property MdeBelID As Long
        Public Property MdeBelPosId As Integer

        ''' <summary>
        ''' Replaces Errors with an empty list, so messages collected before are dropped.
        ''' </summary>
        Public Function Initialize(man As Mandant) As Boolean
            Mandant = man
            Errors = New ApplicationStateInfo()
            Return True
        End Function

        Private Function Command(sql As String) As SqlCommand
            Dim con = Mandant.MainDevice.GenericConnection
            ' The key filter is appended to any statement, so callers pass SQL without a WHERE
            ' clause; the command joins the open transaction of the generic connection.
            Dim cmd As New SqlCommand(sql & " WHERE Mandant = @Mandant AND MachineID = @MachineID AND MdeRueckMeldungID = @ID AND ReferenzBelID = @RefBelID AND ReferenzBelPosID = @RefBelPosID", con.Connection, con.Transaction)
            cmd.Parameters.AddWithValue("@Mandant", Mandant.Id)
            cmd.Parameters.AddWithValue("@MachineID", If(MachineID, ""))
            cmd.Parameters.AddWithValue("@ID", CLng(MdeRueckMeldungID))
            cmd.Parameters.AddWithValue("@RefBelID", ReferenzBelId)
            cmd.Parameters.AddWithValue("@RefBelPosID", ReferenzBelPosId)
            Return cmd
        End Function

        ''' <summary>
        ''' Turns DBNull into Nothing so the caller can supply a default with If: a NULL SessionID
        ''' gives If(Nothing, 0), which is 0.
        ''' </summary>
        Private Shared Function Wert(r As SqlDataReader, name As String) As Object
            Return If(IsDBNull(r(name)), Nothing, r(name))
        End Function

        Public Function Load(machineID As String, mdeRueckMeldungID As Integer, referenzBelId As Integer, referenzBelPosId As Integer, lMode As MdeEnum.MDE_SAVE_MODE, aenderungsNummer As Integer) As Boolean
            ' The key properties are set before the query because Command reads them; if no row
            ' matches, they keep the new values while the other fields keep their old ones.
            Me.MachineID = machineID
            Me.MdeRueckMeldungID = mdeRueckMeldungID
            Me.ReferenzBelId = referenzBelId
            Me.ReferenzBelPosId = referenzBelPosId
            Using cmd = Command("SELECT * FROM abaMdeRueckMeldungen"), r = cmd.ExecuteReader()
                If Not r.Read() Then
                    Errors.AppendError(70, "MDE-Rückmeldung " & machineID & "/" & mdeRueckMeldungID & " nicht gefunden")
                    Return False
                End If
                SessionId = CInt(If(Wert(r, "SessionID"), 0))
                MdeBelID = CLng(If(Wert(r, "MdeBelID"), 0L))
                MdeBelPosId = CInt(If(Wert(r, "MdeBelPosID"), 0))
                ' Typ, IstRuesten, Menge, MengeGut, IstEnde, Status and AenderungsNummer are
                ' converted without a NULL fallback, so these columns must hold values or the
                ' conversion throws.
                Typ = CShort(r("Typ"))
                ArbeitsplatzNummer = CStr(If(Wert(r, "Arbeitsplatznummer"), ""))
                MdeErfasserStart = CStr(If(Wert(r, "MdeErfasserStart"), ""))
                MdeErfasserEnde = CStr(If(Wert(r, "MdeErfasserEnde"), ""))
                Mitarbeiternummer = CStr(If(Wert(r, "Mitarbeiternummer"), ""))
                ' Nonzero counts as True; Save writes -1 for True and 0 for False.
                IstRuesten = CInt(r("IstRuesten")) <> 0
                DatumZeitStart = CDate(If(Wert(r, "DatumZeitStart"), Date.MinValue))
                DatumZeitEnde = CDate(If(Wert(r, "DatumZeitEnde"), Date.MinValue))
                PauseBeginn = CDate(If(Wert(r, "PauseStart"), Date.MinValue))
                PauseEnde = CDate(If(Wert(r, "PauseEnde"), Date.MinValue))
                Menge = CDec(r("Menge"))
                MengeGut = CDec(r("MengeGut"))
                IstEnde = CInt(r("IstEnde")) <> 0
                Stillstandnummer = CStr(If(Wert(r, "Stillstandnummer"), ""))
                FARueckmeldungID = CInt(If(Wert(r, "FARueckmeldungID"), 0))
                RueckmeldungNummer = CStr(If(Wert(r, "RueckmeldungNummer"), ""))
                Status = CShort(r("Status"))
                Statusbearbeiter = CStr(If(Wert(r, "Statusbearbeiter"), ""))
                Statusdatum = CDate(If(Wert(r, "Statusdatum"), Date.MinValue))
                MdeFehler = CStr(If(Wert(r, "MdeFehler"), ""))
                MdeWarnungen = CStr(If(Wert(r, "MdeWarnungen"), ""))
                AenderungsNummer = CInt(r("AenderungsNummer"))
                RowGuid = r("RowGuid").ToString()
            End Using
            Return True
        End Function

        Private Shared Function Datum(d As Date) As Object
            ' Mirrors Load, where a NULL date becomes Date.MinValue: Date.MinValue goes out as
            ' DBNull, and any other date goes out unchanged.
            Return If(d = Date.MinValue, CObj(DBNull.Value), d)
        End Function

        ''' <summary>NEU inserts, the other modes update (FEHLER also marks the row as failed); the texts of the errors and warnings are kept.</summary>
        Public Function Save(lSaveMode As MdeEnum.MDE_SAVE_MODE) As Boolean
            ' The failed status is set before the values are collected, so it is part of the
            ' written row.
            If lSaveMode = MdeEnum.MDE_SAVE_MODE.MDE_SAVE_MODE_FEHLER Then Status = MdeEnum.MDE_BELEG_STATUS.MDE_BELEG_STATUS_FEHLER
            ' The messages are stored as text lines joined by CRLF, replacing the previous texts.
            MdeFehler = Fehler(vbCrLf)
            MdeWarnungen = Warnungen(vbCrLf)
            ' spalten and werte are matched by index, and each parameter is named "@" plus its
            ' column. A new column needs the same position in both arrays. AenderungsNummer must
            ' stay last, because its written value is read back from the end of werte.
            Dim spalten = {"SessionID", "MdeBelID", "MdeBelPosID", "Typ", "Arbeitsplatznummer", "MdeErfasserStart", "MdeErfasserEnde", "Mitarbeiternummer", "IstRuesten", "DatumZeitStart", "DatumZeitEnde",
                           "PauseStart", "PauseEnde", "Menge", "MengeGut", "IstEnde", "Stillstandnummer", "FARueckmeldungID", "RueckmeldungNummer", "Status", "Statusbearbeiter", "Statusdatum", "MdeFehler", "MdeWarnungen", "AenderungsNummer"}
            ' Booleans go out as Short -1 or 0. The change number stays as it is on insert and
            ' rises by one in every other mode: a row loaded with 3 is updated with 4.
            Dim werte = {CObj(SessionId), MdeBelID, MdeBelPosId, Typ, If(ArbeitsplatzNummer, ""), If(MdeErfasserStart, ""), If(MdeErfasserEnde, ""), If(Mitarbeiternummer, ""), CShort(If(IstRuesten, -1, 0)),
                         Datum(DatumZeitStart), Datum(DatumZeitEnde), Datum(PauseBeginn), Datum(PauseEnde), Menge, MengeGut, CShort(If(IstEnde, -1, 0)), If(Stillstandnummer, ""), FARueckmeldungID,
                         If(RueckmeldungNummer, ""), Status, If(Statusbearbeiter, ""), Datum(Statusdatum), MdeFehler, MdeWarnungen, AenderungsNummer + If(lSaveMode = MdeEnum.MDE_SAVE_MODE.MDE_SAVE_MODE_NEU, 0, 1)}
            Dim cmd As SqlCommand
            If lSaveMode = MdeEnum.MDE_SAVE_MODE.MDE_SAVE_MODE_NEU Then
                Dim con = Mandant.MainDevice.GenericConnection
                cmd = New SqlCommand("INSERT INTO abaMdeRueckMeldungen (Mandant, MachineID, MdeRueckMeldungID, ReferenzBelID, ReferenzBelPosID, " & String.Join(", ", spalten) & ") VALUES (@Mandant, @MachineID, @ID, @RefBelID, @RefBelPosID, " &
                                     String.Join(", ", spalten.Select(Function(s) "@" & s)) & ")", con.Connection, con.Transaction)
                cmd.Parameters.AddWithValue("@Mandant", Mandant.Id)
                cmd.Parameters.AddWithValue("@MachineID", If(MachineID, ""))
                cmd.Parameters.AddWithValue("@ID", CLng(MdeRueckMeldungID))
                cmd.Parameters.AddWithValue("@RefBelID", ReferenzBelId)
                cmd.Parameters.AddWithValue("@RefBelPosID", ReferenzBelPosId)
            Else
                ' The update goes through Command, so it targets the row of the current key
                ' values.
                cmd = Command("UPDATE abaMdeRueckMeldungen SET " & String.Join(", ", spalten.Select(Function(s) s & " = @" & s)))
            End If
            Using cmd
                For i = 0 To spalten.Length - 1
                    cmd.Parameters.AddWithValue("@" & spalten(i), werte(i))
                Next
                cmd.ExecuteNonQuery()
            End Using
            ' The property takes the written change number only after the statement ran, so a save
            ' that throws leaves it unchanged.
            AenderungsNummer = CInt(werte(werte.Length - 1))
            Return True
        End Function

        Public Function Delete() As Boolean
            Using cmd = Command("DELETE FROM abaMdeRueckMeldungen")
                Return cmd.ExecuteNonQuery() > 0
            End Using
        End Function

        Public Sub Clear()
            ' The client is kept across MdeBeleg.Leeren and handed back to Initialize, which also
            ' starts a new Errors list.
            Dim man = Mandant
            MdeBeleg.Leeren(Me)
            Initialize(man)
        End Sub

        Public Sub ClearFehler()
            MeldungenLeeren()
        End Sub

        Protected Overrides ReadOnly Property Meldungsliste As ApplicationStateInfo
            Get
                Return Errors
            End Get
        End Property

        ''' <summary>The recorded values; without onlyInfos also the keys and the host's state.</summary>
        Public Sub CopyValues(source As MdeRueckMeldung, onlyInfos As Boolean)
            ' The recorded values are always copied; the key, session, host feedback and status
            ' fields are copied only when onlyInfos is False. Errors, MdeFehler, MdeWarnungen,
            ' AenderungsNummer and RowGuid are never copied.
            Typ = source.Typ
            ArbeitsplatzNummer = source.ArbeitsplatzNummer
            Mitarbeiternummer = source.Mitarbeiternummer
            IstRuesten = source.IstRuesten
            DatumZeitStart = source.DatumZeitStart
            DatumZeitEnde = source.DatumZeitEnde
            PauseBeginn = source.PauseBeginn
            PauseEnde = source.PauseEnde
            Menge = source.Menge
            MengeGut = source.MengeGut
            IstEnde = source.IstEnde
            Stillstandnummer = source.Stillstandnummer
            MdeErfasserStart = source.MdeErfasserStart
            MdeErfasserEnde = source.MdeErfasserEnde
            If onlyInfos Then Return
            MachineID = source.MachineID
            MdeRueckMeldungID = source.MdeRueckMeldungID
            ReferenzBelId = source.ReferenzBelId
            ReferenzBelPosId = source.ReferenzBelPosId
            SessionId = source.SessionId
            MdeBelID = source.MdeBelID
            MdeBelPosId = source.MdeBelPosId
            FARueckmeldungID = source.FARueckmeldungID
            RueckmeldungNummer = source.RueckmeldungNummer
            Status = source.Status
            Statusbearbeiter = source.Statusbearbeiter
            Statusdatum = source.Statusdatum
        End Sub

        ''' <summary>The same feedback: device, feedback ID and order line.</summary>
        Public Function Equal(posRM As MdeRueckMeldung) As Boolean
            ' A Nothing argument gives False. The key is compared without the client, and VB's =
            ' on strings treats Nothing and an empty MachineID as equal.
            Return posRM IsNot Nothing AndAlso posRM.MachineID = MachineID AndAlso posRM.MdeRueckMeldungID = MdeRueckMeldungID AndAlso
                posRM.ReferenzBelId = ReferenzBelId AndAlso posRM.ReferenzBelPosId = ReferenzBelPosId
        End Function

        ''' <summary>Asks the host's licence first (the stand-in refuses), then writes the ERP production feedback.</summary>
        Public Function Save2PPSRueckmeldung(addIn As Object, silentValidation As Boolean, errorsReal As Object) As Boolean
            ' Messages go to errorsReal when it is an ApplicationStateInfo; otherwise, and also
            ' for Nothing, they go to this object's Errors.
            Dim fehler = If(TryCast(errorsReal, ApplicationStateInfo), Errors)
            ' A refused licence returns False before anything is written.
            If Not LicenseProvider.ValidateLicense(Mandant, MdeEnum.SECURITY_APPS.SECURITY_APP_MDE, addIn, silentValidation, fehler) Then Return False
            Return InPpsRueckmeldung(fehler)
        End Function

        ''' <summary>
        ''' The good quantity as the host's feedback on the production order (ReferenzBelID) for its article; the
        ''' row is then marked processed with the feedback's ID. A processed row is not written again.
        ''' </summary>
        Public Function InPpsRueckmeldung(fehler As ApplicationStateInfo) As Boolean
            ' Guards against posting twice: a processed row gives error 71 and False.
            If Status = MdeEnum.MDE_BELEG_STATUS.MDE_BELEG_STATUS_VERARBEITET Then
                fehler.AppendError(71, "MDE-Rückmeldung " & MdeRueckMeldungID & " ist bereits verarbeitet")
                Return False
            End If
            ' The host feedback gets the production order from ReferenzBelId, the feedback type
            ' from Typ, and only the good quantity MengeGut, not Menge.
            Dim rm As New Sagede.OfficeLine.Pps.RueckmeldungEngine.Rueckmeldung(Mandant) With {.FaBelID = ReferenzBelId, .RueckmeldungTyp = Typ, .Menge = MengeGut}
            ' Article number and variant are read from the production order; without that order,
            ' error 72 ends the call before the host feedback is saved.
            Dim cmd = Mandant.MainDevice.GenericConnection.CreateSqlStringCommand("SELECT Artikelnummer, AuspraegungID FROM KHKPpsFertigungsauftraege WHERE Mandant = @Mandant AND FaBelID = @FaBelID")
            cmd.AppendInParameter("Mandant", GetType(Short), Mandant.Id)
            cmd.AppendInParameter("FaBelID", GetType(Integer), ReferenzBelId)
            Using r = cmd.ExecuteReader()
                If Not r.Read() Then
                    fehler.AppendError(72, "Fertigungsauftrag " & ReferenzBelId & " nicht gefunden")
                    Return False
                End If
                rm.Artikelnummer = r.GetString("Artikelnummer")
                rm.AuspraegungId = r.GetInt32("AuspraegungID")
            End Using
            ' If the host save fails, its errors are copied into fehler and the row stays
            ' unchanged.
            If Not rm.Save() Then
                rm.Errors.CopyTo(fehler)
                Return False
            End If
            ' The host feedback's Handle becomes FARueckmeldungID. With status, user and current
            ' time set, the update raises AenderungsNummer and writes the processed status, so a
            ' second call stops at the guard above.
            FARueckmeldungID = rm.Handle
            Status = MdeEnum.MDE_BELEG_STATUS.MDE_BELEG_STATUS_VERARBEITET
            Statusbearbeiter = Mandant.Benutzer.Name
            Statusdatum = Date.Now
            Return Save(MdeEnum.MDE_SAVE_MODE.MDE_SAVE_MODE_AENDERN)
        End Function

        ''' <summary>One protocol row of the run: the feedback written, or its errors.</summary>
        Public Sub ProtokollAddRecord(protokollJobId As Integer)
            ' The protocol type is FEHLER when istFehler is set, else BELEG. FARueckmeldungID goes
            ' in as the document ID and Statusdatum as the date, with its year or 0 when unset.
            ' Mitarbeiternummer goes in as the matchcode, 1 as the first count, MengeGut and Menge
            ' as the two amounts, and the joined error texts as FehlerText.
            MdeBasicFunctions.MdeProtokollAddRecord(Mandant, protokollJobId, If(istFehler, MdeEnum.MDE_PROTOKOLL_TYPEN.MDE_PROTOKOLL_TYP_FEHLER, MdeEnum.MDE_PROTOKOLL_TYPEN.MDE_PROTOKOLL_TYP_BELEG),
                MachineID, SessionId, MdeBelID, "", "", "", "", FARueckmeldungID, RueckmeldungNummer, Statusdatum, CShort(If(Statusdatum = Date.MinValue, 0, Statusdatum.Year)),
                "", Mitarbeiternummer, 1, 0, MengeGut, Menge, "", Fehler(vbCrLf))
        End Sub

    End Class

End Namespace
