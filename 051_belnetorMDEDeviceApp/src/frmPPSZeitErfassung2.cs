/*
 * Declares, as one part of a partial Windows Forms form for Windows CE, the controls of five
 * panels: Stillstand, Begin, Pause, AuftragEnde (with a tab control) and Start. It also declares
 * the form's non-control state: IDs, a mode value, a DBManager, two DataTables, a Konfigurator and
 * a PPSZeitErfassung. The only code shown is Dispose, which releases the components container
 * before handing off to the base Form.
 */
using System.ComponentModel;
using System.Data;
using System.Windows.Forms;
using System.Data.SqlServerCe;
using System.Xml.Serialization;
using Microsoft.WindowsCE.Forms;

namespace belnetor.MDE.Device.App
{
	public partial class frmPPSZeitErfassung2 : System.Windows.Forms.Form
	{
		/// <summary>
		/// Container that Dispose releases. Dispose calls it only when the field is non-null, so a
		/// form with no container still disposes without error.
		/// </summary>
		private IContainer components;
		private MainMenu mainMenu1;
		private MenuItem ppsMenuEinstellungen;
		private InputPanel inputPanel1;
		private Panel panelStillstand;
		private Label lblStillstand;
		private Label lblStillstandStatusInfo;
		private ComboBox cboStillstandbegrundung;
		private Label lblStillstandDimensionstext;
		private Button btnStillstandAbbrechen;
		private Button btnStillstanOK;
		/// <summary>
		/// Unlike most controls here, this label and the other public ones can be read or changed
		/// from code outside the form.
		/// </summary>
		public Label lblStillstandRusten;
		public Label lblStillstandArbeitsplatz;
		private Label lblStillsatandArbeitsplatzInfo;
		public Label lblStillstandMatchcode;
		private Label lblStillstandMatchcodeInfo;
		private Label lblStillstandFertigungsauftragNr;
		public Label lblStillstandFertigungsauftrag;
		public Label label22;
		private TextBox txtStillstandScanFeld;
		private Panel panelBegin;
		private Label lblZeitBegin;
		private TextBox txtZeitBegin;
		private Label lblBegin;
		private Label lblBeginStatusText;
		private Label lblBeginDimensionstext;
		private Button btnBeginAbbrechen;
		private Button btnBeginOk;
		public Label lblBeginRusten;
		public Label lblBeginArbeitsplatz;
		private Label lblBeginArbeitsplatzInfo;
		public Label lblBeginMatchcode;
		private Label lblBeginMatchcodeInfo;
		private Label lblBeginFertigungsauftragNr;
		private Label lblBeginFertigungsauftrag;
		private Label lblScan;
		private TextBox txtBeginScanFeld;
		private Panel panelPause;
		private Label lblPause;
		private Button btnPauseAbbrechen;
		private Button btnPauseOK;
		public ListView lstPauseView;
		private Label lblPauseMitarbeiter;
		private ComboBox cboPauseMitarbeiter;
		private Panel panelAuftragEnde;
		private TabControl tabEnde;
		private TabPage tabAuftragEnde;
		private Panel panelEnde;
		private Label label3;
		private TextBox txtEndeMin;
		private Label label2;
		private TextBox txtEndeStd;
		private Label label1;
		private Label lblZeitEnd;
		private TextBox txtEndeZeitEnd;
		private Label label5;
		private Label lblEndeAuftragBeendet;
		private Label lblEndeStatusInfo;
		private CheckBox chkEndeAuftragBeendet;
		private TextBox txtEndeMengeGut;
		private TextBox txtEndeMenge;
		private Label lblEndeMengeGut;
		private Label lblEndeMenge;
		private Label lblEndeDimensionstext;
		private Button btnEndeAbbrechen;
		private Button btnEndeOK;
		public Label lblEndeRusten;
		private Label lblEndeArbeitsplatzInfo;
		public Label lblEndeMatchcode;
		private Label lblEndeMatchcodeInfo;
		private Label lblEndeFertigungsauftragNr;
		private Label lblEndeFertigungsauftrag;
		private Label label23;
		private TextBox txtEndeScanFeld;
		private TabPage tabPageAuftraege;
		private Panel panel6;
		private Label lblEnde;
		private Button btnAuswahlen;
		private Button btnAutraegeAktualisieren;
		public ListView lstAuftraege;
		private Label lblEndeMitarbeiter;
		private ComboBox cboAuftraegeMitarbeiter;
		private Panel panelStart;
		private ComboBox cboMitarbeiter;
		private Button btnAbbrechen;
		private Button btnBegin;
		private Button btnEnde;
		private Button btmPauseBegin;
		private Button btnPauseEnde;
		private Button btnStillstandBegin;
		private Button btnStillstandEnde;
		/// <summary>
		/// Protected internal, so derived forms and any code in the same assembly can reach this
		/// label.
		/// </summary>
		protected internal Label lblEndeArbeitsplatz;
		/// <summary>
		/// State fields start here. Further controls are declared later among them: label4,
		/// txtEndeSec, txtMitarbeiter, label6 and cboBeginKapazitatsgruppe.
		/// </summary>
		private short _manantID;
		private string _erfasser;

		private Enumerations.Arbeitsgang _arbeitsgangMode;
		private DBManager _dbManager;
		private DataTable _tblStillstande;
		private DataTable _dtKHKMitarbeiter;
		private Button _fokusMerker;
		private Konfigurator _konfigurator;
		
		private PPSZeitErfassung _ppsZeitErfassung;
		private Label label4;
		private TextBox txtEndeSec;
		private int _faBelID;
		private int _belPosId;
		private TextBox txtMitarbeiter;
		private Label label6;
		private ComboBox cboBeginKapazitatsgruppe;

		/// <summary>
		/// With disposing true (an explicit Dispose call), the components container is released.
		/// With false (the finalizer path), that managed cleanup is skipped.
		/// </summary>
		protected override void Dispose(bool disposing)
		{
			if (disposing && components != null)
			{
				components.Dispose();
			}
			// Runs in both cases so the base Form can release its own resources. Skipping it would
			// leave those resources unreleased.
			base.Dispose(disposing);
		}
	}
}
