' Exposes a business-logic sales importer to COM clients by forwarding each method and property to
' one held AbsatzImporter instance. Interop arguments are cast to their .NET wrapper classes and
' unwrapped with GetRealObject before the call, and results come back wrapped in new interop
' objects. Progress and status events from the held importer are re-raised as COM events with
' simpler argument lists, so a client can drive a progress meter and status line during an import.
Imports System.Runtime.InteropServices
Imports Sagede.OfficeLine.Engine

Namespace belnetor.OfficeLine.Wawi.UI.Absatz.Interop

''' <summary>
''' ClassInterfaceType.None hides the class's own members from COM, so clients see only the
''' interfaces named here, and the fixed Guid keeps the class identity stable for registered
''' clients.
''' </summary>
<ProgId("abaIUIAbsatz90.abaUIAbsatzImporter"),
    ComDefaultInterface(GetType(abaIUIAbsatz90._abaUIAbsatzImporter)),
    ComSourceInterfaces(GetType(abaIUIAbsatz90.__abaUIAbsatzImporter)),
    Guid("d97ebd9c-4ad0-40d4-bec1-cb9b4b683650"),
    ClassInterface(ClassInterfaceType.None)>
Public Class abaUIAbsatzImporter
    Implements abaIUIAbsatz90.abaUIAbsatzImporter

    Public Delegate Sub MeterInitEventHandler(ByVal sText As String, ByVal lCount As Integer)
    Public Delegate Sub MeterUpdateEventHandler(ByVal nIncrement As Short)
    Public Delegate Sub MeterRemoveEventHandler()
    Public Delegate Sub StatusInitEventHandler(ByVal sText As String)
    Public Delegate Sub StatusRemoveEventHandler()

    ''' <summary>
    ''' WithEvents is what lets the Handles clauses below attach to whichever instance either
    ''' constructor assigns.
    ''' </summary>
    Private WithEvents _realObject As BusinessLogic.AbsatzImporter

    Public Sub New()
        Me._realObject = New BusinessLogic.AbsatzImporter()
    End Sub

    ''' <summary>
    ''' Lets code that already holds an importer expose that same object to COM instead of creating
    ''' a fresh one.
    ''' </summary>
    Public Sub New(ByVal realObject As BusinessLogic.AbsatzImporter)
        Me._realObject = realObject
    End Sub

    Public Function GetRealObject() As BusinessLogic.AbsatzImporter
        Return Me._realObject
    End Function

    Public Event MeterInit As MeterInitEventHandler

    ''' <summary>
    ''' This private event exists only to satisfy the COM event interface member of the same name.
    ''' </summary>
    Private Event MeterInit1 As abaIUIAbsatz90.__abaUIAbsatzImporter_MeterInitEventHandler Implements abaIUIAbsatz90.__abaUIAbsatzImporter_Event.MeterInit

    Private Sub _realObject_MeterInit(sender As Object, e As TaskMeterInitEventArgs) Handles _realObject.MeterInit
        ' The business event's MaxSteps becomes the meter's total count.
        RaiseEvent MeterInit(e.Message, e.MaxSteps)
    End Sub

    Public Event MeterUpdate As MeterUpdateEventHandler

    Private Event MeterUpdate1 As abaIUIAbsatz90.__abaUIAbsatzImporter_MeterUpdateEventHandler Implements abaIUIAbsatz90.__abaUIAbsatzImporter_Event.MeterUpdate

    Private Sub _realObject_MeterUpdate(sender As Object, e As TaskMeterUpdateEventArgs) Handles _realObject.MeterUpdate
        ' The increment is always 1 whatever the event arguments carry, so a meter initialised
        ' with 50 steps fills after 50 updates.
        RaiseEvent MeterUpdate(1)
    End Sub

    Public Event MeterRemove As MeterRemoveEventHandler

    Private Event MeterRemove1 As abaIUIAbsatz90.__abaUIAbsatzImporter_MeterRemoveEventHandler Implements abaIUIAbsatz90.__abaUIAbsatzImporter_Event.MeterRemove

    Private Sub _realObject_MeterRemove(sender As Object, e As EventArgs) Handles _realObject.MeterRemove
        RaiseEvent MeterRemove()
    End Sub

    Public Event StatusInit As StatusInitEventHandler

    Private Event StatusInit1 As abaIUIAbsatz90.__abaUIAbsatzImporter_StatusInitEventHandler Implements abaIUIAbsatz90.__abaUIAbsatzImporter_Event.StatusInit

    ''' <summary>
    ''' The business object's StatusSet event is surfaced to COM under the name StatusInit.
    ''' </summary>
    Private Sub _realObject_StatusInit(sender As Object, e As TaskStatusSetEventArgs) Handles _realObject.StatusSet
        RaiseEvent StatusInit(e.Message)
    End Sub

    Public Event StatusRemove As StatusRemoveEventHandler

    Private Event StatusRemove1 As abaIUIAbsatz90.__abaUIAbsatzImporter_StatusRemoveEventHandler Implements abaIUIAbsatz90.__abaUIAbsatzImporter_Event.StatusRemove

    ''' <summary>
    ''' StatusReset on the business object maps to StatusRemove for COM clients.
    ''' </summary>
    Private Sub _realObject_StatusRemove(sender As Object, e As EventArgs) Handles _realObject.StatusReset
        RaiseEvent StatusRemove()
    End Sub

    Public Function bImport(ByVal oImportdefinition As drareLia.abaUIImportDef) As Boolean Implements abaIUIAbsatz90._abaUIAbsatzImporter.bImport
        ' The cast requires the argument to be this library's .NET abaUIImportDef wrapper; any
        ' other implementation of the interface raises InvalidCastException.
        Return Me._realObject.Import(CType(oImportdefinition, Global.belnetor.OfficeLine.Wawi.UI.Basic.Interop.abaUIImportDef).GetRealObject())
    End Function

    Public Sub Initialize(ByVal oMan As OLSysIInterop90.Mandant,
                          ByVal oPlan As OLAbfIAbsatz90.clsAbfAbsPlan) _
        Implements abaIUIAbsatz90._abaUIAbsatzImporter.Initialize

        ' Both arguments must be the .NET interop wrapper classes, because the casts fail for any
        ' other implementation.
        Me._realObject.Initialize(CType(oMan, Global.Sagede.OfficeLine.Interop90.Mandant).GetRealObject, CType(oPlan, Global.Sagede.OfficeLine.Wawi.Absatzplanung.Interop90.AbfAbsPlan).GetRealObject)
    End Sub

    Public Sub Dispose() Implements abaIUIAbsatz90._abaUIAbsatzImporter.Dispose
        Me._realObject.Dispose()
    End Sub

    Public ReadOnly Property lImportID As Integer Implements abaIUIAbsatz90._abaUIAbsatzImporter.lImportID
        Get
            Return Me._realObject.ImportId
        End Get
    End Property

    Public Property oImportPlan As OLAbfIAbsatz90.clsAbfAbsPlan Implements abaIUIAbsatz90._abaUIAbsatzImporter.oImportPlan
        Get
            ' Each read builds a new wrapper, so two reads return different COM objects around the
            ' same plan.
            Return New Global.Sagede.OfficeLine.Wawi.Absatzplanung.Interop90.AbfAbsPlan(Me._realObject.ImportPlan)
        End Get
        Set(value As OLAbfIAbsatz90.clsAbfAbsPlan)
            ' Assigning Nothing is ignored and the current plan stays in place.
            If value IsNot Nothing Then
                Me._realObject.ImportPlan = CType(value, Global.Sagede.OfficeLine.Wawi.Absatzplanung.Interop90.AbfAbsPlan).GetRealObject
            End If
        End Set
    End Property

    Public ReadOnly Property oProtokoll As drareLia.abaUIProtokoll Implements abaIUIAbsatz90._abaUIAbsatzImporter.oProtokoll
        Get
            ' A missing protocol comes back as Nothing rather than as a wrapper around nothing.
            If (Me._realObject.UiProtokoll Is Nothing) Then Return Nothing
            Return New Global.belnetor.OfficeLine.Wawi.UI.Basic.Interop.abaUIProtokoll(Me._realObject.UiProtokoll)
        End Get
    End Property

    Public ReadOnly Property oErrors As OLSysIInterop90.ErrorCollection Implements abaIUIAbsatz90._abaUIAbsatzImporter.oErrors
        Get
            ' Same pattern as oProtokoll: no errors object means Nothing, not an empty collection.
            If (Me._realObject.Errors Is Nothing) Then Return Nothing
            Return New Global.Sagede.OfficeLine.Interop90.ErrorCollection(Me._realObject.Errors)
        End Get
    End Property

    Public ReadOnly Property oImportedKeys As drareLia.abaUIStringCollection Implements abaIUIAbsatz90._abaUIAbsatzImporter.oImportedKeys
        Get
            ' Unlike the other collection getters, there is no Nothing check here, so the wrapper
            ' is always built from ToUiStringCollection.
            Return New Global.belnetor.OfficeLine.Wawi.UI.Basic.Interop.abaUIStringCollection(Me._realObject.ToUiStringCollection)
        End Get
    End Property

    Public Property colSpaltenTitel As drareLia.abaUIStringCollection Implements abaIUIAbsatz90._abaUIAbsatzImporter.colSpaltenTitel
        Get
            If (Me._realObject.SpaltenTitelCollection Is Nothing) Then Return Nothing
            Return New Global.belnetor.OfficeLine.Wawi.UI.Basic.Interop.abaUIStringCollection(Me._realObject.SpaltenTitelCollection)
        End Get
        Set(value As drareLia.abaUIStringCollection)
            ' Unlike oImportPlan, assigning Nothing here clears the column titles on the business
            ' object.
            If value Is Nothing Then
                Me._realObject.SpaltenTitelCollection = Nothing
            Else
                Me._realObject.SpaltenTitelCollection = CType(value, Global.belnetor.OfficeLine.Wawi.UI.Basic.Interop.abaUIStringCollection).GetRealObject()
            End If
        End Set
    End Property

    Public Property nMengeart As OLSysIInterop90.AbfMengenEnum Implements abaIUIAbsatz90._abaUIAbsatzImporter.nMengeart
        Get
            ' The quantity type is passed straight through in both directions without any mapping.
            Return Me._realObject.Mengeart
        End Get
        Set(value As OLSysIInterop90.AbfMengenEnum)
            Me._realObject.Mengeart = value
        End Set
    End Property

End Class

End Namespace
