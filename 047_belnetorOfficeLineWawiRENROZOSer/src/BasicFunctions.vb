Imports Sagede.OfficeLine.Interop90
Imports Sagede.Shared.Core
Imports Sagede.Core.Tools
Imports Sagede.OfficeLine.Wawi.LagerEngine.Interop90
Imports Sagede.OfficeLine.Wawi.LagerEngine
Imports Sagede.OfficeLine.Wawi.Tools
Imports belnetor.OfficeLine.Integration
Imports belnetor.OfficeLine.Integration.Seriennummern
Imports belnetor.OfficeLine.Erweiterungen.Seriennummern

''' <summary>
''' Basic functions for the Seriennummern feature. Located in an extra Interop assembly so that other
''' RVBs should be able to rely on the functionality contained without requiring all the other
''' RENROZO assemblies.
''' </summary>
<System.Runtime.InteropServices.ProgId("abaISerienNr90.BasicFunctions"), _
 System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.None), _
 System.Runtime.InteropServices.ComDefaultInterface(GetType(abaISerienNr90._BasicFunctions)), _
 System.Runtime.InteropServices.Guid("5c70445a-8dd2-40fd-a91d-46209818e591")> Public Class BasicFunctions
    Implements abaISerienNr90.BasicFunctions

#Region "Constructor"

    ''' <summary>
    ''' parameter-less Constructor, to use from COM +
    ''' </summary>
    Public Sub New()
        ' COM creates this class through the parameterless constructor, so the wrapper builds
        ' its own real object here. Every member below calls Shared functions by type name and
        ' never reads _realObject, so the wrapped instance only matters to callers of
        ' GetRealObject.
        MyBase.New()
        Me._realObject = New Seriennummern.BasicFunctions
    End Sub

    ''' <summary>
    ''' Lets .NET code wrap an existing real object. Nothing is checked, so Nothing is accepted
    ''' and simply returned later by GetRealObject.
    ''' </summary>
    Public Sub New(ByVal realObject As Seriennummern.BasicFunctions)
        MyBase.New()
        Me._realObject = realObject
    End Sub

#End Region


#Region "Properties and Methods"

    ''' <summary>
    ''' Returns the reference to the related real object
    ''' </summary>
    Public Function GetRealObject() As Seriennummern.BasicFunctions
        Return Me._realObject
    End Function

    ''' <summary>
    ''' reference to related real object
    ''' </summary>
    Private _realObject As Seriennummern.BasicFunctions

    ''' <summary>
    ''' Gibt zurück, ob eine Lizenz für die belnetor Palettenverwaltung vorhanden ist oder nicht. Im Gegensatz zu bHatLizenzPalettenverwaltungDlg wird hier kein Dialog angesprungen
    ''' </summary>
    Public Function gbHatLizenzPalettenverwaltung(ByVal man As OLSysIInterop90.Mandant) As Boolean Implements abaISerienNr90._BasicFunctions.gbHatLizenzPalettenverwaltung
        ' The COM Mandant is cast to the concrete Interop90 class to reach its real object.
        ' Any other implementation of OLSysIInterop90.Mandant throws InvalidCastException
        ' here, and every member taking a Mandant relies on the same cast.
        Return Basic.BasicFunctions.HatLizenzPalettenverwaltung(CType(man, Sagede.OfficeLine.Interop90.Mandant).GetRealObject)
    End Function

    ''' <summary>
    ''' Gibt zurück, ob eine Lizenz für die belnetor Palettenverwaltung vorhanden ist oder nicht. (Mit Dialog)
    ''' </summary>
    Public Function gbHatLizenzPalettenverwaltungDlg(ByVal man As OLSysIInterop90.Mandant) As Boolean Implements abaISerienNr90._BasicFunctions.gbHatLizenzPalettenverwaltungDlg
        ' Same check as gbHatLizenzPalettenverwaltung, but the called function may show a
        ' dialog, so it must not be used where no UI is allowed.
        Return Basic.BasicFunctions.HatLizenzPalettenverwaltungDlg(CType(man, Sagede.OfficeLine.Interop90.Mandant).GetRealObject)
    End Function

    ''' <summary>
    ''' Gibt zurück, ob eine Lizenz für die belnetor Chargenverwaltung vorhanden ist oder nicht.
    ''' </summary>
    ''' <param name="man">Das gewünschte Mandant-Objekt</param>
    ''' <returns>True, falls Lizenz vorhanden, false sonst.</returns>
    Public Function gbHatLizenzChargenverwaltung(ByVal man As OLSysIInterop90.Mandant) As Boolean Implements abaISerienNr90._BasicFunctions.gbHatLizenzChargenverwaltung
        Return Basic.BasicFunctions.HatLizenzChargenverwaltung(CType(man, Sagede.OfficeLine.Interop90.Mandant).GetRealObject)
    End Function

    ''' <summary>
    ''' Gibt zurück, ob eine Lizenz für die belnetor Chargenverwaltung vorhanden ist oder nicht. (Mit Dialog)
    ''' </summary>
    ''' <param name="man">Das gewünschte Mandant-Objekt</param>
    ''' <returns>True, falls Lizenz vorhanden, false sonst.</returns>
    Public Function gbHatLizenzChargenverwaltungDlg(ByVal man As OLSysIInterop90.Mandant) As Boolean Implements abaISerienNr90._BasicFunctions.gbHatLizenzChargenverwaltungDlg
        ' Dialog variant. Keep calls without UI on gbHatLizenzChargenverwaltung.
        Return Basic.BasicFunctions.HatLizenzChargenverwaltungDlg(CType(man, Sagede.OfficeLine.Interop90.Mandant).GetRealObject)
    End Function

    ''' <summary>
    ''' Gibt zurück, ob eine Lizenz für die belnetor Palettenetikettierung vorhanden ist oder nicht.
    ''' </summary>
    ''' <param name="man">Das gewünschte Mandant-Objekt</param>
    ''' <returns>True, falls Lizenz vorhanden, false sonst.</returns>
    Public Function gbHatLizenzPalettenetikettierung(ByVal man As OLSysIInterop90.Mandant) As Boolean Implements abaISerienNr90._BasicFunctions.gbHatLizenzPalettenetikettierung
        Return Basic.BasicFunctions.HatLizenzPalettenetikettierung(CType(man, Sagede.OfficeLine.Interop90.Mandant).GetRealObject)
    End Function

    ''' <summary>
    ''' Gibt zurück, ob eine Lizenz für die belnetor Palettenetikettierung vorhanden ist oder nicht. (Mit Dialog)
    ''' </summary>
    ''' <param name="man">Das gewünschte Mandant-Objekt</param>
    ''' <returns>True, falls Lizenz vorhanden, false sonst.</returns>
    Public Function gbHatLizenzPalettenetikettierungDlg(ByVal man As OLSysIInterop90.Mandant) As Boolean Implements abaISerienNr90._BasicFunctions.gbHatLizenzPalettenetikettierungDlg
        ' Dialog variant. Keep calls without UI on gbHatLizenzPalettenetikettierung.
        Return Basic.BasicFunctions.HatLizenzPalettenetikettierungDlg(CType(man, Sagede.OfficeLine.Interop90.Mandant).GetRealObject)
    End Function

    ''' <summary>
    ''' Gibt zurück, ob eine Lizenz für die belnetor Seriennummernverwaltung vorhanden ist oder nicht.
    ''' </summary>
    ''' <param name="man">Das gewünschte Mandant-Objekt</param>
    ''' <returns>True, falls Lizenz vorhanden, false sonst.</returns>
    Public Function gbHatLizenzSeriennummernverwaltung(ByVal man As OLSysIInterop90.Mandant) As Boolean Implements abaISerienNr90._BasicFunctions.gbHatLizenzSeriennummernverwaltung
        Return Basic.BasicFunctions.HatLizenzSeriennummernverwaltung(CType(man, Sagede.OfficeLine.Interop90.Mandant).GetRealObject)
    End Function

    ''' <summary>
    ''' Gibt zurück, ob eine Lizenz für die belnetor Seriennummernverwaltung vorhanden ist oder nicht. (Mit Dialog)
    ''' </summary>
    ''' <param name="man">Das gewünschte Mandant-Objekt</param>
    ''' <returns>True, falls Lizenz vorhanden, false sonst.</returns>
    Public Function gbHatLizenzSeriennummernverwaltungDlg(ByVal man As OLSysIInterop90.Mandant) As Boolean Implements abaISerienNr90._BasicFunctions.gbHatLizenzSeriennummernverwaltungDlg
        ' Dialog variant. Keep calls without UI on gbHatLizenzSeriennummernverwaltung.
        Return Basic.BasicFunctions.HatLizenzSeriennummernverwaltungDlg(CType(man, Sagede.OfficeLine.Interop90.Mandant).GetRealObject)
    End Function

    ''' <summary>
    ''' Returns True with no Mandant and no licence lookup. The licence-based answer comes from
    ''' gbHatLizenzPalettenverwaltung.
    ''' </summary>
    Public Function gbHatPalettenverwaltung() As Boolean Implements abaISerienNr90._BasicFunctions.gbHatPalettenverwaltung
        Return True
    End Function

    ''' <summary>
    ''' Returns true, if the specified serial number exists
    ''' </summary>
    Public ReadOnly Property gbSeriennummerExist(ByVal man As OLSysIInterop90.Mandant, ByVal artikel As String, ByVal auspraegungId As Integer, ByVal seriennummer As String) As Boolean Implements abaISerienNr90._BasicFunctions.gbSeriennummerExist
        Get
            ' Every string coming in from COM goes through HandleString before it is
            ' forwarded. A new string parameter needs the same call.
            COMInteropHelper.HandleString(artikel)
            COMInteropHelper.HandleString(seriennummer)

            ' This is a parameterised read-only property, not a function, so COM callers read
            ' it with arguments. It forwards to Basic.BasicFunctions, while the goods-input
            ' members use Seriennummern.BasicFunctions.
            Return Basic.BasicFunctions.SeriennummerExist(CType(man, Sagede.OfficeLine.Interop90.Mandant).GetRealObject, artikel, auspraegungId, seriennummer)
        End Get
    End Property

    ''' <summary>
    ''' Returns true, if the specified serial number has goods input of the specified article/variant with the specified goods-input-serial number.
    ''' </summary>
    Public Function gbSeriennummernWareneinsatzVorhanden(ByVal man As OLSysIInterop90.Mandant, ByVal artikel As String, ByVal auspraegungId As Integer, ByVal seriennummer As String, ByVal weArtikel As String, ByVal weAuspraegungId As Integer, ByVal weSeriennummer As String) As Boolean Implements abaISerienNr90._BasicFunctions.gbSeriennummernWareneinsatzVorhanden
        COMInteropHelper.HandleString(artikel)
        COMInteropHelper.HandleString(seriennummer)
        COMInteropHelper.HandleString(weArtikel)
        COMInteropHelper.HandleString(weSeriennummer)

        ' Article, variant and serial number identify the sales side. The three "we" arguments
        ' identify the goods-input side, and both triples are passed unchanged in that order.
        Return Seriennummern.BasicFunctions.SeriennummernWareneinsatzVorhanden(CType(man, Sagede.OfficeLine.Interop90.Mandant).GetRealObject, artikel, auspraegungId, seriennummer, weArtikel, weAuspraegungId, weSeriennummer)
    End Function

    ''' <summary>
    ''' Inserts a goods input serial number object for the specified sales serial number (from the article) with the specified purchase serial number (on the specified purchase article).
    ''' </summary>
    Public Function gbInsertWareneinsatzSeriennummer(ByVal man As OLSysIInterop90.Mandant, ByVal artikel As String, ByVal auspraegungId As Integer, ByVal seriennummer As String, ByVal weArtikel As String, ByVal weAuspraegungId As Integer, ByVal weSeriennummer As String, ByVal datum As Date, ByVal bemerkungen As String) As Boolean Implements abaISerienNr90._BasicFunctions.gbInsertWareneinsatzSeriennummer
        COMInteropHelper.HandleString(artikel)
        COMInteropHelper.HandleString(seriennummer)
        COMInteropHelper.HandleString(weArtikel)
        COMInteropHelper.HandleString(weSeriennummer)
        COMInteropHelper.HandleString(bemerkungen)

        ' The goods-input object is built and inserted with the same Mandant. The builder
        ' takes bemerkungen before datum, so this order differs from the COM signature on
        ' purpose.
        Return Seriennummern.BasicFunctions.InsertWareneinsatzSeriennummer(CType(man, Sagede.OfficeLine.Interop90.Mandant).GetRealObject, Seriennummern.BasicFunctions.BuildWareneinsatzSeriennummerObject(CType(man, Sagede.OfficeLine.Interop90.Mandant).GetRealObject, artikel, auspraegungId, seriennummer, weArtikel, weAuspraegungId, weSeriennummer, bemerkungen, datum))
    End Function

    ''' <summary>
    ''' Gibt für einen Lieferantenrechungs-Beleg oder Belegposition die Problematik zurück, ob für alle Positionen der Seriennummerneinkauf gegeben ist..
    ''' </summary>
    ''' <param name="man">Das gewünschte Mandant-Objekt</param>
    ''' <param name="kennzeichen">Das Kennzeichen des Beleges oder der Belegposition</param>
    ''' <returns>True, falls Seriennummerneinkauf gesetzt, false sonst</returns>
    Public Function gbBelegartMitSeriennummernDialog(ByVal man As OLSysIInterop90.Mandant, ByVal kennzeichen As String, ByVal lAbfErfassungsart As OLAbfITool90.AbfErfassungsart) As Boolean Implements abaISerienNr90._BasicFunctions.gbBelegartMitSeriennummernDialog
        COMInteropHelper.HandleString(kennzeichen)
        ' lAbfErfassungsart is passed through unchanged. Only kennzeichen needs string
        ' handling.
        Return Seriennummern.BasicFunctions.BelegartMitSeriennummernDialog(CType(man, Sagede.OfficeLine.Interop90.Mandant).GetRealObject, kennzeichen, lAbfErfassungsart)
    End Function

    ''' <summary>
    ''' Gibt für FreigabeStatus den entsprechenden Text zurück. (Long)
    ''' </summary>
    ''' <param name="nFreigabeStatus">Der Freigabestatus</param>
    ''' <returns>Die Bezeichnung zum Freigabestatus</returns>
    Public Function gsFreigabeStatusBezeichnung(ByVal oMan As OLSysIInterop90.Mandant, ByVal nFreigabeStatus As abaIRueckBasic90.abaFREIGABE_STATUS, ByVal bShortValue As Boolean) As String Implements abaISerienNr90._BasicFunctions.gsFreigabeStatusBezeichnung
        ' bShortValue is forwarded as given and chooses which text the called function
        ' returns. No string handling is needed because no string comes in.
        Return Basic.BasicFunctions.FreigabeStatusBezeichnung(CType(oMan, Sagede.OfficeLine.Interop90.Mandant).GetRealObject, nFreigabeStatus, bShortValue)
    End Function

    Public Function gnFreigabeStatusSeriennummer(ByVal oMan As OLSysIInterop90.Mandant, ByVal sArtikel As String, ByVal lAuspraegungID As Integer, ByVal sSeriennummer As String) As abaIRueckBasic90.abaFREIGABE_STATUS Implements abaISerienNr90._BasicFunctions.gnFreigabeStatusSeriennummer
        COMInteropHelper.HandleString(sArtikel)
        COMInteropHelper.HandleString(sSeriennummer)
        ' The status comes from the Seriennummern functions, while the text for a status comes
        ' from Basic.BasicFunctions.
        Return Seriennummern.BasicFunctions.GetFreigabeStatusSeriennummer(CType(oMan, Sagede.OfficeLine.Interop90.Mandant).GetRealObject, sArtikel, lAuspraegungID, sSeriennummer)
    End Function

    ''' <summary>
    ''' sArtikel, lAuspraegungID and sSeriennummer are ByRef outputs filled from
    ''' sArtSeriennummer. Their incoming string values are still passed through HandleString
    ''' first.
    ''' </summary>
    Public Sub gArtSeriennummer2ArtikelSeriennummer(ByVal sArtSeriennummer As String, ByRef sArtikel As String, ByRef lAuspraegungID As Integer, ByRef sSeriennummer As String) Implements abaISerienNr90._BasicFunctions.gArtSeriennummer2ArtikelSeriennummer
        COMInteropHelper.HandleString(sArtSeriennummer)
        COMInteropHelper.HandleString(sArtikel)
        COMInteropHelper.HandleString(sSeriennummer)
        Seriennummern.BasicFunctions.ArtSeriennummer2ArtikelSeriennummer(sArtSeriennummer, sArtikel, lAuspraegungID, sSeriennummer)
    End Sub

    Public Function gsArtikelSeriennummer2ArtSeriennummer(ByVal sArtikel As String, ByVal lAuspraegungID As Integer, ByVal sSeriennummer As String) As String Implements abaISerienNr90._BasicFunctions.gsArtikelSeriennummer2ArtSeriennummer
        COMInteropHelper.HandleString(sArtikel)
        COMInteropHelper.HandleString(sSeriennummer)
        ' This is the reverse of gArtSeriennummer2ArtikelSeriennummer, building the combined
        ' value from article, variant and serial number.
        Return Seriennummern.BasicFunctions.ArtikelSeriennummer2ArtSeriennummer(sArtikel, lAuspraegungID, sSeriennummer)
    End Function

    ''' <summary>
    ''' lAuspraegungID defaults to 0 when a COM caller omits it. That 0 is forwarded unchanged.
    ''' </summary>
    Public Function gsArtSeriennummerFillUpAuspraegungID(ByVal sArtSeriennummerOld As String, Optional ByVal lAuspraegungID As Integer = 0) As String Implements abaISerienNr90._BasicFunctions.gsArtSeriennummerFillUpAuspraegungID
        COMInteropHelper.HandleString(sArtSeriennummerOld)
        Return Seriennummern.BasicFunctions.ArtSeriennummerFillUpAuspraegungId(sArtSeriennummerOld, lAuspraegungID)
    End Function

#End Region

End Class
