' Exposes a palette warehouse manager to COM by forwarding calls to a wrapped PalettenManagerLager
' and raising its MessageBox and Progress events again for COM subscribers. After the
' parameterless constructor, Initialize has to run first, since every other member dereferences
' _realObject. A caller then adds palettes with AddPalette and runs Execute. lLagerJobId and
' bSilentMode read and write the wrapped manager directly, with nothing cached in this class.
Imports Sagede.OfficeLine.Interop90
<System.Runtime.InteropServices.ProgId("lorroNix.PalManagerLager")> _
<System.Runtime.InteropServices.Guid("ba3a82ae-249c-44b9-ae7c-b8d502a70681")> _
<System.Runtime.InteropServices.ComDefaultInterface(GetType(lorroNix._PalManagerLager))> _
<System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.None)> _
Public Class PalManagerLager
    Implements lorroNix.PalManagerLager

    ''' <summary>
    ''' WithEvents ties the two Handles methods below to whichever manager Initialize or the second
    ''' constructor assigns.
    ''' </summary>
    Private WithEvents _realObject As PalettenManagerLager


    Public Sub New()
        MyBase.New()
    End Sub


    Public Sub New(ByVal realObject As PalettenManagerLager)
        Me._realObject = realObject
    End Sub

    Public Event MessageBox As lorroNix.__PalManagerLager_MessageBoxEventHandler Implements lorroNix.PalManagerLager.MessageBox
    Public Event Progress As lorroNix.__PalManagerLager_ProgressEventHandler Implements lorroNix.PalManagerLager.Progress

    Private Sub _realObject_MessageBox(sender As Object, e As Sagede.OfficeLine.Wawi.Basic.MessageBoxEventArgs) Handles _realObject.MessageBox
        RaiseEvent MessageBox(e.MessageNumber, e.Data, e.Result)
    End Sub

    Private Sub _realObject_Progress(sender As Object, e As belnetor.OfficeLine.Integration.ProgressEventArgs) Handles _realObject.Progress
        RaiseEvent Progress(e.Process, e.Processes, e.Tick, e.Ticks, e.CurrentStatus, e.Abort)
    End Sub

    Public Sub AddPalette(ByVal palette As lorroNix.abaPalette, ByVal sLagerbewegungsart As String, ByRef lZiellagerPlatzId As Integer) Implements lorroNix.PalManagerLager.AddPalette
        ' The palette must be this library's abaPalette wrapper or DirectCast throws, and
        ' lZiellagerPlatzId is handed on unchanged.
        Me._realObject.AddPalette(DirectCast(palette, abaPalette).GetRealObject, sLagerbewegungsart, lZiellagerPlatzId)
    End Sub

    Public Sub Execute() Implements lorroNix.PalManagerLager.Execute
        Me._realObject.Execute()
    End Sub

    Public Function GetPalette(ByVal versandeinehit As String, ByVal belegjahr As Short) As lorroNix.abaPalette Implements lorroNix.PalManagerLager.GetPalette
        Return New abaPalette(Me._realObject.GetPalette(versandeinehit, belegjahr))
    End Function

    Public Sub Initialize(ByVal man As OLSysIInterop90.Mandant, ByVal silentMode As Boolean) Implements lorroNix.PalManagerLager.Initialize
        ' Only the client and silentMode come from the caller. The other constructor arguments are
        ' fixed: Nothing, the tracking event type PalettenPreisaenderungsauftrag, an empty string,
        ' 0 and the current machine name.
        Me._realObject = New PalettenManagerLager(DirectCast(man, Mandant).GetRealObject, Nothing, belnetor.OfficeLine.Integration.TrackingEventType.PalettenPreisaenderungsauftrag, "", 0, System.Environment.MachineName, silentMode)
    End Sub


    Public Property lLagerJobId() As Integer Implements lorroNix.PalManagerLager.lLagerJobId
        Get
            Return Me._realObject.LagerJobId
        End Get
        Set(ByVal value As Integer)
            Me._realObject.LagerJobId = value
        End Set
    End Property

    Public ReadOnly Property oErrors() As OLSysIInterop90.ErrorCollection Implements lorroNix.PalManagerLager.oErrors
        Get
            ' Each read wraps the wrapped Errors in a new ErrorCollection instance.
            Return New ErrorCollection(Me._realObject.Errors)
        End Get
    End Property

    Public Property bSilentMode() As Boolean Implements lorroNix.PalManagerLager.bSilentMode
        Get
            Return Me._realObject.SilentMode
        End Get
        Set(ByVal value As Boolean)
            Me._realObject.SilentMode = value
        End Set
    End Property
End Class
