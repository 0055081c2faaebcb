/*
 * Carries the data passed to each listener during a DcmManager dispatch. The target list,
 * connection string, user and ManId are fixed at construction. Cancel and Exception can be
 * written, so a listener or the manager can stop the chain and record a failure.
 * DcmContextSollBeleg adds a BelId and a VK flag. Listeners receive it typed as IDcmContext and
 * must cast it to reach those two values.
 */
using System;

namespace belnetor.MDE.Shared.Customizing
{
    public class DcmContext : IDcmContext
    {
        private DCMDefinitionList _listId;
        private string _connection;
        private string _benutzer;
        private Int16 _manId;
        private Exception _ex;
        private bool _cancel;

        public DcmContext( DCMDefinitionList list, string connection, string benutzer, Int16 manId )
        {
            _listId = list;
            _connection = connection;
            _benutzer = benutzer;
            _manId = manId;
        }

        #region IDcmContext Members

        public DCMDefinitionList ListId
        {
            get { return _listId; }
        }

        public string SqlConnectionString
        {
            get { return _connection; }
        }

        public string Benutzer
        {
            get { return _benutzer; }
        }

        public short ManId
        {
            get { return _manId; }
        }

        #endregion

        #region IDCmContext Members

        /// <summary>
        /// DcmManager.ExecuteDcm checks this after each listener, and a true value skips every
        /// listener sorted after the current one.
        /// </summary>
        public bool Cancel
        {
            get
            {
                return _cancel;
            }
            set
            {
                _cancel = value;
            }
        }

        /// <summary>
        /// Holds the exception that DcmManager catches when creating or running a listener fails.
        /// </summary>
        public Exception Exception
        {
            get
            {
                return _ex;
            }
            set
            {
                _ex = value;
            }
    }

        #endregion
    }

    public class DcmContextSollBeleg : DcmContext
    {
        private bool _vk;
        private int _belId;

        public DcmContextSollBeleg( DCMDefinitionList list, string connection, string benutzer, Int16 manId, int belId, bool vk )
            : base( list, connection, benutzer, manId )
        {
            _belId = belId;
            _vk = vk;
        }

        public int BelId
        {
            get { return _belId; }
        }

        public bool VK
        {
            get { return _vk; }
        }
    }
}
