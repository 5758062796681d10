namespace LanraNix.Utilities
{
    public partial class QueryBuilder
    {
        /// <summary>
        /// The preparer (the program's own user) record; the program keeps one row.
        /// </summary>
        public static string GetPreparer()
        {
            return "Select * from Preparer order by Id;";
        }
    }
}
