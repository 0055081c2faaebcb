/*
 * Manages the serial numbers of one document position, held in SeriennummerList. Autovergabe tops
 * the list up to the position's quantity. It skips numbers already used in this list or elsewhere
 * in the document for the same article. SortListView orders a ListView of the entries by the
 * integer in its first column.
 */
using System;
using System.Collections.Generic;
using System.Windows.Forms;
using System.Data.SqlServerCe;

namespace belnetor.MDE.Device.App
{
    class frmBelPosSeriennrManager
    {
        private Beleg _beleg;
        private BelegPosition _position;
        public List<Structurs.Seriennummer> SeriennummerList = new List<Structurs.Seriennummer>();

        public frmBelPosSeriennrManager(Beleg beleg, List<Structurs.Seriennummer> _seriennummerList, BelegPosition position)
        {
            _beleg = beleg;
            _position = position;
            if (_seriennummerList != null)
            {
                // The caller's list instance is kept, not copied, so entries added here also
                // appear in the caller's list.
                SeriennummerList = _seriennummerList;
            }
        }
        
                /// <summary>
        /// Diese Methode vergibt Serinnummern automatisch
        /// </summary>
        public void Autovergabe()
        {
            string lastSn = "0";
            if (SeriennummerList.Count > 0)
            {
                lastSn = SeriennummerList[SeriennummerList.Count - 1].Sn;
            }

            // decimal.ToInt32 drops the fraction, so Menge 5.7 with 2 existing entries asks for 3
            // numbers; a quantity at or below the current count adds nothing.
            int anzahl = decimal.ToInt32(_position.Menge) - SeriennummerList.Count;

            // Candidates are generated from the last serial number in the list, or from "0" when
            // the list is empty.
            List<string> nummerVergabe = Tools.NummerVergabe(lastSn, anzahl);
            for (int i = 0; i < anzahl; i++)
            {
                // Skipped candidates raise anzahl, so the loop can run past the generated list;
                // the list is then regenerated from the same start with ten extra numbers.
                if (nummerVergabe.Count <= i)
                {
                    nummerVergabe = Tools.NummerVergabe(lastSn, anzahl + 10);
                }

                Structurs.Seriennummer sn = new Structurs.Seriennummer();
                sn.Sn = nummerVergabe[i];
                sn.Verfallsdatum = new DateTime();
                sn.Tag = String.Empty;
                // A candidate already in this position, or used for the same article in another
                // position of the document, is skipped and anzahl grows by one so the target count
                // is still reached.
                if (IstSerinnummerInPositionExist(sn.Sn)) { anzahl++; continue; }
                int nr = 0;
                if (_beleg.IstSerinnummerInPositionenExist(_position.Artikelnummer, sn.Sn, out nr)) { anzahl++; continue; }
                SeriennummerList.Add(sn);
            }
        }

        /// <summary>
        /// Diese Methode prüft ob die Seriennummer in der Liste der Seriennummern des Artikels bzw. der Position schon vorhanden ist 
        /// </summary>
        public bool IstSerinnummerInPositionExist(string seriennummer)
        {
            bool existe = false;

            // Compares against each entry exactly and case-sensitively.
            for (int i = 0; i < SeriennummerList.Count; i++)
            {
                if (SeriennummerList[i].Sn == seriennummer)
                {
                    existe = true;
                    break;
                }
            }

            return existe;
        }

        public void SortListView(ListView lstViewSeriennr)
        {
            // Lists with zero or one item are already ordered.
            if (lstViewSeriennr.Items.Count == 0) { return; }
            if (lstViewSeriennr.Items.Count == 1) { return; }

            int menge_itemA;
            int menge_itemB;
            string menge_itemAux = string.Empty;
            string verfallsdatum_itemAux = string.Empty;
            string tag_itemAux = string.Empty;

            string menge_itemB1 = string.Empty;
            string verfallsdatum_itemB1 = string.Empty;
            string tag_itemB1 = string.Empty;

            // Bubble sort, largest first, on the integer value of each item's Text; for example,
            // 3, 10, 7 becomes 10, 7, 3. Text that is not an integer makes int.Parse throw.
            for (int j = 0; j < lstViewSeriennr.Items.Count; j++)
            {
                for (int i = 0; i < lstViewSeriennr.Items.Count - j; i++)
                {
                    if (lstViewSeriennr.Items.Count > i + 1)
                    {
                        menge_itemA = int.Parse(lstViewSeriennr.Items[i].Text);
                        menge_itemB = int.Parse(lstViewSeriennr.Items[i + 1].Text);

                        // Tausch Sortierung 

                        if (menge_itemA < menge_itemB)
                        {
                            // Only the texts of the first three columns are swapped, so each item
                            // needs at least three columns and any other item data stays in place.
                            menge_itemAux = lstViewSeriennr.Items[i].Text;
                            verfallsdatum_itemAux = lstViewSeriennr.Items[i].SubItems[1].Text;
                            tag_itemAux = lstViewSeriennr.Items[i].SubItems[2].Text;

                            menge_itemB1 = lstViewSeriennr.Items[i + 1].Text;
                            verfallsdatum_itemB1 = lstViewSeriennr.Items[i + 1].SubItems[1].Text;
                            tag_itemB1 = lstViewSeriennr.Items[i + 1].SubItems[2].Text;

                            lstViewSeriennr.Items[i].Text = menge_itemB1;
                            lstViewSeriennr.Items[i].SubItems[1].Text = verfallsdatum_itemB1;
                            lstViewSeriennr.Items[i].SubItems[2].Text = tag_itemB1;

                            lstViewSeriennr.Items[i + 1].Text = menge_itemAux;
                            lstViewSeriennr.Items[i + 1].SubItems[1].Text = verfallsdatum_itemAux;
                            lstViewSeriennr.Items[i + 1].SubItems[2].Text = tag_itemAux;
                        }

                    }
                    
                }
            }
            lstViewSeriennr.Refresh();
        }
    }
}
