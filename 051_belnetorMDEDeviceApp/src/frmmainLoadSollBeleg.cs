/*
 * Opens a modal dialog for choosing a target document, a live target document or a document, each
 * owning the session. Any result other than OK removes the current document from the session. Each
 * method disposes its dialog and clears its local reference after use.
 */
using System.Data.SqlServerCe;
using System.Windows.Forms;
using belnetor.MDE.Shared;

namespace belnetor.MDE.Device.App
{
    public partial class frmMain
    {
        private void loadAuswahlSollBelegForm()
        {
            // Belegliste für Sollbelege laden
            frmAuswahlSollbelege frmSoll = new frmAuswahlSollbelege(_session,_engine);

            // A new form's DialogResult is None unless its constructor set one, so a result set
            // there skips showing the dialog.
            if (frmSoll.DialogResult == System.Windows.Forms.DialogResult.None)
                frmSoll.ShowDialog();

            Application.DoEvents();

            if (frmSoll.DialogResult != System.Windows.Forms.DialogResult.OK)
            {
                // Cancel, or any result other than OK, drops the current document.
                _session.EntferneAktuellerBeleg();
            }

            frmSoll.Dispose();
            frmSoll = null;
        }

        private void loadAuswahlSollBelegLiveForm()
        {
            // Belegliste für Sollbelege laden
            frmAuswahlSollbelegeLive frmSollLive = new frmAuswahlSollbelegeLive(_session, _engine);
            bool reload = false;

            // Retry re-opens the same dialog. The result is reset to None so that the check above
            // shows it again, and the loop ends on any other result.
            do
            {
                if (frmSollLive.DialogResult == System.Windows.Forms.DialogResult.None)
                    frmSollLive.ShowDialog();

                if (frmSollLive.DialogResult == DialogResult.Retry)
                {

                    frmSollLive.DialogResult = System.Windows.Forms.DialogResult.None;
                    reload = true;
                }
                else
                {
                    reload = false;
                }

            } while (reload == true);
            

            Application.DoEvents();

            if (frmSollLive.DialogResult != System.Windows.Forms.DialogResult.OK)
            {
                _session.EntferneAktuellerBeleg();
            }

            frmSollLive.Dispose();
            frmSollLive = null;
        }

        private void loadAuswahlBelegeForm()
        {
            // Belegliste laden
            frmBelegeLive frmSollLive = new frmBelegeLive(_session);

            if (frmSollLive.DialogResult == System.Windows.Forms.DialogResult.None)
                frmSollLive.ShowDialog();

            Application.DoEvents();

            if (frmSollLive.DialogResult != System.Windows.Forms.DialogResult.OK)
            {
                _session.EntferneAktuellerBeleg();
            }

            frmSollLive.Dispose();
            frmSollLive = null;
        }
    }
}
