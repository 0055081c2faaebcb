' Enums of the MDE engine; values stored in the MDE tables are chosen here once (the type library belteBex takes its values from here).
Namespace belnetor.OfficeLine.Wawi.MDE

    Partial Public Class MdeEnum

        ''' <summary>
        ''' Every member carries an explicit number because these values are stored in the MDE
        ''' tables. Renumbering or reordering members by hand would change the meaning of rows
        ''' already saved. New members can be added with new numbers.
        ''' </summary>
        Public Enum MDE_SAVE_MODE
            MDE_SAVE_MODE_NEU = 0
            MDE_SAVE_MODE_AENDERN = 1
            MDE_SAVE_MODE_FEHLER = 2
        End Enum

        Public Enum MDE_BELEG_STATUS
            MDE_BELEG_STATUS_OFFEN = 0
            MDE_BELEG_STATUS_VERARBEITET = 1
            MDE_BELEG_STATUS_FEHLER = 2
            MDE_BELEG_STATUS_GESPERRT = 3
        End Enum

        Public Enum MDE_TIMESTAMP_LOCATIONS
            MDE_TIMESTAMP_LOCATION_BELEGE = 0
            MDE_TIMESTAMP_LOCATION_POSITIONEN = 1
        End Enum

        Public Enum MDE_BELEGFREIGABE_AUTO_IMPORT_MODES
            MDE_BELEGFREIGABE_AUTO_IMPORT_MANUELL = 0
            MDE_BELEGFREIGABE_AUTO_IMPORT_AUTO = 1
        End Enum

        Public Enum MDE_BELEGFREIGABE_POS_MODES
            MDE_BELEGFREIGABE_POS_ALLE = 0
            MDE_BELEGFREIGABE_POS_AUSWAHL = 1
        End Enum

        Public Enum MDE_BELEGFREIGABE_PPS_MODES
            MDE_BELEGFREIGABE_PPS_RUECKMELDUNG = 0
            MDE_BELEGFREIGABE_PPS_VERLADUNG = 1
        End Enum

        Public Enum MDE_MENGEART
            MDE_MENGEART_BASIS = 0
            MDE_MENGEART_LAGER = 1
            MDE_MENGEART_VK = 2
            MDE_MENGEART_VP = 3
        End Enum

        Public Enum MDE_MODES_PAL_IN_PAL_WIRKUNG
            MDE_PAL_IN_PAL_KEINE = 0
            MDE_PAL_IN_PAL_EINLAGERN = 1
            MDE_PAL_IN_PAL_AUSLAGERN = 2
        End Enum

        Public Enum MDE_PROTOKOLL_TYPEN
            MDE_PROTOKOLL_TYP_INFO = 0
            MDE_PROTOKOLL_TYP_BELEG = 1
            MDE_PROTOKOLL_TYP_WARNUNG = 2
            MDE_PROTOKOLL_TYP_FEHLER = 3
        End Enum

        Public Enum MdeMengePalettenAenderbarModus
            Nie = 0
            Immer = 1
            NurVerringern = 2
        End Enum

        ''' <summary>
        ''' Keine and Online reuse 0 and 1 here and in MdeOnlineProduktionModus. Each enum nested in
        ''' MdeEnum is its own type, so a member has to be qualified by its enum name, and a value
        ''' of one enum needs a conversion before it can be used as the other.
        ''' </summary>
        Public Enum MdeOnlineKommissionierungModus
            Keine = 0
            Online = 1
        End Enum

        Public Enum MdeOnlineProduktionModus
            Keine = 0
            Online = 1
        End Enum

        Public Enum MdeResultTyp
            Beleg = 0
            Lagerbuchung = 1
            Rueckmeldung = 2
            Palette = 3
        End Enum

        Public Enum MdeStuecklistenModes
            Keine = 0
            Komponenten = 1
            Alle = 2
        End Enum

        Public Enum MdeStuecklistenTypen
            Keine = 0
            Kopf = 1
            Komponente = 2
        End Enum

        Public Enum MdeZielbelegFortsetzenModus
            Nie = 0
            Immer = 1
            Fragen = 2
        End Enum

        ''' <summary>
        ''' The eight members run without gaps from 0 to 7, so a stored value outside that range has
        ''' no named member.
        ''' </summary>
        Public Enum PPS_RUECK_TYPEN
            PPS_RUECK_TYP_AP = 0
            PPS_RUECK_TYP_AR = 1
            PPS_RUECK_TYP_KO = 2
            PPS_RUECK_TYP_FF = 3
            PPS_RUECK_TYP_SS = 4
            PPS_RUECK_TYP_FM = 5
            PPS_RUECK_TYP_GFM = 6
            PPS_RUECK_TYP_GFM2 = 7
        End Enum

        ''' <summary>
        ''' Numbering starts at 1, so the default value 0 of a variable of this type matches no
        ''' member. The refill and transfer jobs pass SECURITY_APP_MDE to
        ''' LicenseProvider.ValidateLicense.
        ''' </summary>
        Public Enum SECURITY_APPS
            SECURITY_APP_MDE = 1
            SECURITY_APP_PALETTEN = 2
        End Enum

        Public Enum aoMdePositionsTypen
            Artikel = 0
            Palette = 1
            VE = 2
            MischPalette = 3
            Ware = 4
            Ausgang = 5
            AppPalette = 6
        End Enum

        ''' <summary>
        ''' MdeKommLagerFuellen.ModeMengenBerechnung holds a value of this type.
        ''' </summary>
        Public Enum MDE_KOMM_LAGER_CALC_MODE
            MDE_KOMM_LAGER_CALC_BIS_MAXIMUM = 0
            MDE_KOMM_LAGER_CALC_BEDARF = 1
        End Enum

        ''' <summary>
        ''' MdeKommLagerFuellen.GetZielLagerMode holds a value of this type.
        ''' </summary>
        Public Enum MDE_LAGER_MODE
            MDE_LAGER_MODE_LAGERPLATZ = 0
            MDE_LAGER_MODE_STANDORT = 1
        End Enum

        ''' <summary>
        ''' MdeKommLagerFuellen.SollbelegeSchreiben checks this mode. With ZIEL (1), each position's
        ''' LagerplatzID is replaced by its ZielLagerplatzID before writing. With QUELLE (0), the
        ''' position keeps the source bin that the proposal found.
        ''' </summary>
        Public Enum MDE_KOMM_LAGER_SOLLBELEG_LAGERPOS_MODE
            MDE_KOMM_LAGER_SOLLBELEG_LAGERPOS_QUELLE = 0
            MDE_KOMM_LAGER_SOLLBELEG_LAGERPOS_ZIEL = 1
        End Enum

        ''' <summary>
        ''' MdeKommLagerFuellen.ChargenMode holds a value of this type.
        ''' </summary>
        Public Enum MdeKommissionierlagerChargenMode
            Keine = 0
            Aelteste = 1
        End Enum

        Public Enum SollbelegSperrModus
            Keine = 0
            Sperren = 1
            Warnen = 2
        End Enum

    End Class

    ''' <summary>One entry of a production feedback build: a single feedback or a total feedback of the host.</summary>
    Public Class PpsRueckmeldungEintrag
        ''' <summary>
        ''' Item is typed Object, so a reader has to cast it to the host's feedback type before
        ''' using it.
        ''' </summary>
        Public Property Item As Object
    End Class

End Namespace
