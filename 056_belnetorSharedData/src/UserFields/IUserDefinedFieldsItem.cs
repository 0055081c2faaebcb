namespace belnetor.Shared.Data
{
    /// <summary>
    /// A record with user-defined columns; UserDefinedFieldsClassName is the table that holds them.
    /// </summary>
    public interface IUserDefinedFieldsItem
    {
        UserDefinedFields UserDefinedFields { get; set; }
        string UserDefinedFieldsClassName { get; }
    }
}
