' Own type library belteBex: its enums as plain .NET enums; the values stand in the engine's MdeEnum (belnetor.OfficeLine.Wawi.MDE).
Namespace Global.belteBex

    ''' <summary>
    ''' Every member in these enums is set to its counterpart in the engine's MdeEnum. Converting
    ''' with CType between a belteBex enum and the engine enum of the same name therefore keeps the
    ''' member, so MDE_SAVE_MODE_FEHLER becomes the engine's MDE_SAVE_MODE_FEHLER. This set is the
    ''' lSaveMode argument of MdeBeleg.bSave and MdeBeleg.bLoad.
    ''' </summary>
    Public Enum MDE_SAVE_MODE
        MDE_SAVE_MODE_NEU = Global.belnetor.OfficeLine.Wawi.MDE.MdeEnum.MDE_SAVE_MODE.MDE_SAVE_MODE_NEU
        MDE_SAVE_MODE_AENDERN = Global.belnetor.OfficeLine.Wawi.MDE.MdeEnum.MDE_SAVE_MODE.MDE_SAVE_MODE_AENDERN
        ''' <summary>
        ''' A member added later to the engine enum is not added here. Its value, converted into
        ''' this enum, is a number without a name, and ToString then returns only digits.
        ''' </summary>
        MDE_SAVE_MODE_FEHLER = Global.belnetor.OfficeLine.Wawi.MDE.MdeEnum.MDE_SAVE_MODE.MDE_SAVE_MODE_FEHLER
    End Enum

    ''' <summary>
    ''' This is the type of MdeBeleg.lStatus. Its four states carry the engine's numbers, so a
    ''' status read here and written back through the engine keeps its meaning.
    ''' </summary>
    Public Enum MDE_BELEG_STATUS
        MDE_BELEG_STATUS_OFFEN = Global.belnetor.OfficeLine.Wawi.MDE.MdeEnum.MDE_BELEG_STATUS.MDE_BELEG_STATUS_OFFEN
        MDE_BELEG_STATUS_VERARBEITET = Global.belnetor.OfficeLine.Wawi.MDE.MdeEnum.MDE_BELEG_STATUS.MDE_BELEG_STATUS_VERARBEITET
        MDE_BELEG_STATUS_FEHLER = Global.belnetor.OfficeLine.Wawi.MDE.MdeEnum.MDE_BELEG_STATUS.MDE_BELEG_STATUS_FEHLER
        MDE_BELEG_STATUS_GESPERRT = Global.belnetor.OfficeLine.Wawi.MDE.MdeEnum.MDE_BELEG_STATUS.MDE_BELEG_STATUS_GESPERRT
    End Enum

    ''' <summary>
    ''' These enums declare no As clause, so their underlying type is Integer and each engine
    ''' constant must fit that range for the declaration to compile.
    ''' </summary>
    Public Enum MDE_TIMESTAMP_LOCATIONS
        MDE_TIMESTAMP_LOCATION_BELEGE = Global.belnetor.OfficeLine.Wawi.MDE.MdeEnum.MDE_TIMESTAMP_LOCATIONS.MDE_TIMESTAMP_LOCATION_BELEGE
        MDE_TIMESTAMP_LOCATION_POSITIONEN = Global.belnetor.OfficeLine.Wawi.MDE.MdeEnum.MDE_TIMESTAMP_LOCATIONS.MDE_TIMESTAMP_LOCATION_POSITIONEN
    End Enum

    ''' <summary>
    ''' A two-way choice. Code that switches on it with Select Case should still handle other
    ''' numbers, because a converted engine value need not be one of the two.
    ''' </summary>
    Public Enum MDE_BELEGFREIGABE_AUTO_IMPORT_MODES
        MDE_BELEGFREIGABE_AUTO_IMPORT_MANUELL = Global.belnetor.OfficeLine.Wawi.MDE.MdeEnum.MDE_BELEGFREIGABE_AUTO_IMPORT_MODES.MDE_BELEGFREIGABE_AUTO_IMPORT_MANUELL
        MDE_BELEGFREIGABE_AUTO_IMPORT_AUTO = Global.belnetor.OfficeLine.Wawi.MDE.MdeEnum.MDE_BELEGFREIGABE_AUTO_IMPORT_MODES.MDE_BELEGFREIGABE_AUTO_IMPORT_AUTO
    End Enum

    ''' <summary>
    ''' Two members, each taking the engine's number directly.
    ''' </summary>
    Public Enum MDE_BELEGFREIGABE_POS_MODES
        MDE_BELEGFREIGABE_POS_ALLE = Global.belnetor.OfficeLine.Wawi.MDE.MdeEnum.MDE_BELEGFREIGABE_POS_MODES.MDE_BELEGFREIGABE_POS_ALLE
        MDE_BELEGFREIGABE_POS_AUSWAHL = Global.belnetor.OfficeLine.Wawi.MDE.MdeEnum.MDE_BELEGFREIGABE_POS_MODES.MDE_BELEGFREIGABE_POS_AUSWAHL
    End Enum

    ''' <summary>
    ''' Two members, mirrored exactly like the other release-mode enums.
    ''' </summary>
    Public Enum MDE_BELEGFREIGABE_PPS_MODES
        MDE_BELEGFREIGABE_PPS_RUECKMELDUNG = Global.belnetor.OfficeLine.Wawi.MDE.MdeEnum.MDE_BELEGFREIGABE_PPS_MODES.MDE_BELEGFREIGABE_PPS_RUECKMELDUNG
        MDE_BELEGFREIGABE_PPS_VERLADUNG = Global.belnetor.OfficeLine.Wawi.MDE.MdeEnum.MDE_BELEGFREIGABE_PPS_MODES.MDE_BELEGFREIGABE_PPS_VERLADUNG
    End Enum

    ''' <summary>
    ''' Four quantity kinds. Since the numbers come from the engine, their order here says nothing
    ''' about which value is larger.
    ''' </summary>
    Public Enum MDE_MENGEART
        MDE_MENGEART_BASIS = Global.belnetor.OfficeLine.Wawi.MDE.MdeEnum.MDE_MENGEART.MDE_MENGEART_BASIS
        MDE_MENGEART_LAGER = Global.belnetor.OfficeLine.Wawi.MDE.MdeEnum.MDE_MENGEART.MDE_MENGEART_LAGER
        MDE_MENGEART_VK = Global.belnetor.OfficeLine.Wawi.MDE.MdeEnum.MDE_MENGEART.MDE_MENGEART_VK
        MDE_MENGEART_VP = Global.belnetor.OfficeLine.Wawi.MDE.MdeEnum.MDE_MENGEART.MDE_MENGEART_VP
    End Enum

    ''' <summary>
    ''' Three members, with KEINE as the first one declared.
    ''' </summary>
    Public Enum MDE_MODES_PAL_IN_PAL_WIRKUNG
        MDE_PAL_IN_PAL_KEINE = Global.belnetor.OfficeLine.Wawi.MDE.MdeEnum.MDE_MODES_PAL_IN_PAL_WIRKUNG.MDE_PAL_IN_PAL_KEINE
        MDE_PAL_IN_PAL_EINLAGERN = Global.belnetor.OfficeLine.Wawi.MDE.MdeEnum.MDE_MODES_PAL_IN_PAL_WIRKUNG.MDE_PAL_IN_PAL_EINLAGERN
        MDE_PAL_IN_PAL_AUSLAGERN = Global.belnetor.OfficeLine.Wawi.MDE.MdeEnum.MDE_MODES_PAL_IN_PAL_WIRKUNG.MDE_PAL_IN_PAL_AUSLAGERN
    End Enum

    ''' <summary>
    ''' This is the type of lProtokollTyp in MdeBasicFunctions.gbMdeProtokollAddRecord, so each
    ''' protocol record is tagged with one of these four kinds.
    ''' </summary>
    Public Enum MDE_PROTOKOLL_TYPEN
        MDE_PROTOKOLL_TYP_INFO = Global.belnetor.OfficeLine.Wawi.MDE.MdeEnum.MDE_PROTOKOLL_TYPEN.MDE_PROTOKOLL_TYP_INFO
        MDE_PROTOKOLL_TYP_BELEG = Global.belnetor.OfficeLine.Wawi.MDE.MdeEnum.MDE_PROTOKOLL_TYPEN.MDE_PROTOKOLL_TYP_BELEG
        MDE_PROTOKOLL_TYP_WARNUNG = Global.belnetor.OfficeLine.Wawi.MDE.MdeEnum.MDE_PROTOKOLL_TYPEN.MDE_PROTOKOLL_TYP_WARNUNG
        MDE_PROTOKOLL_TYP_FEHLER = Global.belnetor.OfficeLine.Wawi.MDE.MdeEnum.MDE_PROTOKOLL_TYPEN.MDE_PROTOKOLL_TYP_FEHLER
    End Enum

    ''' <summary>
    ''' Nie and Immer recur in MdeZielbelegFortsetzenModus, and a member name is always qualified by
    ''' its enum, so the two Nie are different members.
    ''' </summary>
    Public Enum MdeMengePalettenAenderbarModus
        Nie = Global.belnetor.OfficeLine.Wawi.MDE.MdeEnum.MdeMengePalettenAenderbarModus.Nie
        Immer = Global.belnetor.OfficeLine.Wawi.MDE.MdeEnum.MdeMengePalettenAenderbarModus.Immer
        NurVerringern = Global.belnetor.OfficeLine.Wawi.MDE.MdeEnum.MdeMengePalettenAenderbarModus.NurVerringern
    End Enum

    ''' <summary>
    ''' Keine and Online also appear in MdeOnlineProduktionModus. They are separate types, and with
    ''' Option Strict On VB needs an explicit conversion between them.
    ''' </summary>
    Public Enum MdeOnlineKommissionierungModus
        Keine = Global.belnetor.OfficeLine.Wawi.MDE.MdeEnum.MdeOnlineKommissionierungModus.Keine
        Online = Global.belnetor.OfficeLine.Wawi.MDE.MdeEnum.MdeOnlineKommissionierungModus.Online
    End Enum

    Public Enum MdeOnlineProduktionModus
        Keine = Global.belnetor.OfficeLine.Wawi.MDE.MdeEnum.MdeOnlineProduktionModus.Keine
        Online = Global.belnetor.OfficeLine.Wawi.MDE.MdeEnum.MdeOnlineProduktionModus.Online
    End Enum

    ''' <summary>
    ''' Palette also appears in aoMdePositionsTypen, but the two are distinct members of unrelated
    ''' enums.
    ''' </summary>
    Public Enum MdeResultTyp
        Beleg = Global.belnetor.OfficeLine.Wawi.MDE.MdeEnum.MdeResultTyp.Beleg
        Lagerbuchung = Global.belnetor.OfficeLine.Wawi.MDE.MdeEnum.MdeResultTyp.Lagerbuchung
        Rueckmeldung = Global.belnetor.OfficeLine.Wawi.MDE.MdeEnum.MdeResultTyp.Rueckmeldung
        Palette = Global.belnetor.OfficeLine.Wawi.MDE.MdeEnum.MdeResultTyp.Palette
    End Enum

    ''' <summary>
    ''' Keine occurs here and in MdeStuecklistenTypen, so code must qualify which enum it means.
    ''' </summary>
    Public Enum MdeStuecklistenModes
        Keine = Global.belnetor.OfficeLine.Wawi.MDE.MdeEnum.MdeStuecklistenModes.Keine
        Komponenten = Global.belnetor.OfficeLine.Wawi.MDE.MdeEnum.MdeStuecklistenModes.Komponenten
        Alle = Global.belnetor.OfficeLine.Wawi.MDE.MdeEnum.MdeStuecklistenModes.Alle
    End Enum

    Public Enum MdeStuecklistenTypen
        Keine = Global.belnetor.OfficeLine.Wawi.MDE.MdeEnum.MdeStuecklistenTypen.Keine
        Kopf = Global.belnetor.OfficeLine.Wawi.MDE.MdeEnum.MdeStuecklistenTypen.Kopf
        Komponente = Global.belnetor.OfficeLine.Wawi.MDE.MdeEnum.MdeStuecklistenTypen.Komponente
    End Enum

    ''' <summary>
    ''' Fragen is the third choice besides Nie and Immer, each carrying the engine's number.
    ''' </summary>
    Public Enum MdeZielbelegFortsetzenModus
        Nie = Global.belnetor.OfficeLine.Wawi.MDE.MdeEnum.MdeZielbelegFortsetzenModus.Nie
        Immer = Global.belnetor.OfficeLine.Wawi.MDE.MdeEnum.MdeZielbelegFortsetzenModus.Immer
        Fragen = Global.belnetor.OfficeLine.Wawi.MDE.MdeEnum.MdeZielbelegFortsetzenModus.Fragen
    End Enum

    ''' <summary>
    ''' This enum is the argument of MdeBasicFunctions.gsPPSRueckmeldungstypKennzeichen and
    ''' gsPPSRueckmeldungstypBezeichnung, and the result of glPPSRueckmeldungsTyp, which maps the
    ''' other way.
    ''' </summary>
    Public Enum PPS_RUECK_TYPEN
        PPS_RUECK_TYP_AP = Global.belnetor.OfficeLine.Wawi.MDE.MdeEnum.PPS_RUECK_TYPEN.PPS_RUECK_TYP_AP
        PPS_RUECK_TYP_AR = Global.belnetor.OfficeLine.Wawi.MDE.MdeEnum.PPS_RUECK_TYPEN.PPS_RUECK_TYP_AR
        PPS_RUECK_TYP_FF = Global.belnetor.OfficeLine.Wawi.MDE.MdeEnum.PPS_RUECK_TYPEN.PPS_RUECK_TYP_FF
        PPS_RUECK_TYP_FM = Global.belnetor.OfficeLine.Wawi.MDE.MdeEnum.PPS_RUECK_TYPEN.PPS_RUECK_TYP_FM
        PPS_RUECK_TYP_GFM = Global.belnetor.OfficeLine.Wawi.MDE.MdeEnum.PPS_RUECK_TYPEN.PPS_RUECK_TYP_GFM
        PPS_RUECK_TYP_GFM2 = Global.belnetor.OfficeLine.Wawi.MDE.MdeEnum.PPS_RUECK_TYPEN.PPS_RUECK_TYP_GFM2
        PPS_RUECK_TYP_KO = Global.belnetor.OfficeLine.Wawi.MDE.MdeEnum.PPS_RUECK_TYPEN.PPS_RUECK_TYP_KO
        PPS_RUECK_TYP_SS = Global.belnetor.OfficeLine.Wawi.MDE.MdeEnum.PPS_RUECK_TYPEN.PPS_RUECK_TYP_SS
    End Enum

    ''' <summary>
    ''' This is the lSecurityApp argument of MdeBasicFunctions.LicenseEdit and bLicValid, which
    ''' picks the licence area to edit or check.
    ''' </summary>
    Public Enum SECURITY_APPS
        SECURITY_APP_MDE = Global.belnetor.OfficeLine.Wawi.MDE.MdeEnum.SECURITY_APPS.SECURITY_APP_MDE
        SECURITY_APP_PALETTEN = Global.belnetor.OfficeLine.Wawi.MDE.MdeEnum.SECURITY_APPS.SECURITY_APP_PALETTEN
    End Enum

    ''' <summary>
    ''' Seven position kinds, each set from the engine constant of the same name.
    ''' </summary>
    Public Enum aoMdePositionsTypen
        Artikel = Global.belnetor.OfficeLine.Wawi.MDE.MdeEnum.aoMdePositionsTypen.Artikel
        Palette = Global.belnetor.OfficeLine.Wawi.MDE.MdeEnum.aoMdePositionsTypen.Palette
        VE = Global.belnetor.OfficeLine.Wawi.MDE.MdeEnum.aoMdePositionsTypen.VE
        MischPalette = Global.belnetor.OfficeLine.Wawi.MDE.MdeEnum.aoMdePositionsTypen.MischPalette
        Ware = Global.belnetor.OfficeLine.Wawi.MDE.MdeEnum.aoMdePositionsTypen.Ware
        Ausgang = Global.belnetor.OfficeLine.Wawi.MDE.MdeEnum.aoMdePositionsTypen.Ausgang
        AppPalette = Global.belnetor.OfficeLine.Wawi.MDE.MdeEnum.aoMdePositionsTypen.AppPalette
    End Enum

    ''' <summary>
    ''' Two calculation modes, mirrored directly from the engine.
    ''' </summary>
    Public Enum MDE_KOMM_LAGER_CALC_MODE
        MDE_KOMM_LAGER_CALC_BIS_MAXIMUM = Global.belnetor.OfficeLine.Wawi.MDE.MdeEnum.MDE_KOMM_LAGER_CALC_MODE.MDE_KOMM_LAGER_CALC_BIS_MAXIMUM
        MDE_KOMM_LAGER_CALC_BEDARF = Global.belnetor.OfficeLine.Wawi.MDE.MdeEnum.MDE_KOMM_LAGER_CALC_MODE.MDE_KOMM_LAGER_CALC_BEDARF
    End Enum

    ''' <summary>
    ''' Two modes, each equal to the engine's value.
    ''' </summary>
    Public Enum MDE_LAGER_MODE
        MDE_LAGER_MODE_LAGERPLATZ = Global.belnetor.OfficeLine.Wawi.MDE.MdeEnum.MDE_LAGER_MODE.MDE_LAGER_MODE_LAGERPLATZ
        MDE_LAGER_MODE_STANDORT = Global.belnetor.OfficeLine.Wawi.MDE.MdeEnum.MDE_LAGER_MODE.MDE_LAGER_MODE_STANDORT
    End Enum

    ''' <summary>
    ''' QUELLE and ZIEL are the two choices, both taken from the engine.
    ''' </summary>
    Public Enum MDE_KOMM_LAGER_SOLLBELEG_LAGERPOS_MODE
        MDE_KOMM_LAGER_SOLLBELEG_LAGERPOS_QUELLE = Global.belnetor.OfficeLine.Wawi.MDE.MdeEnum.MDE_KOMM_LAGER_SOLLBELEG_LAGERPOS_MODE.MDE_KOMM_LAGER_SOLLBELEG_LAGERPOS_QUELLE
        MDE_KOMM_LAGER_SOLLBELEG_LAGERPOS_ZIEL = Global.belnetor.OfficeLine.Wawi.MDE.MdeEnum.MDE_KOMM_LAGER_SOLLBELEG_LAGERPOS_MODE.MDE_KOMM_LAGER_SOLLBELEG_LAGERPOS_ZIEL
    End Enum

    ''' <summary>
    ''' Two members, with Keine as the first one declared.
    ''' </summary>
    Public Enum MdeKommissionierlagerChargenMode
        Keine = Global.belnetor.OfficeLine.Wawi.MDE.MdeEnum.MdeKommissionierlagerChargenMode.Keine
        Aelteste = Global.belnetor.OfficeLine.Wawi.MDE.MdeEnum.MdeKommissionierlagerChargenMode.Aelteste
    End Enum

    ''' <summary>
    ''' Three modes, Keine, Sperren and Warnen, each equal to its engine value.
    ''' </summary>
    Public Enum SollbelegSperrModus
        Keine = Global.belnetor.OfficeLine.Wawi.MDE.MdeEnum.SollbelegSperrModus.Keine
        Sperren = Global.belnetor.OfficeLine.Wawi.MDE.MdeEnum.SollbelegSperrModus.Sperren
        Warnen = Global.belnetor.OfficeLine.Wawi.MDE.MdeEnum.SollbelegSperrModus.Warnen
    End Enum

End Namespace
