namespace MDESyncConfig
{
    partial class frmMain
    {
        private System.ComponentModel.IContainer components = null;

        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        #region Windows Form Designer generated code

        private void InitializeComponent()
        {
            System.Windows.Forms.DataGridViewCellStyle dataGridViewCellStyle1 = new System.Windows.Forms.DataGridViewCellStyle();
            System.Windows.Forms.DataGridViewCellStyle dataGridViewCellStyle2 = new System.Windows.Forms.DataGridViewCellStyle();
            System.Windows.Forms.DataGridViewCellStyle dataGridViewCellStyle3 = new System.Windows.Forms.DataGridViewCellStyle();
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(frmMain));
            this.lblSqlServerName = new System.Windows.Forms.Label();
            this.lblDatenbank = new System.Windows.Forms.Label();
            this.btnSpeichern = new System.Windows.Forms.Button();
            this.btnVerbindungTest = new System.Windows.Forms.Button();
            this.lblIPAdr = new System.Windows.Forms.Label();
            this.btnDienstStart = new System.Windows.Forms.Button();
            this.btnDienstStop = new System.Windows.Forms.Button();
            this.label2 = new System.Windows.Forms.Label();
            this.lblDiensStatus = new System.Windows.Forms.Label();
            this.lblSqlAuthMode = new System.Windows.Forms.Label();
            this.cboServerauthentifizierung = new System.Windows.Forms.ComboBox();
            this.txtUser = new System.Windows.Forms.TextBox();
            this.lblUserInfo = new System.Windows.Forms.Label();
            this.txtPW = new System.Windows.Forms.TextBox();
            this.lblPWInfo = new System.Windows.Forms.Label();
            this.label6 = new System.Windows.Forms.Label();
            this.btnURLtest = new System.Windows.Forms.Button();
            this.dataGridViewSyncDatabases = new System.Windows.Forms.DataGridView();
            this.lblSqlServerVerbindung = new System.Windows.Forms.Label();
            this.cboDatenbank = new System.Windows.Forms.ComboBox();
            this.cmdRefreshSQLServerList = new System.Windows.Forms.Button();
            this.txtPort = new System.Windows.Forms.TextBox();
            this.lblPort = new System.Windows.Forms.Label();
            this.cboSqlServerName = new System.Windows.Forms.ComboBox();
            this.txtIP = new System.Windows.Forms.TextBox();
            this.cmdRefreshDatabaseList = new System.Windows.Forms.Button();
            this.cboIPAdressModus = new System.Windows.Forms.ComboBox();
            this.lblIPAdressModus = new System.Windows.Forms.Label();
            this.cmdCancel = new System.Windows.Forms.Button();
            this.lblNetworkSection = new System.Windows.Forms.Label();
            this.lblSyncDatabases = new System.Windows.Forms.Label();
            this.lblSichereVerbindung = new System.Windows.Forms.Label();
            this.chkSichereVerbindung = new System.Windows.Forms.CheckBox();
            this.txtVersionsInfo = new System.Windows.Forms.Label();
            this.lblVersionsInfo = new System.Windows.Forms.Label();
            this.txtUpdateInfo = new System.Windows.Forms.Label();
            ((System.ComponentModel.ISupportInitialize)(this.dataGridViewSyncDatabases)).BeginInit();
            this.SuspendLayout();
            // 
            // lblSqlServerName
            // 
            this.lblSqlServerName.BackColor = System.Drawing.Color.LightSteelBlue;
            this.lblSqlServerName.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lblSqlServerName.ForeColor = System.Drawing.SystemColors.ControlText;
            this.lblSqlServerName.Location = new System.Drawing.Point(21, 43);
            this.lblSqlServerName.Name = "lblSqlServerName";
            this.lblSqlServerName.Size = new System.Drawing.Size(220, 21);
            this.lblSqlServerName.TabIndex = 0;
            this.lblSqlServerName.Text = "SQL-Servername";
            this.lblSqlServerName.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // lblDatenbank
            // 
            this.lblDatenbank.BackColor = System.Drawing.Color.LightSteelBlue;
            this.lblDatenbank.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lblDatenbank.ForeColor = System.Drawing.SystemColors.ControlText;
            this.lblDatenbank.Location = new System.Drawing.Point(21, 131);
            this.lblDatenbank.Name = "lblDatenbank";
            this.lblDatenbank.Size = new System.Drawing.Size(220, 21);
            this.lblDatenbank.TabIndex = 2;
            this.lblDatenbank.Text = "globale Datenbank";
            this.lblDatenbank.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // btnSpeichern
            // 
            this.btnSpeichern.Font = new System.Drawing.Font("Microsoft Sans Serif", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.btnSpeichern.Location = new System.Drawing.Point(562, 21);
            this.btnSpeichern.Name = "btnSpeichern";
            this.btnSpeichern.Size = new System.Drawing.Size(174, 30);
            this.btnSpeichern.TabIndex = 16;
            this.btnSpeichern.Text = "Speichern";
            this.btnSpeichern.UseVisualStyleBackColor = true;
            this.btnSpeichern.Click += new System.EventHandler(this.btnSpeichern_Click);
            // 
            // btnVerbindungTest
            // 
            this.btnVerbindungTest.Font = new System.Drawing.Font("Microsoft Sans Serif", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.btnVerbindungTest.Location = new System.Drawing.Point(562, 197);
            this.btnVerbindungTest.Name = "btnVerbindungTest";
            this.btnVerbindungTest.Size = new System.Drawing.Size(174, 30);
            this.btnVerbindungTest.TabIndex = 20;
            this.btnVerbindungTest.Text = "SQL-Verbindung prüfen";
            this.btnVerbindungTest.UseVisualStyleBackColor = true;
            this.btnVerbindungTest.Click += new System.EventHandler(this.btnVerbindungTest_Click);
            // 
            // lblIPAdr
            // 
            this.lblIPAdr.BackColor = System.Drawing.Color.LightSteelBlue;
            this.lblIPAdr.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lblIPAdr.ForeColor = System.Drawing.SystemColors.ControlText;
            this.lblIPAdr.Location = new System.Drawing.Point(21, 216);
            this.lblIPAdr.Name = "lblIPAdr";
            this.lblIPAdr.Size = new System.Drawing.Size(116, 21);
            this.lblIPAdr.TabIndex = 6;
            this.lblIPAdr.Text = "IP-Adresse";
            this.lblIPAdr.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // btnDienstStart
            // 
            this.btnDienstStart.Font = new System.Drawing.Font("Microsoft Sans Serif", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.btnDienstStart.Location = new System.Drawing.Point(562, 109);
            this.btnDienstStart.Name = "btnDienstStart";
            this.btnDienstStart.Size = new System.Drawing.Size(174, 30);
            this.btnDienstStart.TabIndex = 18;
            this.btnDienstStart.Text = "Dienst starten";
            this.btnDienstStart.UseVisualStyleBackColor = true;
            this.btnDienstStart.Click += new System.EventHandler(this.btnDienstStart_Click);
            // 
            // btnDienstStop
            // 
            this.btnDienstStop.Font = new System.Drawing.Font("Microsoft Sans Serif", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.btnDienstStop.Location = new System.Drawing.Point(562, 143);
            this.btnDienstStop.Name = "btnDienstStop";
            this.btnDienstStop.Size = new System.Drawing.Size(174, 30);
            this.btnDienstStop.TabIndex = 19;
            this.btnDienstStop.Text = "Dienst beenden";
            this.btnDienstStop.UseVisualStyleBackColor = true;
            this.btnDienstStop.Click += new System.EventHandler(this.btnDienstStop_Click);
            // 
            // label2
            // 
            this.label2.BackColor = System.Drawing.Color.LightSteelBlue;
            this.label2.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.label2.ForeColor = System.Drawing.SystemColors.ControlText;
            this.label2.Location = new System.Drawing.Point(21, 260);
            this.label2.Name = "label2";
            this.label2.Size = new System.Drawing.Size(220, 21);
            this.label2.TabIndex = 12;
            this.label2.Text = "Dienst-Status";
            this.label2.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // lblDiensStatus
            // 
            this.lblDiensStatus.BackColor = System.Drawing.Color.LightSteelBlue;
            this.lblDiensStatus.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lblDiensStatus.ForeColor = System.Drawing.SystemColors.ControlText;
            this.lblDiensStatus.Location = new System.Drawing.Point(242, 260);
            this.lblDiensStatus.Name = "lblDiensStatus";
            this.lblDiensStatus.Size = new System.Drawing.Size(300, 21);
            this.lblDiensStatus.TabIndex = 13;
            this.lblDiensStatus.Text = "Dienst status";
            this.lblDiensStatus.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // lblSqlAuthMode
            // 
            this.lblSqlAuthMode.BackColor = System.Drawing.Color.LightSteelBlue;
            this.lblSqlAuthMode.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lblSqlAuthMode.ForeColor = System.Drawing.SystemColors.ControlText;
            this.lblSqlAuthMode.Location = new System.Drawing.Point(21, 65);
            this.lblSqlAuthMode.Name = "lblSqlAuthMode";
            this.lblSqlAuthMode.Size = new System.Drawing.Size(220, 21);
            this.lblSqlAuthMode.TabIndex = 14;
            this.lblSqlAuthMode.Text = "SQL-Serverauthentifizierung";
            this.lblSqlAuthMode.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // cboServerauthentifizierung
            // 
            this.cboServerauthentifizierung.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cboServerauthentifizierung.Enabled = false;
            this.cboServerauthentifizierung.FlatStyle = System.Windows.Forms.FlatStyle.Flat;
            this.cboServerauthentifizierung.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F);
            this.cboServerauthentifizierung.Items.AddRange(new object[] {
            "SQL Server-Authentifizierung"});
            this.cboServerauthentifizierung.Location = new System.Drawing.Point(242, 65);
            this.cboServerauthentifizierung.Name = "cboServerauthentifizierung";
            this.cboServerauthentifizierung.Size = new System.Drawing.Size(300, 21);
            this.cboServerauthentifizierung.TabIndex = 3;
            this.cboServerauthentifizierung.SelectedIndexChanged += new System.EventHandler(this.cboServerauthentifizierung_SelectedIndexChanged);
            this.cboServerauthentifizierung.SelectedValueChanged += new System.EventHandler(this.cboServerauthentifizierung_SelectedValueChanged);
            this.cboServerauthentifizierung.Validated += new System.EventHandler(this.cboServerauthentifizierung_Validated);
            // 
            // txtUser
            // 
            this.txtUser.BorderStyle = System.Windows.Forms.BorderStyle.None;
            this.txtUser.Font = new System.Drawing.Font("Microsoft Sans Serif", 13.5F);
            this.txtUser.Location = new System.Drawing.Point(242, 87);
            this.txtUser.Name = "txtUser";
            this.txtUser.Size = new System.Drawing.Size(300, 21);
            this.txtUser.TabIndex = 4;
            this.txtUser.Validated += new System.EventHandler(this.txtUser_Validated);
            // 
            // lblUserInfo
            // 
            this.lblUserInfo.BackColor = System.Drawing.Color.LightSteelBlue;
            this.lblUserInfo.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lblUserInfo.ForeColor = System.Drawing.SystemColors.ControlText;
            this.lblUserInfo.Location = new System.Drawing.Point(43, 87);
            this.lblUserInfo.Name = "lblUserInfo";
            this.lblUserInfo.Size = new System.Drawing.Size(198, 21);
            this.lblUserInfo.TabIndex = 16;
            this.lblUserInfo.Text = "Benutzername";
            this.lblUserInfo.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // txtPW
            // 
            this.txtPW.BorderStyle = System.Windows.Forms.BorderStyle.None;
            this.txtPW.Font = new System.Drawing.Font("Microsoft Sans Serif", 13.5F);
            this.txtPW.Location = new System.Drawing.Point(242, 109);
            this.txtPW.Name = "txtPW";
            this.txtPW.PasswordChar = '*';
            this.txtPW.Size = new System.Drawing.Size(300, 21);
            this.txtPW.TabIndex = 5;
            this.txtPW.UseSystemPasswordChar = true;
            this.txtPW.Validated += new System.EventHandler(this.txtPW_Validated);
            // 
            // lblPWInfo
            // 
            this.lblPWInfo.BackColor = System.Drawing.Color.LightSteelBlue;
            this.lblPWInfo.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lblPWInfo.ForeColor = System.Drawing.SystemColors.ControlText;
            this.lblPWInfo.Location = new System.Drawing.Point(43, 109);
            this.lblPWInfo.Name = "lblPWInfo";
            this.lblPWInfo.Size = new System.Drawing.Size(198, 21);
            this.lblPWInfo.TabIndex = 18;
            this.lblPWInfo.Text = "Kennwort";
            this.lblPWInfo.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // label6
            // 
            this.label6.Font = new System.Drawing.Font("Microsoft Sans Serif", 8F);
            this.label6.ForeColor = System.Drawing.Color.Blue;
            this.label6.Location = new System.Drawing.Point(21, 474);
            this.label6.Name = "label6";
            this.label6.Size = new System.Drawing.Size(79, 14);
            this.label6.TabIndex = 21;
            this.label6.Tag = "185";
            this.label6.Text = "* Pflichtfelder";
            this.label6.Visible = false;
            // 
            // btnURLtest
            // 
            this.btnURLtest.Font = new System.Drawing.Font("Microsoft Sans Serif", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.btnURLtest.Location = new System.Drawing.Point(562, 231);
            this.btnURLtest.Name = "btnURLtest";
            this.btnURLtest.Size = new System.Drawing.Size(174, 30);
            this.btnURLtest.TabIndex = 21;
            this.btnURLtest.Text = "Dienst-URL prüfen";
            this.btnURLtest.UseVisualStyleBackColor = true;
            this.btnURLtest.Visible = false;
            this.btnURLtest.Click += new System.EventHandler(this.btnURLtest_Click);
            // 
            // dataGridViewSyncDatabases
            // 
            this.dataGridViewSyncDatabases.AllowUserToAddRows = false;
            this.dataGridViewSyncDatabases.AllowUserToDeleteRows = false;
            this.dataGridViewSyncDatabases.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.Fill;
            dataGridViewCellStyle1.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft;
            dataGridViewCellStyle1.BackColor = System.Drawing.SystemColors.Control;
            dataGridViewCellStyle1.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            dataGridViewCellStyle1.ForeColor = System.Drawing.SystemColors.WindowText;
            dataGridViewCellStyle1.SelectionBackColor = System.Drawing.SystemColors.Highlight;
            dataGridViewCellStyle1.SelectionForeColor = System.Drawing.SystemColors.HighlightText;
            dataGridViewCellStyle1.WrapMode = System.Windows.Forms.DataGridViewTriState.True;
            this.dataGridViewSyncDatabases.ColumnHeadersDefaultCellStyle = dataGridViewCellStyle1;
            this.dataGridViewSyncDatabases.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize;
            dataGridViewCellStyle2.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft;
            dataGridViewCellStyle2.BackColor = System.Drawing.SystemColors.Window;
            dataGridViewCellStyle2.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            dataGridViewCellStyle2.ForeColor = System.Drawing.SystemColors.ControlText;
            dataGridViewCellStyle2.SelectionBackColor = System.Drawing.SystemColors.Highlight;
            dataGridViewCellStyle2.SelectionForeColor = System.Drawing.SystemColors.HighlightText;
            dataGridViewCellStyle2.WrapMode = System.Windows.Forms.DataGridViewTriState.False;
            this.dataGridViewSyncDatabases.DefaultCellStyle = dataGridViewCellStyle2;
            this.dataGridViewSyncDatabases.Location = new System.Drawing.Point(21, 318);
            this.dataGridViewSyncDatabases.Name = "dataGridViewSyncDatabases";
            this.dataGridViewSyncDatabases.ReadOnly = true;
            dataGridViewCellStyle3.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft;
            dataGridViewCellStyle3.BackColor = System.Drawing.SystemColors.Control;
            dataGridViewCellStyle3.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            dataGridViewCellStyle3.ForeColor = System.Drawing.SystemColors.WindowText;
            dataGridViewCellStyle3.SelectionBackColor = System.Drawing.SystemColors.Highlight;
            dataGridViewCellStyle3.SelectionForeColor = System.Drawing.SystemColors.HighlightText;
            dataGridViewCellStyle3.WrapMode = System.Windows.Forms.DataGridViewTriState.True;
            this.dataGridViewSyncDatabases.RowHeadersDefaultCellStyle = dataGridViewCellStyle3;
            this.dataGridViewSyncDatabases.Size = new System.Drawing.Size(521, 150);
            this.dataGridViewSyncDatabases.TabIndex = 11;
            // 
            // lblSqlServerVerbindung
            // 
            this.lblSqlServerVerbindung.BackColor = System.Drawing.Color.LightSteelBlue;
            this.lblSqlServerVerbindung.Font = new System.Drawing.Font("Microsoft Sans Serif", 9.75F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lblSqlServerVerbindung.ForeColor = System.Drawing.SystemColors.ControlText;
            this.lblSqlServerVerbindung.Location = new System.Drawing.Point(21, 21);
            this.lblSqlServerVerbindung.Name = "lblSqlServerVerbindung";
            this.lblSqlServerVerbindung.Size = new System.Drawing.Size(521, 21);
            this.lblSqlServerVerbindung.TabIndex = 27;
            this.lblSqlServerVerbindung.Text = "Datenbankanmeldung";
            this.lblSqlServerVerbindung.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // cboDatenbank
            // 
            this.cboDatenbank.FlatStyle = System.Windows.Forms.FlatStyle.Flat;
            this.cboDatenbank.FormattingEnabled = true;
            this.cboDatenbank.Location = new System.Drawing.Point(242, 131);
            this.cboDatenbank.Name = "cboDatenbank";
            this.cboDatenbank.Size = new System.Drawing.Size(265, 21);
            this.cboDatenbank.TabIndex = 6;
            this.cboDatenbank.TextChanged += new System.EventHandler(this.cboDatenbank_TextChanged);
            this.cboDatenbank.Click += new System.EventHandler(this.cboDatenbank_Click);
            this.cboDatenbank.Validating += new System.ComponentModel.CancelEventHandler(this.cboDatenbank_Validating);
            this.cboDatenbank.Validated += new System.EventHandler(this.cboDatenbank_Validated);
            // 
            // cmdRefreshSQLServerList
            // 
            this.cmdRefreshSQLServerList.Enabled = false;
            this.cmdRefreshSQLServerList.Location = new System.Drawing.Point(511, 43);
            this.cmdRefreshSQLServerList.Name = "cmdRefreshSQLServerList";
            this.cmdRefreshSQLServerList.Size = new System.Drawing.Size(31, 21);
            this.cmdRefreshSQLServerList.TabIndex = 2;
            this.cmdRefreshSQLServerList.Tag = "";
            this.cmdRefreshSQLServerList.Text = "...";
            this.cmdRefreshSQLServerList.UseVisualStyleBackColor = true;
            this.cmdRefreshSQLServerList.Click += new System.EventHandler(this.cmdRefreshSQLServerList_Click);
            // 
            // txtPort
            // 
            this.txtPort.BorderStyle = System.Windows.Forms.BorderStyle.None;
            this.txtPort.Font = new System.Drawing.Font("Microsoft Sans Serif", 13.5F);
            this.txtPort.Location = new System.Drawing.Point(450, 217);
            this.txtPort.Name = "txtPort";
            this.txtPort.Size = new System.Drawing.Size(92, 21);
            this.txtPort.TabIndex = 10;
            this.txtPort.Validating += new System.ComponentModel.CancelEventHandler(this.txtPort_Validating);
            this.txtPort.Validated += new System.EventHandler(this.txtPort_Validated);
            // 
            // lblPort
            // 
            this.lblPort.BackColor = System.Drawing.Color.LightSteelBlue;
            this.lblPort.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lblPort.ForeColor = System.Drawing.SystemColors.ControlText;
            this.lblPort.Location = new System.Drawing.Point(138, 216);
            this.lblPort.Name = "lblPort";
            this.lblPort.Size = new System.Drawing.Size(103, 21);
            this.lblPort.TabIndex = 34;
            this.lblPort.Text = "Port";
            this.lblPort.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // cboSqlServerName
            // 
            this.cboSqlServerName.Enabled = false;
            this.cboSqlServerName.FlatStyle = System.Windows.Forms.FlatStyle.Flat;
            this.cboSqlServerName.FormattingEnabled = true;
            this.cboSqlServerName.Location = new System.Drawing.Point(242, 43);
            this.cboSqlServerName.Name = "cboSqlServerName";
            this.cboSqlServerName.Size = new System.Drawing.Size(265, 21);
            this.cboSqlServerName.TabIndex = 1;
            this.cboSqlServerName.Validated += new System.EventHandler(this.cboSqlServerName_Validated);
            // 
            // txtIP
            // 
            this.txtIP.BorderStyle = System.Windows.Forms.BorderStyle.None;
            this.txtIP.Font = new System.Drawing.Font("Microsoft Sans Serif", 13.5F);
            this.txtIP.Location = new System.Drawing.Point(242, 217);
            this.txtIP.Name = "txtIP";
            this.txtIP.Size = new System.Drawing.Size(207, 21);
            this.txtIP.TabIndex = 9;
            this.txtIP.Validating += new System.ComponentModel.CancelEventHandler(this.txtIP_Validating);
            this.txtIP.Validated += new System.EventHandler(this.txtIP_Validated);
            // 
            // cmdRefreshDatabaseList
            // 
            this.cmdRefreshDatabaseList.Location = new System.Drawing.Point(511, 131);
            this.cmdRefreshDatabaseList.Name = "cmdRefreshDatabaseList";
            this.cmdRefreshDatabaseList.Size = new System.Drawing.Size(31, 21);
            this.cmdRefreshDatabaseList.TabIndex = 7;
            this.cmdRefreshDatabaseList.Tag = "";
            this.cmdRefreshDatabaseList.Text = "...";
            this.cmdRefreshDatabaseList.UseVisualStyleBackColor = true;
            this.cmdRefreshDatabaseList.Click += new System.EventHandler(this.cmdRefreshDatabaseList_Click);
            // 
            // cboIPAdressModus
            // 
            this.cboIPAdressModus.FlatStyle = System.Windows.Forms.FlatStyle.Flat;
            this.cboIPAdressModus.FormattingEnabled = true;
            this.cboIPAdressModus.Items.AddRange(new object[] {
            "dieser Computer (alle IP-Adressen)",
            "ausgewählte IP-Adresse"});
            this.cboIPAdressModus.Location = new System.Drawing.Point(242, 195);
            this.cboIPAdressModus.Name = "cboIPAdressModus";
            this.cboIPAdressModus.Size = new System.Drawing.Size(300, 21);
            this.cboIPAdressModus.TabIndex = 8;
            this.cboIPAdressModus.SelectedIndexChanged += new System.EventHandler(this.cboIPAdressModus_SelectedIndexChanged);
            this.cboIPAdressModus.Validating += new System.ComponentModel.CancelEventHandler(this.cboIPAdressModus_Validating);
            this.cboIPAdressModus.Validated += new System.EventHandler(this.cboIPAdressModus_Validated);
            // 
            // lblIPAdressModus
            // 
            this.lblIPAdressModus.BackColor = System.Drawing.Color.LightSteelBlue;
            this.lblIPAdressModus.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lblIPAdressModus.ForeColor = System.Drawing.SystemColors.ControlText;
            this.lblIPAdressModus.Location = new System.Drawing.Point(21, 194);
            this.lblIPAdressModus.Name = "lblIPAdressModus";
            this.lblIPAdressModus.Size = new System.Drawing.Size(220, 21);
            this.lblIPAdressModus.TabIndex = 35;
            this.lblIPAdressModus.Text = "Netzwerk-Modus";
            this.lblIPAdressModus.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // cmdCancel
            // 
            this.cmdCancel.Font = new System.Drawing.Font("Microsoft Sans Serif", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.cmdCancel.Location = new System.Drawing.Point(562, 55);
            this.cmdCancel.Name = "cmdCancel";
            this.cmdCancel.Size = new System.Drawing.Size(174, 30);
            this.cmdCancel.TabIndex = 17;
            this.cmdCancel.Text = "Abbrechen";
            this.cmdCancel.UseVisualStyleBackColor = true;
            this.cmdCancel.Click += new System.EventHandler(this.cmdCancel_Click);
            // 
            // lblNetworkSection
            // 
            this.lblNetworkSection.BackColor = System.Drawing.Color.LightSteelBlue;
            this.lblNetworkSection.Font = new System.Drawing.Font("Microsoft Sans Serif", 9.75F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lblNetworkSection.ForeColor = System.Drawing.SystemColors.ControlText;
            this.lblNetworkSection.Location = new System.Drawing.Point(21, 172);
            this.lblNetworkSection.Name = "lblNetworkSection";
            this.lblNetworkSection.Size = new System.Drawing.Size(521, 21);
            this.lblNetworkSection.TabIndex = 36;
            this.lblNetworkSection.Text = "Netzwerkkonfiguration";
            this.lblNetworkSection.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // lblSyncDatabases
            // 
            this.lblSyncDatabases.BackColor = System.Drawing.Color.LightSteelBlue;
            this.lblSyncDatabases.Font = new System.Drawing.Font("Microsoft Sans Serif", 9.75F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lblSyncDatabases.ForeColor = System.Drawing.SystemColors.ControlText;
            this.lblSyncDatabases.Location = new System.Drawing.Point(21, 295);
            this.lblSyncDatabases.Name = "lblSyncDatabases";
            this.lblSyncDatabases.Size = new System.Drawing.Size(521, 21);
            this.lblSyncDatabases.TabIndex = 37;
            this.lblSyncDatabases.Text = "Datenbanken für die Synchronisation";
            this.lblSyncDatabases.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // lblSichereVerbindung
            // 
            this.lblSichereVerbindung.BackColor = System.Drawing.Color.LightSteelBlue;
            this.lblSichereVerbindung.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lblSichereVerbindung.ForeColor = System.Drawing.SystemColors.ControlText;
            this.lblSichereVerbindung.Location = new System.Drawing.Point(138, 238);
            this.lblSichereVerbindung.Name = "lblSichereVerbindung";
            this.lblSichereVerbindung.Size = new System.Drawing.Size(103, 21);
            this.lblSichereVerbindung.TabIndex = 38;
            this.lblSichereVerbindung.Text = "Sichere Verbindung";
            this.lblSichereVerbindung.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // chkSichereVerbindung
            // 
            this.chkSichereVerbindung.AutoSize = true;
            this.chkSichereVerbindung.Location = new System.Drawing.Point(242, 241);
            this.chkSichereVerbindung.Name = "chkSichereVerbindung";
            this.chkSichereVerbindung.Size = new System.Drawing.Size(38, 17);
            this.chkSichereVerbindung.TabIndex = 39;
            this.chkSichereVerbindung.Text = "    ";
            this.chkSichereVerbindung.UseVisualStyleBackColor = true;
            this.chkSichereVerbindung.CheckedChanged += new System.EventHandler(this.chkSichereVerbindung_CheckedChanged);
            // 
            // txtVersionsInfo
            // 
            this.txtVersionsInfo.Font = new System.Drawing.Font("Microsoft Sans Serif", 8F);
            this.txtVersionsInfo.ForeColor = System.Drawing.Color.Blue;
            this.txtVersionsInfo.Location = new System.Drawing.Point(116, 498);
            this.txtVersionsInfo.Name = "txtVersionsInfo";
            this.txtVersionsInfo.Size = new System.Drawing.Size(608, 22);
            this.txtVersionsInfo.TabIndex = 21;
            this.txtVersionsInfo.Tag = "185";
            // 
            // lblVersionsInfo
            // 
            this.lblVersionsInfo.Font = new System.Drawing.Font("Microsoft Sans Serif", 8F);
            this.lblVersionsInfo.ForeColor = System.Drawing.Color.Blue;
            this.lblVersionsInfo.Location = new System.Drawing.Point(21, 498);
            this.lblVersionsInfo.Name = "lblVersionsInfo";
            this.lblVersionsInfo.Size = new System.Drawing.Size(79, 14);
            this.lblVersionsInfo.TabIndex = 21;
            this.lblVersionsInfo.Tag = "185";
            this.lblVersionsInfo.Text = "Dienst/Version";
            // 
            // txtUpdateInfo
            // 
            this.txtUpdateInfo.Font = new System.Drawing.Font("Microsoft Sans Serif", 8F);
            this.txtUpdateInfo.ForeColor = System.Drawing.Color.Blue;
            this.txtUpdateInfo.Location = new System.Drawing.Point(116, 471);
            this.txtUpdateInfo.Name = "txtUpdateInfo";
            this.txtUpdateInfo.Size = new System.Drawing.Size(608, 27);
            this.txtUpdateInfo.TabIndex = 40;
            this.txtUpdateInfo.Tag = "185";
            // 
            // frmMain
            // 
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None;
            this.ClientSize = new System.Drawing.Size(756, 529);
            this.Controls.Add(this.txtUpdateInfo);
            this.Controls.Add(this.chkSichereVerbindung);
            this.Controls.Add(this.lblSichereVerbindung);
            this.Controls.Add(this.lblSyncDatabases);
            this.Controls.Add(this.lblNetworkSection);
            this.Controls.Add(this.cmdCancel);
            this.Controls.Add(this.cboIPAdressModus);
            this.Controls.Add(this.lblIPAdressModus);
            this.Controls.Add(this.cmdRefreshDatabaseList);
            this.Controls.Add(this.txtIP);
            this.Controls.Add(this.cboSqlServerName);
            this.Controls.Add(this.lblPort);
            this.Controls.Add(this.txtPort);
            this.Controls.Add(this.cmdRefreshSQLServerList);
            this.Controls.Add(this.cboDatenbank);
            this.Controls.Add(this.lblSqlServerVerbindung);
            this.Controls.Add(this.dataGridViewSyncDatabases);
            this.Controls.Add(this.btnURLtest);
            this.Controls.Add(this.txtVersionsInfo);
            this.Controls.Add(this.lblVersionsInfo);
            this.Controls.Add(this.label6);
            this.Controls.Add(this.txtPW);
            this.Controls.Add(this.lblPWInfo);
            this.Controls.Add(this.txtUser);
            this.Controls.Add(this.lblUserInfo);
            this.Controls.Add(this.cboServerauthentifizierung);
            this.Controls.Add(this.lblSqlAuthMode);
            this.Controls.Add(this.lblDiensStatus);
            this.Controls.Add(this.label2);
            this.Controls.Add(this.btnDienstStop);
            this.Controls.Add(this.lblIPAdr);
            this.Controls.Add(this.btnVerbindungTest);
            this.Controls.Add(this.btnSpeichern);
            this.Controls.Add(this.lblDatenbank);
            this.Controls.Add(this.lblSqlServerName);
            this.Controls.Add(this.btnDienstStart);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow;
            this.Icon = ((System.Drawing.Icon)(resources.GetObject("$this.Icon")));
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "frmMain";
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen;
            this.Text = "Synchronisationsdienst-Konfiguration";
            this.Load += new System.EventHandler(this.frmMain_Load);
            ((System.ComponentModel.ISupportInitialize)(this.dataGridViewSyncDatabases)).EndInit();
            this.ResumeLayout(false);
            this.PerformLayout();

        }

        #endregion

        private System.Windows.Forms.Label lblSqlServerName;
        private System.Windows.Forms.Label lblDatenbank;
        private System.Windows.Forms.Button btnSpeichern;
        private System.Windows.Forms.Button btnVerbindungTest;
        private System.Windows.Forms.Label lblIPAdr;
        private System.Windows.Forms.Button btnDienstStart;
        private System.Windows.Forms.Button btnDienstStop;
        private System.Windows.Forms.Label label2;
        private System.Windows.Forms.Label lblDiensStatus;
        private System.Windows.Forms.Label lblSqlAuthMode;
        private System.Windows.Forms.ComboBox cboServerauthentifizierung;
        private System.Windows.Forms.TextBox txtUser;
        private System.Windows.Forms.Label lblUserInfo;
        private System.Windows.Forms.TextBox txtPW;
        private System.Windows.Forms.Label lblPWInfo;
        private System.Windows.Forms.Label label6;
        private System.Windows.Forms.Button btnURLtest;
        private System.Windows.Forms.DataGridView dataGridViewSyncDatabases;
        private System.Windows.Forms.Label lblSqlServerVerbindung;
        private System.Windows.Forms.ComboBox cboDatenbank;
        private System.Windows.Forms.Button cmdRefreshSQLServerList;
        private System.Windows.Forms.TextBox txtPort;
        private System.Windows.Forms.Label lblPort;
        private System.Windows.Forms.ComboBox cboSqlServerName;
        private System.Windows.Forms.TextBox txtIP;
        private System.Windows.Forms.Button cmdRefreshDatabaseList;
        private System.Windows.Forms.ComboBox cboIPAdressModus;
        private System.Windows.Forms.Label lblIPAdressModus;
        private System.Windows.Forms.Button cmdCancel;
        private System.Windows.Forms.Label lblNetworkSection;
        private System.Windows.Forms.Label lblSyncDatabases;
        private System.Windows.Forms.Label lblSichereVerbindung;
        private System.Windows.Forms.CheckBox chkSichereVerbindung;
        private System.Windows.Forms.Label txtVersionsInfo;
        private System.Windows.Forms.Label lblVersionsInfo;
        private System.Windows.Forms.Label txtUpdateInfo;
    }
}
