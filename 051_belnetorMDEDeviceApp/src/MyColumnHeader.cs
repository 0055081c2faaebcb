/*
 * List view column header that also carries a field name and a data type code.
 */
using System.Windows.Forms;

namespace belnetor.MDE.Device.App
{
    internal class myColumnHeader : ColumnHeader
    {
        public string FieldName;
        public short Datatype;
    }
}
