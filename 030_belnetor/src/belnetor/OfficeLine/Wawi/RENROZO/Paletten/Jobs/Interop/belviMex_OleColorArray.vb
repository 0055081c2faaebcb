' Exposes label configuration reading, refreshing and saving to COM clients by forwarding each
' call to the provider type EtikettenConfigDataProvider, called through its type name. Incoming
' COM arguments are unwrapped with DirectCast to this program's interop wrapper types and then
' GetRealObject, and string arguments are passed through HandleString first. Configurations
' returned by the provider are wrapped in new EtikettenConfig COM objects. The later Refresh, Save
' and Set calls take such a wrapper back and unwrap it the same way, so a config should be
' obtained from goGetConfig, goGetConfigWithMandantDefaults or ReadConfig before those calls.
' EtikettenEnum only holds and returns a wrapped .NET object.
Option Strict Off

Namespace belnetor.OfficeLine.Wawi.RENROZO.Paletten.Jobs.Interop


    ''' <summary>
    ''' ClassInterfaceType.None stops .NET from generating a class interface, so COM clients see
    ''' _EtikettenConfigData as the default interface. The ProgId and Guid identify the class in the
    ''' COM registration, and changing either breaks clients that were built against the registered
    ''' values.
    ''' </summary>
    <System.Runtime.InteropServices.ProgIdAttribute("belviMex.EtikettenConfigData"), System.Runtime.InteropServices.ComDefaultInterface(GetType(belviMex._EtikettenConfigData)), System.Runtime.InteropServices.Guid("5a2b45fb-0bfd-42e3-8b31-84d338991095"), System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.None)> Public Class EtikettenConfigData
        Implements belviMex.EtikettenConfigData


        ''' <summary>
        ''' Provider instance held for GetRealObject, which hands it back to .NET code that receives
        ''' this wrapper.
        ''' </summary>
        Private _realObject As belnetor.OfficeLine.Wawi.RENROZO.Paletten.EtikettenConfigDataProvider

        ''' <summary>
        ''' Konstruktor 
        ''' </summary>
        Public Sub New()
            ' COM activation by ProgId needs a public parameterless constructor, and that
            ' constructor creates a fresh provider here.
            _realObject = New belnetor.OfficeLine.Wawi.RENROZO.Paletten.EtikettenConfigDataProvider
        End Sub

        ''' <summary>
        ''' Konstruktor
        ''' </summary>
        ''' <param name="realObject">Echtes Objekt</param>
        Public Sub New(ByVal realObject As belnetor.OfficeLine.Wawi.RENROZO.Paletten.EtikettenConfigDataProvider)
            ' No check for Nothing is made, so a Nothing argument is stored and later returned by
            ' GetRealObject.
            _realObject = realObject
        End Sub

        ''' <summary>
        ''' Gibt das echte Objekt zurück
        ''' </summary>

        Public Function GetRealObject() As belnetor.OfficeLine.Wawi.RENROZO.Paletten.EtikettenConfigDataProvider
            Return _realObject
        End Function


        ''' <summary>
        ''' Lesen der Etikettenkonfiguration für stückgenaue Scanung
        ''' </summary>
        ''' <param name="man">Mandant</param>
        ''' <param name="mitClientEinstellungen">etzte Benutzereinstellungen mit berücksichtigen</param>
        ''' <remarks>Verwendete Tabellen: 
        ''' RENROZO_Etikettenaufbau
        ''' </remarks>
        Public Function goGetConfig(ByVal man As OLSysIInterop90.Mandant, ByVal artikelnummer As String, ByVal auspraegungId As Integer, ByVal kto As String, ByVal mitClientEinstellungen As Boolean) As belviMex.EtikettenConfig Implements belviMex._EtikettenConfigData.goGetConfig

            ' Every string parameter of this class is passed through HandleString before it is
            ' forwarded to the provider; keep that step when adding string arguments.
            Sagede.Core.Tools.COMInteropHelper.HandleString(artikelnummer)

            Sagede.Core.Tools.COMInteropHelper.HandleString(kto)

            ' The DirectCast throws InvalidCastException if the COM client passes a Mandant that
            ' is not the Sagede.OfficeLine.Interop90 wrapper, because only that type supplies
            ' GetRealObject with the .NET Mandant. This uses the five-argument GetConfig overload.
            Dim retVal As belnetor.OfficeLine.Wawi.RENROZO.Basic.EtikettenConfig = belnetor.OfficeLine.Wawi.RENROZO.Paletten.EtikettenConfigDataProvider.GetConfig(DirectCast(man, Sagede.OfficeLine.Interop90.Mandant).GetRealObject, artikelnummer, auspraegungId, kto, mitClientEinstellungen)
            ' A missing configuration reaches COM as Nothing instead of an empty wrapper, so
            ' callers must test the result before use.
            If retVal Is Nothing Then Return Nothing
            ' The .NET config is wrapped so that later calls such as RefreshConfigKto or
            ' SaveConfigArtikel can unwrap it with DirectCast to EtikettenConfig.
            Return New EtikettenConfig(retVal)

        End Function

        ''' <summary>
        ''' Lesen der Etikettenkonfiguration für stückgenaue Scanung
        ''' </summary>
        ''' <param name="man">Mandant</param>
        ''' <param name="mitClientEinstellungen">etzte Benutzereinstellungen mit berücksichtigen</param>
        ''' <remarks>Verwendete Tabellen: 
        ''' RENROZO_Etikettenaufbau
        ''' </remarks>
        Public Function goGetConfigWithMandantDefaults(ByVal man As OLSysIInterop90.Mandant, ByVal artikelnummer As String, ByVal auspraegungId As Integer, ByVal kto As String, ByVal mitClientEinstellungen As Boolean) As belviMex.EtikettenConfig Implements belviMex._EtikettenConfigData.goGetConfigWithMandantDefaults

            Sagede.Core.Tools.COMInteropHelper.HandleString(artikelnummer)

            Sagede.Core.Tools.COMInteropHelper.HandleString(kto)

            ' This differs from goGetConfig only in calling the six-argument GetConfig overload
            ' with an extra True before mitClientEinstellungen. Null handling and wrapping of the
            ' result are the same.
            Dim retVal As belnetor.OfficeLine.Wawi.RENROZO.Basic.EtikettenConfig = belnetor.OfficeLine.Wawi.RENROZO.Paletten.EtikettenConfigDataProvider.GetConfig(DirectCast(man, Sagede.OfficeLine.Interop90.Mandant).GetRealObject, artikelnummer, auspraegungId, kto, True, mitClientEinstellungen)
            If retVal Is Nothing Then Return Nothing
            Return New EtikettenConfig(retVal)

        End Function

        ''' <summary>
        ''' Aktualisieren der Etikettenkonfiguration kontospezifischer Daten (Artikelbeschreffrung, Barcode)
        ''' </summary>
        Public Sub RefreshConfigKto(ByVal man As OLSysIInterop90.Mandant, ByVal config As belviMex.EtikettenConfig, ByVal kto As String) Implements belviMex._EtikettenConfigData.RefreshConfigKto

            Sagede.Core.Tools.COMInteropHelper.HandleString(kto)

            ' config must be the EtikettenConfig wrapper from this namespace, as returned by the
            ' reading methods. Any other implementation of the COM interface fails at the
            ' DirectCast with InvalidCastException.
            belnetor.OfficeLine.Wawi.RENROZO.Paletten.EtikettenConfigDataProvider.RefreshConfigKonto(DirectCast(man, Sagede.OfficeLine.Interop90.Mandant).GetRealObject, DirectCast(config, EtikettenConfig).GetRealObject, kto)

        End Sub

        ''' <summary>
        ''' Speichern der artikelbezogenen Daten (Gewicht, standardsetzungen)
        ''' </summary>
        Public Sub SaveConfigArtikel(ByVal man As OLSysIInterop90.Mandant, ByVal config As belviMex.EtikettenConfig) Implements belviMex._EtikettenConfigData.SaveConfigArtikel

            ' Returns nothing to the COM caller, so an exception thrown by the provider reaches
            ' COM only as an error result. The same unwrapping rules as RefreshConfigKto apply to
            ' man and config.
            belnetor.OfficeLine.Wawi.RENROZO.Paletten.EtikettenConfigDataProvider.SaveConfigArtikel(DirectCast(man, Sagede.OfficeLine.Interop90.Mandant).GetRealObject, DirectCast(config, EtikettenConfig).GetRealObject)

        End Sub

        ''' <summary>
        ''' Gewicht speichern
        ''' </summary>
        ''' <param name="man">Mandant</param>
        ''' <param name="config">Config</param>
        Public Sub SaveGewicht(ByVal man As OLSysIInterop90.Mandant, ByVal config As belviMex.EtikettenConfig) Implements belviMex._EtikettenConfigData.SaveGewicht

            ' Forwards to the provider's SaveGewicht with the same unwrapped Mandant and config.
            ' Success is reported only by the absence of an error.
            belnetor.OfficeLine.Wawi.RENROZO.Paletten.EtikettenConfigDataProvider.SaveGewicht(DirectCast(man, Sagede.OfficeLine.Interop90.Mandant).GetRealObject, DirectCast(config, EtikettenConfig).GetRealObject)

        End Sub

        ''' <summary>
        ''' Speichern der kontobezogenen Daten (Barcode)
        ''' </summary>
        ''' <param name="man">Mandant</param>
        ''' <param name="config">Config</param>
        Public Sub SaveConfigKto(ByVal man As OLSysIInterop90.Mandant, ByVal config As belviMex.EtikettenConfig) Implements belviMex._EtikettenConfigData.SaveConfigKto

            ' The C# provider method is named SaveConfigKonto, while the COM name is
            ' SaveConfigKto. The arguments are unwrapped as in SaveConfigArtikel.
            belnetor.OfficeLine.Wawi.RENROZO.Paletten.EtikettenConfigDataProvider.SaveConfigKonto(DirectCast(man, Sagede.OfficeLine.Interop90.Mandant).GetRealObject, DirectCast(config, EtikettenConfig).GetRealObject)

        End Sub

        ''' <summary>
        ''' Ladungsträger setzen
        ''' </summary>
        ''' <param name="man">Mandant</param>
        ''' <param name="config">Config</param>
        ''' <param name="oLt">Ladungsträger</param>
        Public Function bSetLadungstraeger(ByVal man As OLSysIInterop90.Mandant, ByVal config As belviMex.EtikettenConfig, ByVal oLt As lorroNix.jallaRexPos) As Boolean Implements belviMex._EtikettenConfigData.bSetLadungstraeger

            ' oLt must be the jallaRexPos wrapper from the
            ' belnetor.OfficeLine.Wawi.RENROZO.Paletten.Interop namespace, because it is unwrapped by
            ' DirectCast before the call.
            Return belnetor.OfficeLine.Wawi.RENROZO.Paletten.EtikettenConfigDataProvider.SetLadungstraeger(DirectCast(man, Sagede.OfficeLine.Interop90.Mandant).GetRealObject, DirectCast(config, EtikettenConfig).GetRealObject, DirectCast(oLt, belnetor.OfficeLine.Wawi.RENROZO.Paletten.Interop.jallaRexPos).GetRealObject)

        End Function

        ''' <summary>
        ''' Ladungsträger setzen
        ''' </summary>
        ''' <param name="man">Mandant</param>
        ''' <param name="config">Config</param>
        ''' <param name="sKennzeichen">Kennzeichen des Ladungsträgers</param>
        Public Function bSetLadungstraeger2(ByVal man As OLSysIInterop90.Mandant, ByVal config As belviMex.EtikettenConfig, ByVal sKennzeichen As String) As Boolean Implements belviMex._EtikettenConfigData.bSetLadungstraeger2

            ' This variant takes the carrier as a key string instead of a jallaRexPos object, so
            ' no third wrapper has to be unwrapped. The provider's Boolean result is passed
            ' straight back to COM.
            Sagede.Core.Tools.COMInteropHelper.HandleString(sKennzeichen)

            Return belnetor.OfficeLine.Wawi.RENROZO.Paletten.EtikettenConfigDataProvider.SetLadungstraeger2(DirectCast(man, Sagede.OfficeLine.Interop90.Mandant).GetRealObject, DirectCast(config, EtikettenConfig).GetRealObject, sKennzeichen)

        End Function

        ''' <summary>
        ''' Lagentrenner setzen
        ''' </summary>
        ''' <param name="man">Mandant</param>
        ''' <param name="config">Config</param>
        ''' <param name="colLt">Lagentrennerkollektion</param>
        Public Function bSetLagentrenner(ByVal man As OLSysIInterop90.Mandant, ByVal config As belviMex.EtikettenConfig, ByVal colLt As lorroNix.jallaRexCol) As Boolean Implements belviMex._EtikettenConfigData.bSetLagentrenner

            ' colLt is unwrapped the same way, so the collection must come from the
            ' jallaRexCol wrapper of that namespace.
            Return belnetor.OfficeLine.Wawi.RENROZO.Paletten.EtikettenConfigDataProvider.SetLagentrenner(DirectCast(man, Sagede.OfficeLine.Interop90.Mandant).GetRealObject, DirectCast(config, EtikettenConfig).GetRealObject, DirectCast(colLt, belnetor.OfficeLine.Wawi.RENROZO.Paletten.Interop.jallaRexCol).GetRealObject)
        End Function

        ''' <summary>
        ''' Lagentrenner setzen
        ''' </summary>
        ''' <param name="man">Mandant</param>
        ''' <param name="config">Config</param>
        ''' <param name="sKennzeichen">Kennzeichen des Ladungsträgers</param>
        Public Function bSetLagentrenner2(ByVal man As OLSysIInterop90.Mandant, ByVal config As belviMex.EtikettenConfig, ByVal sKennzeichen As String) As Boolean Implements belviMex._EtikettenConfigData.bSetLagentrenner2

            ' This works like bSetLadungstraeger2 but forwards to SetLagentrenner2, again taking a
            ' key string instead of a collection wrapper.
            Sagede.Core.Tools.COMInteropHelper.HandleString(sKennzeichen)

            Return belnetor.OfficeLine.Wawi.RENROZO.Paletten.EtikettenConfigDataProvider.SetLagentrenner2(DirectCast(man, Sagede.OfficeLine.Interop90.Mandant).GetRealObject, DirectCast(config, EtikettenConfig).GetRealObject, sKennzeichen)

        End Function

        ''' <summary>
        ''' Lesen der Etikettenkonfiguration nur kontobezogen
        ''' </summary>
        '''<param name="Man">Mandant</param>
        '''<param name="Artikelnummer">Artikelnummer</param>
        '''<param name="AuspraegungId">AuspraegungId</param>
        '''<param name="Kto">Konto</param>
        '''<remarks>Verwendete Tabellen: RENROZO_Etikettenaufbau
        ''' </remarks>
        Public Function ReadConfig(ByVal Man As OLSysIInterop90.Mandant, ByVal Artikelnummer As String, ByVal AuspraegungId As Integer, ByVal Kto As String) As belviMex.EtikettenConfig Implements belviMex._EtikettenConfigData.ReadConfig

            Sagede.Core.Tools.COMInteropHelper.HandleString(Artikelnummer)

            Sagede.Core.Tools.COMInteropHelper.HandleString(Kto)

            ' Calls the four-argument ReadConfigKonto, which takes no client-settings flag, unlike
            ' the two goGetConfig methods. A Nothing result is again returned as Nothing rather
            ' than wrapped.
            Dim retVal As belnetor.OfficeLine.Wawi.RENROZO.Basic.EtikettenConfig = belnetor.OfficeLine.Wawi.RENROZO.Paletten.EtikettenConfigDataProvider.ReadConfigKonto(DirectCast(Man, Sagede.OfficeLine.Interop90.Mandant).GetRealObject, Artikelnummer, AuspraegungId, Kto)
            If retVal Is Nothing Then Return Nothing
            Return New EtikettenConfig(retVal)

        End Function

    End Class

    ''' <summary>
    ''' Has no parameterless constructor, so COM clients cannot create it by ProgId. Instances only
    ''' come from .NET code that wraps an existing object through the constructor below.
    ''' </summary>
    <System.Runtime.InteropServices.ProgIdAttribute("belviMex.EtikettenEnum"), System.Runtime.InteropServices.ComDefaultInterface(GetType(belviMex._EtikettenEnum)), System.Runtime.InteropServices.Guid("d978730c-1169-4cac-a64f-d26bc5862aa7"), System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.None)> Public Class EtikettenEnum
        Implements belviMex.EtikettenEnum


        ''' <summary>
        ''' This is the .NET object being wrapped, and it is never replaced after construction.
        ''' </summary>
        Private _realObject As belnetor.OfficeLine.Wawi.RENROZO.Paletten.Jobs.EtikettenEnum

        ''' <summary>
        ''' Konstruktor
        ''' </summary>
        ''' <param name="realObject">Echtes Objekt</param>
        Public Sub New(ByVal realObject As belnetor.OfficeLine.Wawi.RENROZO.Paletten.Jobs.EtikettenEnum)
            ' The argument is stored without a check, so a Nothing argument is kept as is.
            _realObject = realObject
        End Sub

        ''' <summary>
        ''' Gibt das echte Objekt zurück
        ''' </summary>

        Public Function GetRealObject() As belnetor.OfficeLine.Wawi.RENROZO.Paletten.Jobs.EtikettenEnum
            ' Lets .NET code that receives this wrapper through COM get the underlying object
            ' back, in the same pattern the other wrappers use with GetRealObject.
            Return _realObject
        End Function

    End Class


End Namespace
