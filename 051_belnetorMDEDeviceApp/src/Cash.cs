/*
 * Keeps a small in-memory cache of recently used Artikel and Lager objects in two static lists.
 * When a list is full, the oldest entry is dropped before a new one is added. Lookups are linear
 * scans that return null on a miss. Clear empties both lists at once.
 */
using System.Collections.Generic;

namespace belnetor.MDE.Device.App
{
    public static class Cash
    {
        static Cash()
        {
            _artikelCollection = new List<Artikel>();
            _lagerCollection = new List<Lager>();
            _artikelCollection = new List<Artikel>();
            _lagerCollection = new List<Lager>();
        }

        private static List<Artikel> _artikelCollection;
        private static List<Lager> _lagerCollection;

        /// <summary>
        /// Scans from oldest to newest and returns the first entry whose Artikelnummer and
        /// AuspraegungID both match. The setter does not check for duplicates, so if an older copy
        /// is still held, that older copy is the one returned.
        /// </summary>
        public static Artikel GetArtikel(string  artikelnummer,int auspraegungId)
        {
            Artikel artikel = null;
            for(int i = 0;i < _artikelCollection.Count;i++)
            {
                artikel = _artikelCollection[i];
                if (artikel.Artikelnummer == artikelnummer && artikel.AuspraegungID == auspraegungId)
                {
                    break;
                }
                else
                {
                    artikel = null;
                }
            }
            
            return artikel;
        }
        public static Artikel SetArtikel
        {
            set 
            { 
                // The check runs before the add, so the list grows to 11 entries. With 11 entries,
                // RemoveAt(0) leaves 10 and Add brings it back to 11.
                if(_artikelCollection.Count > 10)
                {
                    _artikelCollection.RemoveAt(0);
                }
                
                _artikelCollection.Add(value);
            }
        }

        public static Lager GetLager(int  PlatzID)
        {
            Lager lager = null;
            for(int i = 0;i < _lagerCollection.Count;i++)
            {
                lager = _lagerCollection[i];
                if (lager.PlatzID == PlatzID)
                {
                    break;
                }
                else
                {
                    lager = null;
                }
            }
            
            return lager;
        }

        public static Lager SetLager
        {
            set
            {
                // The same eviction applies here, with a larger bound: at most 31 Lager entries
                // are held at once.
                if (_lagerCollection.Count > 30)
                {
                    _lagerCollection.RemoveAt(0);
                }

                _lagerCollection.Add(value);
            }
        }

        public static void Clear()
        {
            _artikelCollection.Clear();
            _lagerCollection.Clear();
        }
    }
}
