' Exposes a .NET warehouse-filling component to COM clients by passing every call and property
' through to a wrapped belnetor.OfficeLine.Wawi.MDE.MdeKommLagerFuellen held in _realObject.
' Interop objects that come in (Mandant, AbfMessage, ErrorCollection) are cast to their Interop90
' classes and unwrapped with GetRealObject, while engine objects going out are wrapped in new
' interop or belteBex wrappers. Meter and status events of the wrapped object are caught through
' WithEvents handlers and raised again with flat, COM-friendly arguments. The wrapper checks no
' call order itself; Initialize, Validate, Prepare, Execute and Dispose reach the wrapped object
' unchanged, so any ordering it needs is its own.
Imports System.Runtime.InteropServices
Imports OLAbfIBasic90
Imports OLSysIInterop90
Imports belteBex

''' <summary>
''' ClassInterfaceType.None hides the automatic class interface, so COM sees only
''' _MdeKommLagerFuellen as default and __MdeKommLagerFuellen as event source; the fixed Guid is the
''' CLSID that registered clients bind to, so changing it breaks them.
''' </summary>
<ProgId("belteBex.MdeKommLagerFuellen")>
<ComDefaultInterface(GetType(belteBex._MdeKommLagerFuellen))>
<ComSourceInterfaces(GetType(belteBex.__MdeKommLagerFuellen))>
<Guid("f60a315e-82a2-42cf-acdd-bda5dfc01e71")>
<ClassInterface(ClassInterfaceType.None)>
Public Class MdeKommLagerFuellen
  Implements belteBex.MdeKommLagerFuellen

  ''' <summary>
  ''' WithEvents is what lets the Handles clauses below attach to whichever instance is assigned
  ''' here, whether created by the default constructor or passed in.
  ''' </summary>
  Private WithEvents _realObject As belnetor.OfficeLine.Wawi.MDE.MdeKommLagerFuellen

  ''' <summary>
  ''' COM clients receive this public event; its parameters are the message and step count taken
  ''' from the engine's event arguments.
  ''' </summary>
  Public Event MeterInit(ByVal sText As String, ByVal lCount As Integer)
  Private Event MeterInit1 As __MdeKommLagerFuellen_MeterInitEventHandler Implements __MdeKommLagerFuellen_Event.MeterInit
  ''' <summary>
  ''' The sender is dropped and TaskMeterInitEventArgs is flattened to Message and MaxSteps, since
  ''' COM clients cannot use the .NET argument object.
  ''' </summary>
  Private Sub _realObject_MeterInit(ByVal sender As Object, ByVal e As Sagede.OfficeLine.Engine.TaskMeterInitEventArgs) Handles _realObject.MeterInit
    RaiseEvent MeterInit(e.Message, e.MaxSteps)
  End Sub
  Public Event MeterRemove()
  Private Event MeterRemove1 As __MdeKommLagerFuellen_MeterRemoveEventHandler Implements __MdeKommLagerFuellen_Event.MeterRemove
  Private Sub _realObject_MeterRemove(ByVal sender As Object, ByVal e As System.EventArgs) Handles _realObject.MeterRemove
    RaiseEvent MeterRemove()
  End Sub
  Public Event MeterUpdate()
  Private Event MeterUpdate1 As __MdeKommLagerFuellen_MeterUpdateEventHandler Implements __MdeKommLagerFuellen_Event.MeterUpdate
  ''' <summary>
  ''' The update arguments are discarded, so COM clients get only a bare tick per step, with no
  ''' position or text.
  ''' </summary>
  Private Sub _realObject_MeterUpdate(ByVal sender As Object, ByVal e As Sagede.OfficeLine.Engine.TaskMeterUpdateEventArgs) Handles _realObject.MeterUpdate
    RaiseEvent MeterUpdate()
  End Sub
  Public Event StatusInit(ByVal sText As String)
  Private Event StatusInit1 As __MdeKommLagerFuellen_StatusInitEventHandler Implements __MdeKommLagerFuellen_Event.StatusInit
  ''' <summary>
  ''' The engine's StatusSet event is surfaced to COM under the name StatusInit, carrying only the
  ''' message text.
  ''' </summary>
  Private Sub _realObject_StatusInit(ByVal sender As Object, ByVal e As Sagede.OfficeLine.Engine.TaskStatusSetEventArgs) Handles _realObject.StatusSet
    RaiseEvent StatusInit(e.Message)
  End Sub
  Public Event StatusRemove()
  Private Event StatusRemove1 As __MdeKommLagerFuellen_StatusRemoveEventHandler Implements __MdeKommLagerFuellen_Event.StatusRemove
  ''' <summary>
  ''' The engine's StatusReset event is surfaced to COM as StatusRemove.
  ''' </summary>
  Private Sub _realObject_StatusReset(ByVal sender As Object, ByVal e As System.EventArgs) Handles _realObject.StatusReset
    RaiseEvent StatusRemove()
  End Sub
  ''' <summary>
  ''' Unlike the other events, this one implements the COM event interface member directly instead
  ''' of pairing a public event with a private implementing one.
  ''' </summary>
  Public Event MessageBox(ByVal sMessage As String, ByVal sTitel As String, ByVal lIcon As Integer) Implements __MdeKommLagerFuellen_Event.MessageBox

  ''' <summary>
  ''' COM activation uses this parameterless constructor, which gives each wrapper its own new
  ''' engine object.
  ''' </summary>
  Public Sub New()
    MyBase.New()
    Me._realObject = New belnetor.OfficeLine.Wawi.MDE.MdeKommLagerFuellen
  End Sub

  ''' <summary>
  ''' Wraps an existing engine object; the reference is stored, so settings made through this
  ''' wrapper and through other holders of that object act on the same instance.
  ''' </summary>
  Public Sub New(ByVal realObject As belnetor.OfficeLine.Wawi.MDE.MdeKommLagerFuellen)
    MyBase.New()
    Me._realObject = realObject
  End Sub

  ''' <summary>
  ''' Mandant and AbfMessage are required and rejected with ArgumentNullException, while the error
  ''' collection is optional and reaches the engine as Nothing when omitted. The casts assume the
  ''' COM objects are the Interop90 classes, so any other implementation throws
  ''' InvalidCastException.
  ''' </summary>
  Public Function bInitialize(ByVal oMan As Mandant, ByVal oMsg As AbfMessage, ByVal oErrors As ErrorCollection) As Boolean Implements _MdeKommLagerFuellen.bInitialize
    If oMan Is Nothing Then Throw New ArgumentNullException("Mandant")
    If oMsg Is Nothing Then Throw New ArgumentNullException("AbfMessage")

    Dim errors As Sagede.OfficeLine.Shared.ApplicationStateInfo = Nothing
    If Not oErrors Is Nothing Then
      errors = CType(oErrors, Sagede.OfficeLine.Interop90.ErrorCollection).GetRealObject
    End If
    ' The connection id is read from the same mandant's MultiUserServiceMain, so mandant and
    ' connection always belong together; the engine's Boolean result is returned unchanged.
    Return _realObject.Initialize(CType(oMan, Sagede.OfficeLine.Interop90.Mandant).GetRealObject, CType(oMan, Sagede.OfficeLine.Interop90.Mandant).GetRealObject.MultiUserServiceMain.ConnectionId, CType(oMsg, Sagede.OfficeLine.Wawi.Basic.Interop90.AbfMessage).GetRealObject, errors)
  End Function
  Public Function bValidate() As Boolean Implements _MdeKommLagerFuellen.bValidate
    Return _realObject.Validate
  End Function
  Public Sub Prepare() Implements _MdeKommLagerFuellen.Prepare
    _realObject.Prepare()
  End Sub
  Public Function sGetStatusText() As String Implements _MdeKommLagerFuellen.sGetStatusText
    Return _realObject.GetStatusText
  End Function
  Public Sub Execute() Implements _MdeKommLagerFuellen.Execute
    _realObject.Execute()
  End Sub
  Public Sub Dispose() Implements _MdeKommLagerFuellen.Dispose
    _realObject.Dispose()
  End Sub

  Public Property bArtikelMitPickplatz As Boolean Implements _MdeKommLagerFuellen.bArtikelMitPickplatz
    Get
      Return _realObject.ArtikelMitPickplatz
    End Get
    Set(ByVal value As Boolean)
      _realObject.ArtikelMitPickplatz = value
    End Set
  End Property
  Public Property bKomSollbelege As Boolean Implements _MdeKommLagerFuellen.bKomSollbelege
    Get
      Return _realObject.KomSollbelege
    End Get
    Set(ByVal value As Boolean)
      _realObject.KomSollbelege = value
    End Set
  End Property
  Public Property bLagerbestandQuellagerPruefen As Boolean Implements _MdeKommLagerFuellen.bLagerbestandQuellagerPruefen
    Get
      Return _realObject.LagerbestandQuellagerPruefen
    End Get
    Set(ByVal value As Boolean)
      _realObject.LagerbestandQuellagerPruefen = value
    End Set
  End Property
  Public Property bPpsSollbelege As Boolean Implements _MdeKommLagerFuellen.bPpsSollbelege
    Get
      Return _realObject.PpsSollbelege
    End Get
    Set(ByVal value As Boolean)
      _realObject.PpsSollbelege = value
    End Set
  End Property
  Public Property bSollbelegeLoeschen As Boolean Implements _MdeKommLagerFuellen.bSollbelegeLoeschen
    Get
      Return _realObject.SollbelegeLoeschen
    End Get
    Set(ByVal value As Boolean)
      _realObject.SollbelegeLoeschen = value
    End Set
  End Property
  Public Property bStuecklistenAufloesen As Boolean Implements _MdeKommLagerFuellen.bStuecklistenAufloesen
    Get
      Return _realObject.StuecklistenAufloesen
    End Get
    Set(ByVal value As Boolean)
      _realObject.StuecklistenAufloesen = value
    End Set
  End Property
  Public Property bVerkaufSollbelege As Boolean Implements _MdeKommLagerFuellen.bVerkaufSollbelege
    Get
      Return _realObject.VerkaufSollbelege
    End Get
    Set(ByVal value As Boolean)
      _realObject.VerkaufSollbelege = value
    End Set
  End Property
  Public Property bMdeQuellbelegeFilternZiellager As Boolean Implements _MdeKommLagerFuellen.bMdeQuellbelegeFilternZiellager
    Get
      Return _realObject.MdeQuellbelegeFilternZiellager
    End Get
    Set(ByVal value As Boolean)
      _realObject.MdeQuellbelegeFilternZiellager = value
    End Set
  End Property
  Public Property bAuffuellenAufLagerbestandsgrenze As Boolean Implements _MdeKommLagerFuellen.bAuffuellenAufLagerbestandsgrenze
    Get
      ' The COM name omits the suffix: this maps to AuffuellenAufLagerbestandsgrenzeMaximum on the
      ' engine.
      Return _realObject.AuffuellenAufLagerbestandsgrenzeMaximum
    End Get
    Set(ByVal value As Boolean)
      _realObject.AuffuellenAufLagerbestandsgrenzeMaximum = value
    End Set
  End Property
  Public Property lModeMengenBerechnung As MDE_KOMM_LAGER_CALC_MODE Implements _MdeKommLagerFuellen.lModeMengenBerechnung
    Get
      Return _realObject.ModeMengenBerechnung
    End Get
    Set(ByVal value As MDE_KOMM_LAGER_CALC_MODE)
      _realObject.ModeMengenBerechnung = value
    End Set
  End Property
  Public ReadOnly Property lZiellagerMode As MDE_LAGER_MODE Implements _MdeKommLagerFuellen.lZiellagerMode
    Get
      ' Read-only because the value comes from the engine method GetZielLagerMode rather than from
      ' a stored property.
      Return _realObject.GetZielLagerMode
    End Get
  End Property
  Public Property lZiellagerplatzID As Integer Implements _MdeKommLagerFuellen.lZiellagerplatzID
    Get
      Return _realObject.ZielLagerplatzId
    End Get
    Set(ByVal value As Integer)
      _realObject.ZielLagerplatzId = value
    End Set
  End Property
  Public Property nAnzahlGeraete As Short Implements _MdeKommLagerFuellen.nAnzahlGeraete
    Get
      Return _realObject.AnzahlGeraete
    End Get
    Set(ByVal value As Short)
      _realObject.AnzahlGeraete = value
    End Set
  End Property
  Public WriteOnly Property nLagerplatzzuordnungArt As Byte Implements _MdeKommLagerFuellen.nLagerplatzzuordnungArt
    Set(ByVal value As Byte)
      ' Write-only; the byte is cast to the nested MdeKommLagerplatzZuordnungsart enum, and since
      ' CType to an enum does not check range, a value with no named member is stored as that
      ' number.
      _realObject.LagerplatzzuordnungArt = CType(value, belnetor.OfficeLine.Wawi.MDE.MdeKommLagerFuellen.MdeKommLagerplatzZuordnungsart)
    End Set
  End Property
  Public Property nMdeSollbelegLagerposMode As MDE_KOMM_LAGER_SOLLBELEG_LAGERPOS_MODE Implements _MdeKommLagerFuellen.nMdeSollbelegLagerposMode
    Get
      Return _realObject.MdeSollbelegLagerposMode
    End Get
    Set(ByVal value As MDE_KOMM_LAGER_SOLLBELEG_LAGERPOS_MODE)
      _realObject.MdeSollbelegLagerposMode = value
    End Set
  End Property

  Public Property lChargenMode As MdeKommissionierlagerChargenMode Implements _MdeKommLagerFuellen.lChargenMode
    Get
      Return _realObject.ChargenMode
    End Get
    Set(ByVal value As MdeKommissionierlagerChargenMode)
      _realObject.ChargenMode = value
    End Set
  End Property

  Public Property oErrors As ErrorCollection Implements _MdeKommLagerFuellen.oErrors
    Get
      ' Returns Nothing instead of wrapping a missing collection; otherwise every read builds a
      ' new wrapper, so two reads do not yield the same COM object.
      If _realObject.Errors Is Nothing Then Return Nothing
      Return New Sagede.OfficeLine.Interop90.ErrorCollection(_realObject.Errors)
    End Get
    Set(ByVal value As ErrorCollection)
      ' The value is cast and unwrapped with no Nothing check, so assigning Nothing fails when
      ' GetRealObject is called on it, unlike the optional parameter in bInitialize.
      _realObject.Errors = CType(value, Sagede.OfficeLine.Interop90.ErrorCollection).GetRealObject
    End Set
  End Property

  Public ReadOnly Property oMdeProtokoll As belteBex.MdeProtokoll Implements _MdeKommLagerFuellen.oMdeProtokoll
    Get
      If _realObject.MdeProtokoll Is Nothing Then Return Nothing
      ' Wraps the engine protocol in the belteBex MdeProtokoll wrapper; a new wrapper is created
      ' on each read, and Nothing is passed on when the engine has none.
      Return New MdeProtokoll(_realObject.MdeProtokoll)
    End Get
  End Property

  Public ReadOnly Property oMdeSollBelege As belteBex.MdeBelege Implements _MdeKommLagerFuellen.oMdeSollBelege
    Get
      If _realObject.MdeSollBelege Is Nothing Then Return Nothing
      ' Same pattern as the protocol: a fresh MdeBelege wrapper per read, Nothing when the engine
      ' holds no target documents.
      Return New MdeBelege(_realObject.MdeSollBelege)
    End Get
  End Property

  Public Property oMessage As AbfMessage Implements _MdeKommLagerFuellen.oMessage
    Get
      ' A new AbfMessage wrapper is built around the engine's message on every read.
      Return New Sagede.OfficeLine.Wawi.Basic.Interop90.AbfMessage(_realObject.Message)
    End Get
    Set(ByVal value As AbfMessage)
      _realObject.Message = CType(value, Sagede.OfficeLine.Wawi.Basic.Interop90.AbfMessage).GetRealObject
    End Set
  End Property
  Public Property sLagerbewegungsart As String Implements _MdeKommLagerFuellen.sLagerbewegungsart
    Get
      Return _realObject.Lagerbewegungsart
    End Get
    Set(ByVal Value As String)
      ' Each string setter in this class passes the incoming COM string through
      ' COMInteropHelper.HandleString before storing it on the engine.
      Sagede.Core.Tools.COMInteropHelper.HandleString(Value)

      _realObject.Lagerbewegungsart = Value
    End Set
  End Property
  Public ReadOnly Property sLagerbewegungsartBez As String Implements _MdeKommLagerFuellen.sLagerbewegungsartBez
    Get
      Return _realObject.LagerbewegungsartBez
    End Get
  End Property
  Public Property sMdeBelegart As String Implements _MdeKommLagerFuellen.sMdeBelegart
    Get
      Return _realObject.MdeBelegart
    End Get
    Set(ByVal Value As String)
      Sagede.Core.Tools.COMInteropHelper.HandleString(Value)

      _realObject.MdeBelegart = Value
    End Set
  End Property
  Public ReadOnly Property sMdeBelegartBez As String Implements _MdeKommLagerFuellen.sMdeBelegartBez
    Get
      Return _realObject.MdeBelegartBez
    End Get
  End Property
  Public Property sMdeQuellbelegarten As String Implements _MdeKommLagerFuellen.sMdeQuellbelegarten
    Get
      Return _realObject.MdeQuellbelegarten
    End Get
    Set(ByVal Value As String)
      Sagede.Core.Tools.COMInteropHelper.HandleString(Value)

      _realObject.MdeQuellbelegarten = Value
    End Set
  End Property
  Public Property sZiellager As String Implements _MdeKommLagerFuellen.sZiellager
    Get
      Return _realObject.Ziellager
    End Get
    Set(ByVal Value As String)
      Sagede.Core.Tools.COMInteropHelper.HandleString(Value)

      _realObject.Ziellager = Value
    End Set
  End Property
  Public Property sZiellagerplatz As String Implements _MdeKommLagerFuellen.sZiellagerplatz
    Get
      Return _realObject.Ziellagerplatz
    End Get
    Set(ByVal Value As String)
      Sagede.Core.Tools.COMInteropHelper.HandleString(Value)

      _realObject.Ziellagerplatz = Value
    End Set
  End Property
  Public Property sZielStandort As String Implements _MdeKommLagerFuellen.sZielStandort
    Get
      Return _realObject.ZielStandort
    End Get
    Set(ByVal Value As String)
      Sagede.Core.Tools.COMInteropHelper.HandleString(Value)

      _realObject.ZielStandort = Value
    End Set
  End Property
  Public Property bIgnoreNichtFreigegebeneChargenInZiellager As Boolean Implements _MdeKommLagerFuellen.bIgnoreNichtFreigegebeneChargenInZiellager
    Get
      ' Reads True only when the engine mode equals exactly 12; any other stored value, including
      ' one set directly on the engine, reads as False.
      Return (_realObject.FreigabeStatusZulaessigModusZiellager = 12)
    End Get
    Set(ByVal value As Boolean)
      ' True writes 12; False clears the mode, so it reads as False again.
      If value Then
        _realObject.FreigabeStatusZulaessigModusZiellager = 12
      Else
        _realObject.FreigabeStatusZulaessigModusZiellager = Nothing
      End If
    End Set
  End Property

End Class
