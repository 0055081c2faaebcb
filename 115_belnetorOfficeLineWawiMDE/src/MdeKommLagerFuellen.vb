' Engine of the MDE documents (belnetor.OfficeLine.Wawi.MDE): MdeKommLagerFuellen.
Namespace belnetor.OfficeLine.Wawi.MDE

    Partial Public Class MdeKommLagerFuellen

        Public Event MeterInit(sender As Object, e As Sagede.OfficeLine.Engine.TaskMeterInitEventArgs)
        Public Event MeterRemove(sender As Object, e As System.EventArgs)
        Public Event MeterUpdate(sender As Object, e As Sagede.OfficeLine.Engine.TaskMeterUpdateEventArgs)
        Public Event StatusSet(sender As Object, e As Sagede.OfficeLine.Engine.TaskStatusSetEventArgs)
        Public Event StatusReset(sender As Object, e As System.EventArgs)
        ''' <summary>
        ''' When True, each article's target bin comes from GetArtikelPickPlatzID instead of
        ''' ZielLagerplatzId, and articles whose pick bin is 0 are skipped. Validate accepts
        ''' ZielLagerplatzId 0 only when this is set.
        ''' </summary>
        Public Property ArtikelMitPickplatz As Boolean
        ''' <summary>
        ''' If any of these flags is set, demand is taken only from source types flagged
        ''' accordingly, with the flags combined by OR.
        ''' </summary>
        Public Property KomSollbelege As Boolean
        ''' <summary>
        ''' Caps each quantity at the stock of the fullest other bin. For example, demand 10 and
        ''' stock 4 gives 4. When no such bin exists, the stock counts as 0 and the article is
        ''' dropped.
        ''' </summary>
        Public Property LagerbestandQuellagerPruefen As Boolean
        Public Property PpsSollbelege As Boolean
        ''' <summary>
        ''' When True, open documents of MdeBelegart are deleted before the new ones are written.
        ''' </summary>
        Public Property SollbelegeLoeschen As Boolean
        Public Property StuecklistenAufloesen As Boolean
        Public Property VerkaufSollbelege As Boolean
        ''' <summary>
        ''' Restricts demand to positions on ZielLagerplatzId, even when ArtikelMitPickplatz is set.
        ''' </summary>
        Public Property MdeQuellbelegeFilternZiellager As Boolean
        Public Property AuffuellenAufLagerbestandsgrenzeMaximum As Boolean
        Public Property ModeMengenBerechnung As MdeEnum.MDE_KOMM_LAGER_CALC_MODE
        Public Property GetZielLagerMode As MdeEnum.MDE_LAGER_MODE
        Public Property ZielLagerplatzId As Integer
        ''' <summary>
        ''' Initialize sets this to 1. The document count is Max(1, Min(AnzahlGeraete, proposal
        ''' size)), and positions are dealt by index Mod count. For example, 5 positions on 2
        ''' devices gives indices 0, 2, 4 and 1, 3.
        ''' </summary>
        Public Property AnzahlGeraete As Short
        Public Property LagerplatzzuordnungArt As MdeKommLagerplatzZuordnungsart

        Public Enum MdeKommLagerplatzZuordnungsart As Byte
            Artikelstamm = 0
            Lagerplatzbestand = 1
        End Enum
        Public Property MdeSollbelegLagerposMode As MdeEnum.MDE_KOMM_LAGER_SOLLBELEG_LAGERPOS_MODE
        Public Property ChargenMode As MdeEnum.MdeKommissionierlagerChargenMode
        Public Property Errors As Sagede.OfficeLine.Shared.ApplicationStateInfo
        Public Property MdeProtokoll As MdeProtokoll
        Public Property MdeSollBelege As MdeBelege
        Public Property Message As Sagede.OfficeLine.Wawi.Basic.Message
        Public Property Lagerbewegungsart As String
        Public Property LagerbewegungsartBez As String
        Public Property MdeBelegart As String
        Public Property MdeBelegartBez As String
        ''' <summary>
        ''' A list split at commas or semicolons. Entries are trimmed, and empty entries are
        ''' dropped.
        ''' </summary>
        Public Property MdeQuellbelegarten As String
        Public Property Ziellager As String
        Public Property Ziellagerplatz As String
        Public Property ZielStandort As String
        Public Property FreigabeStatusZulaessigModusZiellager As Object

    End Class

End Namespace
