namespace FreeCommerce
{
    /// <summary>
    /// The SQL Server access the DAOs are handed: the program's SQLServerTools (SQLExec, SQLTable) under the
    /// name the DAOs use.
    /// </summary>
    public class sqlServerTools : SQLCloudV24.SQLServerTools
    {
    }
}
