using System;
using System.Collections.Generic;

namespace belnetor.Shared.Data
{
    /// <summary>
    /// The user-defined columns of a record by name (case-insensitive).
    /// </summary>
    public class UserDefinedFields : List<UserDefinedField>
    {
        public bool Contains(string name)
        {
            return Find(name) != null;
        }

        public UserDefinedField this[string name]
        {
            get { return Find(name); }
        }

        UserDefinedField Find(string name)
        {
            return base.Find(f => string.Equals(f.Name, name, StringComparison.OrdinalIgnoreCase));
        }

        /// <summary>
        /// Copies the values of the fields the target holds too; the target's other fields stay.
        /// </summary>
        public void CopyTo(UserDefinedFields target)
        {
            if (target == null) return;
            foreach (var field in this)
            {
                var t = target[field.Name];
                if (t != null) t.Value = field.Value;
            }
        }
    }
}
