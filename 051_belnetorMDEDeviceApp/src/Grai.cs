/*
 * Holds the colli entries, each a quantity with a GRAI code, that belong to one document position,
 * and lets the user edit them in a dialog. The constructor loads the entries from the position's
 * first reference entry, or starts with an empty list when there are none. Opening the dialog,
 * with either the position's quantity or a given remaining quantity, replaces the list only when
 * the user confirms with OK. The held list can then be totalled or written as new colli into the
 * position's first pallet reference.
 */
using System.Collections.Generic;
using System.Text;
using System.Windows.Forms;


using System.Data.SqlServerCe;
using System.ServiceModel;

using belnetor.MDE.Device.App;

namespace belnetor.MDE.Device.App
{
    class Grai
    {
        // ---------------------------------------------------------------------------------
        #region FIELDS & PROPERTYS

        private Tools _tools;
        private BelegPosition _pos;

        private StringBuilder _barCode = new StringBuilder();
        private List<Structurs.Colli> _graiList = new List<Structurs.Colli>();

        // ---------------------------------------------------------------------------------


        #endregion


        /// <summary>
        /// Konstruktor
        /// </summary>
        /// 
        public Grai(Tools tools, StringBuilder barCode, BelegPosition pos)
        {
            _tools = tools;
            _pos = pos;
            _barCode = barCode;

            if (barCode != null)
            {
                _barCode = barCode;
            }

            //Graischlüsselliste aus der Beleg-Position holen. Falls Graiflag gesetzt und schon Daten vorhanden
            _graiList = getGraiListFromPosition();
        }

        /// <summary>
        /// Uses the position's own quantity as the remaining target, so _pos must not be null here.
        /// </summary>
        public DialogResult OpenForm2IstPosition()
        {
            DialogResult ret = openForm(_pos.Menge);
            return ret;
        }
       
        public DialogResult OpenForm2SollPosition(decimal restMenge)
        {
            DialogResult ret = openForm(restMenge);
            return ret;
        }

        /// <summary>
        /// Adds one colli per held entry to the first pallet reference of the first reference
        /// entry. Both lists need at least one element or the indexing throws, and each call
        /// appends again.
        /// </summary>
        public void InitPalettePosRefCollis()
        {
            BelegPositionReferenzPal posRefPal = _pos.BelPosReferenzListe[0].BelPosReferenzPalettenList[0];

            for (int i = 0; i < _graiList.Count; i++)
            {
                posRefPal.NewPalettePosRefColli(0, 0, _graiList[i].Menge, _graiList[i].GRAI);
            }

        }


        /// <summary>
        /// On OK the dialog's list replaces the held list as a whole; on any other result the held
        /// list stays as it was.
        /// </summary>
        private DialogResult openForm(decimal restMenge)
        {
            
            frmGRAI graiForm = new frmGRAI(_tools, _barCode, null, restMenge);
            
            graiForm.RestSollmenge = restMenge;
            graiForm.ShowDialog();

            if (graiForm.DialogResult == DialogResult.OK)
            {
                decimal menge = graiForm.MengeGesamt;
                this._graiList = graiForm.GraiList;

                BelegPositionReferenzPal posRefPal = _pos.BelPosReferenzListe[0].BelPosReferenzPalettenList[0];
            }

            return graiForm.DialogResult;
        }

        /// <summary>
        /// An empty list gives 0; entries of 2 and 3.5 give 5.5.
        /// </summary>
        public decimal GetGraiMenge()
        {
            decimal graiMenge = new decimal(0);

            for (int i = 0; i < this._graiList.Count; i++)
            {
                graiMenge = graiMenge + _graiList[i].Menge;
            }

            return graiMenge;
        }

        /// <summary>
        /// Graischlüsselliste / Menge aus dem Beleg.
        /// Diese ist in der Colliliste des Referenzobjektes des default Stapelträgers zu finden.
        /// Ist die Referenzenliste nicht gefüllt, wird eine leere Liste geliefert.
        /// </summary>
        /// 
        private List<Structurs.Colli> getGraiListFromPosition()
        {
            List<Structurs.Colli> graiList = new List<Structurs.Colli>();

            // A null position, no reference entries, or a first reference without colli each yield
            // a new empty list.
            if (_pos == null)
                return graiList;   

            if (_pos.BelPosReferenzListe.Count == 0)
                return graiList;

            if (_pos.BelPosReferenzListe[0].GetColliAnzahl() == 0)
                return graiList;


            return _pos.BelPosReferenzListe[0].GetColliList();

        }
    }
}
