' Exposes a palette import manager to COM clients. It forwards calls to a wrapped
' PalettenManagerImport, unwraps incoming COM wrapper objects with DirectCast and GetRealObject,
' and wraps returned objects in new COM wrapper instances. After the parameterless constructor,
' Initialize must run first, because every other member except ExecuteBeforeOL dereferences
' _realObject. A typical flow is Initialize, then ImportPalette and ImportPalettePos, then
' ExecuteAfterOL. Throughout, MessageBox and Progress events from the wrapped manager are raised
' again for COM subscribers.
Imports Sagede.OfficeLine.Interop90
<System.Runtime.InteropServices.ProgId("lorroNix.PalManagerImport")> _
<System.Runtime.InteropServices.Guid("b943dda0-c56d-42ed-aef5-12c8425163f5")> _
<System.Runtime.InteropServices.ComDefaultInterface(GetType(lorroNix._PalManagerImport))> _
<System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.None)> _
Public Class PalManagerImport
    Implements lorroNix.PalManagerImport

    ''' <summary>
    ''' Declared WithEvents so the Handles clauses below attach to whichever manager is assigned
    ''' here, and assigning a new one in Initialize moves the subscriptions to it.
    ''' </summary>
    Private WithEvents _realObject As PalettenManagerImport


    ''' <summary>
    ''' Leaves _realObject as Nothing, so COM clients created through this constructor must call
    ''' Initialize before anything else.
    ''' </summary>
    Public Sub New()
        MyBase.New()
    End Sub

    Public Sub New(ByVal realObject As PalettenManagerImport)
        Me._realObject = realObject
    End Sub

    Public Sub Initialize(ByVal man As OLSysIInterop90.Mandant, ByVal behaviourConfig As lorroNix.BehaviorConfig, ByVal silentMode As Boolean) Implements lorroNix.PalManagerImport.Initialize
        ' The DirectCast calls require this library's own Mandant and BehaviorConfig wrappers, and
        ' any other implementation throws InvalidCastException. A Nothing behaviourConfig is
        ' passed on as Nothing through the null-conditional operator, but a Nothing man fails on
        ' GetRealObject.
        Me._realObject = New PalettenManagerImport(DirectCast(man, Mandant).GetRealObject, DirectCast(behaviourConfig, BehaviorConfig)?.GetRealObject, silentMode)
    End Sub

    Public Sub ImportPalette(ByVal palette As lorroNix.abaPalette) Implements lorroNix.PalManagerImport.ImportPalette
        Me._realObject.ImportPalette(DirectCast(palette, abaPalette).GetRealObject)
    End Sub

    Public Sub ImportPalettePos(ByVal palettePos As lorroNix.abaPalettePos) Implements lorroNix.PalManagerImport.ImportPalettePos
        Me._realObject.ImportPalettePos(DirectCast(palettePos, abaPalettePos).GetRealObject)
    End Sub

    Public Sub ExecuteAfterOL() Implements lorroNix.PalManagerImport.ExecuteAfterOL
        ' ExecuteAfterOL maps to the wrapped Execute, while ExecuteBeforeOL has no counterpart on
        ' the wrapped manager.
        Me._realObject.Execute()
    End Sub

    Public Sub ExecuteBeforeOL() Implements lorroNix.PalManagerImport.ExecuteBeforeOL
        ' nichts auszuführen derzeit
    End Sub

    Public Function GetPalette(ByVal versandeinehit As String, ByVal belegjahr As Short) As lorroNix.abaPalette Implements lorroNix.PalManagerImport.GetPalette
        Sagede.Core.Tools.COMInteropHelper.HandleString(versandeinehit)
        Dim foundPalette As Palette = Me._realObject.GetPalette(versandeinehit, belegjahr)
        ' For an unknown shipping unit and year, COM callers get Nothing rather than an abaPalette
        ' wrapper.
        If foundPalette Is Nothing Then Return Nothing
        Return New abaPalette(Me._realObject.GetPalette(versandeinehit, belegjahr))
    End Function

    Public Function GetNewPalette(ByVal versandeinheit As String, ByVal belegjahr As Short) As lorroNix.abaPalette Implements lorroNix.PalManagerImport.GetNewPalette
        ' The third argument to the wrapped GetNewPalette is fixed at 0 for COM callers.
        Return New abaPalette(Me._realObject.GetNewPalette(versandeinheit, belegjahr, 0))
    End Function

    Public ReadOnly Property oErrors() As OLSysIInterop90.ErrorCollection Implements lorroNix.PalManagerImport.oErrors
        Get
            ' Each read builds a new ErrorCollection wrapper around the same wrapped Errors, so
            ' two reads return distinct wrapper objects.
            Return New ErrorCollection(Me._realObject.Errors)
        End Get
    End Property

    Public Property bSilentMode() As Boolean Implements lorroNix.PalManagerImport.bSilentMode
        Get
            Return Me._realObject.SilentMode
        End Get
        Set(ByVal value As Boolean)
            Me._realObject.SilentMode = value
        End Set
    End Property

    Public Event MessageBox As lorroNix.__PalManagerImport_MessageBoxEventHandler Implements lorroNix.PalManagerImport.MessageBox
    Public Event Progress As lorroNix.__PalManagerImport_ProgressEventHandler Implements lorroNix.PalManagerImport.Progress

    Private Sub _realObject_MessageBox(sender As Object, e As Sagede.OfficeLine.Wawi.Basic.MessageBoxEventArgs) Handles _realObject.MessageBox
        RaiseEvent MessageBox(e.MessageNumber, e.Data, e.Result)
    End Sub

    Private Sub _realObject_Progress(sender As Object, e As belnetor.OfficeLine.Integration.ProgressEventArgs) Handles _realObject.Progress
        RaiseEvent Progress(e.Process, e.Processes, e.Tick, e.Ticks, e.CurrentStatus, e.Abort)
    End Sub

    ''' <summary>
    ''' The palette must be this library's abaPalette wrapper, and the trailing PreparePrint
    ''' argument is always an empty string.
    ''' </summary>
    Function bPreparePrint(ByVal palette As lorroNix.abaPalette, ByVal belid As Integer, ByVal erfassungsart As OLAbfITool90.AbfErfassungsart, ByVal bericht As String, ByVal drucker As String, ByVal anzahlEtiketten As Short, ByVal preview As Boolean) As Boolean Implements lorroNix.PalManagerImport.bPreparePrint
        Sagede.Core.Tools.COMInteropHelper.HandleString(bericht)
        Sagede.Core.Tools.COMInteropHelper.HandleString(drucker)

        Return Me._realObject.PreparePrint(DirectCast(palette, abaPalette).GetRealObject, belid, erfassungsart, bericht, drucker, anzahlEtiketten, preview, "")
    End Function

    ''' <summary>
    ''' Identifies the palette by shipping unit and year instead of a palette object, using the
    ''' PreparePrint overload that takes those values and has no trailing string argument.
    ''' </summary>
    Public Function bPreparePrint2(ByVal versandeinheit As String, ByVal belegjahr As Short, ByVal belid As Integer, ByVal erfassungsart As OLAbfITool90.AbfErfassungsart, ByVal bericht As String, ByVal drucker As String, ByVal anzahlEtiketten As Short, ByVal preview As Boolean) As Boolean Implements lorroNix.PalManagerImport.bPreparePrint2
        Sagede.Core.Tools.COMInteropHelper.HandleString(versandeinheit)
        Sagede.Core.Tools.COMInteropHelper.HandleString(bericht)
        Sagede.Core.Tools.COMInteropHelper.HandleString(drucker)

        Return Me._realObject.PreparePrint(versandeinheit, belegjahr, belid, erfassungsart, bericht, drucker, anzahlEtiketten, preview)
    End Function

    Public ReadOnly Property Druckmodus() As abaIShared90.DruckModusBerichte Implements lorroNix.PalManagerImport.Druckmodus
        Get
            Return Me._realObject.Druckmodus
        End Get
    End Property

    Public ReadOnly Property PalettenDruckJobId() As Integer Implements lorroNix.PalManagerImport.PalettenDruckJobId
        Get
            Return Me._realObject.PalettenDruckJobId
        End Get
    End Property

    Public ReadOnly Property oPaletteDruckCollection() As lorroNix.abaPaletteDruckCol Implements lorroNix.PalManagerImport.oPaletteDruckCollection
        Get
            ' A new abaPaletteDruckCol wrapper is created on every read around the wrapped
            ' PaletteDruckCollection.
            Return New abaPaletteDruckCol(Me._realObject.PaletteDruckCollection)
        End Get
    End Property
End Class
