Imports Sagede.OfficeLine.Interop90
''' <summary>
''' COM wrapper for PalettenManagerManuell. It has the same lifecycle as PalManagerImport:
''' Initialize must run before any other member.
''' </summary>
<System.Runtime.InteropServices.ProgId("lorroNix.PalManagerManuell")> _
<System.Runtime.InteropServices.Guid("554ed643-4b17-4de6-8ab5-d7ed97f93f4b")> _
<System.Runtime.InteropServices.ComDefaultInterface(GetType(lorroNix._PalManagerManuell))> _
<System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.None)> _
Public Class PalManagerManuell
    Implements lorroNix.PalManagerManuell

    ''' <summary>
    ''' Set either by the wrapping constructor or by Initialize. Because the field is declared
    ''' WithEvents, assigning it moves the two handlers below onto the new engine. Until it is set,
    ''' every member that uses it throws a NullReferenceException.
    ''' </summary>
    Private WithEvents _realObject As PalettenManagerManuell


    ''' <summary>
    ''' This parameterless constructor lets COM clients create the object. It leaves the engine
    ''' unset, so Initialize has to be called before anything else.
    ''' </summary>
    Public Sub New()
        MyBase.New()
    End Sub

    ''' <summary>
    ''' Wraps an engine that already exists. Calling Initialize later replaces this engine with a
    ''' new one, and the events then come only from the new engine.
    ''' </summary>
    Public Sub New(ByVal realObject As PalettenManagerManuell)
        Me._realObject = realObject
    End Sub

    ''' <summary>
    ''' The DirectCasts accept only this assembly's Mandant and BehaviorConfig wrappers and throw
    ''' InvalidCastException for any other implementation. A Nothing behaviourConfig reaches the
    ''' engine as Nothing through the ?. operator. A Nothing man fails on GetRealObject.
    ''' </summary>
    Public Sub Initialize(ByVal man As OLSysIInterop90.Mandant, ByVal behaviourConfig As lorroNix.BehaviorConfig, ByVal silentMode As Boolean) Implements lorroNix.PalManagerManuell.Initialize
        ' Uses the same fixed tracking arguments as PalManagerLager.Initialize, and the machine
        ' name is read at each call.
        Me._realObject = New PalettenManagerManuell(DirectCast(man, Mandant).GetRealObject, DirectCast(behaviourConfig, BehaviorConfig)?.GetRealObject, belnetor.OfficeLine.Integration.TrackingEventType.PalettenPreisaenderungsauftrag, "", 0, System.Environment.MachineName, silentMode)
    End Sub

    Public Sub AddPalette(ByVal palette As lorroNix.abaPalette) Implements lorroNix.PalManagerManuell.AddPalette
        ' The palette must be this assembly's abaPalette wrapper. The engine receives the
        ' unwrapped object, and a Nothing palette throws.
        Me._realObject.AddPalette(DirectCast(palette, abaPalette).GetRealObject)
    End Sub

    Public Sub ExecuteAfterOL() Implements lorroNix.PalManagerManuell.ExecuteAfterOL
        ' The engine's Execute runs only in ExecuteAfterOL. ExecuteBeforeOL has nothing to do.
        Me._realObject.Execute()
    End Sub

    Public Sub ExecuteBeforeOL() Implements lorroNix.PalManagerManuell.ExecuteBeforeOL
        ' nichts auszuführen derzeit
    End Sub

    ''' <summary>
    ''' Returns Nothing for an unknown shipping unit and document year.
    ''' </summary>
    Public Function GetPalette(ByVal versandeinehit As String, ByVal belegjahr As Short) As lorroNix.abaPalette Implements lorroNix.PalManagerManuell.GetPalette
        ' The shipping unit goes through HandleString before the engine sees it. The same is done
        ' for the string arguments of the print methods.
        Sagede.Core.Tools.COMInteropHelper.HandleString(versandeinehit)
        ' The Nothing check lets an unknown shipping unit and year return Nothing to the COM
        ' caller instead of a wrapper.
        Dim foundPalette As Palette = Me._realObject.GetPalette(versandeinehit, belegjahr)
        If foundPalette Is Nothing Then Return Nothing
        Return New abaPalette(Me._realObject.GetPalette(versandeinehit, belegjahr))
    End Function

    Public Function GetNewPalette(ByVal versandeinheit As String, ByVal belegjahr As Short) As lorroNix.abaPalette Implements lorroNix.PalManagerManuell.GetNewPalette
        ' The engine's third argument is fixed at 0. The string is not passed through
        ' HandleString, and the result is wrapped without the Nothing check that GetPalette makes.
        Return New abaPalette(Me._realObject.GetNewPalette(versandeinheit, belegjahr, 0))
    End Function

    Public ReadOnly Property oErrors() As OLSysIInterop90.ErrorCollection Implements lorroNix.PalManagerManuell.oErrors
        Get
            ' Each read builds a new ErrorCollection wrapper, so two reads give two different
            ' objects around the same engine Errors.
            Return New ErrorCollection(Me._realObject.Errors)
        End Get
    End Property

    ''' <summary>
    ''' Reads and writes go straight to the engine. This means silent mode can be changed after
    ''' Initialize, for example before ExecuteAfterOL runs.
    ''' </summary>
    Public Property bSilentMode() As Boolean Implements lorroNix.PalManagerManuell.bSilentMode
        Get
            Return Me._realObject.SilentMode
        End Get
        Set(ByVal value As Boolean)
            Me._realObject.SilentMode = value
        End Set
    End Property

    Public Event MessageBox As lorroNix.__PalManagerManuell_MessageBoxEventHandler Implements lorroNix.PalManagerManuell.MessageBox
    Public Event Progress As lorroNix.__PalManagerManuell_ProgressEventHandler Implements lorroNix.PalManagerManuell.Progress

    ''' <summary>
    ''' The sender is dropped, and the engine's event arguments are passed to COM listeners as three
    ''' positional values.
    ''' </summary>
    Private Sub _realObject_MessageBox(sender As Object, e As Sagede.OfficeLine.Wawi.Basic.MessageBoxEventArgs) Handles _realObject.MessageBox
        RaiseEvent MessageBox(e.MessageNumber, e.Data, e.Result)
    End Sub

    ''' <summary>
    ''' Flattens ProgressEventArgs into six positional arguments in this order: Process, Processes,
    ''' Tick, Ticks, CurrentStatus, Abort. COM handlers depend on that order.
    ''' </summary>
    Private Sub _realObject_Progress(sender As Object, e As belnetor.OfficeLine.Integration.ProgressEventArgs) Handles _realObject.Progress
        RaiseEvent Progress(e.Process, e.Processes, e.Tick, e.Ticks, e.CurrentStatus, e.Abort)
    End Sub

    ''' <summary>
    ''' Unlike PalManagerImport.bPreparePrint, this calls PreparePrint with seven arguments and no
    ''' trailing string.
    ''' </summary>
    Function bPreparePrint(ByVal palette As lorroNix.abaPalette, ByVal belid As Integer, ByVal erfassungsart As OLAbfITool90.AbfErfassungsart, ByVal bericht As String, ByVal drucker As String, ByVal anzahlEtiketten As Short, ByVal preview As Boolean) As Boolean Implements lorroNix.PalManagerManuell.bPreparePrint
        Sagede.Core.Tools.COMInteropHelper.HandleString(bericht)
        Sagede.Core.Tools.COMInteropHelper.HandleString(drucker)

        ' The palette must be this assembly's abaPalette wrapper, or the DirectCast throws. The
        ' Boolean comes unchanged from the engine's PreparePrint.
        Return Me._realObject.PreparePrint(DirectCast(palette, abaPalette).GetRealObject, belid, erfassungsart, bericht, drucker, anzahlEtiketten, preview)
    End Function

    ''' <summary>
    ''' Works like bPreparePrint but names the palette by shipping unit and document year instead of
    ''' passing a wrapper. It calls the engine's eight-argument PreparePrint overload.
    ''' </summary>
    Public Function bPreparePrint2(ByVal versandeinheit As String, ByVal belegjahr As Short, ByVal belid As Integer, ByVal erfassungsart As OLAbfITool90.AbfErfassungsart, ByVal bericht As String, ByVal drucker As String, ByVal anzahlEtiketten As Short, ByVal preview As Boolean) As Boolean Implements lorroNix.PalManagerManuell.bPreparePrint2
        Sagede.Core.Tools.COMInteropHelper.HandleString(versandeinheit)
        Sagede.Core.Tools.COMInteropHelper.HandleString(bericht)
        Sagede.Core.Tools.COMInteropHelper.HandleString(drucker)

        Return Me._realObject.PreparePrint(versandeinheit, belegjahr, belid, erfassungsart, bericht, drucker, anzahlEtiketten, preview)
    End Function

    ''' <summary>
    ''' Read from the engine on each access and not cached.
    ''' </summary>
    Public ReadOnly Property Druckmodus() As abaIShared90.DruckModusBerichte Implements lorroNix.PalManagerManuell.Druckmodus
        Get
            Return Me._realObject.Druckmodus
        End Get
    End Property

    ''' <summary>
    ''' Read from the engine on each access, so the value can differ before and after a print
    ''' preparation call.
    ''' </summary>
    Public ReadOnly Property PalettenDruckJobId() As Integer Implements lorroNix.PalManagerManuell.PalettenDruckJobId
        Get
            Return Me._realObject.PalettenDruckJobId
        End Get
    End Property

    Public ReadOnly Property oPaletteDruckCollection() As lorroNix.abaPaletteDruckCol Implements lorroNix.PalManagerManuell.oPaletteDruckCollection
        Get
            ' The engine's PaletteDruckCollection is cast to PaletteDruckCollection before
            ' wrapping. Any other implementation would throw an InvalidCastException here.
            Return New abaPaletteDruckCol(DirectCast(Me._realObject.PaletteDruckCollection, PaletteDruckCollection))
        End Get
    End Property

    ''' <summary>
    ''' The batch entries must be the LagerEngine interop ChargenEintragCollection. Only the
    ''' shipping unit string goes through HandleString.
    ''' </summary>
    Function bPreparePrintChargenwechsel(ByVal chargen As OLAbfILager90.ChargenEintraege, ByVal versandeinheit As String, ByVal belegjahr As Short) As Boolean Implements lorroNix.PalManagerManuell.bPreparePrintChargenwechsel
        Sagede.Core.Tools.COMInteropHelper.HandleString(versandeinheit)
        ' A Nothing chargen passes the DirectCast and then fails on GetRealObject. The engine's
        ' Boolean result is returned unchanged.
        Return Me._realObject.PreparePrintChargenwechsel(DirectCast(chargen, Sagede.OfficeLine.Wawi.LagerEngine.Interop90.ChargenEintragCollection).GetRealObject, versandeinheit, belegjahr)
    End Function

End Class
