using System.Collections.Generic;

namespace belnetor.Shared.Data
{
    /// <summary>
    /// A list definition (abaMdeBrowser: the table and its stored condition, abaMdeBrowserFields: its
    /// columns). Clause is the condition GetData puts after WHERE (it may end in ORDER BY); Data holds
    /// the rows read.
    /// </summary>
    public class ListDefinitionItem
    {
        public int Id { get; set; }
        public string Table { get; set; }
        public List<ListDefinitionField> Fields { get; set; } = new List<ListDefinitionField>();
        public string Clause { get; set; }
        public IEnumerable<dynamic> Data { get; set; }
    }
}
