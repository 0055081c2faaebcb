' Exposes an address importer to COM clients as a thin wrapper around an AdressImporter instance.
' Each COM method or property forwards to the wrapped object, unwrapping incoming interop objects
' with GetRealObject and wrapping results in new interop objects. Progress and status events from
' the wrapped object are handled here and re-raised as this class's public events, with their
' arguments reduced to the simple values the COM signatures carry.
Imports belnetor.OfficeLine.Wawi.UI.Basic.Interop
Imports belnetor.OfficeLine.Wawi.UI.Adressen.BusinessLogic

<Global.System.Runtime.InteropServices.ProgIdAttribute("abaIUIAdressen90.abaUIAdressImporter"),
 Global.System.Runtime.InteropServices.ComDefaultInterfaceAttribute(GetType(abaIUIAdressen90._abaUIAdressImporter)),
 Global.System.Runtime.InteropServices.ComSourceInterfacesAttribute(GetType(abaIUIAdressen90.__abaUIAdressImporter)),
 Global.System.Runtime.InteropServices.Guid("1a9702e0-c25a-447f-8cfc-4d293d1734d5"),
 Global.System.Runtime.InteropServices.ClassInterfaceAttribute(Global.System.Runtime.InteropServices.ClassInterfaceType.None)>
Public Class abaUIAdressImporter
    Implements abaIUIAdressen90.abaUIAdressImporter

#Region " Real Object "

    ''' <summary>
    ''' WithEvents binds the Handles clauses below to whichever instance is assigned here, so the
    ''' event relaying follows this field.
    ''' </summary>
    Private WithEvents _realObject As AdressImporter

    ''' <summary>
    ''' Parameterless constructor for COM activation; it creates its own importer instead of
    ''' wrapping an existing one.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        Me._realObject = New AdressImporter()
    End Sub

    Public Sub New(ByVal realObject As AdressImporter)
        MyBase.New()
        Me._realObject = realObject
    End Sub

    Public Function GetRealObject() As AdressImporter
        GetRealObject = Me._realObject
    End Function
#End Region

    Public Event MeterInit(ByVal sText As String, ByVal lCount As Integer)
    Private Event MeterInit1 As abaIUIAdressen90.__abaUIAdressImporter_MeterInitEventHandler Implements abaIUIAdressen90.__abaUIAdressImporter_Event.MeterInit

    ''' <summary>
    ''' Passes the message and the maximum step count from the wrapped object's MeterInit event.
    ''' </summary>
    Private Sub _realObject_MeterInit(sender As Object, e As Sagede.OfficeLine.Engine.TaskMeterInitEventArgs) Handles _realObject.MeterInit
        RaiseEvent MeterInit(e.Message, e.MaxSteps)
    End Sub

    Public Event MeterUpdate(ByVal nIncrement As Short)
    Private Event MeterUpdate1 As abaIUIAdressen90.__abaUIAdressImporter_MeterUpdateEventHandler Implements abaIUIAdressen90.__abaUIAdressImporter_Event.MeterUpdate

    ''' <summary>
    ''' Ignores the event arguments and always reports a step of 1, so a COM client counts one step
    ''' per wrapped MeterUpdate event.
    ''' </summary>
    Private Sub _realObject_MeterUpdate(sender As Object, e As Sagede.OfficeLine.Engine.TaskMeterUpdateEventArgs) Handles _realObject.MeterUpdate
        RaiseEvent MeterUpdate(1)
    End Sub

    Public Event MeterRemove()
    Private Event MeterRemove1 As abaIUIAdressen90.__abaUIAdressImporter_MeterRemoveEventHandler Implements abaIUIAdressen90.__abaUIAdressImporter_Event.MeterRemove

    Private Sub _realObject_MeterRemove(sender As Object, e As EventArgs) Handles _realObject.MeterRemove
        RaiseEvent MeterRemove()
    End Sub

    Public Event StatusInit(ByVal sText As String)
    Private Event StatusInit1 As abaIUIAdressen90.__abaUIAdressImporter_StatusInitEventHandler Implements abaIUIAdressen90.__abaUIAdressImporter_Event.StatusInit

    ''' <summary>
    ''' The wrapped object's StatusSet event is surfaced to COM clients as StatusInit.
    ''' </summary>
    Private Sub _realObject_StatusInit(sender As Object, e As Sagede.OfficeLine.Engine.TaskStatusSetEventArgs) Handles _realObject.StatusSet
        RaiseEvent StatusInit(e.Message)
    End Sub

    Public Event StatusRemove()
    Private Event StatusRemove1 As abaIUIAdressen90.__abaUIAdressImporter_StatusRemoveEventHandler Implements abaIUIAdressen90.__abaUIAdressImporter_Event.StatusRemove

    ''' <summary>
    ''' The wrapped object's StatusReset event is surfaced to COM clients as StatusRemove.
    ''' </summary>
    Private Sub _realObject_StatusRemove(sender As Object, e As EventArgs) Handles _realObject.StatusReset
        RaiseEvent StatusRemove()
    End Sub


    Public Function bImportAdressen(ByVal oImportdefinition As drareLia.abaUIImportDef) As Boolean Implements abaIUIAdressen90.abaUIAdressImporter.bImportAdressen
        ' DirectCast requires the argument to be the .NET interop abaUIImportDef class, not just
        ' any implementation of the COM interface; otherwise it throws InvalidCastException.
        Return Me._realObject.ImportAdressen(DirectCast(oImportdefinition, belnetor.OfficeLine.Wawi.UI.Basic.Interop.abaUIImportDef).GetRealObject())
    End Function

    Public Sub Initialize(ByVal oMan As OLSysIInterop90.Mandant, ByVal lImportModus As abaIUIAdressen90.UIAdressImportModes) Implements abaIUIAdressen90.abaUIAdressImporter.Initialize
        ' The client's mandant is unwrapped to its engine object, and the COM import mode is
        ' converted by its numeric value into the business-logic enum.
        Me._realObject.Initialize(DirectCast(oMan, Sagede.OfficeLine.Interop90.Mandant).GetRealObject, CType(lImportModus, UiAdressenEnum.UiAdressImportModes))
    End Sub

    Public Sub Dispose() Implements abaIUIAdressen90.abaUIAdressImporter.Dispose
        Me._realObject.Dispose()
    End Sub

    Public ReadOnly Property lImportID As Integer Implements abaIUIAdressen90.abaUIAdressImporter.lImportID
        Get
            Return Me._realObject.ImportId
        End Get
    End Property

    Public ReadOnly Property oProtokoll As drareLia.abaUIProtokoll Implements abaIUIAdressen90.abaUIAdressImporter.oProtokoll
        Get
            ' Returns Nothing when the importer has no protocol; otherwise each read builds a new
            ' wrapper around the same protocol.
            If Me._realObject.UiProtokoll Is Nothing Then
                Return Nothing
            Else
                Return New Basic.Interop.abaUIProtokoll(Me._realObject.UiProtokoll)
            End If
        End Get
    End Property

    Public ReadOnly Property oErrors As OLSysIInterop90.ErrorCollection Implements abaIUIAdressen90.abaUIAdressImporter.oErrors
        Get
            ' Each read builds a new ErrorCollection wrapper over the importer's Errors.
            Return New Sagede.OfficeLine.Interop90.ErrorCollection(Me._realObject.Errors)
        End Get
    End Property

    Public ReadOnly Property oImportedKeys As drareLia.abaUIStringCollection Implements abaIUIAdressen90.abaUIAdressImporter.oImportedKeys
        Get
            ' Each read builds a new string collection wrapper from the importer's
            ' ToUiStringCollection result.
            Return New belnetor.OfficeLine.Wawi.UI.Basic.Interop.abaUIStringCollection(Me._realObject.ToUiStringCollection)
        End Get
    End Property

End Class
