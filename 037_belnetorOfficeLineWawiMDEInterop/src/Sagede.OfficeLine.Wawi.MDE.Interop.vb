' Exposes one warehouse-terminal document from the engine to COM clients. Every property and
' method forwards to the single engine object held in _realObject, and no state is kept outside
' it. Engine events are caught through WithEvents handlers and raised again as COM events with
' simpler parameter lists. Engine objects returned to the caller (master and target documents,
' positions, error and property collections, the semaphore) are wrapped in new interop objects on
' each access. Interop objects passed in by the caller are unwrapped with DirectCast plus
' GetRealObject before they reach the engine.
Imports Sagede.OfficeLine.Interop90

''' <summary>
''' COM-visible wrapper that passes every member on to one engine MdeBeleg. ClassInterfaceType.None
''' means COM clients see only the belteBex._MdeBeleg interface. ComSourceInterfaces exposes the
''' __MdeBeleg events. Any new public member must also be declared on the interface, or COM cannot
''' reach it.
''' </summary>
<System.Runtime.InteropServices.ProgId("belteBex.MdeBeleg")>
<System.Runtime.InteropServices.ComDefaultInterface(GetType(belteBex._MdeBeleg))>
<System.Runtime.InteropServices.ComSourceInterfaces(GetType(belteBex.__MdeBeleg))>
<System.Runtime.InteropServices.Guid("7368d97f-eda0-4be1-8260-328d28fea101")>
<System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.None)>
Public Class MdeBeleg
    Implements belteBex.MdeBeleg

    ''' <summary>
    ''' Each Handles clause below is bound to whatever object this WithEvents field holds, so every
    ''' engine event reaches COM through it. Several wrappers can share one engine object, because
    ''' getters such as oMdeMasterbeleg create a new wrapper around an existing engine object on
    ''' each read.
    ''' </summary>
    Private WithEvents _realObject As OfficeLine.Wawi.MDE.MdeBeleg
    ''' <summary>
    ''' Parameterless constructor used when COM creates the class by its ProgId; it always starts
    ''' with a fresh engine document.
    ''' </summary>
    Public Sub New()
        _realObject = New OfficeLine.Wawi.MDE.MdeBeleg()
    End Sub
    ''' <summary>
    ''' Wraps an engine document that already exists. Nothing is not checked here, and every caller
    ''' in this class tests the engine result for Nothing before calling this constructor.
    ''' </summary>
    Public Sub New(ByVal realObject As OfficeLine.Wawi.MDE.MdeBeleg)
        _realObject = realObject
    End Sub
    ''' <summary>
    ''' Lets other wrappers and the setters and methods below get back to the engine object when a
    ''' COM client passes this wrapper in, as CopyValues, bEqual and the oMdeMasterbeleg setter do.
    ''' </summary>
    Public Function GetRealObject() As OfficeLine.Wawi.MDE.MdeBeleg
        Return _realObject
    End Function


#Region "MeterEvents"
#Region "MeterInit"
    ''' <summary>
    ''' COM clients get the text and the step count taken from the engine's TaskMeterInitEventArgs;
    ''' for example, an engine init with MaxSteps 50 reaches COM as lCount = 50.
    ''' </summary>
    Public Event MeterInit(ByVal sText As String, ByVal lCount As Integer) Implements belteBex.__MdeBeleg_Event.MeterInit

    Private Sub _realObject_MeterInit(ByVal sender As Object, ByVal e As Sagede.OfficeLine.Engine.TaskMeterInitEventArgs) Handles _realObject.MeterInit
        RaiseEvent MeterInit(e.Message, e.MaxSteps)
    End Sub
#End Region
#Region "MeterUpdate"
    Public Event MeterUpdate() Implements belteBex.__MdeBeleg_Event.MeterUpdate

    ''' <summary>
    ''' The engine's TaskMeterUpdateEventArgs is dropped, so a COM client receives only a bare tick
    ''' with no progress data.
    ''' </summary>
    Private Sub _realObject_MeterUpdate(ByVal sender As Object, ByVal e As Sagede.OfficeLine.Engine.TaskMeterUpdateEventArgs) Handles _realObject.MeterUpdate
        RaiseEvent MeterUpdate()
    End Sub
#End Region
#Region "MeterRemove"
    Public Event MeterRemove() Implements belteBex.__MdeBeleg_Event.MeterRemove

    ''' <summary>
    ''' Relays the engine's MeterRemove with no arguments.
    ''' </summary>
    Private Sub _realObject_MeterRemove(ByVal sender As Object, ByVal e As System.EventArgs) Handles _realObject.MeterRemove
        RaiseEvent MeterRemove()
    End Sub
#End Region
#End Region

#Region "StatusEvents"
#Region "StatusInit"
    ''' <summary>
    ''' The COM name differs from the engine event it relays: the engine's StatusSet arrives here as
    ''' StatusInit, carrying only e.Message.
    ''' </summary>
    Public Event StatusInit(ByVal sText As String) Implements belteBex.__MdeBeleg_Event.StatusInit

    Private Sub _realObject_StatusInit(ByVal sender As Object, ByVal e As Sagede.OfficeLine.Engine.TaskStatusSetEventArgs) Handles _realObject.StatusSet
        RaiseEvent StatusInit(e.Message)
    End Sub
#End Region
#Region "StatusRemove"
    Public Event StatusRemove() Implements belteBex.__MdeBeleg_Event.StatusRemove

    ''' <summary>
    ''' The engine's StatusReset is relayed under the COM name StatusRemove.
    ''' </summary>
    Private Sub _realObject_StatusRemove(ByVal sender As Object, ByVal e As System.EventArgs) Handles _realObject.StatusReset
        RaiseEvent StatusRemove()
    End Sub
#End Region
#End Region

    Public Property sMachineID() As String Implements belteBex.MdeBeleg.sMachineID
        Get
            ' Reads pass the engine value through unchanged.
            Return _realObject.MachineID
        End Get
        Set(ByVal value As String)
            ' In every string property setter of this class, the incoming value goes through
            ' COMInteropHelper.HandleString first and is then assigned to the engine; a new string
            ' setter should keep that order.
            Sagede.Core.Tools.COMInteropHelper.HandleString(value)

            _realObject.MachineID = value
        End Set
    End Property
    Public ReadOnly Property lSessionID() As Integer Implements belteBex.MdeBeleg.lSessionID
        Get
            ' Read-only for COM; the session ID can only come from the engine side.
            Return _realObject.SessionId
        End Get
    End Property
    Public ReadOnly Property sMdeBelID() As String Implements belteBex.MdeBeleg.sMdeBelID
        Get
            ' The engine's MdeBelID reaches COM as text. bLoad takes the ID as text and parses it
            ' back with Long.TryParse, so a numeric ID such as 4711 round-trips as "4711".
            Return _realObject.MdeBelID.ToString
        End Get
    End Property
    ''' <summary>
    ''' Short marshals as a 16-bit COM integer, so the year must lie within -32768..32767;
    ''' bInitialize takes the year in the same type.
    ''' </summary>
    Public Property nBelegjahr() As Short Implements belteBex.MdeBeleg.nBelegjahr
        Get
            Return _realObject.Belegjahr
        End Get
        Set(ByVal value As Short)
            _realObject.Belegjahr = value
        End Set
    End Property
    ''' <summary>
    ''' Result type is Object because the container wrapper is created late-bound by name. Each read
    ''' creates a new object around the engine's LadungstraegerContainer.
    ''' </summary>
    Public ReadOnly Property goLadungstraegerContainer() As Object Implements belteBex.MdeBeleg.goLadungstraegerContainer
        Get
            ' Without HatRENROZO there is no load carrier container, and COM clients get Nothing.
            If OfficeLine.Wawi.MDE.MdeBasicFunctions.HatRENROZO Then
                ' The string follows the .NET "type, assembly" form and is resolved only at run
                ' time, so the compiler does not check it. Renaming either part breaks this getter
                ' only when it is called.
                Dim className As String = "belnetor.OfficeLine.Wawi.RENROZO.Paletten.Interop, belnetor.OfficeLine.Wawi.RENROZO.Paletten.Interop.jallaRexCon"
                Return belnetor.OfficeLine.Integration.ObjectFactory.Create(className, New Object() {_realObject.LadungstraegerContainer})
            Else
                Return Nothing
            End If
        End Get
    End Property
    Public Property sInBearbeitung() As String Implements belteBex.MdeBeleg.sInBearbeitung
        Get
            Return _realObject.InBearbeitung
        End Get
        Set(ByVal value As String)
            Sagede.Core.Tools.COMInteropHelper.HandleString(value)

            _realObject.InBearbeitung = value
        End Set
    End Property
    ''' <summary>
    ''' Each read creates a new wrapper, so two reads give two distinct COM objects over the same
    ''' engine master document. Reference comparison of the results on the COM side says nothing
    ''' about the underlying document.
    ''' </summary>
    Public Property oMdeMasterbeleg() As belteBex.MdeBeleg Implements belteBex.MdeBeleg.oMdeMasterbeleg
        Get
            Dim result As OfficeLine.Wawi.MDE.MdeBeleg
            result = _realObject.MdeMasterbeleg
            If result Is Nothing Then
                Return Nothing
            Else
                Return New MdeBeleg(result)
            End If
        End Get
        Set(ByVal value As belteBex.MdeBeleg)
            ' Assigning Nothing clears the engine master.
            If value Is Nothing Then
                _realObject.MdeMasterbeleg = Nothing
            Else
                ' value must be this class. Any other implementation of belteBex.MdeBeleg fails
                ' the DirectCast with InvalidCastException. Nothing clears the master instead.
                _realObject.MdeMasterbeleg = DirectCast(value, MdeBeleg).GetRealObject()
            End If
        End Set
    End Property
    Public ReadOnly Property glAenderungsNr() As Integer Implements belteBex.MdeBeleg.glAenderungsNr
        Get
            ' Read-only change counter from the engine; bLoad receives a change number as its last
            ' argument.
            Return _realObject.AenderungsNummer
        End Get
    End Property
    Public ReadOnly Property oErrors() As OLSysIInterop90.ErrorCollection Implements belteBex.MdeBeleg.oErrors
        Get
            ' A missing engine collection reaches COM as Nothing rather than as an empty wrapper;
            ' otherwise each read wraps the engine Errors in a new ErrorCollection.
            If _realObject.Errors Is Nothing Then
                Return Nothing
            Else
                Return New Sagede.OfficeLine.Interop90.ErrorCollection(_realObject.Errors)
            End If
        End Get
    End Property
    Public Property sMdeBelegKennzeichen() As String Implements belteBex.MdeBeleg.sMdeBelegKennzeichen
        Get
            Return _realObject.MdeBelegKennzeichen
        End Get
        Set(ByVal value As String)
            Sagede.Core.Tools.COMInteropHelper.HandleString(value)

            _realObject.MdeBelegKennzeichen = value
        End Set
    End Property
    Public Property sMdeBelegart() As String Implements belteBex.MdeBeleg.sMdeBelegart
        Get
            Return _realObject.MdeBelegArt
        End Get
        Set(ByVal value As String)
            Sagede.Core.Tools.COMInteropHelper.HandleString(value)

            _realObject.MdeBelegArt = value
        End Set
    End Property
    Public Property sBelegkennzeichen() As String Implements belteBex.MdeBeleg.sBelegkennzeichen
        Get
            Return _realObject.Belegkennzeichen
        End Get
        Set(ByVal value As String)
            Sagede.Core.Tools.COMInteropHelper.HandleString(value)

            _realObject.Belegkennzeichen = value
        End Set
    End Property
    Public Property sBelegart() As String Implements belteBex.MdeBeleg.sBelegart
        Get
            Return _realObject.Belegart
        End Get
        Set(ByVal value As String)
            Sagede.Core.Tools.COMInteropHelper.HandleString(value)

            _realObject.Belegart = value
        End Set
    End Property
    ''' <summary>
    ''' Integer is 32-bit here and marshals as a COM Long.
    ''' </summary>
    Public Property lVorgangID() As Integer Implements belteBex.MdeBeleg.lVorgangID
        Get
            Return _realObject.VorgangID
        End Get
        Set(ByVal value As Integer)
            _realObject.VorgangID = value
        End Set
    End Property
    Public Property lLagerJobID() As Integer Implements belteBex.MdeBeleg.lLagerJobID
        Get
            Return _realObject.LagerJobID
        End Get
        Set(ByVal value As Integer)
            _realObject.LagerJobID = value
        End Set
    End Property
    Public Property lFarbeID() As Integer Implements belteBex.MdeBeleg.lFarbeID
        Get
            Return _realObject.FarbeID
        End Get
        Set(ByVal value As Integer)
            _realObject.FarbeID = value
        End Set
    End Property
    Public Property sEmpfaenger() As String Implements belteBex.MdeBeleg.sEmpfaenger
        Get
            Return _realObject.Empfaenger
        End Get
        Set(ByVal value As String)
            Sagede.Core.Tools.COMInteropHelper.HandleString(value)

            _realObject.Empfaenger = value
        End Set
    End Property
    Public Property sEmpfaengerILN() As String Implements belteBex.MdeBeleg.sEmpfaengerILN
        Get
            Return _realObject.EmpfaengerILN
        End Get
        Set(ByVal value As String)
            Sagede.Core.Tools.COMInteropHelper.HandleString(value)

            _realObject.EmpfaengerILN = value
        End Set
    End Property
    ''' <summary>
    ''' Date marshals as a COM DATE value; the same holds for dtStatusdatum, dtLiefertermin and
    ''' dtEndtermin.
    ''' </summary>
    Public Property dtBelegdatum() As Date Implements belteBex.MdeBeleg.dtBelegdatum
        Get
            Return _realObject.Belegdatum
        End Get
        Set(ByVal value As Date)
            _realObject.Belegdatum = value
        End Set
    End Property
    Public Property sMdeErfasser() As String Implements belteBex.MdeBeleg.sMdeErfasser
        Get
            Return _realObject.MdeErfasser
        End Get
        Set(ByVal value As String)
            Sagede.Core.Tools.COMInteropHelper.HandleString(value)

            _realObject.MdeErfasser = value
        End Set
    End Property
    Public Property sBearbeiter() As String Implements belteBex.MdeBeleg.sBearbeiter
        Get
            Return _realObject.Bearbeiter
        End Get
        Set(ByVal value As String)
            Sagede.Core.Tools.COMInteropHelper.HandleString(value)

            _realObject.Bearbeiter = value
        End Set
    End Property
    Public Property sKostenstelle() As String Implements belteBex.MdeBeleg.sKostenstelle
        Get
            Return _realObject.Kostenstelle
        End Get
        Set(ByVal value As String)
            Sagede.Core.Tools.COMInteropHelper.HandleString(value)

            _realObject.Kostenstelle = value
        End Set
    End Property
    Public Property sKostentraeger() As String Implements belteBex.MdeBeleg.sKostentraeger
        Get
            Return _realObject.Kostentraeger
        End Get
        Set(ByVal value As String)
            Sagede.Core.Tools.COMInteropHelper.HandleString(value)

            _realObject.Kostentraeger = value
        End Set
    End Property
    Public Property sMemo() As String Implements belteBex.MdeBeleg.sMemo
        Get
            Return _realObject.Memo
        End Get
        Set(ByVal value As String)
            Sagede.Core.Tools.COMInteropHelper.HandleString(value)

            _realObject.Memo = value
        End Set
    End Property
    ''' <summary>
    ''' The status is typed with the COM-side enum MDE_BELEG_STATUS on both get and set and is
    ''' assigned straight to and from the engine's lStatus.
    ''' </summary>
    Public Property lStatus() As belteBex.MDE_BELEG_STATUS Implements belteBex.MdeBeleg.lStatus
        Get
            Return _realObject.lStatus
        End Get
        Set(ByVal value As belteBex.MDE_BELEG_STATUS)
            _realObject.lStatus = value
        End Set
    End Property
    Public Property sStatusbearbeiter() As String Implements belteBex.MdeBeleg.sStatusbearbeiter
        Get
            Return _realObject.Statusbearbeiter
        End Get
        Set(ByVal value As String)
            Sagede.Core.Tools.COMInteropHelper.HandleString(value)

            _realObject.Statusbearbeiter = value
        End Set
    End Property
    Public Property dtStatusdatum() As Date Implements belteBex.MdeBeleg.dtStatusdatum
        Get
            Return _realObject.Statusdatum
        End Get
        Set(ByVal value As Date)
            _realObject.Statusdatum = value
        End Set
    End Property
    Public Property sBestellnummer() As String Implements belteBex.MdeBeleg.sBestellnummer
        Get
            Return _realObject.Bestellnummer
        End Get
        Set(ByVal value As String)
            Sagede.Core.Tools.COMInteropHelper.HandleString(value)

            _realObject.Bestellnummer = value
        End Set
    End Property
    Public Property sReferenzTyp() As String Implements belteBex.MdeBeleg.sReferenzTyp
        Get
            Return _realObject.ReferenzTyp
        End Get
        Set(ByVal value As String)
            Sagede.Core.Tools.COMInteropHelper.HandleString(value)

            _realObject.ReferenzTyp = value
        End Set
    End Property
    Public Property sReferenznummer() As String Implements belteBex.MdeBeleg.sReferenznummer
        Get
            Return _realObject.Referenznummer
        End Get
        Set(ByVal value As String)
            Sagede.Core.Tools.COMInteropHelper.HandleString(value)

            _realObject.Referenznummer = value
        End Set
    End Property
    Public Property lReferenzBelId() As Integer Implements belteBex.MdeBeleg.lReferenzBelId
        Get
            Return _realObject.ReferenzBelId
        End Get
        Set(ByVal value As Integer)
            _realObject.ReferenzBelId = value
        End Set
    End Property
    Public Property lBelIdKHK() As Integer Implements belteBex.MdeBeleg.lBelIdKHK
        Get
            Return _realObject.BelIdKHK
        End Get
        Set(ByVal value As Integer)
            _realObject.BelIdKHK = value
        End Set
    End Property
    Public Property sBelegnummerKHK() As String Implements belteBex.MdeBeleg.sBelegnummerKHK
        Get
            Return _realObject.BelegnummerKHK
        End Get
        Set(ByVal value As String)
            Sagede.Core.Tools.COMInteropHelper.HandleString(value)

            _realObject.BelegnummerKHK = value
        End Set
    End Property
    Public Property bIstSollBeleg() As Boolean Implements belteBex.MdeBeleg.bIstSollBeleg
        Get
            Return _realObject.IstSollBeleg
        End Get
        Set(ByVal value As Boolean)
            _realObject.IstSollBeleg = value
        End Set
    End Property
    Public Property bIstMdeFolgebeleg() As Boolean Implements belteBex.MdeBeleg.bIstMdeFolgebeleg
        Get
            Return _realObject.IstMdeFolgebeleg
        End Get
        Set(ByVal value As Boolean)
            _realObject.IstMdeFolgebeleg = value
        End Set
    End Property
    Public Property sRowGuid() As String Implements belteBex.MdeBeleg.sRowGuid
        Get
            Return _realObject.RowGuid
        End Get
        Set(ByVal value As String)
            Sagede.Core.Tools.COMInteropHelper.HandleString(value)

            _realObject.RowGuid = value
        End Set
    End Property
    Public ReadOnly Property oMdePositionen() As belteBex.MdePositionen Implements belteBex.MdeBeleg.oMdePositionen
        Get
            ' Nothing when the engine has no positions collection; otherwise each read wraps the
            ' engine collection in a new MdePositionen.
            If _realObject.MdePositionen Is Nothing Then
                Return Nothing
            Else
                Return New MdePositionen(_realObject.MdePositionen)
            End If
        End Get
    End Property
    Public Property sTransportEinheit() As String Implements belteBex.MdeBeleg.sTransportEinheit
        Get
            Return _realObject.TransportEinheit
        End Get
        Set(ByVal value As String)
            Sagede.Core.Tools.COMInteropHelper.HandleString(value)

            _realObject.TransportEinheit = value
        End Set
    End Property

    Public Property bTransporteinheitSchliessen() As Boolean Implements belteBex.MdeBeleg.bTransporteinheitSchliessen
        Get
            Return _realObject.TransporteinheitSchliessen
        End Get
        Set(ByVal value As Boolean)
            _realObject.TransporteinheitSchliessen = value
        End Set
    End Property
    Public Property dtLiefertermin() As Date Implements belteBex.MdeBeleg.dtLiefertermin
        Get
            Return _realObject.Liefertermin
        End Get
        Set(ByVal value As Date)
            _realObject.Liefertermin = value
        End Set
    End Property
    Public Property bIstVerarbeitet() As Boolean Implements belteBex.MdeBeleg.bIstVerarbeitet
        Get
            Return _realObject.IstVerarbeitet
        End Get
        Set(ByVal value As Boolean)
            _realObject.IstVerarbeitet = value
        End Set
    End Property
    Public Property bIstBearbeitet() As Boolean Implements belteBex.MdeBeleg.bIstBearbeitet
        Get
            Return _realObject.IstBearbeitet
        End Get
        Set(ByVal value As Boolean)
            _realObject.IstBearbeitet = value
        End Set
    End Property
    Public Property lFaBelID() As Integer Implements belteBex.MdeBeleg.lFaBelID
        Get
            Return _realObject.FaBelID
        End Get
        Set(ByVal value As Integer)
            _realObject.FaBelID = value
        End Set
    End Property
    Public Property sProjektnummer() As String Implements belteBex.MdeBeleg.sProjektnummer
        Get
            Return _realObject.Projektnummer
        End Get
        Set(ByVal value As String)
            Sagede.Core.Tools.COMInteropHelper.HandleString(value)

            _realObject.Projektnummer = value
        End Set
    End Property
    Public Property sProjektMatchcode() As String Implements belteBex.MdeBeleg.sProjektMatchcode
        Get
            Return _realObject.ProjektMatchcode
        End Get
        Set(ByVal value As String)
            Sagede.Core.Tools.COMInteropHelper.HandleString(value)

            _realObject.ProjektMatchcode = value
        End Set
    End Property
    Public Property dtEndtermin() As Date Implements belteBex.MdeBeleg.dtEndtermin
        Get
            Return _realObject.Endtermin
        End Get
        Set(ByVal value As Date)
            _realObject.Endtermin = value
        End Set
    End Property
    Public Property bAutoFreigabe() As Boolean Implements belteBex.MdeBeleg.bAutoFreigabe
        Get
            Return _realObject.AutoFreigabe
        End Get
        Set(ByVal value As Boolean)
            _realObject.AutoFreigabe = value
        End Set
    End Property
    Public Property bIstSammelbeleg() As Boolean Implements belteBex.MdeBeleg.bIstSammelbeleg
        Get
            Return _realObject.IstSammelbeleg
        End Get
        Set(ByVal value As Boolean)
            _realObject.IstSammelbeleg = value
        End Set
    End Property
    Public Property lDefaultZiellagerplatzID() As Integer Implements belteBex.MdeBeleg.lDefaultZiellagerplatzID
        Get
            Return _realObject.DefaultZiellagerplatzID
        End Get
        Set(ByVal value As Integer)
            _realObject.DefaultZiellagerplatzID = value
        End Set
    End Property
    Public Property sMatchcode() As String Implements belteBex.MdeBeleg.sMatchcode
        Get
            Return _realObject.Matchcode
        End Get
        Set(ByVal value As String)
            Sagede.Core.Tools.COMInteropHelper.HandleString(value)

            _realObject.Matchcode = value
        End Set
    End Property
    Public Property nZielbelegDrucken() As Short Implements belteBex.MdeBeleg.nZielbelegDrucken
        Get
            Return _realObject.ZielbelegDrucken
        End Get
        Set(ByVal value As Short)
            _realObject.ZielbelegDrucken = value
        End Set
    End Property
    Public Property oSemaphore() As OLSysIInterop90.Semaphore Implements belteBex.MdeBeleg.oSemaphore
        Get
            ' Nothing stays Nothing; any engine semaphore is wrapped anew on every read.
            If _realObject.Semaphore Is Nothing Then
                Return Nothing
            Else
                Return New Sagede.OfficeLine.Interop90.Semaphore(_realObject.Semaphore)
            End If
        End Get
        Set(ByVal value As OLSysIInterop90.Semaphore)
            ' Only Interop90.Semaphore objects are accepted, since DirectCast raises
            ' InvalidCastException for any other implementation; Nothing clears the engine
            ' semaphore.
            If value Is Nothing Then
                _realObject.Semaphore = Nothing
            Else
                _realObject.Semaphore = DirectCast(value, Sagede.OfficeLine.Interop90.Semaphore).GetRealObject
            End If
        End Set
    End Property
    Public ReadOnly Property istFehler() As Boolean Implements belteBex.MdeBeleg.istFehler
        Get
            ' Error and warning flags are read-only and come from the engine; sFehler and
            ' sWarnungen give the matching texts.
            Return _realObject.istFehler
        End Get
    End Property
    Public ReadOnly Property istWarnung() As Boolean Implements belteBex.MdeBeleg.istWarnung
        Get
            Return _realObject.istWarnung
        End Get
    End Property
    ''' <summary>
    ''' del is handed to the engine's Warnungen unchanged; a COM caller that omits it gets vbCrLf.
    ''' </summary>
    Public ReadOnly Property sWarnungen(Optional ByVal del As String = vbCrLf) As String Implements belteBex.MdeBeleg.sWarnungen
        Get
            Return _realObject.Warnungen(del)
        End Get
    End Property

    Public ReadOnly Property sFehler(Optional ByVal del As String = vbCrLf) As String Implements belteBex.MdeBeleg.sFehler
        Get
            ' Same delimiter handling as sWarnungen, passed to the engine's Fehler.
            Return _realObject.Fehler(del)
        End Get
    End Property
    Public Property UserProperties() As OLSysIInterop90.UserPropertyCollection Implements belteBex.MdeBeleg.UserProperties
        Get
            ' Nothing from the engine is returned as Nothing; otherwise each read wraps the engine
            ' collection in a new UserPropertyCollection.
            If _realObject.UserProperties Is Nothing Then
                Return Nothing
            Else
                Return New Sagede.OfficeLine.Interop90.UserPropertyCollection(_realObject.UserProperties)
            End If
        End Get
        Set(ByVal value As OLSysIInterop90.UserPropertyCollection)
            ' Nothing clears the engine collection. Any other value must be an
            ' Interop90.UserPropertyCollection, or DirectCast raises InvalidCastException.
            If value Is Nothing Then
                _realObject.UserProperties = Nothing
            Else
                _realObject.UserProperties = DirectCast(value, Sagede.OfficeLine.Interop90.UserPropertyCollection).GetRealObject
            End If
        End Set
    End Property

    ''' <summary>
    ''' Indexed by property name. The getter passes name straight to the engine, while the setter
    ''' runs name through HandleString first and forwards value as an untyped Object.
    ''' </summary>
    Public Property UserDefinedProperty(ByVal name As String) As Object Implements belteBex.MdeBeleg.UserDefinedProperty
        Get
            Return _realObject.UserDefinedProperty(name)
        End Get
        Set(ByVal value As Object)
            Sagede.Core.Tools.COMInteropHelper.HandleString(name)

            _realObject.UserDefinedProperty(name) = value
        End Set
    End Property
    ''' <summary>
    ''' man must be a non-Nothing Interop90.Mandant. Another implementation raises
    ''' InvalidCastException at the DirectCast, and Nothing raises NullReferenceException at
    ''' GetRealObject, both before the engine is called.
    ''' </summary>
    Public Function bInitialize(ByVal man As OLSysIInterop90.Mandant, ByVal belegjahr As Short, ByVal mdeBelegKennzeichen As String) As Boolean Implements belteBex.MdeBeleg.bInitialize
        Sagede.Core.Tools.COMInteropHelper.HandleString(mdeBelegKennzeichen)

        Return _realObject.Initialize(DirectCast(man, Sagede.OfficeLine.Interop90.Mandant).GetRealObject, belegjahr, mdeBelegKennzeichen)
    End Function
    Public Function bSave(ByVal lSaveMode As belteBex.MDE_SAVE_MODE, ByVal useOwnTrans As Boolean) As Boolean Implements belteBex.MdeBeleg.bSave
        ' Save mode and the transaction flag are forwarded unchanged; the Boolean result comes
        ' straight from the engine's Save.
        Return _realObject.Save(lSaveMode, useOwnTrans)
    End Function
    Public Function bSaveFehler(ByVal unterobjekte As Boolean, ByVal overwrite As Boolean) As Boolean Implements belteBex.MdeBeleg.bSaveFehler
        ' Both flags go straight to the engine's SaveFehler.
        Return _realObject.SaveFehler(unterobjekte, overwrite)
    End Function
    Public Function bLock(ByVal errors As OLSysIInterop90.ErrorCollection) As Boolean Implements belteBex.MdeBeleg.bLock
        ' errors must be a non-Nothing Interop90.ErrorCollection for the unwrap to succeed. The
        ' engine method called is LockSemaphore, which receives the unwrapped collection.
        Return _realObject.LockSemaphore(DirectCast(errors, Sagede.OfficeLine.Interop90.ErrorCollection).GetRealObject)
    End Function

    Public Function bLoad(ByVal machId As String, ByVal sessionID As Integer, ByVal belegID As String, ByVal lSaveMode As belteBex.MDE_SAVE_MODE, ByVal aenderungsNummer As Integer) As Boolean Implements belteBex.MdeBeleg.bLoad
        ' Only machId goes through HandleString; belegID is converted to a number instead.
        Sagede.Core.Tools.COMInteropHelper.HandleString(machId)
        Dim belId As Long
        ' Long.TryParse with default styles accepts an optional sign and surrounding blanks. "
        ' 4711" becomes 4711, while "", "abc", "47.11" and values beyond the Long range fail and
        ' raise ArgumentException before the engine is called.
        If Not Long.TryParse(belegID, belId) Then
            Throw New ArgumentException("belegID")
        End If
        Return _realObject.Load(machId, sessionID, belId, lSaveMode, aenderungsNummer)

    End Function

    Public Function bDelete(ByVal useOwnTrans As Boolean) As Boolean Implements belteBex.MdeBeleg.bDelete
        ' The transaction flag is forwarded as is; the engine's Delete decides the result.
        Return _realObject.Delete(useOwnTrans)
    End Function

    Public Sub Clear() Implements belteBex.MdeBeleg.Clear
        ' Forwards to the engine's Clear; this wrapper holds no state of its own to reset.
        _realObject.Clear()
    End Sub
    ''' <summary>
    ''' sourceBeleg must be an instance of this class. Another implementation raises
    ''' InvalidCastException, and Nothing raises NullReferenceException at GetRealObject.
    ''' </summary>
    Public Sub CopyValues(ByVal sourceBeleg As belteBex.MdeBeleg, ByVal deepCopy As Boolean, ByVal onlyInfos As Boolean) Implements belteBex.MdeBeleg.CopyValues
        _realObject.CopyValues(DirectCast(sourceBeleg, MdeBeleg).GetRealObject, deepCopy, onlyInfos)
    End Sub

    Public Function bEqual(ByVal beleg As belteBex.MdeBeleg) As Boolean Implements belteBex.MdeBeleg.bEqual
        ' Same unwrap rule as CopyValues; the comparison itself is done by the engine's Equal on
        ' the two engine objects.
        Return _realObject.Equal(DirectCast(beleg, MdeBeleg).GetRealObject)
    End Function
    Public Function bPalettenLagerplatzAktualisieren(ByVal modeProgressbar As Short) As Boolean Implements belteBex.MdeBeleg.bPalettenLagerplatzAktualisieren
        Throw New NotImplementedException("Methode nicht mehr Gültig!")
    End Function
    Public Function bSeriennummernInPalettenEinfuegen(ByVal modeProgressbar As Short) As Boolean Implements belteBex.MdeBeleg.bSeriennummernInPalettenEinfuegen
        ' modeProgressbar is passed through as a 16-bit value; progress may surface through the
        ' Meter events above.
        Return _realObject.SeriennummernInPalettenEinfuegen(modeProgressbar)
    End Function
    Public Function addPosition() As belteBex.MdeBelegPosition Implements belteBex.MdeBeleg.addPosition
        Dim result As OfficeLine.Wawi.MDE.MdeBelegPosition
        ' The new position comes from the engine; a Nothing result reaches COM as Nothing,
        ' otherwise a new MdeBelegPosition wraps it.
        result = _realObject.addPosition()
        If result Is Nothing Then
            Return Nothing
        Else
            Return New MdeBelegPosition(result)
        End If
    End Function
    Public Sub ClearFehler(ByVal unterobjekte As Boolean) Implements belteBex.MdeBeleg.ClearFehler
        ' unterobjekte is forwarded to the engine's ClearFehler unchanged.
        _realObject.ClearFehler(unterobjekte)
    End Sub
    Public Function bSetEmpfaenger(ByVal empfaenger As String) As Boolean Implements belteBex.MdeBeleg.bSetEmpfaenger
        Sagede.Core.Tools.COMInteropHelper.HandleString(empfaenger)

        ' Only the recipient text is forwarded; the Boolean result comes from the engine's
        ' SetEmpfaenger.
        Return _realObject.SetEmpfaenger(empfaenger)
    End Function

    ''' <summary>
    ''' Unlike oMdeMasterbeleg this is a method, and it has no setter; each call wraps the engine's
    ''' MdeSollbeleg in a new wrapper or returns Nothing.
    ''' </summary>
    Public Function oMdeSollbeleg() As belteBex.MdeBeleg Implements belteBex.MdeBeleg.oMdeSollbeleg
        Dim result As OfficeLine.Wawi.MDE.MdeBeleg
        result = _realObject.MdeSollbeleg
        If result Is Nothing Then
            Return Nothing
        Else
            Return New MdeBeleg(result)
        End If
    End Function
    Public Sub Dispose() Implements belteBex.MdeBeleg.Dispose
        ' Only the engine object is disposed, and _realObject stays assigned. Other wrappers
        ' created around the same engine object still point to it.
        _realObject.Dispose()
    End Sub
    Public Function bSetKonto(ByVal empfaenger As String) As Boolean Implements belteBex.MdeBeleg.bSetKonto
        Sagede.Core.Tools.COMInteropHelper.HandleString(empfaenger)

        ' The argument is forwarded to the engine's SetKonto, not to SetEmpfaenger, after passing
        ' through HandleString.
        Return _realObject.SetKonto(empfaenger)
    End Function

    Public Function oGetStuecklistenParentForItem(ByVal oMdePosSt As belteBex.MdeBelegPosition) As belteBex.MdeBelegPosition Implements belteBex.MdeBeleg.oGetStuecklistenParentForItem
        Dim result As OfficeLine.Wawi.MDE.MdeBelegPosition
        ' oMdePosSt must be this assembly's MdeBelegPosition wrapper, or the DirectCast fails. The
        ' engine result is wrapped anew, and Nothing stays Nothing.
        result = _realObject.GetStuecklistenParentForItem(DirectCast(oMdePosSt, MdeBelegPosition).GetRealObject)
        If result Is Nothing Then
            Return Nothing
        Else
            Return New MdeBelegPosition(result)
        End If
    End Function
    Public ReadOnly Property colDCMProperties() As OLSysIInterop90.ParameterBag Implements belteBex.MdeBeleg.colDCMProperties
        Get
            ' No Nothing test here: every read builds a new ParameterBag around whatever
            ' DcmProperties returns.
            Return New Sagede.OfficeLine.Interop90.ParameterBag(_realObject.DcmProperties)
        End Get
    End Property
    Public ReadOnly Property Eigenschaften() As belteBex.MdeObjektEigenschaften Implements belteBex.MdeBeleg.Eigenschaften
        Get
            ' Every read builds a new MdeObjektEigenschaften wrapper around the engine's
            ' Eigenschaften, without a Nothing test.
            Return New MdeObjektEigenschaften(_realObject.Eigenschaften)
        End Get
    End Property

End Class
