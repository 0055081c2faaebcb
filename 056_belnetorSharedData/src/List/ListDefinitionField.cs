namespace belnetor.Shared.Data
{
    /// <summary>
    /// A column of a list definition (abaMdeBrowserFields).
    /// </summary>
    public class ListDefinitionField
    {
        public int Index { get; set; }
        public string FieldName { get; set; }
        public string Caption { get; set; }
        public short? Datatype { get; set; }
        public int? ColumnWidth { get; set; }
        public int? Alignment { get; set; }
    }
}
