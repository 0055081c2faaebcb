<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmRegister
    Inherits System.Windows.Forms.Form

    'Das Formular überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Wird vom Windows Form-Designer benötigt.
    Private components As System.ComponentModel.IContainer

    'Hinweis: Die folgende Prozedur ist für den Windows Form-Designer erforderlich.
    'Das Bearbeiten ist mit dem Windows Form-Designer möglich.  
    'Das Bearbeiten mit dem Code-Editor ist nicht möglich.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.cboDLLs = New System.Windows.Forms.ComboBox()
        Me.cmdOpenDll = New System.Windows.Forms.Button()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.lblBuild = New System.Windows.Forms.Label()
        Me.lblLastChange = New System.Windows.Forms.Label()
        Me.lblBuildFor = New System.Windows.Forms.Label()
        Me.lblFlags = New System.Windows.Forms.Label()
        Me.lblBaseAdd = New System.Windows.Forms.Label()
        Me.Label11 = New System.Windows.Forms.Label()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.lblDescription = New System.Windows.Forms.Label()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.lblFile = New System.Windows.Forms.Label()
        Me.lblVersion = New System.Windows.Forms.Label()
        Me.lblGUID = New System.Windows.Forms.Label()
        Me.lblCompany = New System.Windows.Forms.Label()
        Me.lblGblVersion = New System.Windows.Forms.Label()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.cmdCancel = New System.Windows.Forms.Button()
        Me.cmdRegisterAll = New System.Windows.Forms.Button()
        Me.cmdRegister = New System.Windows.Forms.Button()
        Me.ofdRegistrieren = New System.Windows.Forms.OpenFileDialog()
        Me.cmdDeregAll = New System.Windows.Forms.Button()
        Me.cmdDereg = New System.Windows.Forms.Button()
        Me.GroupBox1.SuspendLayout()
        Me.SuspendLayout()
        '
        'cboDLLs
        '
        Me.cboDLLs.FormattingEnabled = True
        Me.cboDLLs.Location = New System.Drawing.Point(12, 12)
        Me.cboDLLs.Name = "cboDLLs"
        Me.cboDLLs.Size = New System.Drawing.Size(556, 21)
        Me.cboDLLs.Sorted = True
        Me.cboDLLs.TabIndex = 0
        '
        'cmdOpenDll
        '
        Me.cmdOpenDll.Location = New System.Drawing.Point(574, 12)
        Me.cmdOpenDll.Name = "cmdOpenDll"
        Me.cmdOpenDll.Size = New System.Drawing.Size(31, 21)
        Me.cmdOpenDll.TabIndex = 1
        Me.cmdOpenDll.Text = "..."
        Me.cmdOpenDll.UseVisualStyleBackColor = True
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.lblBuild)
        Me.GroupBox1.Controls.Add(Me.lblLastChange)
        Me.GroupBox1.Controls.Add(Me.lblBuildFor)
        Me.GroupBox1.Controls.Add(Me.lblFlags)
        Me.GroupBox1.Controls.Add(Me.lblBaseAdd)
        Me.GroupBox1.Controls.Add(Me.Label11)
        Me.GroupBox1.Controls.Add(Me.Label10)
        Me.GroupBox1.Controls.Add(Me.Label9)
        Me.GroupBox1.Controls.Add(Me.Label8)
        Me.GroupBox1.Controls.Add(Me.Label2)
        Me.GroupBox1.Controls.Add(Me.lblDescription)
        Me.GroupBox1.Controls.Add(Me.Label7)
        Me.GroupBox1.Controls.Add(Me.lblFile)
        Me.GroupBox1.Controls.Add(Me.lblVersion)
        Me.GroupBox1.Controls.Add(Me.lblGUID)
        Me.GroupBox1.Controls.Add(Me.lblCompany)
        Me.GroupBox1.Controls.Add(Me.lblGblVersion)
        Me.GroupBox1.Controls.Add(Me.Label6)
        Me.GroupBox1.Controls.Add(Me.Label5)
        Me.GroupBox1.Controls.Add(Me.Label4)
        Me.GroupBox1.Controls.Add(Me.Label3)
        Me.GroupBox1.Controls.Add(Me.Label1)
        Me.GroupBox1.Location = New System.Drawing.Point(12, 39)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(461, 383)
        Me.GroupBox1.TabIndex = 2
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Dateiinformationen"
        '
        'lblBuild
        '
        Me.lblBuild.AutoSize = True
        Me.lblBuild.Location = New System.Drawing.Point(100, 356)
        Me.lblBuild.Name = "lblBuild"
        Me.lblBuild.Size = New System.Drawing.Size(0, 13)
        Me.lblBuild.TabIndex = 23
        '
        'lblLastChange
        '
        Me.lblLastChange.AutoSize = True
        Me.lblLastChange.Location = New System.Drawing.Point(100, 323)
        Me.lblLastChange.Name = "lblLastChange"
        Me.lblLastChange.Size = New System.Drawing.Size(0, 13)
        Me.lblLastChange.TabIndex = 22
        '
        'lblBuildFor
        '
        Me.lblBuildFor.AutoSize = True
        Me.lblBuildFor.Location = New System.Drawing.Point(100, 224)
        Me.lblBuildFor.Name = "lblBuildFor"
        Me.lblBuildFor.Size = New System.Drawing.Size(0, 13)
        Me.lblBuildFor.TabIndex = 21
        '
        'lblFlags
        '
        Me.lblFlags.AutoSize = True
        Me.lblFlags.Location = New System.Drawing.Point(100, 191)
        Me.lblFlags.Name = "lblFlags"
        Me.lblFlags.Size = New System.Drawing.Size(0, 13)
        Me.lblFlags.TabIndex = 20
        '
        'lblBaseAdd
        '
        Me.lblBaseAdd.AutoSize = True
        Me.lblBaseAdd.Location = New System.Drawing.Point(100, 92)
        Me.lblBaseAdd.Name = "lblBaseAdd"
        Me.lblBaseAdd.Size = New System.Drawing.Size(0, 13)
        Me.lblBaseAdd.TabIndex = 19
        '
        'Label11
        '
        Me.Label11.AutoSize = True
        Me.Label11.Location = New System.Drawing.Point(6, 356)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(58, 13)
        Me.Label11.TabIndex = 18
        Me.Label11.Text = "Erstellt am:"
        '
        'Label10
        '
        Me.Label10.AutoSize = True
        Me.Label10.Location = New System.Drawing.Point(6, 224)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(48, 13)
        Me.Label10.TabIndex = 17
        Me.Label10.Text = "Build for:"
        '
        'Label9
        '
        Me.Label9.AutoSize = True
        Me.Label9.Location = New System.Drawing.Point(6, 191)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(35, 13)
        Me.Label9.TabIndex = 16
        Me.Label9.Text = "Flags:"
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.Location = New System.Drawing.Point(6, 158)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(61, 13)
        Me.Label8.TabIndex = 15
        Me.Label8.Text = "GblVersion:"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(6, 92)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(56, 13)
        Me.Label2.TabIndex = 14
        Me.Label2.Text = "Base Add:"
        '
        'lblDescription
        '
        Me.lblDescription.AutoSize = True
        Me.lblDescription.Location = New System.Drawing.Point(100, 257)
        Me.lblDescription.Name = "lblDescription"
        Me.lblDescription.Size = New System.Drawing.Size(0, 13)
        Me.lblDescription.TabIndex = 13
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Location = New System.Drawing.Point(6, 257)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(75, 13)
        Me.Label7.TabIndex = 12
        Me.Label7.Text = "Beschreibung:"
        '
        'lblFile
        '
        Me.lblFile.AutoSize = True
        Me.lblFile.Location = New System.Drawing.Point(100, 26)
        Me.lblFile.Name = "lblFile"
        Me.lblFile.Size = New System.Drawing.Size(0, 13)
        Me.lblFile.TabIndex = 10
        '
        'lblVersion
        '
        Me.lblVersion.AutoSize = True
        Me.lblVersion.Location = New System.Drawing.Point(100, 59)
        Me.lblVersion.Name = "lblVersion"
        Me.lblVersion.Size = New System.Drawing.Size(0, 13)
        Me.lblVersion.TabIndex = 9
        '
        'lblGUID
        '
        Me.lblGUID.AutoSize = True
        Me.lblGUID.Location = New System.Drawing.Point(100, 125)
        Me.lblGUID.Name = "lblGUID"
        Me.lblGUID.Size = New System.Drawing.Size(0, 13)
        Me.lblGUID.TabIndex = 8
        '
        'lblCompany
        '
        Me.lblCompany.AutoSize = True
        Me.lblCompany.Location = New System.Drawing.Point(100, 290)
        Me.lblCompany.Name = "lblCompany"
        Me.lblCompany.Size = New System.Drawing.Size(0, 13)
        Me.lblCompany.TabIndex = 7
        '
        'lblGblVersion
        '
        Me.lblGblVersion.AutoSize = True
        Me.lblGblVersion.Location = New System.Drawing.Point(100, 158)
        Me.lblGblVersion.Name = "lblGblVersion"
        Me.lblGblVersion.Size = New System.Drawing.Size(0, 13)
        Me.lblGblVersion.TabIndex = 6
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(6, 323)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(88, 13)
        Me.Label6.TabIndex = 5
        Me.Label6.Text = "Letzte Änderung:"
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(8, 290)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(35, 13)
        Me.Label5.TabIndex = 4
        Me.Label5.Text = "Firma:"
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(6, 125)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(37, 13)
        Me.Label4.TabIndex = 3
        Me.Label4.Text = "GUID:"
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(6, 59)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(45, 13)
        Me.Label3.TabIndex = 2
        Me.Label3.Text = "Version:"
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(6, 26)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(35, 13)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "Datei:"
        '
        'cmdCancel
        '
        Me.cmdCancel.Location = New System.Drawing.Point(488, 395)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(117, 27)
        Me.cmdCancel.TabIndex = 3
        Me.cmdCancel.Text = "Abbrechen"
        Me.cmdCancel.UseVisualStyleBackColor = True
        '
        'cmdRegisterAll
        '
        Me.cmdRegisterAll.Location = New System.Drawing.Point(488, 362)
        Me.cmdRegisterAll.Name = "cmdRegisterAll"
        Me.cmdRegisterAll.Size = New System.Drawing.Size(117, 27)
        Me.cmdRegisterAll.TabIndex = 4
        Me.cmdRegisterAll.Text = "Alle registrieren"
        Me.cmdRegisterAll.UseVisualStyleBackColor = True
        '
        'cmdRegister
        '
        Me.cmdRegister.Location = New System.Drawing.Point(488, 329)
        Me.cmdRegister.Name = "cmdRegister"
        Me.cmdRegister.Size = New System.Drawing.Size(117, 27)
        Me.cmdRegister.TabIndex = 5
        Me.cmdRegister.Text = "Registrieren"
        Me.cmdRegister.UseVisualStyleBackColor = True
        '
        'ofdRegistrieren
        '
        Me.ofdRegistrieren.Filter = "*.dll; *.ocx|*.dll;*.ocx|Alle Dateien (*.*)|*.*"
        Me.ofdRegistrieren.Multiselect = True
        '
        'cmdDeregAll
        '
        Me.cmdDeregAll.Location = New System.Drawing.Point(488, 263)
        Me.cmdDeregAll.Name = "cmdDeregAll"
        Me.cmdDeregAll.Size = New System.Drawing.Size(117, 27)
        Me.cmdDeregAll.TabIndex = 7
        Me.cmdDeregAll.Text = "Alle deregistrieren"
        Me.cmdDeregAll.UseVisualStyleBackColor = True
        Me.cmdDeregAll.Visible = False
        '
        'cmdDereg
        '
        Me.cmdDereg.Location = New System.Drawing.Point(488, 230)
        Me.cmdDereg.Name = "cmdDereg"
        Me.cmdDereg.Size = New System.Drawing.Size(117, 27)
        Me.cmdDereg.TabIndex = 8
        Me.cmdDereg.Text = "Deregistrieren"
        Me.cmdDereg.UseVisualStyleBackColor = True
        Me.cmdDereg.Visible = False
        '
        'frmRegister
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(609, 434)
        Me.Controls.Add(Me.cmdDereg)
        Me.Controls.Add(Me.cmdDeregAll)
        Me.Controls.Add(Me.cmdRegister)
        Me.Controls.Add(Me.cmdRegisterAll)
        Me.Controls.Add(Me.cmdCancel)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.cmdOpenDll)
        Me.Controls.Add(Me.cboDLLs)
        Me.MaximizeBox = False
        Me.MaximumSize = New System.Drawing.Size(625, 500)
        Me.MinimizeBox = False
        Me.MinimumSize = New System.Drawing.Size(625, 300)
        Me.Name = "frmRegister"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Componente Registrieren"
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents cboDLLs As System.Windows.Forms.ComboBox
    Friend WithEvents cmdOpenDll As System.Windows.Forms.Button
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents cmdCancel As System.Windows.Forms.Button
    Friend WithEvents cmdRegisterAll As System.Windows.Forms.Button
    Friend WithEvents cmdRegister As System.Windows.Forms.Button
    Friend WithEvents ofdRegistrieren As System.Windows.Forms.OpenFileDialog
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents lblFile As System.Windows.Forms.Label
    Friend WithEvents lblVersion As System.Windows.Forms.Label
    Friend WithEvents lblGUID As System.Windows.Forms.Label
    Friend WithEvents lblCompany As System.Windows.Forms.Label
    Friend WithEvents lblGblVersion As System.Windows.Forms.Label
    Friend WithEvents lblDescription As System.Windows.Forms.Label
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label11 As System.Windows.Forms.Label
    Friend WithEvents lblBaseAdd As System.Windows.Forms.Label
    Friend WithEvents lblLastChange As System.Windows.Forms.Label
    Friend WithEvents lblBuildFor As System.Windows.Forms.Label
    Friend WithEvents lblFlags As System.Windows.Forms.Label
    Friend WithEvents lblBuild As System.Windows.Forms.Label
    Friend WithEvents cmdDeregAll As System.Windows.Forms.Button
    Friend WithEvents cmdDereg As System.Windows.Forms.Button

End Class
