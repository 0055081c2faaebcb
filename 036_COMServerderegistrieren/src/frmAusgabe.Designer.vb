<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmAusgabe
    Inherits System.Windows.Forms.Form

    'Form überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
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
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmAusgabe))
        Me.cmdDel = New System.Windows.Forms.Button()
        Me.lblList = New System.Windows.Forms.Label()
        Me.cmdCancel = New System.Windows.Forms.Button()
        Me.chKeys = New System.Windows.Forms.ColumnHeader()
        Me.chNames = New System.Windows.Forms.ColumnHeader()
        Me.lstDel = New System.Windows.Forms.ListView()
        Me.lblStatus = New System.Windows.Forms.Label()
        Me.cmdSearchReferences = New System.Windows.Forms.Button()
        Me.cmdFilter = New System.Windows.Forms.Button()
        Me.cmdDelFilter = New System.Windows.Forms.Button()
        Me.opt32Bit = New System.Windows.Forms.RadioButton()
        Me.opt64Bit = New System.Windows.Forms.RadioButton()
        Me.DLLRegistrierenToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.menReg = New System.Windows.Forms.ToolStripMenuItem()
        Me.menClose = New System.Windows.Forms.ToolStripMenuItem()
        Me.menMain = New System.Windows.Forms.MenuStrip()
        Me.ExtrasToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.KontextmenüToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.menAddExtention = New System.Windows.Forms.ToolStripMenuItem()
        Me.menAddPermanentExtention = New System.Windows.Forms.ToolStripMenuItem()
        Me.menDelExtention = New System.Windows.Forms.ToolStripMenuItem()
        Me.menRegsvr32 = New System.Windows.Forms.ToolStripMenuItem()
        Me.taskbar = New System.Windows.Forms.NotifyIcon(Me.components)
        Me.menTaskbar = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.menTaskbarResized = New System.Windows.Forms.ToolStripMenuItem()
        Me.menTaskbarClose = New System.Windows.Forms.ToolStripMenuItem()
        Me.cmdRefresh = New System.Windows.Forms.Button()
        Me.treeTypeLibEntry = New System.Windows.Forms.TreeView()
        Me.stsStatusbar = New System.Windows.Forms.StatusStrip()
        Me.lblSTSStatus = New System.Windows.Forms.ToolStripStatusLabel()
        Me.lblFilter = New System.Windows.Forms.ToolStripStatusLabel()
        Me.pbStatus = New System.Windows.Forms.ToolStripProgressBar()
        Me.cmdStop = New System.Windows.Forms.Button()
        Me.ListViewTypeLib = New System.Windows.Forms.ListView()
        Me.ColumnHeader1 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnHeader2 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.chkSelectAll = New System.Windows.Forms.CheckBox()
        Me.menMain.SuspendLayout()
        Me.menTaskbar.SuspendLayout()
        Me.stsStatusbar.SuspendLayout()
        Me.SuspendLayout()
        '
        'cmdDel
        '
        Me.cmdDel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdDel.Location = New System.Drawing.Point(662, 570)
        Me.cmdDel.Name = "cmdDel"
        Me.cmdDel.Size = New System.Drawing.Size(100, 29)
        Me.cmdDel.TabIndex = 2
        Me.cmdDel.Text = "&Löschen"
        Me.cmdDel.UseVisualStyleBackColor = True
        '
        'lblList
        '
        Me.lblList.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.lblList.AutoSize = True
        Me.lblList.Location = New System.Drawing.Point(12, 398)
        Me.lblList.Name = "lblList"
        Me.lblList.Size = New System.Drawing.Size(123, 13)
        Me.lblList.TabIndex = 3
        Me.lblList.Text = "Zu löschende Schlüssel:"
        '
        'cmdCancel
        '
        Me.cmdCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdCancel.Location = New System.Drawing.Point(768, 570)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(100, 29)
        Me.cmdCancel.TabIndex = 5
        Me.cmdCancel.Text = "&Abbrechen"
        Me.cmdCancel.UseVisualStyleBackColor = True
        '
        'chKeys
        '
        Me.chKeys.Text = "Schlüssel"
        Me.chKeys.Width = 434
        '
        'chNames
        '
        Me.chNames.Text = "Namen"
        Me.chNames.Width = 330
        '
        'lstDel
        '
        Me.lstDel.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lstDel.CheckBoxes = True
        Me.lstDel.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.chKeys, Me.chNames})
        Me.lstDel.Location = New System.Drawing.Point(12, 414)
        Me.lstDel.Name = "lstDel"
        Me.lstDel.ShowItemToolTips = True
        Me.lstDel.Size = New System.Drawing.Size(856, 150)
        Me.lstDel.TabIndex = 6
        Me.lstDel.UseCompatibleStateImageBehavior = False
        Me.lstDel.View = System.Windows.Forms.View.Details
        '
        'lblStatus
        '
        Me.lblStatus.AutoSize = True
        Me.lblStatus.Location = New System.Drawing.Point(12, 489)
        Me.lblStatus.Name = "lblStatus"
        Me.lblStatus.Size = New System.Drawing.Size(0, 13)
        Me.lblStatus.TabIndex = 7
        '
        'cmdSearchReferences
        '
        Me.cmdSearchReferences.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdSearchReferences.Location = New System.Drawing.Point(768, 361)
        Me.cmdSearchReferences.Name = "cmdSearchReferences"
        Me.cmdSearchReferences.Size = New System.Drawing.Size(100, 29)
        Me.cmdSearchReferences.TabIndex = 9
        Me.cmdSearchReferences.Text = "Verweise suchen"
        Me.cmdSearchReferences.UseVisualStyleBackColor = True
        '
        'cmdFilter
        '
        Me.cmdFilter.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdFilter.Location = New System.Drawing.Point(662, 361)
        Me.cmdFilter.Name = "cmdFilter"
        Me.cmdFilter.Size = New System.Drawing.Size(100, 29)
        Me.cmdFilter.TabIndex = 10
        Me.cmdFilter.Text = "&Filtern"
        Me.cmdFilter.UseVisualStyleBackColor = True
        '
        'cmdDelFilter
        '
        Me.cmdDelFilter.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdDelFilter.Enabled = False
        Me.cmdDelFilter.Location = New System.Drawing.Point(556, 361)
        Me.cmdDelFilter.Name = "cmdDelFilter"
        Me.cmdDelFilter.Size = New System.Drawing.Size(100, 29)
        Me.cmdDelFilter.TabIndex = 11
        Me.cmdDelFilter.Text = "Filter löschen"
        Me.cmdDelFilter.UseVisualStyleBackColor = True
        '
        'opt32Bit
        '
        Me.opt32Bit.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.opt32Bit.AutoSize = True
        Me.opt32Bit.Checked = True
        Me.opt32Bit.Location = New System.Drawing.Point(15, 367)
        Me.opt32Bit.Name = "opt32Bit"
        Me.opt32Bit.Size = New System.Drawing.Size(99, 17)
        Me.opt32Bit.TabIndex = 12
        Me.opt32Bit.TabStop = True
        Me.opt32Bit.Text = "32 Bit Windows"
        Me.opt32Bit.UseVisualStyleBackColor = True
        '
        'opt64Bit
        '
        Me.opt64Bit.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.opt64Bit.AutoSize = True
        Me.opt64Bit.Location = New System.Drawing.Point(117, 367)
        Me.opt64Bit.Name = "opt64Bit"
        Me.opt64Bit.Size = New System.Drawing.Size(99, 17)
        Me.opt64Bit.TabIndex = 13
        Me.opt64Bit.Text = "64 Bit Windows"
        Me.opt64Bit.UseVisualStyleBackColor = True
        '
        'DLLRegistrierenToolStripMenuItem
        '
        Me.DLLRegistrierenToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.menReg, Me.menClose})
        Me.DLLRegistrierenToolStripMenuItem.Name = "DLLRegistrierenToolStripMenuItem"
        Me.DLLRegistrierenToolStripMenuItem.Size = New System.Drawing.Size(84, 20)
        Me.DLLRegistrierenToolStripMenuItem.Text = "COM-Server"
        '
        'menReg
        '
        Me.menReg.Name = "menReg"
        Me.menReg.Size = New System.Drawing.Size(136, 22)
        Me.menReg.Text = "Registrieren"
        '
        'menClose
        '
        Me.menClose.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold)
        Me.menClose.Name = "menClose"
        Me.menClose.Size = New System.Drawing.Size(136, 22)
        Me.menClose.Text = "Beenden"
        '
        'menMain
        '
        Me.menMain.BackColor = System.Drawing.SystemColors.ButtonFace
        Me.menMain.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.DLLRegistrierenToolStripMenuItem, Me.ExtrasToolStripMenuItem})
        Me.menMain.LayoutStyle = System.Windows.Forms.ToolStripLayoutStyle.HorizontalStackWithOverflow
        Me.menMain.Location = New System.Drawing.Point(0, 0)
        Me.menMain.Name = "menMain"
        Me.menMain.Size = New System.Drawing.Size(880, 24)
        Me.menMain.Stretch = False
        Me.menMain.TabIndex = 14
        Me.menMain.Text = "MenuStrip1"
        '
        'ExtrasToolStripMenuItem
        '
        Me.ExtrasToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.KontextmenüToolStripMenuItem, Me.menRegsvr32})
        Me.ExtrasToolStripMenuItem.Name = "ExtrasToolStripMenuItem"
        Me.ExtrasToolStripMenuItem.Size = New System.Drawing.Size(49, 20)
        Me.ExtrasToolStripMenuItem.Text = "Extras"
        '
        'KontextmenüToolStripMenuItem
        '
        Me.KontextmenüToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.menAddExtention, Me.menAddPermanentExtention, Me.menDelExtention})
        Me.KontextmenüToolStripMenuItem.Name = "KontextmenüToolStripMenuItem"
        Me.KontextmenüToolStripMenuItem.Size = New System.Drawing.Size(199, 22)
        Me.KontextmenüToolStripMenuItem.Text = "Kontextmenü"
        '
        'menAddExtention
        '
        Me.menAddExtention.Name = "menAddExtention"
        Me.menAddExtention.Size = New System.Drawing.Size(254, 22)
        Me.menAddExtention.Text = "Erweiterung hinzufügen"
        '
        'menAddPermanentExtention
        '
        Me.menAddPermanentExtention.Name = "menAddPermanentExtention"
        Me.menAddPermanentExtention.Size = New System.Drawing.Size(254, 22)
        Me.menAddPermanentExtention.Text = "Erweiterung dauerhaft hinzufügen"
        '
        'menDelExtention
        '
        Me.menDelExtention.Name = "menDelExtention"
        Me.menDelExtention.Size = New System.Drawing.Size(254, 22)
        Me.menDelExtention.Text = "Erweiterung entfernen"
        '
        'menRegsvr32
        '
        Me.menRegsvr32.Checked = True
        Me.menRegsvr32.CheckState = System.Windows.Forms.CheckState.Checked
        Me.menRegsvr32.Name = "menRegsvr32"
        Me.menRegsvr32.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.menRegsvr32.Size = New System.Drawing.Size(199, 22)
        Me.menRegsvr32.Text = "regsvr32.exe verwenden"
        '
        'taskbar
        '
        Me.taskbar.BalloonTipIcon = System.Windows.Forms.ToolTipIcon.Info
        Me.taskbar.BalloonTipText = "COM-Server (de)registrieren wird weiterhin ausgeführt"
        Me.taskbar.ContextMenuStrip = Me.menTaskbar
        Me.taskbar.Text = "COM-Server (de)registrieren"
        Me.taskbar.Visible = True
        '
        'menTaskbar
        '
        Me.menTaskbar.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.menTaskbarResized, Me.menTaskbarClose})
        Me.menTaskbar.Name = "menTaskbar"
        Me.menTaskbar.RenderMode = System.Windows.Forms.ToolStripRenderMode.System
        Me.menTaskbar.Size = New System.Drawing.Size(163, 48)
        '
        'menTaskbarResized
        '
        Me.menTaskbarResized.Name = "menTaskbarResized"
        Me.menTaskbarResized.Size = New System.Drawing.Size(162, 22)
        Me.menTaskbarResized.Text = "Wiederherstellen"
        '
        'menTaskbarClose
        '
        Me.menTaskbarClose.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold)
        Me.menTaskbarClose.Name = "menTaskbarClose"
        Me.menTaskbarClose.Size = New System.Drawing.Size(162, 22)
        Me.menTaskbarClose.Text = "Beenden"
        '
        'cmdRefresh
        '
        Me.cmdRefresh.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdRefresh.Location = New System.Drawing.Point(450, 361)
        Me.cmdRefresh.Name = "cmdRefresh"
        Me.cmdRefresh.Size = New System.Drawing.Size(100, 29)
        Me.cmdRefresh.TabIndex = 15
        Me.cmdRefresh.Text = "Aktualisieren"
        Me.cmdRefresh.UseVisualStyleBackColor = True
        '
        'treeTypeLibEntry
        '
        Me.treeTypeLibEntry.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.treeTypeLibEntry.Location = New System.Drawing.Point(302, 23)
        Me.treeTypeLibEntry.Name = "treeTypeLibEntry"
        Me.treeTypeLibEntry.ShowNodeToolTips = True
        Me.treeTypeLibEntry.ShowPlusMinus = False
        Me.treeTypeLibEntry.Size = New System.Drawing.Size(566, 332)
        Me.treeTypeLibEntry.TabIndex = 17
        '
        'stsStatusbar
        '
        Me.stsStatusbar.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.lblSTSStatus, Me.lblFilter, Me.pbStatus})
        Me.stsStatusbar.LayoutStyle = System.Windows.Forms.ToolStripLayoutStyle.HorizontalStackWithOverflow
        Me.stsStatusbar.Location = New System.Drawing.Point(0, 605)
        Me.stsStatusbar.Name = "stsStatusbar"
        Me.stsStatusbar.ShowItemToolTips = True
        Me.stsStatusbar.Size = New System.Drawing.Size(880, 22)
        Me.stsStatusbar.SizingGrip = False
        Me.stsStatusbar.TabIndex = 19
        Me.stsStatusbar.Text = "StatusStrip1"
        '
        'lblSTSStatus
        '
        Me.lblSTSStatus.AutoSize = False
        Me.lblSTSStatus.Margin = New System.Windows.Forms.Padding(0, 3, 1, 2)
        Me.lblSTSStatus.Name = "lblSTSStatus"
        Me.lblSTSStatus.Size = New System.Drawing.Size(500, 17)
        Me.lblSTSStatus.Text = "Bereit"
        Me.lblSTSStatus.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblFilter
        '
        Me.lblFilter.AutoSize = False
        Me.lblFilter.Name = "lblFilter"
        Me.lblFilter.Size = New System.Drawing.Size(100, 17)
        '
        'pbStatus
        '
        Me.pbStatus.Alignment = System.Windows.Forms.ToolStripItemAlignment.Right
        Me.pbStatus.AutoSize = False
        Me.pbStatus.Margin = New System.Windows.Forms.Padding(0)
        Me.pbStatus.Name = "pbStatus"
        Me.pbStatus.Size = New System.Drawing.Size(120, 16)
        Me.pbStatus.Step = 1
        Me.pbStatus.Style = System.Windows.Forms.ProgressBarStyle.Continuous
        '
        'cmdStop
        '
        Me.cmdStop.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdStop.Location = New System.Drawing.Point(556, 570)
        Me.cmdStop.Name = "cmdStop"
        Me.cmdStop.Size = New System.Drawing.Size(100, 29)
        Me.cmdStop.TabIndex = 20
        Me.cmdStop.Text = "Stop"
        Me.cmdStop.UseVisualStyleBackColor = True
        '
        'ListViewTypeLib
        '
        Me.ListViewTypeLib.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.ListViewTypeLib.CheckBoxes = True
        Me.ListViewTypeLib.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.ColumnHeader1, Me.ColumnHeader2})
        Me.ListViewTypeLib.Location = New System.Drawing.Point(12, 24)
        Me.ListViewTypeLib.Name = "ListViewTypeLib"
        Me.ListViewTypeLib.ShowItemToolTips = True
        Me.ListViewTypeLib.Size = New System.Drawing.Size(284, 307)
        Me.ListViewTypeLib.TabIndex = 22
        Me.ListViewTypeLib.UseCompatibleStateImageBehavior = False
        Me.ListViewTypeLib.View = System.Windows.Forms.View.Details
        '
        'ColumnHeader1
        '
        Me.ColumnHeader1.Text = "Bibliotheken"
        Me.ColumnHeader1.Width = 280
        '
        'ColumnHeader2
        '
        Me.ColumnHeader2.Text = "Test"
        Me.ColumnHeader2.Width = 260
        '
        'chkSelectAll
        '
        Me.chkSelectAll.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.chkSelectAll.AutoSize = True
        Me.chkSelectAll.Location = New System.Drawing.Point(12, 340)
        Me.chkSelectAll.Name = "chkSelectAll"
        Me.chkSelectAll.Size = New System.Drawing.Size(97, 17)
        Me.chkSelectAll.TabIndex = 23
        Me.chkSelectAll.Text = "Alles markieren"
        Me.chkSelectAll.UseVisualStyleBackColor = True
        '
        'frmAusgabe
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.ClientSize = New System.Drawing.Size(880, 627)
        Me.Controls.Add(Me.chkSelectAll)
        Me.Controls.Add(Me.ListViewTypeLib)
        Me.Controls.Add(Me.cmdStop)
        Me.Controls.Add(Me.stsStatusbar)
        Me.Controls.Add(Me.treeTypeLibEntry)
        Me.Controls.Add(Me.menMain)
        Me.Controls.Add(Me.lblStatus)
        Me.Controls.Add(Me.cmdFilter)
        Me.Controls.Add(Me.cmdRefresh)
        Me.Controls.Add(Me.cmdDelFilter)
        Me.Controls.Add(Me.opt64Bit)
        Me.Controls.Add(Me.cmdSearchReferences)
        Me.Controls.Add(Me.opt32Bit)
        Me.Controls.Add(Me.lstDel)
        Me.Controls.Add(Me.lblList)
        Me.Controls.Add(Me.cmdDel)
        Me.Controls.Add(Me.cmdCancel)
        Me.Enabled = False
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MainMenuStrip = Me.menMain
        Me.MinimizeBox = False
        Me.MinimumSize = New System.Drawing.Size(800, 573)
        Me.Name = "frmAusgabe"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "COM-Server deregistrieren"
        Me.menMain.ResumeLayout(False)
        Me.menMain.PerformLayout()
        Me.menTaskbar.ResumeLayout(False)
        Me.stsStatusbar.ResumeLayout(False)
        Me.stsStatusbar.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents cmdDel As System.Windows.Forms.Button
    Friend WithEvents lblList As System.Windows.Forms.Label
    Friend WithEvents cmdCancel As System.Windows.Forms.Button
    Friend WithEvents chKeys As System.Windows.Forms.ColumnHeader
    Friend WithEvents chNames As System.Windows.Forms.ColumnHeader
    Friend WithEvents lstDel As System.Windows.Forms.ListView
    Friend WithEvents lblStatus As System.Windows.Forms.Label
    Friend WithEvents cmdSearchReferences As System.Windows.Forms.Button
    Friend WithEvents cmdFilter As System.Windows.Forms.Button
    Friend WithEvents cmdDelFilter As System.Windows.Forms.Button
    Friend WithEvents opt32Bit As System.Windows.Forms.RadioButton
    Friend WithEvents opt64Bit As System.Windows.Forms.RadioButton
    Friend WithEvents DLLRegistrierenToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menReg As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menMain As System.Windows.Forms.MenuStrip
    Friend WithEvents ExtrasToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents KontextmenüToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menAddExtention As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menDelExtention As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents taskbar As System.Windows.Forms.NotifyIcon
    Friend WithEvents menTaskbar As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents menTaskbarResized As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menTaskbarClose As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menClose As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents cmdRefresh As System.Windows.Forms.Button
    Friend WithEvents treeTypeLibEntry As System.Windows.Forms.TreeView
    Friend WithEvents stsStatusbar As System.Windows.Forms.StatusStrip
    Friend WithEvents lblSTSStatus As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents pbStatus As System.Windows.Forms.ToolStripProgressBar
    Friend WithEvents lblFilter As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents menAddPermanentExtention As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menRegsvr32 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents cmdStop As System.Windows.Forms.Button
    Friend WithEvents ListViewTypeLib As System.Windows.Forms.ListView
    Friend WithEvents ColumnHeader1 As ColumnHeader
    Friend WithEvents ColumnHeader2 As ColumnHeader
    Friend WithEvents chkSelectAll As CheckBox
End Class
