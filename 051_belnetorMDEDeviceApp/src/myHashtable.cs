/*
 * Hashtable with a case-insensitive linear lookup and a merge that overwrites existing keys.
 */
using System;
using System.Collections;

namespace belnetor.MDE.Device.App
{
    public class myHashtable : Hashtable
    {

        public myHashtable()
        {

        }

        //==> get-methods --------------------------------------------------
        //Gibt einen Wert aus der Collection zurück (Key nicht casesensitive hier)
        public object getItem(object key)
        {
            // Scans every entry comparing lowercase string forms, so lookup is linear and returns
            // the first match in enumeration order, or null if none; keys "ABC" and "abc" both
            // match.
            Object o = null;
            IDictionaryEnumerator ide = GetEnumerator();
            while (ide.MoveNext())
            {
                String s = key.ToString().ToLower();
                String v = ide.Key.ToString().ToLower();
                if (s == v)
                {
                    o = ide.Value;
                    break;
                }
            }
            return o;
        }

        //==> merge-methodss ------------------------------------------------
        public void Merge(Hashtable ht)
        {
            // Keys are stored as their strings; an equal key is removed first so the incoming
            // value replaces it instead of Add throwing.
            IDictionaryEnumerator i = ht.GetEnumerator();
            while (i.MoveNext())
            {
                String Key = i.Key.ToString();
                if (ContainsKey(Key))
                {
                    Remove(Key);
                }
                Add(Key, i.Value);
            }
        }
    }
}
