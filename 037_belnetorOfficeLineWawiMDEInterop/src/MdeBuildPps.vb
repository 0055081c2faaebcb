' Exposes a .NET engine object to COM clients by wrapping it and forwarding every property and
' method to the inner instance held in _realObject. COM arguments are unwrapped to their inner
' objects through the concrete wrapper types and their GetRealObject methods. Inner objects
' returned by the engine are wrapped again in new interop objects on each read, and Nothing passes
' straight through. Progress and status events from the inner object are re-raised with plain
' parameter lists that COM clients can consume. Pallet collections are built at runtime from a
' type name, so no compile-time type from that pallet interop library is needed here.
Option Explicit On
Option Strict On

Imports Sagede.OfficeLine.Interop90
Imports belteBex
Imports Sagede.OfficeLine.Wawi.BelegEngine.Interop90
Imports System.Runtime.InteropServices
Imports belnetor.OfficeLine.Integration

<Guid("1bd4d04a-8bc5-4ad1-bc7e-0d22a505ce07")>
<ProgId("belteBex.MdeBuildPps")>
<ComDefaultInterface(GetType(belteBex._MdeBuildPps))>
<ComSourceInterfaces(GetType(belteBex.__MdeBuildPps))>
<ClassInterface(ClassInterfaceType.None)>
Public Class MdeBuildPps
  Implements belteBex.MdeBuildPps
#Region "Private Fields"
  ''' <summary>
  ''' WithEvents is required for the Handles clauses in the Events region to bind to this instance;
  ''' assigning the field attaches those handlers to the new object.
  ''' </summary>
  Private WithEvents _realObject As belnetor.OfficeLine.Wawi.MDE.MdeBuildPps
#End Region

#Region "Constructor"
  ''' <summary>
  ''' The parameterless constructor is what COM activation through the ProgId uses, so it creates
  ''' its own inner object.
  ''' </summary>
  Public Sub New()
    MyBase.new()
    Me._realObject = New belnetor.OfficeLine.Wawi.MDE.MdeBuildPps
  End Sub

  ''' <summary>
  ''' realObject must not be Nothing, because no member of this class checks _realObject before
  ''' using it.
  ''' </summary>
  Public Sub New(ByVal realObject As belnetor.OfficeLine.Wawi.MDE.MdeBuildPps)
    MyBase.new()
    Me._realObject = realObject
  End Sub
#End Region

#Region "Public Methods"

  ''' <summary>
  ''' Other wrappers unwrap this object by calling this method after a DirectCast, the same way
  ''' bInitialize and bAddPosition below unwrap their arguments.
  ''' </summary>
  Public Function GetRealObject() As belnetor.OfficeLine.Wawi.MDE.MdeBuildPps
    Return Me._realObject
  End Function
  Public Property nBelegjahr As Short Implements belteBex._MdeBuildPps.nBelegjahr
    Get
      Return _realObject.Belegjahr
    End Get
    Set(value As Short)
      _realObject.Belegjahr = value
    End Set
  End Property
#End Region


#Region "Events"
  Public Event MeterInit(ByVal sText As String, ByVal lCount As Integer)
  Private Event ComMeterInit As belteBex.__MdeBuildPps_MeterInitEventHandler Implements belteBex.__MdeBuildPps_Event.MeterInit
  ''' <summary>
  ''' Maps the engine's TaskMeterInitEventArgs onto the COM signature: Message becomes sText and
  ''' MaxSteps becomes lCount.
  ''' </summary>
  Private Sub _realObject_MeterInit(ByVal sender As Object, ByVal e As Sagede.OfficeLine.Engine.TaskMeterInitEventArgs) Handles _realObject.MeterInit
    RaiseEvent MeterInit(e.Message, e.MaxSteps)
  End Sub


  Public Event MeterUpdate()
  Private Event ComMeterUpdate As belteBex.__MdeBuildPps_MeterUpdateEventHandler Implements belteBex.__MdeBuildPps_Event.MeterUpdate
  ''' <summary>
  ''' The update event arguments are dropped, so COM clients only learn that one step has passed.
  ''' </summary>
  Private Sub _realObject_MeterUpdate(ByVal sender As Object, ByVal e As Sagede.OfficeLine.Engine.TaskMeterUpdateEventArgs) Handles _realObject.MeterUpdate
    RaiseEvent MeterUpdate()
  End Sub


  Public Event MeterRemove()
  Private Event ComMeterRemove As belteBex.__MdeBuildPps_MeterRemoveEventHandler Implements belteBex.__MdeBuildPps_Event.MeterRemove
  Private Sub _realObject_MeterRemove(ByVal sender As Object, ByVal e As System.EventArgs) Handles _realObject.MeterRemove
    RaiseEvent MeterRemove()
  End Sub


  Public Event StatusInit(ByVal sText As String)
  Private Event ComStatusInit As belteBex.__MdeBuildPps_StatusInitEventHandler Implements belteBex.__MdeBuildPps_Event.StatusInit
  ''' <summary>
  ''' The inner object's StatusSet event surfaces to COM clients under the name StatusInit.
  ''' </summary>
  Private Sub _realObject_StatusInit(ByVal sender As Object, ByVal e As Sagede.OfficeLine.Engine.TaskStatusSetEventArgs) Handles _realObject.StatusSet
    RaiseEvent StatusInit(e.Message)
  End Sub


  Public Event StatusRemove()
  Private Event ComStatusRemove As belteBex.__MdeBuildPps_StatusRemoveEventHandler Implements belteBex.__MdeBuildPps_Event.StatusRemove
  ''' <summary>
  ''' The inner object's StatusReset event surfaces to COM clients under the name StatusRemove.
  ''' </summary>
  Private Sub _realObject_StatusRemove(ByVal sender As Object, ByVal e As System.EventArgs) Handles _realObject.StatusReset
    RaiseEvent StatusRemove()
  End Sub
#End Region

  Public ReadOnly Property oMdeBeleg As belteBex.MdeBeleg Implements belteBex._MdeBuildPps.oMdeBeleg
    Get
      ' Each read builds a new wrapper, so two reads give two distinct COM objects. The inner
      ' property is read twice, once for the Nothing check and once for the wrap.
      If _realObject.MdeBeleg Is Nothing Then Return Nothing Else Return New MdeBeleg(_realObject.MdeBeleg)
    End Get
  End Property

  Public ReadOnly Property oErrors As OLSysIInterop90.ErrorCollection Implements belteBex._MdeBuildPps.oErrors
    Get
      ' The engine's error collection is wrapped in the shared interop ErrorCollection type, the
      ' same type that bInitialize accepts and unwraps.
      If _realObject.Errors Is Nothing Then Return Nothing Else Return New Sagede.OfficeLine.Interop90.ErrorCollection(_realObject.Errors)
    End Get
  End Property

  Public ReadOnly Property oMdeBelegHelper As belteBex.MdeBelegHelper Implements belteBex._MdeBuildPps.oMdeBelegHelper
    Get
      If _realObject.MdeBelegHelper Is Nothing Then Return Nothing Else Return New MdeBelegHelper(_realObject.MdeBelegHelper)
    End Get
  End Property

  Public Property bAutoVerarbeiten As Boolean Implements belteBex._MdeBuildPps.bAutoVerarbeiten
    Get
      Return _realObject.AutoVerarbeiten
    End Get
    Set(ByVal value As Boolean)
      _realObject.AutoVerarbeiten = value
    End Set
  End Property

  Public Property bTrotzWarnungSpeichern As Boolean Implements belteBex._MdeBuildPps.bTrotzWarnungSpeichern
    Get
      Return _realObject.TrotzWarnungSpeichern
    End Get
    Set(ByVal value As Boolean)
      _realObject.TrotzWarnungSpeichern = value
    End Set
  End Property

  Public ReadOnly Property oBeleg As OLAbfIBeleg90.AbfBeleg Implements belteBex._MdeBuildPps.oBeleg
    Get
      If _realObject.Beleg Is Nothing Then Return Nothing Else Return New Sagede.OfficeLine.Wawi.BelegEngine.Interop90.AbfBeleg(_realObject.Beleg)
    End Get
  End Property

  Public ReadOnly Property oMdeProtokoll As belteBex.MdeProtokoll Implements belteBex._MdeBuildPps.oMdeProtokoll
    Get
      If _realObject.MdeProtokoll Is Nothing Then Return Nothing Else Return New MdeProtokoll(_realObject.MdeProtokoll)
    End Get
  End Property

  Public ReadOnly Property bMitPaletten As Boolean Implements belteBex._MdeBuildPps.bMitPaletten
    Get
      Return _realObject.MitPaletten
    End Get
  End Property

  ''' <summary>
  ''' Gibt die Paletten zu der Quelle (MDE-Daten) zurück oder Nothing, 
  ''' wenn keine Paletten vorhanden. Beim Aufrufen des Properties
  ''' Muss eine Referenz auf das Assembly "abaPaletten.dll" bestehen
  ''' </summary>
  ''' <value>Objekt abaPalettenCol der Paletten</value>
  Public ReadOnly Property oQuellPaletten As Object Implements belteBex._MdeBuildPps.oQuellPaletten
    Get
      If _realObject.QuellPaletten Is Nothing Then
        Return Nothing
      Else
        Dim objectName = "belnetor.OfficeLine.Wawi.RENROZO.Paletten.Interop, belnetor.OfficeLine.Wawi.RENROZO.Paletten.Interop.abaPaletten"

        ' The inner pallet collection is passed as the single constructor argument of the type
        ' named above, and the created object is returned untyped as Object.
        Return ObjectFactory.Create(objectName, New Object() {_realObject.QuellPaletten})
      End If
    End Get
  End Property

  ''' <summary>
  ''' Gibt die Paletten bei Kopier- oder Umlagervorgängen
  ''' zum Ziel zurück oder Nothing, wenn keine Paletten vorhanden
  ''' Beim Aufrufen des Properties
  ''' muss eine Referenz auf das Assembly "abaPaletten.dll" bestehen
  ''' </summary>
  ''' <value>Objekt abaPalettenCol der Paletten</value>
  Public ReadOnly Property oZielPaletten As Object Implements belteBex._MdeBuildPps.oZielPaletten
    Get
      If _realObject.ZielPaletten Is Nothing Then
        Return Nothing
      Else
        Dim objectName = "belnetor.OfficeLine.Wawi.RENROZO.Paletten.Interop, belnetor.OfficeLine.Wawi.RENROZO.Paletten.Interop.abaPaletten"
        Return ObjectFactory.Create(objectName, New Object() {_realObject.ZielPaletten})
      End If
    End Get
  End Property

  ''' <summary>
  ''' Gibt die zu druckenden Paletten zurück oder Nothing, wenn keine Paletten vorhanden
  ''' Beim Aufrufen des Properties
  ''' muss eine Referenz auf das Assembly "abaPaletten.dll" bestehen
  ''' </summary>
  ''' <value>Objekt abaPaletteDruckCol der Paletten</value>
  Public ReadOnly Property oPrintPaletten As Object Implements belteBex._MdeBuildPps.oPrintPaletten
    Get
      If _realObject.PrintPaletten Is Nothing Then
        Return Nothing
      Else
        ' Print pallets use a different target type name from the source and target pallet
        ' properties, but are created the same way.
        Dim objectName = "belnetor.OfficeLine.Wawi.RENROZO.Paletten.Interop, belnetor.OfficeLine.Wawi.RENROZO.Paletten.Interop.abaPaletteDruckCol"
        Return ObjectFactory.Create(objectName, New Object() {_realObject.PrintPaletten})
      End If
    End Get
  End Property


  Public ReadOnly Property oRueckmeldungen As Object Implements belteBex._MdeBuildPps.oRueckmeldungen
    Get
      Try
        ' Builds a fresh collection on each read. Every Rueckmeldung gets a new GUID string as its
        ' key, so keys never collide, even when the same entry appears twice. Only Rueckmeldung
        ' items are added; GesamtRueckmeldung items and any other types do not reach the result.
        ' For example, two Rueckmeldung entries and one GesamtRueckmeldung produce a collection of
        ' two, and an empty source produces an empty collection.
        Dim lColl As New Sagede.OfficeLine.Pps.RueckmeldungEngine.RueckmeldungDictionary
        Dim rueckmeldung As Sagede.OfficeLine.Pps.RueckmeldungEngine.Rueckmeldung
        Dim gesamtRueckmeldung As Sagede.OfficeLine.Pps.RueckmeldungEngine.GesamtRueckmeldung

        For Each item In _realObject.Rueckmeldungen
          If TypeOf item.Item Is Sagede.OfficeLine.Pps.RueckmeldungEngine.Rueckmeldung Then
            rueckmeldung = CType(item.Item, Sagede.OfficeLine.Pps.RueckmeldungEngine.Rueckmeldung)
            lColl.Add(System.Guid.NewGuid.ToString, rueckmeldung)
          ElseIf TypeOf item.Item Is Sagede.OfficeLine.Pps.RueckmeldungEngine.GesamtRueckmeldung Then
            gesamtRueckmeldung = CType(item.Item, Sagede.OfficeLine.Pps.RueckmeldungEngine.GesamtRueckmeldung)
          End If

        Next

        Return New Sagede.OfficeLine.Pps.RueckmeldungEngine.Interop90.RueckmeldungCollection(lColl)
      Catch ex As Exception
        Throw
      End Try
    End Get
  End Property


  Public Property lReferenzBelId As Integer Implements belteBex._MdeBuildPps.lReferenzBelId
    Get
      Return Me._realObject.ReferenzBelId
    End Get
    Set(ByVal value As Integer)
      Me._realObject.ReferenzBelId = value
    End Set
  End Property
  Public Function bInitialize(ByVal man As OLSysIInterop90.Mandant, ByVal nBelegjahr As Short, ByVal mdeBeleg As belteBex.MdeBeleg, ByVal Errors As OLSysIInterop90.ErrorCollection, ByVal bAutoVerarbeiten As Boolean) As Boolean Implements belteBex._MdeBuildPps.bInitialize
    ' Each COM argument must be the concrete wrapper type from this interop layer; any other
    ' implementation fails the DirectCast with an InvalidCastException. A Nothing for man,
    ' mdeBeleg or Errors fails at its GetRealObject call instead.
    Return _realObject.Initialize(DirectCast(man, Sagede.OfficeLine.Interop90.Mandant).GetRealObject, nBelegjahr, DirectCast(mdeBeleg, MdeBeleg).GetRealObject(), DirectCast(Errors, Sagede.OfficeLine.Interop90.ErrorCollection).GetRealObject, bAutoVerarbeiten)
  End Function
  Public Function bInitBeleg(ByRef addIn As Object) As Boolean Implements belteBex._MdeBuildPps.bInitBeleg
    ' addIn is handed to the inner method unchanged.
    Return _realObject.InitBeleg(addIn)
  End Function

  Public Function bAddPosition(ByVal mdePos As belteBex.MdeBelegPosition) As Boolean Implements belteBex._MdeBuildPps.bAddPosition
    ' mdePos must be a wrapper of the concrete MdeBelegPosition type so that its inner position
    ' can be passed on.
    Return _realObject.AddPosition(DirectCast(mdePos, MdeBelegPosition).GetRealObject())
  End Function

  Public Sub SaveErrors() Implements belteBex._MdeBuildPps.SaveErrors
    _realObject.SaveErrors()
  End Sub

  Public Function bSaveBeleg(ByVal silentValidation As Boolean, ByVal useOwnTransaction As Boolean) As Boolean Implements belteBex._MdeBuildPps.bSaveBeleg
    ' Both flags go to the inner SaveBeleg unchanged, and its result is returned as is.
    Return _realObject.SaveBeleg(silentValidation, useOwnTransaction)
  End Function

  Public Function bMdeBelegVorbereiten() As Boolean Implements belteBex._MdeBuildPps.bMdeBelegVorbereiten
    Return _realObject.MdeBelegVorbereiten()
  End Function
  ''' <summary>
  ''' Druckmodus für Paletten, muß ausgewertet werden!
  ''' </summary>
  Public ReadOnly Property lDruckmodusPaletten As abaIShared90.DruckModusBerichte Implements belteBex._MdeBuildPps.lDruckmodusPaletten
    Get
      ' The print mode comes back in the shared report print-mode enum without any translation.
      Return _realObject.DruckmodusPaletten
    End Get
  End Property

  Public ReadOnly Property lPalettenDruckJobId As Integer Implements belteBex._MdeBuildPps.lPalettenDruckJobId
    Get
      ' The pallet print job id is read straight from the inner object.
      Return _realObject.PalettenDruckJobId
    End Get
  End Property

End Class
