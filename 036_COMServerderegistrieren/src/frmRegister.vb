Public Class frmRegister

    Public bInfo As Boolean = False
    Public bRegister As Boolean = False


    Public Sub New()
        InitializeComponent()
        AddHandler Me.FormClosed, AddressOf frmRegister_FormClosed
    End Sub


    Private Sub frmRegister_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' Read in Load, so bInfo must be set before the form is shown. True opens the info view,
        ' and False opens the file dialog first.
        If bInfo Then
            Me.Text = "Dateiinformationen"
            ' The designer hides both deregister buttons, and only info mode shows them.
            cmdDereg.Visible = True
            cmdDeregAll.Visible = True
            Me.ShowInTaskbar = True
        Else  'Registration
            ' This is cleared here and set by either register button, so the caller can tell
            ' afterwards whether a registration was attempted.
            bRegister = False
            Select Case showOFDRegistrieren()
                Case DialogResult.Cancel
                    ' Closing inside Load still returns here, so Exit Sub keeps the rest of Load
                    ' from running.
                    Me.Close()
                    Exit Sub
                Case DialogResult.OK
                    'everything is alright
                    For Each sDll As String In ofdRegistrieren.FileNames
                        addComponentToCBO(sDll, False, False)
                    Next

                    ' The list is sorted, so index 0 is the first entry by display text, not the
                    ' first file picked.
                    If cboDLLs.Items.Count > 0 Then cboDLLs.SelectedIndex = 0
            End Select
        End If

        ' Index 0 is only set when there is at least one item, because index 0 on an empty list
        ' throws. In info mode the caller must fill cboDLLs before the form loads.
        If cboDLLs.Items.Count > 0 Then cboDLLs.SelectedIndex = 0
    End Sub


    ''' <summary>
    ''' The register dialog was opened from the disabled main window, which is enabled again here;
    ''' a closed info form is dropped so the next Explorer call opens a new one.
    ''' </summary>
    Private Sub frmRegister_FormClosed(sender As Object, e As FormClosedEventArgs)
        If bInfo Then
            My.Application.frmInfo = Nothing
        ElseIf My.Application.frmAusgabe IsNot Nothing Then
            My.Application.frmAusgabe.Enabled = True
        End If
    End Sub


    Private Sub cmdCancel_Click(sender As Object, e As EventArgs) Handles cmdCancel.Click
        Me.Close()
    End Sub


    'FileInfos anzeigen
    Private Sub cboDLLs_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cboDLLs.SelectedIndexChanged
        Dim cfi As COMFileInfo = cboDLLs.SelectedItem
        lblFile.Text = cfi.File
        lblVersion.Text = cfi.Version
        lblBaseAdd.Text = cfi.BaseAdd
        lblGUID.Text = cfi.GUID
        lblGblVersion.Text = cfi.GblVersion
        lblFlags.Text = cfi.Flags
        lblBuildFor.Text = cfi.BuildFor
        lblDescription.Text = cfi.Description
        lblCompany.Text = cfi.Company
        lblLastChange.Text = cfi.LastChange.ToString()
        lblBuild.Text = cfi.Build
    End Sub


    'Komponente registrieren
    Private Sub cmdRegister_Click(sender As Object, e As EventArgs) Handles cmdRegister.Click
        Dim cfi As COMFileInfo = cboDLLs.SelectedItem
        register(cfi.ToString)
        bRegister = True
    End Sub


    'alle Komponenten registrieren
    Private Sub cmdRegisterAll_Click(sender As Object, e As EventArgs) Handles cmdRegisterAll.Click
        For Each cfi As COMFileInfo In cboDLLs.Items
            register(cfi.ToString)
        Next
        bRegister = True
    End Sub


    'Komponente suchen und der Liste hinzufügen
    Private Sub cmdOpenDll_Click(sender As Object, e As EventArgs) Handles cmdOpenDll.Click
        showOFDRegistrieren()

        For Each sDll As String In ofdRegistrieren.FileNames
            addComponentToCBO(sDll, False, False)
        Next
    End Sub


    'Komponente deregistrieren
    Private Sub cmdDereg_Click(sender As Object, e As EventArgs) Handles cmdDereg.Click
        If cboDLLs.SelectedItem Is Nothing Then Exit Sub
        Dim cfi As COMFileInfo = cboDLLs.SelectedItem
        deregister(cfi.ToString)
    End Sub


    'alle Komponenten deregistrieren
    Private Sub cmdDeregAll_Click(sender As Object, e As EventArgs) Handles cmdDeregAll.Click
        For Each cfi As COMFileInfo In cboDLLs.Items
            deregister(cfi.ToString)
        Next
    End Sub
End Class
