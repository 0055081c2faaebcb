/*
 * Keeps the Konfigurator and DBManager passed in at construction and hands both to a modal
 * frmKonfiguratorWcf2 dialog opened at a given screen location. OpenKonfiguratorForm blocks until
 * the user closes the dialog, then closes and disposes it.
 */
using System.ServiceModel;
using System.Data.SqlServerCe;
using System.Windows.Forms;
using belnetor.MDE.Shared;
using belnetor.MDE.Interface;

namespace belnetor.MDE.Device.App
{
    public class KonfiguratorManager
    {

        private DBManager _dbManager;
        private Konfigurator _konfigurator;

        public KonfiguratorManager(Konfigurator konfigurator, DBManager dbManager)
        {
            _dbManager = dbManager;
            _konfigurator = konfigurator;
        }

        public void OpenKonfiguratorForm( System.Drawing.Point location)   
        {
            frmKonfiguratorWcf2 frmConfigForm = new frmKonfiguratorWcf2(_konfigurator, _dbManager, location);
            frmConfigForm.ShowDialog();
            frmConfigForm.Close();
            frmConfigForm.Dispose();
            frmConfigForm = null;
        }

    }


}
