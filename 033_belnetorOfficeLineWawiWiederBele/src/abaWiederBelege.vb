' Creates repeating follow-up documents from a template document and works out their schedule.
' CreateBeleg loads the source, transforms it into a new document, and rebuilds its positions
' (filtered by validatePos, with bills of material expanded by addStuecklisteToBeleg). It then
' copies conditions, texts and user fields, runs the before-save and after-save DCM lists, saves,
' and logs the outcome in abaTmpBelegeFehler. GetPrintDate computes the next print date from a
' template's schedule row in the VK or EK BelegeDatum table. GetBelegPostext turns the same
' interval settings into a text naming the covered period. Protocol rows are keyed by Mandant,
' connection ID and job ID, and numbered within that key.
Imports belnetor.OfficeLine.Integration
Imports Sagede.Core.Tools
Imports Sagede.OfficeLine.Data
Imports Sagede.OfficeLine.Data.Entities.Main
Imports Sagede.OfficeLine.Engine
Imports Sagede.OfficeLine.Shared
Imports Sagede.OfficeLine.Wawi.BelegBasic
Imports Sagede.OfficeLine.Wawi.BelegEngine
Imports Sagede.OfficeLine.Wawi.LagerEngine
Imports Sagede.OfficeLine.Wawi.Tools

Public Class abaWiederBelege

#Region "Klassen texte"
#Region "Defaults"

  ''' <summary>
  ''' Separator placed between the start and end of a range in the texts built by GetBelegPostext,
  ''' for example between two dd.MM.yyyy dates.
  ''' </summary>
  Private Const _default_DAY_BIS As String = " bis "
  ''' <summary>
  ''' Prefix written in front of every calendar week number produced by GetBelegPostext.
  ''' </summary>
  Private Const _default_DAY_KW As String = "KW "

  Private Const _default_ANZAHL_MONATE_IM_JAHR As Integer = 12

#End Region
#Region "Dateformats"

  ''' <summary>
  ''' Interval codes for the Visual Basic DateAdd function: "d" adds days, "ww" adds weeks of seven
  ''' days, "m" months, "yyyy" years and "q" quarters. Month, year and quarter steps clamp to the
  ''' last valid day, so one month after the 31st lands on the 30th or on the end of February.
  ''' </summary>
  Private Const _date_FORMAT_DAY As String = "d"
  Private Const _date_FORMAT_WEEK As String = "ww"
  Private Const _date_FORMAT_MONTH As String = "m"
  Private Const _date_FORMAT_YEAR As String = "yyyy"
  Private Const _date_FORMAT_QUARTER As String = "q"
  ''' <summary>
  ''' Output pattern for dates in the position texts: two-digit day and month with leading zeros and
  ''' a four-digit year, separated by periods.
  ''' </summary>
  Private Const _date_FORMAT_COMPLETE As String = "dd.MM.yyyy"

#End Region
#End Region

  ''' <summary>schreibt einen Eintrag in das Spooler Protokoll an.</summary>
  ''' <param name="man">Mandant</param>
  ''' <param name="beleg">erstellter Beleg</param>
  ''' <param name="quellbeleg">Quellbeleg bei Transformation</param>
  ''' <param name="jobID">JobID</param>
  ''' <param name="meldung">Meldung, die eingetragen werden soll</param>
  Public Shared Sub WriteProtokollEntryExternal(ByVal man As Mandant, ByVal beleg As Beleg,
                                                ByVal quellbeleg As Beleg, ByVal jobID As Integer,
                                                ByVal meldung As String,
                                                ByVal keineBelegBezeichnungen As Boolean, ByVal keineBelegBetraege As Boolean)
    ' Shared counterpart of writeProtokoll for callers outside this class. The Bemerkung comes
    ' from the meldung argument, and the two flags replace the description and matchcode, or the
    ' amounts and currency, with NULL.
    Dim sql As New System.Text.StringBuilder

    ' Without a created document there is nothing to log. quellbeleg is dereferenced further down,
    ' so passing Nothing for it raises inside the Try and no row is written.
    If beleg Is Nothing Then Return

    Try

      ' Filter for the protocol key: Mandant, the connection ID of the current multi-user session
      ' and the job. Concurrent sessions and jobs therefore number their rows separately.
      sql.AppendFormat("Mandant = {0} AND ConnID = {1} AND JobID = {2}", man.Id.ToString, man.MultiUserServiceMain.ConnectionId.ToString, jobID.ToString)

      Dim newId As Integer = Convert.ToInt32(man.MainDevice.Lookup.Max("ID",
                         "abaTmpBelegeFehler WITH (ReadUnCommitted)", sql.ToString))
      ' The next row ID is the current maximum for this key plus one; with rows 1 to 4 already
      ' written, the new row gets ID 5.
      newId = newId + 1

      sql = New Text.StringBuilder
      sql.Append("INSERT INTO abaTmpBelegeFehler")
      sql.Append(" (")
      sql.Append("  Mandant")
      sql.Append(", ConnID")
      sql.Append(", JobID")
      sql.Append(", ID")
      sql.Append(", Quellebelegnummer")
      sql.Append(", Belegdatum")
      sql.Append(", BelID")
      sql.Append(", Belegnummer")
      sql.Append(", Belegjahr")
      sql.Append(", BelegBezeichnung")
      sql.Append(", BelegKennzeichen")
      sql.Append(", Empfaenger")
      sql.Append(", Matchcode")
      sql.Append(", Nettobetrag")
      sql.Append(", Bruttobetrag")
      sql.Append(", Wkz")
      sql.Append(", Bemerkung")
      sql.Append(" )")
      sql.Append(" VALUES")
      sql.Append(" (")
      ' Numbers are inlined as plain text, while every string value first passes through
      ' SqlStrings.ToSqlString before being inlined.
      sql.Append(man.Id.ToString) ', Mandant
      sql.AppendFormat(", {0}", man.MultiUserServiceMain.ConnectionId.ToString)
      sql.AppendFormat(", {0}", jobID.ToString)

      sql.AppendFormat(", {0}", newId.ToString) ', ID
      sql.AppendFormat(", {0}", quellbeleg.Handle.ToString) 'QuellBelnr
      sql.AppendFormat(", {0}", (DateTimeHelper.DateToAdo(beleg.Belegdatum)).ToString) ', Belegdatum
      sql.AppendFormat(", {0}", beleg.Handle.ToString)
      sql.AppendFormat(", {0}", beleg.Belegnummer.ToString)
      sql.AppendFormat(", {0}", beleg.Belegjahr.ToString)
      ' keineBelegBezeichnungen suppresses both the Belegart description here and the account
      ' matchcode further down. The Kennzeichen and the account number are written in either case.
      If keineBelegBezeichnungen Then
        sql.Append(", NULL")
      Else
        sql.AppendFormat(", {0}", SqlStrings.ToSqlString(beleg.Belegart.Bezeichnung).ToString)
      End If
      sql.AppendFormat(", {0}", SqlStrings.ToSqlString(beleg.Belegart.Kennzeichen).ToString)
      sql.AppendFormat(", {0}", SqlStrings.ToSqlString(beleg.A0Konto).ToString)
      If keineBelegBezeichnungen Then
        sql.Append(", NULL")
      Else
        sql.AppendFormat(", {0}", SqlStrings.ToSqlString(beleg.A0Matchcode).ToString)
      End If
      ' keineBelegBetraege writes NULL for net, gross and currency together, which keeps the value
      ' list aligned with the seventeen columns named above.
      If keineBelegBetraege Then
        sql.Append(", NULL")
        sql.Append(", NULL")
        sql.Append(", NULL")
      Else
        ' Str formats the amounts with a period as decimal separator regardless of the current
        ' culture, and adds a leading space for non-negative values, so the text stays a valid SQL
        ' number.
        sql.AppendFormat(", {0}", (Str(beleg.Nettobetrag)).ToString) ', Nettobetrag
        sql.AppendFormat(", {0}", (Str(beleg.Bruttobetrag)).ToString) ', Bruttobetrag
        sql.AppendFormat(", {0}", SqlStrings.ToSqlString(beleg.Wkz).ToString) ', Waehrung
      End If
      sql.AppendFormat(", {0}", SqlStrings.ToSqlString(meldung))
      sql.Append(") ")

      ' Any failure while reading the maximum or inserting is swallowed by the Catch below, so
      ' logging cannot abort the caller.
      man.MainDevice.GenericConnection.ExecuteNonQuery(sql.ToString)

    Catch ex As Exception
      'Fehler kann nicht ausgegeben werden
    End Try

  End Sub

#Region "Beleg erstellen"

  ''' <summary>
  ''' erstellt den angegebenen Beleg nach
  ''' </summary>
  ''' <param name="man">Mandant</param>
  ''' <param name="erfassungsart">Belegart</param>
  ''' <param name="quellBelID">belID des Vorbeleges</param>
  ''' <param name="zielBelegkennzeichen">Belegkennzeichne des Zielbeleges</param>
  ''' <param name="belegDatum">Belegdatum</param>
  ''' <param name="belegjahr">Belegjahr</param>
  ''' <param name="posText">Kurztext (Langtext) der Textposition</param>
  ''' <param name="jobID">jobID aus Spooler (optional)</param>
  ''' <param name="addin">Referenz auf 3x3 Formularserver</param>
  ''' <param name="errors">Fehler</param>
  ''' <returns>True, wenn OK</returns>
  Public Function CreateBeleg(ByVal man As Mandant, ByVal erfassungsart As Erfassungsart, ByVal quellBelID As Integer,
                              ByVal zielBelegkennzeichen As String, ByVal belegDatum As Date, ByVal belegjahr As Short,
                              ByVal posText As String, ByVal jobID As Integer,
                              ByVal addin As Object, ByVal errors As ApplicationStateInfo) As Boolean
    ' Both documents are declared before the Try so the Catch block can still log. newBeleg stays
    ' Nothing until the transformation step, which makes writeProtokoll skip the row when a
    ' failure happens earlier.
    Dim newBeleg As Beleg = Nothing
    Dim quellBeleg As Beleg = Nothing
    ' erfuellen enables expanding special bill-of-material positions into their components. It is
    ' only read from the property manager for sales orders and stays False otherwise.
    Dim erfuellen As Boolean = False

    If erfassungsart = Sagede.OfficeLine.Wawi.Tools.Erfassungsart.VerkaufAuftrag Then
      erfuellen = ConversionHelper.ToBoolean(man.PropertyManager.GetValue(250200608))
    End If

    ' Without a spooler job, a new number is drawn through man.GetTan for the protocol table, so
    ' all rows written by this call share one job ID.
    If jobID = 0 Then
      jobID = man.GetTan("abaTmpBelegeFehler")
    End If

    Try
      ' A missing errors object is replaced by a local one. Because the parameter is ByVal,
      ' messages collected in that new object are not visible to the caller.
      If errors Is Nothing Then
        errors = New ApplicationStateInfo
      End If

      ' The licence check runs before anything is loaded. On failure it has already filled errors,
      ' and the method returns False without writing a protocol row.
      If Security.LicValid(man, abaEnum.SECURITY_APPS.SECURITY_APP_WIEDER_BELEGE, addin, True, errors) = False Then
        Return False
      End If

      'Formular
      Dim erstellZielBelegZeitpunkt As abaEnum.abaUebernahmeLiefertermin
      ' Delivery-date mode used by the Select Case further down. The stored number is cast
      ' directly to abaUebernahmeLiefertermin.
      erstellZielBelegZeitpunkt = CType(ConversionHelper.ToInt16(man.PropertyManager.GetValue(250200610)), abaEnum.abaUebernahmeLiefertermin)

      Dim quellebelege_nicht_stornieren As Boolean
      ' The property value is negated. True here means Transform does not cancel the source. False
      ' additionally makes the code check the source process state and link new positions to the
      ' source process positions.
      quellebelege_nicht_stornieren = Not ConversionHelper.ToBoolean(man.PropertyManager.GetValue(250200601))

      Dim istQuellVorgangAbgeschlossen As Boolean = False

      ' The source is loaded in full because its positions, address number, delivery date, user
      ' properties, print lock and texts are all read again after Transform.
      quellBeleg = New Beleg(man, erfassungsart)
      If (Not quellBeleg.Load(quellBelID)) Then
        Throw New OfficeLineException(25020, quellBeleg.Errors.GetDescriptionSummary)
      End If

      ' Only when source documents get cancelled: checks whether the source process has a row with
      ' GGErfuellt = -1 in the sales or purchasing process table. The result is remembered so the
      ' new process can be marked fulfilled after saving.
      If Not quellebelege_nicht_stornieren Then
        Dim sql As String = String.Format("Mandant = {0} AND VorID = {1} AND ISNULL(GGErfuellt, 0) = -1", man.Id, quellBeleg.VorgangsHandle)

        If erfassungsart = Sagede.OfficeLine.Wawi.Tools.Erfassungsart.VerkaufAuftrag Then
          istQuellVorgangAbgeschlossen = man.MainDevice.GenericConnection.Lookup.RowExists("Mandant", "KHKVKVorgaenge WITH (ReadUnCommitted)", sql)
        Else
          istQuellVorgangAbgeschlossen = man.MainDevice.GenericConnection.Lookup.RowExists("Mandant", "KHKEKVorgaenge WITH (ReadUnCommitted)", sql)
        End If
      End If

      newBeleg = New Beleg(man, erfassungsart)
      ' Transform builds the new document from the source ID with the target Kennzeichen, date and
      ' year; the fifth argument passes whether the source stays uncancelled. A failure is raised
      ' with the document's error summary and ends in the Catch.
      If (Not newBeleg.Transform(quellBelID, zielBelegkennzeichen, belegDatum, belegjahr, quellebelege_nicht_stornieren, True)) Then
        Throw New OfficeLineException(25020, newBeleg.Errors.GetDescriptionSummary)
      End If

      ' Unless the property is set, the address is re-read from data. For sales it is the
      ' A0AdressNr stored on the source document row; for purchasing it is the address of the
      ' account now on the new document.
      If Not ConversionHelper.ToBoolean(man.PropertyManager.GetValue(250200606)) Then
        Dim sql As String
        Dim neuerKundeLieferant As Integer = 0
        If erfassungsart = Sagede.OfficeLine.Wawi.Tools.Erfassungsart.VerkaufAuftrag Then
          sql = String.Format("Mandant = {0} AND BelID = {1}", man.Id.ToString, quellBelID.ToString)
          neuerKundeLieferant = man.MainDevice.GenericConnection.Lookup.GetInt32("A0AdressNr", "KHKVKBelege WITH (ReadUnCommitted)", sql)
        Else
          sql = String.Format("Mandant = {0} AND Kto = {1}", man.Id.ToString, SqlStrings.ToSqlString(newBeleg.A0Konto))
          neuerKundeLieferant = man.MainDevice.GenericConnection.Lookup.GetInt32("Adresse", "KHKKontokorrent WITH (ReadUnCommitted)", sql)
        End If

        ' A result of 0 (no row or no address) keeps the address Transform set. Otherwise
        ' SetAdresse applies the new address, and the delivery address is put back to the source's
        ' A1 address when the two differ.
        If neuerKundeLieferant > 0 Then
          newBeleg.SetAdresse(neuerKundeLieferant)

          If Not newBeleg.A1AdressNummer = quellBeleg.A1AdressNummer Then
            newBeleg.SetLieferadresse(quellBeleg.A1AdressNummer)
          End If
        End If
      End If

      ' Links the new document back to its template through the source BelID.
      newBeleg.HandleReferenzbeleg = quellBelID

      '***********************************
      'erzeugte Beleg anpassen
      '***********************************

      'Belegdatum und Lieferdatum anpassen
      Select Case erstellZielBelegZeitpunkt
        Case abaEnum.abaUebernahmeLiefertermin.UebernahmeAusVorbeleg
          newBeleg.Liefertermin = quellBeleg.Liefertermin

        Case abaEnum.abaUebernahmeLiefertermin.DruckdatumIstLieferdatum
          newBeleg.Liefertermin = belegDatum

        Case abaEnum.abaUebernahmeLiefertermin.AktuellesBelegdatumIstLieferdatum
          newBeleg.Liefertermin = belnetor.OfficeLine.Integration.BasicFunctions.AppDate

        Case abaEnum.abaUebernahmeLiefertermin.LaufzeitEndeIstLieferdatum
          'Lieferdatum wird auf Vortag Laufzeitende gesetzt
          Dim printDate As Date = Me.GetPrintDate(man, erfassungsart, quellBelID, addin, errors)
          If DateTimeHelper.IsValidDate(printDate) Then
            newBeleg.Liefertermin = printDate.AddDays(-1)
          End If

      End Select

      ' The delivery week is derived after the Select, so it matches the final Liefertermin
      ' whichever branch ran.
      newBeleg.Lieferwoche = CalendarWeekDIN1355.FromDate(newBeleg.Liefertermin).ToInt32

      'Fuege Textposition an den Anfang
      Dim nBelegpos As BelegPosition
      ' The text position is added before any copied item, so it comes first in the new document;
      ' its long text is the posText argument.
      nBelegpos = New BelegPosition(newBeleg)
      nBelegpos.Initialize(Positionstyp.Text)
      nBelegpos.Langtext = posText
      newBeleg.Positionen.Add(nBelegpos)

      'Hole alle Artikel und Leistungsposition aus dem Quellbeleg
      Dim npos As BelegPosition
      ' Positions are rebuilt from the source rather than taken from Transform. Each source
      ' position is either skipped, expanded into components, or copied.
      For Each pos As BelegPosition In quellBeleg.Positionen
        'Firstenabrechnung
        If Not validatePos(man, pos, belegDatum) Then
          Continue For
        End If

        ' With erfuellen set, a special bill-of-material article is replaced by one position per
        ' component, and the article itself is not copied.
        If erfuellen And pos.Stuecklistentyp = Stuecklistentyp.Sonderstuecklistenartikel Then
          addStuecklisteToBeleg(man, pos, newBeleg)
          Continue For
        End If

        npos = New BelegPosition(newBeleg)
        ' CopyData takes over the position data, and RefreshMenge recalculates the quantities on
        ' the new document before the delivery dates are overwritten.
        npos.CopyData(pos)
        npos.RefreshMenge(True, 0)

        npos.Liefertermin = newBeleg.Liefertermin
        npos.Lieferwoche = newBeleg.Lieferwoche

        ' The process-position reference is only set when the source gets cancelled, matching the
        ' flag passed to Transform.
        If Not quellebelege_nicht_stornieren Then
          npos.SetVorgangspositionsReferenz(pos.VorgangspositionsHandle)
        End If

        ' Calculate runs before the reference quantities are capped, because
        ' refreshVorPosReferenzen compares them with the position's final Menge.
        npos.Calculate()

        Me.refreshVorPosReferenzen(npos)

        newBeleg.Positionen.Add(npos)
      Next

      'User Properties uebertragen
      Try
        ' User properties are matched by name. A source field with no same-named field on the new
        ' document is ignored. Any exception while copying is swallowed so that creation
        ' continues.
        For Each quellUP As UserDefinedField In quellBeleg.UserProperties
          For Each nUP As UserDefinedField In newBeleg.UserProperties
            If nUP.Name = quellUP.Name Then
              nUP.Value = quellUP.Value
              Exit For
            End If
          Next
        Next
      Catch ex As Exception
      End Try

      newBeleg.HatDrucksperre = quellBeleg.HatDrucksperre

      ' Marks the document as generated and not yet printed, with -1 stored as the true value. The
      ' search in validatePos excludes documents carrying this flag.
      newBeleg.UserProperty("USER_IstWiederBelege") = -1
      newBeleg.UserProperty("USER_IstWiederBelegeGedruckt") = 0

      'keine Uebernahme von Kopf- und Fusstext
      getFormularvariante(man, newBeleg)
      ' Payment terms, surcharges and scale discounts are filled from the source document by its
      ' ID. The form variant set just before comes from the recipient's account instead.
      getZahlungskond(man, newBeleg, quellBeleg.Handle)
      getZuschlaege(man, newBeleg, quellBeleg.Handle)
      getStaffelrabatte(man, newBeleg, quellBeleg.Handle)

      'Valutadatum initialisieren
      initValutaDate(newBeleg)
      ' The due date is adjusted first, once the payment terms exist. Then the SEPA mandate, VAT
      ' and tax code are refreshed for the recipient account, which may have changed with the
      ' address.
      refreshSteuern(man, newBeleg)

      'texte uebertragen
      refreshTexte(man, quellBeleg, newBeleg)

      ' Totals are recomputed only after positions, terms, surcharges, taxes and texts are in
      ' place.
      newBeleg.Calculate(True)

      ' The Periode divided by 1000 and converted to Int16 must equal the Belegjahr, so the
      ' thousands part of the period carries the fiscal year. A mismatch raises the resource
      ' message with the document date and year.
      If Not (ConversionHelper.ToInt16(newBeleg.Periode / 1000) = newBeleg.Belegjahr) Then
        Throw New OfficeLineException(25020,
                                      String.Format(My.Resources.errBelegdatumX0AusserhalbGeschaeftsjahrX1, newBeleg.Belegdatum.ToShortDateString, newBeleg.Belegjahr))
      End If

      ' Validation comes before the DCM lists, so they only see a document that passed the
      ' engine's own checks.
      If (Not newBeleg.Validate) Then
        Throw New OfficeLineException(25020, newBeleg.Errors.GetDescriptionSummary)
      End If

      ' First DCM call, before saving. The context carries the new document, the source and the
      ' job, with True as the last argument here and False after saving. Errors raised by the list
      ' are copied into errors.
      Dim dcmContext As New DcmContextWiederBelege(newBeleg, quellBeleg, jobID, True)
      man.ExecuteDCM(WiederBelegeDcmHelper.GetDefinitionListname(abaEnum.abaDcmListId.BelnetorWiederBelegeCreateBelegBeforeSaveBeleg), dcmContext)
      If dcmContext.Errors.Count > 0 Then
        dcmContext.Errors.CopyTo(errors)
      End If
      ' A cancel request, where the context supports one, aborts before saving. Without a message
      ' from the list, the resource text is used instead.
      If dcmContext.SupportsCancel AndAlso dcmContext.Cancel Then
        Dim msg As String = dcmContext.Errors.GetDescriptionSummary
        If String.IsNullOrWhiteSpace(msg) Then
          msg = My.Resources.errAbbruchAusCommonMethod
        End If
        Throw New OfficeLineException(25020, msg)
      End If
      dcmContext = Nothing

      ' Failures before this line end in the Catch without the document having been saved.
      If (Not newBeleg.Save(True)) Then
        Throw New OfficeLineException(25020, newBeleg.Errors.GetDescriptionSummary)
      End If

      'Quellbeleg erfüllen
      If istQuellVorgangAbgeschlossen Then
        ' Uses the state found before Transform: if the source process was fulfilled, the new
        ' document's process is marked fulfilled as well.
        BelegVorgang.SetErfuellt(man, newBeleg.Erfassungsart, newBeleg.VorgangsHandle, True)
      End If

      ' When an accounting transfer is configured, the saved document is handed over with its
      ' document date.
      If man.PropertyManager.PropertiesAllUsers.SchnittstelleRechnungswesenRechnungsuebergabe > 0 Then
        newBeleg.ReweUebergabe(newBeleg.Belegdatum)
      End If

      ' Second DCM call, after saving. Its errors are only collected; there is no cancel check
      ' here because the document already exists.
      dcmContext = New DcmContextWiederBelege(newBeleg, quellBeleg, jobID, False)
      man.ExecuteDCM(WiederBelegeDcmHelper.GetDefinitionListname(abaEnum.abaDcmListId.BelnetorWiederBelegeAfterCreateBeleg), dcmContext)
      If dcmContext.Errors.Count > 0 Then
        dcmContext.Errors.CopyTo(errors)
      End If
      dcmContext = Nothing
      'Protokoll schreiben
      writeProtokoll(man, newBeleg, quellBeleg.Handle, jobID)

      Return True

    Catch ex As Exception
      ' Every failure ends here. The message is appended with code 25020 and a protocol row is
      ' still attempted, but it is only written if newBeleg exists. The source ID falls back to
      ' quellBelID when quellBeleg is Nothing.
      errors.AppendError(25020, ex.Message)
      writeProtokoll(man, newBeleg, If(quellBeleg Is Nothing, quellBelID, quellBeleg.Handle), jobID)
      Return False
    Finally
    End Try
  End Function

#End Region
#Region "Next Print Date"

  ''' <summary>
  ''' berechnet und gibt den naechsten Druckzeitpunkt fuer den Beleg zurueck.
  ''' Die Kriterien werden nach dem Belegsatzbeginn aus der DB heraus.
  ''' </summary>
  ''' <param name="man">Mandant</param>
  ''' <param name="belID">Beleg-ID des Belegsatzes</param>
  ''' <returns>Datum fuer naechste Wiederholung</returns>
  Public Function GetPrintDate(ByVal man As Mandant, ByVal erfassungsart As Erfassungsart, ByVal belID As Integer, ByVal addin As Object,
                               ByVal errors As ApplicationStateInfo) As Date
    ' Reads one template's schedule row, from the EK table for purchase orders and from the VK
    ' table otherwise, and hands its fields to the computing overload.
    Dim sql As New System.Text.StringBuilder

    sql.AppendFormat("SELECT * FROM aba{0}BelegeDatum WITH (ReadUncommitted) WHERE Mandant = {1} AND BelegId = {2}",
                     IIf(erfassungsart = Sagede.OfficeLine.Wawi.Tools.Erfassungsart.EinkaufBestellung, "EK", "VK"), man.Id, belID)

    Try
      Using reader As IGenericReader = man.MainDevice.GenericConnection.ExecuteReader(sql.ToString)
        While reader.Read
          ' Only the first row is used, because the Return leaves the loop at once. newIntervall
          ' is False, so no licence check runs. Detail1 to Detail3 are stored as strings and
          ' converted to integers.
          Return Me.GetPrintDate(man, erfassungsart, False, reader.GetDateTime("naechstesBelegdatum"),
                                 CType(reader.GetInt32("IntervallIndex"), abaEnum.INTERVALL_INDEX), belID,
                                 ConversionHelper.ToInt32(reader.GetString("Detail1")),
                                 ConversionHelper.ToInt32(reader.GetString("Detail2")),
                                 ConversionHelper.ToInt32(reader.GetString("Detail3")),
                                 reader.GetDateTime("Vertragsbeginn"), reader.GetDateTime("Vertragsende"),
                                 reader.GetDateTime("EndeDatum"),
                                 addin, errors)
        End While
      End Using
    Catch ex As Exception
      Throw
    End Try

    ' With no schedule row, the default Date value is returned, which CreateBeleg filters out with
    ' DateTimeHelper.IsValidDate.
    Return Nothing
  End Function

  ''' <summary>
  ''' berechnet und gibt den naechsten Druckzeitpunkt fuer den Beleg zurueck.
  ''' </summary>
  ''' <param name="man">Mandant</param>
  ''' <param name="newIntervall">Bestimmung, ob es sich um eine neues Interall handelt</param>
  ''' <param name="lastPrintDate">letztes Druckdatum</param>
  ''' <param name="intervallIndex">Index fuer den Zeitraum</param>
  ''' <param name="belID">Beleg-ID der verarbeiteten Vorlage</param>
  ''' <param name="detail1">weitere Angaben Detail 1</param>
  ''' <param name="detail2">weitere Angaben Detail 2</param>
  ''' <param name="detail3">weitere Angaben Detail 3</param>
  ''' <param name="vertragsbeginn">Wert fuer Vertragsbeginn</param>
  ''' <param name="vertragsende">Wert fuer Vertragsende</param>
  ''' <param name="endeDatum">Wert fuer Endedatum der Wiederholung</param>
  ''' <returns>berechnetes Datum, je nach ZeitraumIndex</returns>
  Public Function GetPrintDate(ByVal man As Mandant, ByVal erfassungsart As Erfassungsart, ByVal newIntervall As Boolean,
                               ByVal lastPrintDate As Date, ByVal intervallIndex As abaEnum.INTERVALL_INDEX, ByVal belID As Integer,
                               ByVal detail1 As Integer, ByVal detail2 As Integer, ByVal detail3 As Integer,
                               ByVal vertragsbeginn As Date, ByVal vertragsende As Date, ByVal endeDatum As Date,
                               ByVal addin As Object,
                               ByVal errors As ApplicationStateInfo) As Date
    ' Computes the run after lastPrintDate for the given interval; an invalid lastPrintDate marks
    ' the first run and yields the start date instead. Errors are appended with code 50001 and
    ' return the default Date.
    Dim sql As New Text.StringBuilder
    'detaildatum stehen in detail1 bis detail3

    If errors Is Nothing Then
      errors = New ApplicationStateInfo
    End If

    Try

      ' The licence is only checked when a new interval is set up; a failed check returns the
      ' default Date.
      If newIntervall Then
        If Not Security.LicValid(man, abaEnum.SECURITY_APPS.SECURITY_APP_WIEDER_BELEGE, addin, True, errors) Then
          Return Nothing
        End If
      End If

      '***********************************
      'lastPrint ersetzen durch Quellbeleg.belegdatum
      '***********************************
      sql.AppendFormat("Mandant = {0} AND BelegID = {1}", man.Id.ToString, belID.ToString)
      ' The template's own document date from the schedule table, used only for the first run
      ' below.
      Dim belegDatum As Date
      If erfassungsart = Sagede.OfficeLine.Wawi.Tools.Erfassungsart.VerkaufAuftrag Then
        belegDatum = man.MainDevice.Lookup.GetDateTime("BelegDatum", "abaVkBelegeDatum WITH (ReadUncommitted)", sql.ToString)
      Else
        belegDatum = man.MainDevice.Lookup.GetDateTime("BelegDatum", "abaEkBelegeDatum WITH (ReadUncommitted)", sql.ToString)
      End If
      ' First run: the later of contract start and template date. With a contract start on the 1st
      ' and a template dated the 15th of the same month, the result is the 15th.
      If Not DateTimeHelper.IsValidDate(lastPrintDate) Then
        '***********************************
        'wenn es das erste Mal startet wird kein Datum mitgegeben
        'es muss dann als erste Druckdatum das Vertragsbeginn genommen werden.
        'es sei denn, das Belegdatum ist groesser als der Vertragsbeginn, dann das Belegdatum
        '***********************************
        If belegDatum < vertragsbeginn Then
          lastPrintDate = vertragsbeginn
        Else
          lastPrintDate = belegDatum
        End If
        Return lastPrintDate
      End If

      '***********************************
      'gets the daydate corresponding to the indexzeitraum
      '***********************************
      Dim tempLasPrintDate As Date = lastPrintDate

      ' Each case moves lastPrintDate to the next run. detail1 is the step count for the plain
      ' intervals. detail2 is a weekday or day number, and detail3 a week, month or
      ' month-in-quarter number, in the others.
      Select Case intervallIndex
        ' Plain steps: detail1 days, weeks, months or years after the last date.
        Case abaEnum.INTERVALL_INDEX.INT_IND_TAG
          'jeden 'detail1' Tag
          lastPrintDate = DateAdd(_date_FORMAT_DAY, detail1, lastPrintDate)

        Case abaEnum.INTERVALL_INDEX.INT_IND_WOCHE
          'alle 'detail1' Wochen
          lastPrintDate = DateAdd(_date_FORMAT_WEEK, detail1, lastPrintDate)

        ' Month steps clamp: with detail1 = 1 from the 31st, when the next month has 30 days, the
        ' result is the 30th.
        Case abaEnum.INTERVALL_INDEX.INT_IND_MONAT
          'alle 'detail1' Monate
          lastPrintDate = DateAdd(_date_FORMAT_MONTH, detail1, lastPrintDate)

        Case abaEnum.INTERVALL_INDEX.INT_IND_JAHR
          'alle 'detail1' Jahre
          lastPrintDate = DateAdd(_date_FORMAT_YEAR, detail1, lastPrintDate)

        ' Next given weekday: if the last date is not on weekday number detail2 (counted from the
        ' system's first day of week), days are added until it is. If it already is, one week is
        ' added. Weekday 3 with detail2 = 5 moves two days on.
        Case abaEnum.INTERVALL_INDEX.INT_IND_TAG_JEDE_WOCHE
          'Welchen Tag
          If Weekday(lastPrintDate, FirstDayOfWeek.System) <> detail2 Then
            Do
              lastPrintDate = DateAdd(_date_FORMAT_DAY, 1, lastPrintDate)
            Loop Until Weekday(lastPrintDate, FirstDayOfWeek.System) = detail2
          Else
            lastPrintDate = DateAdd(_date_FORMAT_DAY, 7, lastPrintDate)
          End If

        ' Next given day of month: days are added until the day number equals detail2; if it
        ' already matches, one month is added. From the 10th with detail2 = 15 this gives the
        ' 15th. detail2 must be a day number the loop can reach.
        Case abaEnum.INTERVALL_INDEX.INT_IND_TAG_JEDEN_MONAT
          'welches Datum im Monat
          If Day(lastPrintDate) <> detail2 Then
            Do
              lastPrintDate = DateAdd(_date_FORMAT_DAY, 1, lastPrintDate)
            Loop Until Day(lastPrintDate) = detail2
          Else
            lastPrintDate = DateAdd(_date_FORMAT_MONTH, 1, lastPrintDate)
          End If

        ' Weekday in a given week of the following month. Start on the 1st of the next month and
        ' add detail3 - 1 weeks. When detail3 > 1, step back to the start of that week, then
        ' forward to weekday detail2. detail3 must be at least 1 for the counting loop to end.
        Case abaEnum.INTERVALL_INDEX.INT_IND_TAG_IN_WOCHE_IM_MONAT
          'Bestimmte Woche im Monat 'detail 1'
          Dim gefundenWoche As Integer = 1
          'nehme ersten Tag des Folgemonats
          Dim tempDate As Date = DateAdd(_date_FORMAT_MONTH, 1, lastPrintDate)
          tempDate = DateSerial(Year(tempDate), Month(tempDate), 1)

          Do Until gefundenWoche = detail3
            tempDate = DateAdd(_date_FORMAT_WEEK, 1, tempDate)
            gefundenWoche = gefundenWoche + 1
          Loop

          ' Weekday returns 1 for the system's first day of week and vbSunday equals 1, so this
          ' loop stops on that first day.
          If detail3 > 1 Then
            'erster Tag der Woche immer Sonntag
            Do Until Weekday(tempDate, FirstDayOfWeek.System) = vbSunday
              tempDate = DateAdd(_date_FORMAT_DAY, -1, tempDate)
            Loop
          End If

          ' For example, detail3 = 1 and detail2 = 2 give the first date in the next month whose
          ' weekday number is 2.
          Do Until Weekday(tempDate, FirstDayOfWeek.System) = detail2
            tempDate = DateAdd(_date_FORMAT_DAY, 1, tempDate)
          Loop
          lastPrintDate = tempDate

        ' The date is first walked, backwards or forwards, to day number detail2, then moved
        ' detail3 months on. From the 20th with detail2 = 5 and detail3 = 3, it goes back to the
        ' 5th and then three months forward.
        Case abaEnum.INTERVALL_INDEX.INT_IND_TAG_NACH_MONAT
          'Bestimmte Datum in 'detail 2' nach Monat in 'detail 1'

          Dim sign As Short
          If detail2 < Day(lastPrintDate) Then
            sign = -1
          Else
            sign = 1
          End If

          Do Until Day(lastPrintDate) = detail2
            lastPrintDate = DateAdd(_date_FORMAT_DAY, sign, lastPrintDate)
          Loop
          lastPrintDate = DateAdd(_date_FORMAT_MONTH, detail3, lastPrintDate)

        ' After walking to day detail2, the month's position in its calendar quarter (1 to 3) is
        ' found, the date is shifted by detail3 minus that position, and one quarter is added.
        ' Month 5 (position 2) with detail3 = 1 goes back to month 4, then on to month 7.
        Case abaEnum.INTERVALL_INDEX.INT_IND_TAG_IN_MONAT_IM_QUARTAL

          'Bestimmte Datum in 'detail 2' in Monat im Quartal 'detail 1'

          Dim sign As Short
          If detail2 < Day(lastPrintDate) Then
            sign = -1
          Else
            sign = 1
          End If

          Do Until Day(lastPrintDate) = detail2
            lastPrintDate = DateAdd(_date_FORMAT_DAY, sign, lastPrintDate)
          Loop

          Dim lastPrintQuarter As Integer
          If Month(lastPrintDate) = 1 Or Month(lastPrintDate) = 4 _
                Or Month(lastPrintDate) = 7 Or Month(lastPrintDate) = 10 Then
            'erster Monat im Quartal
            lastPrintQuarter = 1
          ElseIf Month(lastPrintDate) = 2 Or Month(lastPrintDate) = 5 _
                Or Month(lastPrintDate) = 8 Or Month(lastPrintDate) = 11 Then
            'zweiter Monat im Quartal
            lastPrintQuarter = 2
          Else
            'dritter Monat im Quartal
            lastPrintQuarter = 3
          End If
          If detail3 <> lastPrintQuarter Then
            lastPrintDate = DateAdd(_date_FORMAT_MONTH, detail3 - lastPrintQuarter, lastPrintDate)
          End If

          lastPrintDate = DateAdd(_date_FORMAT_QUARTER, 1, lastPrintDate)

      End Select

      ' Past the end of the repetition the input date is returned unchanged, so the result equals
      ' lastPrintDate. An invalid endeDatum sets no limit.
      If DateTimeHelper.IsValidDate(endeDatum) And lastPrintDate > endeDatum Then
        lastPrintDate = tempLasPrintDate
      End If
    Catch ex As Exception
      errors.AppendError(50001, ex.Message)
      Return Nothing
    End Try

    Return lastPrintDate
  End Function

  ''' <summary>
  ''' Liefert den String für den Postext des neuen Beleges
  ''' </summary>
  Public Function GetBelegPostext(ByVal man As Mandant, ByVal lastPrintDate As Date, ByVal intervallIndex As abaEnum.INTERVALL_INDEX, ByVal zeitBeginn As abaEnum.ZEIT_BEGIN, ByVal detail1 As Integer, ByVal detail2 As Integer, ByVal detail3 As Integer) As String

    ' Builds the text of the period a document covers, relative to lastPrintDate. VERGANGEN is the
    ' period before it, AKTUELL the current one, ZUKUNFT the next, ENDE a period ending with it
    ' and ANFANG one starting with it. Combinations not handled below return an empty string.
    Dim sbPostext As New System.Text.StringBuilder
    ' Holds the DateAdd interval code for the current case. Some cases replace it partway through
    ' to switch from years or quarters to months.
    Dim sbCalculationIntervall As New System.Text.StringBuilder
    Dim tempDate As Date

    Select Case intervallIndex

      ' Days: the range spans detail1 days. With detail1 = 3 and the last date on the 10th,
      ' VERGANGEN gives the 7th bis the 9th, ENDE the 8th bis the 10th, ANFANG the 10th bis the
      ' 12th and ZUKUNFT the 11th bis the 13th. AKTUELL writes the date only when detail1 is 1.
      Case abaEnum.INTERVALL_INDEX.INT_IND_TAG
        'jeden 'detail1' Tag
        sbCalculationIntervall.Append(_date_FORMAT_DAY)
        Select Case zeitBeginn
          Case abaEnum.ZEIT_BEGIN.ZT_BEG_VERGANGEN
            sbPostext.Append(DateAdd(sbCalculationIntervall.ToString, detail1 * -1, lastPrintDate).ToString(_date_FORMAT_COMPLETE))
            If detail1 > 1 Then
              sbPostext.Append(_default_DAY_BIS)
              sbPostext.Append(DateAdd(sbCalculationIntervall.ToString, -1, lastPrintDate).ToString(_date_FORMAT_COMPLETE))
            End If
          Case abaEnum.ZEIT_BEGIN.ZT_BEG_AKTUELL
            If detail1 = 1 Then
              sbPostext.Append(lastPrintDate.ToString(_date_FORMAT_COMPLETE))
            End If
          Case abaEnum.ZEIT_BEGIN.ZT_BEG_ZUKUNFT
            sbPostext.Append(DateAdd(sbCalculationIntervall.ToString, 1, lastPrintDate).ToString(_date_FORMAT_COMPLETE))
            If detail1 > 1 Then
              ' The end date is computed from the start date just written, by parsing the
              ' builder's text back with ConversionHelper.ToDateTime. This relies on the builder
              ' holding only that single date at this point.
              sbPostext.AppendFormat("{0}{1}", _default_DAY_BIS, DateAdd(sbCalculationIntervall.ToString, detail1 - 1, ConversionHelper.ToDateTime(sbPostext.ToString)).ToString(_date_FORMAT_COMPLETE))
            End If
          Case abaEnum.ZEIT_BEGIN.ZT_BEG_ENDE
            sbPostext.Append(DateAdd(sbCalculationIntervall.ToString, detail1 * -1 + 1, lastPrintDate).ToString(_date_FORMAT_COMPLETE))
            sbPostext.Append(_default_DAY_BIS)
            sbPostext.Append(lastPrintDate.ToString(_date_FORMAT_COMPLETE))
          Case abaEnum.ZEIT_BEGIN.ZT_BEG_ANFANG
            sbPostext.Append(lastPrintDate.ToString(_date_FORMAT_COMPLETE))
            sbPostext.Append(_default_DAY_BIS)
            sbPostext.Append(DateAdd(sbCalculationIntervall.ToString, detail1 - 1, lastPrintDate).ToString(_date_FORMAT_COMPLETE))
        End Select

      ' Weeks: the same ranges as for days, written as calendar week numbers from
      ' CalendarWeekDIN1355, each with the KW prefix. With detail1 = 2, VERGANGEN spans from two
      ' weeks back to the week before the last date.
      Case abaEnum.INTERVALL_INDEX.INT_IND_WOCHE
        sbCalculationIntervall.Append(_date_FORMAT_WEEK)
        Select Case zeitBeginn
          Case abaEnum.ZEIT_BEGIN.ZT_BEG_VERGANGEN
            sbPostext.Append(_default_DAY_KW)
            sbPostext.Append(CalendarWeekDIN1355.FromDate(DateAdd(sbCalculationIntervall.ToString, detail1 * -1, lastPrintDate)).ToString)
            If detail1 > 1 Then
              sbPostext.Append(_default_DAY_BIS)
              sbPostext.Append(_default_DAY_KW)
              sbPostext.Append(CalendarWeekDIN1355.FromDate(DateAdd(sbCalculationIntervall.ToString, -1, lastPrintDate)).ToString)
            End If

          Case abaEnum.ZEIT_BEGIN.ZT_BEG_AKTUELL
            If detail1 = 1 Then
              sbPostext.Append(_default_DAY_KW + CalendarWeekDIN1355.FromDate(lastPrintDate).ToString)
            End If

          Case abaEnum.ZEIT_BEGIN.ZT_BEG_ZUKUNFT
            sbPostext.Append(_default_DAY_KW)
            sbPostext.Append(CalendarWeekDIN1355.FromDate(DateAdd(sbCalculationIntervall.ToString, 1, lastPrintDate)).ToString)
            If detail1 > 1 Then
              sbPostext.Append(_default_DAY_BIS)
              sbPostext.Append(_default_DAY_KW)
              sbPostext.Append(CalendarWeekDIN1355.FromDate(DateAdd(sbCalculationIntervall.ToString, detail1 - 1, DateAdd(sbCalculationIntervall.ToString, 1, lastPrintDate))).ToString)
            End If

          Case abaEnum.ZEIT_BEGIN.ZT_BEG_ENDE
            sbPostext.Append(_default_DAY_KW)
            sbPostext.Append(CalendarWeekDIN1355.FromDate(DateAdd(sbCalculationIntervall.ToString, detail1 * -1 + 1, lastPrintDate)).ToString)
            sbPostext.Append(_default_DAY_BIS)
            sbPostext.Append(_default_DAY_KW)
            sbPostext.Append(CalendarWeekDIN1355.FromDate(lastPrintDate).ToString)
          Case abaEnum.ZEIT_BEGIN.ZT_BEG_ANFANG
            sbPostext.Append(_default_DAY_KW)
            sbPostext.Append(CalendarWeekDIN1355.FromDate(lastPrintDate).ToString)
            sbPostext.Append(_default_DAY_BIS)
            sbPostext.Append(_default_DAY_KW)
            sbPostext.Append(CalendarWeekDIN1355.FromDate(DateAdd(sbCalculationIntervall.ToString, detail1 - 1, lastPrintDate)).ToString)
        End Select

      ' Months: the full month name (MonthName with False) followed by the year. With detail1 = 3,
      ' ENDE and a last date in month 6, the text runs from month 4 bis month 6 of the same year.
      Case abaEnum.INTERVALL_INDEX.INT_IND_MONAT
        sbCalculationIntervall.Append(_date_FORMAT_MONTH)
        Select Case zeitBeginn
          Case abaEnum.ZEIT_BEGIN.ZT_BEG_VERGANGEN
            sbPostext.Append(MonthName(Month(DateAdd(sbCalculationIntervall.ToString, detail1 * -1, lastPrintDate)), False).ToString)
            sbPostext.AppendFormat(" {0}", Year(DateAdd(sbCalculationIntervall.ToString, detail1 * -1, lastPrintDate)))
            If detail1 > 1 Then
              sbPostext.Append(_default_DAY_BIS)
              sbPostext.Append(MonthName(Month(DateAdd(sbCalculationIntervall.ToString, -1, lastPrintDate)), False).ToString)
              sbPostext.AppendFormat(" {0}", Year(DateAdd(sbCalculationIntervall.ToString, detail3 - 1, lastPrintDate)))
            End If

          Case abaEnum.ZEIT_BEGIN.ZT_BEG_AKTUELL
            If detail1 = 1 Then
              sbPostext.Append(MonthName(Month(lastPrintDate), False).ToString)
              sbPostext.AppendFormat(" {0}", Year(lastPrintDate))
            End If
          Case abaEnum.ZEIT_BEGIN.ZT_BEG_ZUKUNFT
            sbPostext.Append(MonthName(Month(DateAdd(sbCalculationIntervall.ToString, 1, lastPrintDate)), False).ToString)
            sbPostext.AppendFormat(" {0}", Year(DateAdd(sbCalculationIntervall.ToString, 1, lastPrintDate)))
            If detail1 > 1 Then
              sbPostext.Append(_default_DAY_BIS)
              sbPostext.Append(MonthName(Month(DateAdd(sbCalculationIntervall.ToString, detail1 - 1, DateAdd(sbCalculationIntervall.ToString, 1, lastPrintDate))), False).ToString)
              sbPostext.AppendFormat(" {0}", Year(DateAdd(sbCalculationIntervall.ToString, detail1 - 1, DateAdd(sbCalculationIntervall.ToString, 1, lastPrintDate))))
            End If

          Case abaEnum.ZEIT_BEGIN.ZT_BEG_ENDE
            sbPostext.Append(MonthName(Month(DateAdd(sbCalculationIntervall.ToString, detail1 * -1 + 1, lastPrintDate)), False).ToString)
            sbPostext.AppendFormat(" {0}", Year(DateAdd(sbCalculationIntervall.ToString, detail1 * -1 + 1, lastPrintDate)))
            sbPostext.Append(_default_DAY_BIS)
            sbPostext.Append(MonthName(Month(lastPrintDate), False).ToString)
            sbPostext.AppendFormat(" {0}", Year(lastPrintDate))
          Case abaEnum.ZEIT_BEGIN.ZT_BEG_ANFANG
            sbPostext.Append(MonthName(Month(lastPrintDate), False).ToString)
            sbPostext.AppendFormat(" {0}", Year(lastPrintDate))
            sbPostext.Append(_default_DAY_BIS)
            sbPostext.Append(MonthName(Month(DateAdd(sbCalculationIntervall.ToString, detail1 - 1, lastPrintDate)), False).ToString)
            sbPostext.AppendFormat(" {0}", Year(DateAdd(sbCalculationIntervall.ToString, detail1 - 1, lastPrintDate)))
        End Select

      ' Years are shown as month names with years. From month 3 with detail1 = 1, VERGANGEN gives
      ' month 3 of the previous year bis month 2 of this year. AKTUELL and ANFANG give month 3 bis
      ' month 2 of next year, and ENDE month 4 of the previous year bis month 3.
      Case abaEnum.INTERVALL_INDEX.INT_IND_JAHR
        sbCalculationIntervall.Append(_date_FORMAT_YEAR)
        Select Case zeitBeginn
          Case abaEnum.ZEIT_BEGIN.ZT_BEG_VERGANGEN
            sbPostext.Append(MonthName(Month(DateAdd(sbCalculationIntervall.ToString, detail1 * -1, lastPrintDate)), False).ToString)
            sbPostext.AppendFormat(" {0}", Year(DateAdd(sbCalculationIntervall.ToString, detail1 * -1, lastPrintDate)).ToString)
            sbPostext.Append(_default_DAY_BIS)
            sbCalculationIntervall = New System.Text.StringBuilder
            sbCalculationIntervall.Append(_date_FORMAT_MONTH)
            sbPostext.Append(MonthName(Month(DateAdd(sbCalculationIntervall.ToString, -1, lastPrintDate)), False).ToString)
            sbPostext.AppendFormat(" {0}", Year(DateAdd(sbCalculationIntervall.ToString, -1, lastPrintDate)).ToString)
          Case abaEnum.ZEIT_BEGIN.ZT_BEG_AKTUELL
            sbCalculationIntervall = New System.Text.StringBuilder
            sbCalculationIntervall.Append(_date_FORMAT_MONTH)
            sbPostext.Append(MonthName(Month(lastPrintDate), False).ToString)
            sbPostext.AppendFormat(" {0}", Year(lastPrintDate).ToString)
            sbPostext.Append(_default_DAY_BIS)
            sbPostext.Append(MonthName(Month(DateAdd(sbCalculationIntervall.ToString, -1, DateAdd(_date_FORMAT_YEAR, 1, lastPrintDate))), False))
            sbPostext.AppendFormat(" {0}", Year(DateAdd(sbCalculationIntervall.ToString, -1, DateAdd(_date_FORMAT_YEAR, 1, lastPrintDate))))

          Case abaEnum.ZEIT_BEGIN.ZT_BEG_ZUKUNFT
            sbCalculationIntervall = New System.Text.StringBuilder
            sbCalculationIntervall.Append(_date_FORMAT_YEAR)
            tempDate = DateAdd(sbCalculationIntervall.ToString, 1, lastPrintDate)
            sbPostext.Append(MonthName(Month(tempDate), False))
            sbPostext.AppendFormat(" {0}", tempDate.Year)
            sbPostext.Append(_default_DAY_BIS)
            tempDate = DateAdd(sbCalculationIntervall.ToString, 1, tempDate)
            ' The end is one day before a full year after the start, so its month depends on the
            ' day. Starting from the 1st it falls in the previous month; from any later day it
            ' stays in the same month.
            tempDate = DateAdd(_date_FORMAT_DAY, -1, tempDate)

            sbPostext.Append(MonthName(Month(tempDate), False))
            sbPostext.AppendFormat(" {0}", tempDate.Year)

          Case abaEnum.ZEIT_BEGIN.ZT_BEG_ENDE
            sbCalculationIntervall = New System.Text.StringBuilder
            sbCalculationIntervall.Append(_date_FORMAT_MONTH)
            sbPostext.Append(MonthName(Month(DateAdd(sbCalculationIntervall.ToString, 1, DateAdd(_date_FORMAT_YEAR, -1, lastPrintDate))), False).ToString)
            sbPostext.AppendFormat(" {0}", Year(DateAdd(sbCalculationIntervall.ToString, 1, DateAdd(_date_FORMAT_YEAR, -1, lastPrintDate))).ToString)
            sbPostext.Append(_default_DAY_BIS)
            sbPostext.Append(MonthName(Month(lastPrintDate), False).ToString)
            sbPostext.AppendFormat(" {0}", Year(lastPrintDate))
          Case abaEnum.ZEIT_BEGIN.ZT_BEG_ANFANG
            sbPostext.Append(MonthName(Month(lastPrintDate), False).ToString)
            sbPostext.AppendFormat(" {0}", Year(lastPrintDate))
            sbPostext.Append(_default_DAY_BIS)
            sbPostext.Append(MonthName(Month(DateAdd(_date_FORMAT_MONTH, -1, DateAdd(_date_FORMAT_YEAR, 1, lastPrintDate))), False).ToString)
            sbPostext.AppendFormat(" {0}", Year(DateAdd(_date_FORMAT_MONTH, -1, DateAdd(_date_FORMAT_YEAR, 1, lastPrintDate))).ToString)
        End Select

      ' Weekly schedule on a fixed weekday: a single calendar week, either the one before, the one
      ' containing, or the one after the last date.
      Case abaEnum.INTERVALL_INDEX.INT_IND_TAG_JEDE_WOCHE
        sbCalculationIntervall.Append(_date_FORMAT_WEEK)

        Select Case zeitBeginn
          Case abaEnum.ZEIT_BEGIN.ZT_BEG_VERGANGEN
            sbPostext.Append(_default_DAY_KW)
            sbPostext.Append(CalendarWeekDIN1355.FromDate(DateAdd(sbCalculationIntervall.ToString, -1, lastPrintDate)).ToString)
          Case abaEnum.ZEIT_BEGIN.ZT_BEG_AKTUELL
            sbPostext.Append(_default_DAY_KW)
            sbPostext.Append(CalendarWeekDIN1355.FromDate(lastPrintDate).ToString)
          Case abaEnum.ZEIT_BEGIN.ZT_BEG_ZUKUNFT
            sbPostext.Append(_default_DAY_KW)
            sbPostext.Append(CalendarWeekDIN1355.FromDate(DateAdd(sbCalculationIntervall.ToString, 1, lastPrintDate)).ToString)
        End Select

      ' Monthly schedules: a single month name and year, either the month before, the month of, or
      ' the month after the last date.
      Case abaEnum.INTERVALL_INDEX.INT_IND_TAG_JEDEN_MONAT, abaEnum.INTERVALL_INDEX.INT_IND_TAG_IN_WOCHE_IM_MONAT

        sbCalculationIntervall.Append(_date_FORMAT_MONTH)

        Select Case zeitBeginn
          Case abaEnum.ZEIT_BEGIN.ZT_BEG_VERGANGEN
            sbPostext.Append(MonthName(Month(DateAdd(sbCalculationIntervall.ToString, -1, lastPrintDate)), False).ToString)
            sbPostext.AppendFormat(" {0}", Year(DateAdd(sbCalculationIntervall.ToString, -1, lastPrintDate)))
          Case abaEnum.ZEIT_BEGIN.ZT_BEG_AKTUELL
            sbPostext.Append(MonthName(Month(lastPrintDate), False).ToString)
            sbPostext.AppendFormat(" {0}", Year(lastPrintDate))
          Case abaEnum.ZEIT_BEGIN.ZT_BEG_ZUKUNFT
            sbPostext.Append(MonthName(Month(DateAdd(sbCalculationIntervall.ToString, 1, lastPrintDate)), False).ToString)
            sbPostext.AppendFormat(" {0}", Year(DateAdd(sbCalculationIntervall.ToString, 1, lastPrintDate)))
        End Select

      ' The range spans detail3 months. With detail3 = 3, VERGANGEN and a last date in month 6,
      ' the text runs from month 3 bis month 5.
      Case abaEnum.INTERVALL_INDEX.INT_IND_TAG_NACH_MONAT
        sbCalculationIntervall.Append(_date_FORMAT_MONTH)
        Select Case zeitBeginn
          Case abaEnum.ZEIT_BEGIN.ZT_BEG_VERGANGEN
            sbPostext.Append(MonthName(Month(DateAdd(sbCalculationIntervall.ToString, (detail3) * -1, lastPrintDate)), False).ToString)
            sbPostext.AppendFormat(" {0}", Year(DateAdd(sbCalculationIntervall.ToString, (detail3) * -1, lastPrintDate)))
            sbPostext.Append(_default_DAY_BIS)
            sbPostext.Append(MonthName(Month(DateAdd(sbCalculationIntervall.ToString, -1, lastPrintDate)), False).ToString)
            sbPostext.AppendFormat(" {0}", Year(DateAdd(sbCalculationIntervall.ToString, -1, lastPrintDate)))
          Case abaEnum.ZEIT_BEGIN.ZT_BEG_ZUKUNFT
            sbPostext.Append(MonthName(Month(DateAdd(sbCalculationIntervall.ToString, 1, lastPrintDate)), False).ToString)
            sbPostext.AppendFormat(" {0}", Year(DateAdd(sbCalculationIntervall.ToString, 1, lastPrintDate)))
            sbPostext.Append(_default_DAY_BIS)
            sbPostext.Append(MonthName(Month(DateAdd(sbCalculationIntervall.ToString, (detail3) - 1, DateAdd(sbCalculationIntervall.ToString, 1, lastPrintDate))), False).ToString)
            sbPostext.AppendFormat(" {0}", Year(DateAdd(sbCalculationIntervall.ToString, (detail3) - 1, DateAdd(sbCalculationIntervall.ToString, 1, lastPrintDate))))
          Case abaEnum.ZEIT_BEGIN.ZT_BEG_ENDE
            sbPostext.Append(MonthName(Month(DateAdd(sbCalculationIntervall.ToString, (detail3) * -1 + 1, lastPrintDate)), False).ToString)
            sbPostext.AppendFormat(" {0}", Year(DateAdd(sbCalculationIntervall.ToString, (detail3) * -1 + 1, lastPrintDate)))
            sbPostext.Append(_default_DAY_BIS)
            sbPostext.Append(MonthName(Month(lastPrintDate), False).ToString)
            sbPostext.AppendFormat(" {0}", Year(lastPrintDate))
          Case abaEnum.ZEIT_BEGIN.ZT_BEG_ANFANG
            sbPostext.Append(MonthName(Month(lastPrintDate), False).ToString)
            sbPostext.AppendFormat(" {0}", Year(lastPrintDate))
            sbPostext.Append(_default_DAY_BIS)
            sbPostext.Append(MonthName(Month(DateAdd(sbCalculationIntervall.ToString, (detail3) - 1, lastPrintDate)), False).ToString)
            sbPostext.AppendFormat(" {0}", Year(DateAdd(sbCalculationIntervall.ToString, (detail3) - 1, lastPrintDate)))
        End Select


      ' The date is first moved one quarter back (VERGANGEN) or forward (ZUKUNFT), then the text
      ' spans the three months of its calendar quarter. Month 5 with AKTUELL gives month 4 bis
      ' month 6.
      Case abaEnum.INTERVALL_INDEX.INT_IND_TAG_IN_MONAT_IM_QUARTAL
        sbCalculationIntervall.Append(_date_FORMAT_QUARTER)
        tempDate = lastPrintDate
        Select Case zeitBeginn
          Case abaEnum.ZEIT_BEGIN.ZT_BEG_VERGANGEN
            lastPrintDate = DateAdd(sbCalculationIntervall.ToString, -1, lastPrintDate)
          Case abaEnum.ZEIT_BEGIN.ZT_BEG_ZUKUNFT
            lastPrintDate = DateAdd(sbCalculationIntervall.ToString, 1, lastPrintDate)
        End Select

        sbCalculationIntervall = New System.Text.StringBuilder
        sbCalculationIntervall.Append(_date_FORMAT_MONTH)

        If Month(lastPrintDate) = 1 Or Month(lastPrintDate) = 4 _
          Or Month(lastPrintDate) = 7 Or Month(lastPrintDate) = 10 Then
          'erster Monat im Quartal
          sbPostext.Append(MonthName(Month(lastPrintDate), False).ToString)
          sbPostext.AppendFormat(" {0}", Year(lastPrintDate))
          sbPostext.Append(_default_DAY_BIS)
          sbPostext.Append(MonthName(Month(DateAdd(sbCalculationIntervall.ToString, 2, lastPrintDate)), False).ToString)
          sbPostext.AppendFormat(" {0}", Year(DateAdd(sbCalculationIntervall.ToString, 2, lastPrintDate)))
        ElseIf Month(lastPrintDate) = 2 Or Month(lastPrintDate) = 5 _
          Or Month(lastPrintDate) = 8 Or Month(lastPrintDate) = 11 Then
          'zweiter Monat im Quartal
          sbPostext.Append(MonthName(Month(DateAdd(sbCalculationIntervall.ToString, -1, lastPrintDate)), False).ToString)
          sbPostext.AppendFormat(" {0}", Year(DateAdd(sbCalculationIntervall.ToString, -1, lastPrintDate)))
          sbPostext.Append(_default_DAY_BIS)
          sbPostext.Append(MonthName(Month(DateAdd(sbCalculationIntervall.ToString, 1, lastPrintDate)), False).ToString)
          sbPostext.AppendFormat(" {0}", Year(DateAdd(sbCalculationIntervall.ToString, 1, lastPrintDate)))
        Else
          'dritter Monat im Quartal
          sbPostext.Append(MonthName(Month(DateAdd(sbCalculationIntervall.ToString, -2, lastPrintDate)), False).ToString)
          sbPostext.AppendFormat(" {0}", Year(DateAdd(sbCalculationIntervall.ToString, -2, lastPrintDate)))
          sbPostext.Append(_default_DAY_BIS)
          sbPostext.Append(MonthName(Month(lastPrintDate), False).ToString)
          sbPostext.AppendFormat(" {0}", Year(lastPrintDate))
        End If
        ' Restores the local parameter copy; since lastPrintDate is passed ByVal, this does not
        ' reach the caller.
        lastPrintDate = tempDate


    End Select

    Return sbPostext.ToString

  End Function

#End Region
#Region "Private"

  ''' <summary>
  ''' Prueft Beleg-Positionen auf ihre Wiedererstellung. Wird vor allem dann wichtig, wenn die Beleg-Positionen
  ''' mit der Firstenabrechnung erstellt wurden.
  ''' </summary>
  Private Function validatePos(ByVal man As Mandant, ByVal belegPos As BelegPosition, ByVal belegDatum As Date) As Boolean

    ' Contract window from the position's user fields: a document date before the start or after
    ' the end excludes the position. An invalid or empty field sets no limit.
    If DateTimeHelper.IsValidDate(ConversionHelper.ToDateTime(belegPos.UserDefinedProperty("USER_WiederBelegeVertragsbeginn"))) _
    AndAlso belegDatum < ConversionHelper.ToDateTime(belegPos.UserDefinedProperty("USER_WiederBelegeVertragsbeginn")) Then
      Return False
    End If

    If DateTimeHelper.IsValidDate(ConversionHelper.ToDateTime(belegPos.UserDefinedProperty("USER_WiederBelegeVertragsende"))) _
    AndAlso belegDatum > ConversionHelper.ToDateTime(belegPos.UserDefinedProperty("USER_WiederBelegeVertragsende")) Then
      Return False
    End If

    ' Positions without the interval-check flag are taken over once the contract window passes.
    ' Flagged positions need a matching document in the current interval.
    If Not ConversionHelper.ToBoolean(belegPos.UserDefinedProperty(My.Resources.UserFieldBelegPositionPruefungIntervallBelege)) Then
      Return True
    End If

    Dim belegkennzeichen As String

    ' Collects the Kennzeichen to search: the comma-separated list from the property manager plus
    ' every Belegart on the same side flagged with USER_WiederBelegeMitIntervallPruefung. Contains
    ' checks the text built so far, so a Kennzeichen already in it is not added again.
    If belegPos.Erfassungsart = Erfassungsart.VerkaufAuftrag Then
      belegkennzeichen = ConversionHelper.ToString(man.PropertyManager.GetValue(250200607))

      Dim vkBelegarten As VKBelegartenSet = man.MainDevice.Entities.VKBelegarten.GetList()
      Dim valuesList As List(Of VKBelegartenItem)
      valuesList = vkBelegarten.Where(Function(belegart) ConversionHelper.ToBoolean(belegart.UserDefinedFields("USER_WiederBelegeMitIntervallPruefung").Value)).ToList()
      valuesList.Where(Function(belegart) Not belegkennzeichen.Contains(belegart.Kennzeichen)).ToList.ForEach(
        Sub(belegart) belegkennzeichen = If(String.IsNullOrEmpty(belegkennzeichen), belegart.Kennzeichen, belegkennzeichen & ", " & belegart.Kennzeichen))
    Else
      belegkennzeichen = ConversionHelper.ToString(man.PropertyManager.GetValue(250200613))
      Dim ekBelegarten As EKBelegartenSet = man.MainDevice.Entities.EKBelegarten.GetList()
      Dim valuesList As List(Of EKBelegartenItem)
      valuesList = ekBelegarten.Where(Function(belegart) ConversionHelper.ToBoolean(belegart.UserDefinedFields("USER_WiederBelegeMitIntervallPruefung").Value)).ToList()
      valuesList.Where(Function(belegart) Not belegkennzeichen.Contains(belegart.Kennzeichen)).ToList.ForEach(
        Sub(belegart) belegkennzeichen = If(String.IsNullOrEmpty(belegkennzeichen), belegart.Kennzeichen, belegkennzeichen & ", " & belegart.Kennzeichen))
    End If

    ' With nothing to compare against there is no restriction, and the position is kept.
    If String.IsNullOrEmpty(belegkennzeichen) Then
      Return True
    End If

    ' Turns the list into SQL literals, so "A1, B2" becomes "'A1', 'B2'", with embedded
    ' apostrophes doubled. Items must be separated by a comma and a space for this to split them.
    belegkennzeichen = String.Format("'{0}'", belegkennzeichen.Replace("'", "''").Replace(", ", "', '"))

    Try
      ' Looks for any non-generated document with one of the listed Kennzeichen for the same
      ' recipient, article and variant. Its date must lie between the template's last document
      ' date (or the next one when empty) and its next date (or now when empty). $&$ is replaced
      ' by VK or EK.
      Dim sql As New Text.StringBuilder

      '$&$ wird bei der COmamnd ausführung mit VK oder EK ersetzt
      '***********************************
      sql.Append("SELECT TOP 1 KHK$&$Belege.BelID")
      sql.Append(" FROM KHK$&$Belege WITH (ReadUnCommitted)")
      sql.Append("  INNER JOIN KHK$&$BelegePositionen WITH (ReadUnCommitted)")
      sql.Append("   ON KHK$&$Belege.Mandant = KHK$&$BelegePositionen.Mandant")
      sql.Append("   AND KHK$&$Belege.BelID = KHK$&$BelegePositionen.BelID")
      sql.Append(" WHERE KHK$&$BelegePositionen.Mandant = @Mandant")
      sql.Append("  AND KHK$&$Belege.A0Empfaenger = @A0Empfaenger")
      sql.Append("  AND KHK$&$BelegePositionen.Artikelnummer = @Artikelnummer")
      sql.Append("  AND KHK$&$BelegePositionen.AuspraegungID = @AuspraegungID")
      sql.Append("  AND ISNULL(KHK$&$Belege.USER_IstWiederBelege, 0) = 0")
      sql.AppendFormat("  AND KHK$&$Belege.Belegkennzeichen IN ({0})", belegkennzeichen)
      ' CONVERT with style 104 reads the values in dd.mm.yyyy form. Both subqueries use the
      ' position's BelegHandle as the BelegID of the schedule row.
      sql.Append("  AND KHK$&$Belege.Belegdatum >= CONVERT(Datetime, (SELECT ISNULL(letztesBelegdatum, naechstesBelegdatum) FROM aba$&$BelegeDatum WITH (ReadUnCommitted) WHERE Mandant = @Mandant AND BelegID = @BelID), 104)")
      sql.Append("  AND KHK$&$Belege.Belegdatum <= CONVERT(Datetime, (SELECT ISNULL(naechstesBelegdatum, GetDate()) FROM aba$&$BelegeDatum WITH (ReadUnCommitted) WHERE Mandant = @Mandant AND BelegID = @BelID), 104)")
      '***********************************

      Dim sqlStr As String

      If belegPos.Erfassungsart = Erfassungsart.VerkaufAuftrag Then
        sqlStr = sql.ToString.Replace("$&$", "VK")
      Else
        sqlStr = sql.ToString.Replace("$&$", "EK")
      End If

      ' Mandant, recipient, article, variant and template ID are bound as parameters; only the
      ' Kennzeichen list is inlined into the SQL text.
      Dim cmd As IGenericCommand = man.MainDevice.GenericConnection.CreateSqlStringCommand(sqlStr, True)
      cmd.AppendInParameter("Mandant", GetType(Short), man.Id)
      cmd.AppendInParameter("A0Empfaenger", GetType(String), belegPos.Parent.A0Konto)
      cmd.AppendInParameter("Artikelnummer", GetType(String), belegPos.Artikelnummer)
      cmd.AppendInParameter("AuspraegungID", GetType(Integer), belegPos.AuspraegungsHandle)
      cmd.AppendInParameter("BelID", GetType(Integer), belegPos.BelegHandle)

      ' No matching document in the interval skips the position; a single row is enough to keep
      ' it.
      Using reader As IGenericReader = cmd.ExecuteReader
        If Not reader.Read Then
          Return False
        End If
      End Using
    Catch ex As Exception
      Throw ex
    End Try

    Return True
  End Function

  ''' <summary>
  ''' Setzt das Valutadatum auf das Belegdatum, wenn genau nur eine Zahlungsdkondition vorhanden ist.
  ''' </summary>
  Private Sub initValutaDate(ByVal belegNew As Beleg)
    ' Only a single payment term is adjusted; with none or several, the due dates stay as filled.
    ' A due date earlier than the document date is moved up to it, so a term due on the 5th for a
    ' document dated the 10th becomes the 10th.
    If belegNew.ZKDs Is Nothing Then Exit Sub
    If belegNew.ZKDs.Count <> 1 Then Exit Sub


    If belegNew.Belegdatum > belegNew.ZKDs(0).Faelligkeit Then
      belegNew.ZKDs(0).Faelligkeit = belegNew.Belegdatum
    End If
  End Sub

  ''' <summary>
  ''' refresh the MWst code to the new billing address
  ''' </summary>
  Private Sub refreshSteuern(ByVal man As Mandant, ByVal belegNew As Beleg)
    ' The SEPA mandate and VAT are refreshed before the tax code, which is then set from the
    ' Besteuerung and EULand of the recipient's Kontokorrent row.
    belegNew.RefreshSepaMandat(True, False)
    belegNew.RefreshMehrwertsteuer(False)

    Dim sql As String = String.Format("Mandant = {0} AND Kto = {1}", man.Id, SqlStrings.ToSqlString(belegNew.A0Konto))

    Try
      Dim besteuerung As Short = man.MainDevice.GenericConnection.Lookup.GetInt16("Besteuerung", "KHKKontokorrent WITH (ReadUnCommitted)", sql)
      Dim land As String = man.MainDevice.GenericConnection.Lookup.GetString("EULand", "KHKKontokorrent WITH (ReadUnCommitted)", sql)
      belegNew.RefreshSteuercode(besteuerung, land)
    Catch ex As Exception
      Throw ex
    End Try
  End Sub

  ''' <summary>
  ''' gets the texts from the propmanager and assigns them to the new belg
  ''' </summary>
  ''' <param name="man">Mandant</param>
  ''' <param name="belegSource">Belegquelle</param>
  ''' <param name="belegDest">Beleg ziel</param>
  Private Sub refreshTexte(ByVal man As Mandant, ByVal belegSource As Beleg, ByVal belegDest As Beleg)

    ' Standard texts are loaded first. Header mode 0 keeps them, 1 replaces them with the source
    ' texts, and 2 appends the source text after them on a new line, separately for plain, HTML
    ' and RTF. Any other value behaves like 0.
    belegDest.ReadStandardTexte(True)

    Select Case ConversionHelper.ToInt16(man.PropertyManager.GetValue(250200604))
      Case 0
        'Keine uebernahme
      Case 1
        belegDest.Kopftext = belegSource.Kopftext
        belegDest.KopftextHtml = belegSource.KopftextHtml
        belegDest.KopftextRtf = belegSource.KopftextRtf
      Case 2
        belegDest.Kopftext = String.Format("{0}{1}{2}", belegDest.Kopftext, Environment.NewLine, belegSource.Kopftext)
        belegDest.KopftextHtml = String.Format("{0}{1}{2}", belegDest.KopftextHtml, Environment.NewLine, belegSource.KopftextHtml)
        belegDest.KopftextRtf = String.Format("{0}{1}{2}", belegDest.KopftextRtf, Environment.NewLine, belegSource.KopftextRtf)
    End Select

    ' The footer uses the same three modes, read from a second property.
    Select Case ConversionHelper.ToInt16(man.PropertyManager.GetValue(250200605))
      Case 0
        'Keine uebernahme
      Case 1
        belegDest.Fusstext = belegSource.Fusstext
        belegDest.FusstextHtml = belegSource.FusstextHtml
        belegDest.FusstextRtf = belegSource.FusstextRtf
      Case 2
        belegDest.Fusstext = String.Format("{0}{1}{2}", belegDest.Fusstext, Environment.NewLine, belegSource.Fusstext)
        belegDest.FusstextHtml = String.Format("{0}{1}{2}", belegDest.FusstextHtml, Environment.NewLine, belegSource.FusstextHtml)
        belegDest.FusstextRtf = String.Format("{0}{1}{2}", belegDest.FusstextRtf, Environment.NewLine, belegSource.FusstextRtf)
    End Select
  End Sub

  ''' <summary>
  ''' Fills the new document's payment terms from the source document; an ID of 0 or less leaves the
  ''' collection untouched.
  ''' </summary>
  Private Sub getZahlungskond(ByVal man As Mandant, ByVal belegNew As Beleg, ByVal quellBelID As Integer)
    If quellBelID > 0 Then
      BelegManager.FillZkdCollection(man, belegNew.Erfassungsart, quellBelID, False, 0, belegNew.ZKDs)
    End If
  End Sub

  Private Sub getZuschlaege(ByVal man As Mandant, ByVal belegNew As Beleg, ByVal quellBelID As Integer)
    ' Obligatory surcharges are read first, and the source's surcharges are then filled into the
    ' same collection.
    belegNew.ReadObligatorischeZuschlaege()

    If quellBelID > 0 Then
      BelegManager.FillZuschlagsCollection(man, belegNew, quellBelID, False, 0, belegNew.Zuschlaege)
    End If
  End Sub

  Private Sub getStaffelrabatte(ByVal man As Mandant, ByVal belegNew As Beleg, ByVal quellBelID As Integer)
    ' Obligatory scale discounts are read first, and the source's scale discounts are then filled
    ' into the same collection.
    belegNew.ReadObligatorischeStaffelrabatte()

    If quellBelID > 0 Then
      BelegManager.FillStaffelrabattCollection(man, belegNew, quellBelID, False, 0, belegNew.Staffelrabatte)
    End If
  End Sub

  ''' <summary>
  ''' The form variant comes from the recipient's Kontokorrent row, not from the source document.
  ''' </summary>
  Private Sub getFormularvariante(ByVal man As Mandant, ByVal belegNew As Beleg)
    Dim sql As String
    sql = String.Format("Mandant = {0} AND Kto = {1}", man.Id, SqlStrings.ToSqlString(belegNew.A0Konto))

    belegNew.Formularvariante = man.MainDevice.GenericConnection.Lookup.GetString("Formularvariante", "KHKKontokorrent WITH (ReadUnCommitted)", sql)
  End Sub

  ''' <summary>
  ''' Writes the same protocol row as WriteProtokollEntryExternal, but fills every column and takes
  ''' the Bemerkung from the new document's error summary. The source is passed as a plain ID, so
  ''' logging also works when it could not be loaded.
  ''' </summary>
  Private Sub writeProtokoll(ByVal man As Mandant, ByVal belegNew As Beleg, ByVal quellBelID As Long, ByVal jobID As Integer)
    Dim sql As New System.Text.StringBuilder

    ' Nothing is logged when no new document exists, for example when loading or transforming the
    ' source failed.
    If belegNew Is Nothing Then Return

    Try

      sql.AppendFormat("Mandant = {0} AND ConnID = {1} AND JobID = {2}", man.Id.ToString, man.MultiUserServiceMain.ConnectionId.ToString, jobID.ToString)

      ' The ID counter runs per Mandant, connection and job, as in WriteProtokollEntryExternal.
      Dim newId As Integer = Convert.ToInt32(man.MainDevice.Lookup.Max("ID",
                         "abaTmpBelegeFehler WITH (ReadUnCommitted)", sql.ToString))
      newId = newId + 1

      sql = New Text.StringBuilder
      sql.Append("INSERT INTO abaTmpBelegeFehler")
      sql.Append(" (")
      sql.Append("  Mandant")
      sql.Append(", ConnID")
      sql.Append(", JobID")
      sql.Append(", ID")
      sql.Append(", Quellebelegnummer")
      sql.Append(", Belegdatum")
      sql.Append(", BelID")
      sql.Append(", Belegnummer")
      sql.Append(", Belegjahr")
      sql.Append(", BelegBezeichnung")
      sql.Append(", BelegKennzeichen")
      sql.Append(", Empfaenger")
      sql.Append(", Matchcode")
      sql.Append(", Nettobetrag")
      sql.Append(", Bruttobetrag")
      sql.Append(", Wkz")
      sql.Append(", Bemerkung")
      sql.Append(" )")
      sql.Append(" VALUES")
      sql.Append(" (")
      sql.Append(man.Id.ToString) ', Mandant
      sql.AppendFormat(", {0}", man.MultiUserServiceMain.ConnectionId.ToString)
      sql.AppendFormat(", {0}", jobID.ToString)
      sql.AppendFormat(", {0}", newId.ToString) ', ID
      sql.AppendFormat(", {0}", quellBelID.ToString) 'QuellBelnr
      sql.AppendFormat(", {0}", (DateTimeHelper.DateToAdo(belegNew.Belegdatum)).ToString) ', Belegdatum
      sql.AppendFormat(", {0}", belegNew.Handle.ToString)
      sql.AppendFormat(", {0}", belegNew.Belegnummer.ToString)
      sql.AppendFormat(", {0}", belegNew.Belegjahr.ToString)
      sql.AppendFormat(", {0}", SqlStrings.ToSqlString(belegNew.Belegart.Bezeichnung).ToString)
      sql.AppendFormat(", {0}", SqlStrings.ToSqlString(belegNew.Belegart.Kennzeichen).ToString)
      sql.AppendFormat(", {0}", SqlStrings.ToSqlString(belegNew.A0Konto).ToString)
      sql.AppendFormat(", {0}", SqlStrings.ToSqlString(belegNew.A0Matchcode).ToString)
      sql.AppendFormat(", {0}", (Str(belegNew.Nettobetrag)).ToString) ', Nettobetrag
      sql.AppendFormat(", {0}", (Str(belegNew.Bruttobetrag)).ToString) ', Bruttobetrag
      sql.AppendFormat(", {0}", SqlStrings.ToSqlString(belegNew.Wkz).ToString) ', Waehrung
      sql.AppendFormat(", {0}", SqlStrings.ToSqlString(belegNew.Errors.GetDescriptionSummary).ToString)
      sql.Append(") ")

      man.MainDevice.GenericConnection.ExecuteNonQuery(sql.ToString)
    Catch ex As Exception
      'Fehler kann nicht ausgegeben werden
    End Try
  End Sub

  Private Sub addStuecklisteToBeleg(ByVal man As Mandant, ByVal posSource As BelegPosition,
                                    ByVal belegDest As Beleg)
    Dim sql As System.Text.StringBuilder
    Dim nPos As BelegPosition

    ' Two sources for the components. With the property set, the article's bill of material is
    ' read from KHKArtikelStueckliste. Otherwise the bill of material stored on the source
    ' position is used, with its own quantities, prices and storage places.
    If ConversionHelper.ToBoolean(man.PropertyManager.GetValue(250200609)) Then
      Try
        sql = New System.Text.StringBuilder
        sql.Append("SELECT Element, AuspraegungID, Menge FROM KHKArtikelStueckliste WITH (ReadUnCommitted)")
        sql.AppendFormat(" WHERE Mandant = {0}", man.Id)
        sql.AppendFormat("  AND Stueckliste = {0}", SqlStrings.ToSqlString(posSource.Artikelnummer))
        ' Components keep their stored order: Sortierung first (missing values count as 0), then
        ' element number.
        sql.Append(" ORDER BY ISNULL(Sortierung, 0), Element")

        Using reader As IGenericReader = man.MainDevice.GenericConnection.ExecuteReader(sql.ToString)
          While reader.Read
            nPos = New BelegPosition(belegDest)
            nPos.Initialize(Positionstyp.Artikel)
            nPos.SetArtikel(reader.GetString("Element"), reader.GetInt32("AuspraegungID"))
            nPos.Liefertermin = belegDest.Liefertermin
            nPos.Lieferwoche = belegDest.Lieferwoche
            ' The component quantity is multiplied by the source position's base quantity; 2 per
            ' unit and 3 units give 6.
            nPos.MengeBasis = reader.GetDecimal("Menge") * posSource.MengeBasis
            nPos.RefreshMenge(True, 0)
            nPos.Calculate()
            refreshVorPosReferenzen(nPos)
            belegDest.Positionen.Add(nPos)
          End While
        End Using
      Catch ex As Exception
        Throw
      End Try
    Else
      For Each nStkl As BelegStueckliste In posSource.Stueckliste
        nPos = New BelegPosition(belegDest)
        nPos.Initialize(Positionstyp.Artikel)
        nPos.SetArtikel(nStkl.Artikelnummer, nStkl.AuspraegungsHandle)
        nPos.Liefertermin = belegDest.Liefertermin
        nPos.Lieferwoche = belegDest.Lieferwoche

        ' Quantity, project purchase price handle (sales only), storage places and nested bill of
        ' material all come from the stored component rather than from master data.
        nPos.MengeBasis = nStkl.MengeBasis                      'Menge aus der Stkl.
        If nPos.Erfassungsart = Erfassungsart.VerkaufAuftrag Then
          nPos.VKProjektEKPreisPositionsHandle = nStkl.ProjektEKPreisPositionsHandle 'Projekt-EK-Preis
        End If

        nPos.Menge = nPos.MengeMitMengenart(nStkl.MengeBasis, nStkl.MengeBasisNks, False)

        If nStkl.Lagerplatz IsNot Nothing AndAlso nStkl.Lagerplatz.Count > 0 Then
          nPos.Lagerplatz = New LagerPositionCollection()
          Sagede.OfficeLine.Wawi.LagerEngine.BasicFunctions.CopyValuesCollectionLagerplatz(nStkl.Lagerplatz, nPos.Lagerplatz)
        End If

        nPos.Stueckliste = nPos.CloneDataStuecklisteToStueckliste(nStkl.Stuecklisten)
        nPos.RefreshMenge(True, 0)
        ' A manually entered unit price is kept; otherwise the article price is looked up again
        ' for the new document.
        If nStkl.IstEinzelpreisManuell Then
          nPos.Einzelpreis = nStkl.Einzelpreis
        Else
          nPos.RefreshArtikelpreis()
        End If
        nPos.Calculate()
        refreshVorPosReferenzen(nPos)
        belegDest.Positionen.Add(nPos)
      Next
    End If
  End Sub

  ''' <summary>
  ''' Caps the quantities of the process-position references at the position's Menge, with a
  ''' separate running total for each reference level. CreateBeleg and addStuecklisteToBeleg call it
  ''' after Calculate.
  ''' </summary>
  Private Sub refreshVorPosReferenzen(ByVal pos As BelegPosition)
    Dim vPosRef As BelegVorgangspositionsReferenz

    'prüfen ob überabewerte vorlgangsposreferenzen vorhanden sind
    If pos.VorgangspositionsReferenzen.Count <= 0 Then Return

    'Wenn es nur eine VorgangsposReferenz gibt, wird einfach nur der Wert uebernommen
    If Not pos.HatMehrereVorgangspositionsReferenzen Then
      ' A position with a single reference passes its Menge and MengeBasis on to it, and the
      ' capping below does not reduce a lone reference.
      For Each vPosRef In pos.VorgangspositionsReferenzen
        vPosRef.Menge = pos.Menge
        vPosRef.MengeBasis = pos.MengeBasis
      Next
    End If

    Dim summeMeng5 As Decimal = 0
    Dim summeMeng1 As Decimal = 0
    Dim summeMeng2 As Decimal = 0
    Dim summeMeng3 As Decimal = 0
    Dim summeMeng4 As Decimal = 0

    ' The level is the first of ReferenzEbene2 to 5 that is 0, or level 5 when none is. With Menge
    ' 10 and two level-1 references of 6 and 7, the first stays 6 and the second is cut to 4; only
    ' Menge is capped, not MengeBasis.
    For Each vPosRef In pos.VorgangspositionsReferenzen
      If vPosRef.ReferenzEbene2 = 0 Then
        If summeMeng1 + vPosRef.Menge > pos.Menge Then
          vPosRef.Menge = pos.Menge - summeMeng1
        End If
        summeMeng1 = summeMeng1 + vPosRef.Menge
      ElseIf vPosRef.ReferenzEbene3 = 0 Then
        If summeMeng2 + vPosRef.Menge > pos.Menge Then
          vPosRef.Menge = pos.Menge - summeMeng2
        End If
        summeMeng2 = summeMeng2 + vPosRef.Menge
      ElseIf vPosRef.ReferenzEbene4 = 0 Then
        If summeMeng3 + vPosRef.Menge > pos.Menge Then
          vPosRef.Menge = pos.Menge - summeMeng3
        End If
        summeMeng3 = summeMeng3 + vPosRef.Menge
      ElseIf vPosRef.ReferenzEbene5 = 0 Then
        If summeMeng4 + vPosRef.Menge > pos.Menge Then
          vPosRef.Menge = pos.Menge - summeMeng4
        End If
        summeMeng4 = summeMeng4 + vPosRef.Menge
      ElseIf vPosRef.ReferenzEbene5 <> 0 Then
        If summeMeng5 + vPosRef.Menge > pos.Menge Then
          vPosRef.Menge = pos.Menge - summeMeng5
        End If
        summeMeng5 = summeMeng5 + vPosRef.Menge
      End If
    Next
  End Sub
#End Region

End Class
