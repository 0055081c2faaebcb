/*
 * Marks a listener type for one definition list. DcmManager reads it during its scan, groups the
 * types by DefinitionListId and runs them in ascending Priority order.
 */
using System;

namespace belnetor.MDE.Shared.Customizing
{
    public sealed class DcmListenerAttribute : Attribute
    {
        private String _displayName;
        private DCMDefinitionList _definitionListId;
        private int _priority;


        public string DisplayName
        {
            get { return _displayName; }
        }

        /// <summary>
        /// Lower values run earlier. Equal priorities keep their discovery order because OrderBy is
        /// a stable sort.
        /// </summary>
        public int Priority
        {
            get { return _priority; }
        }

        public DCMDefinitionList DefinitionListId
        {
            get { return _definitionListId; }
        }

        public DcmListenerAttribute( string displayName, DCMDefinitionList definitionListId, int priority )
        {
            _displayName = displayName;
            _definitionListId = definitionListId;
            _priority = priority;
        }
    }
}
