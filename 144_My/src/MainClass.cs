/*
 * Adds a fixed set of missing columns to SQL Server tables and logs each result. A caller sets
 * ConnectionString and AppPath, then calls Main, which hands the connection string to the sql
 * tools object and runs ActualizaDB. Each statement checks that the column is absent before
 * running ALTER TABLE, so reruns skip columns that already exist. logFile writes results and
 * errors to a daily text file under AppPath\Temp and to the console.
 */
using System;
using System.IO;
using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;

public class MainClass
{
    public string ConnectionString;
    public SQLCloudV24.SQLServerTools sql;
    public SQLCloudV24.SQLCloud sq;
    public string AppPath;

    public MainClass()
    {
        ConnectionString = "";
        sql = new SQLCloudV24.SQLServerTools();
        sq = new SQLCloudV24.SQLCloud();
        AppPath = "";
    }

    public void Main()
    {
        // ConnectionString must be assigned before Main, because every statement below runs
        // through sql.
        sql.SetConnection(ConnectionString);
        ActualizaDB();
    }

    private void ActualizaDB()
    {
        // A single try covers every statement, so one exception skips all later additions; it is
        // logged and not rethrown.
        try
        {
            logFile("Crea columna: " +
                sql.SQLExec("IF NOT EXISTS (SELECT * FROM INFORMATION_SCHEMA.COLUMNS WHERE TABLE_NAME = 'r_comandas' AND COLUMN_NAME = 'observacion')"
                            + "ALTER TABLE r_comandas ADD observacion NVARCHAR(MAX)"));

            logFile("Crea columna: " +
                sql.SQLExec("IF NOT EXISTS (SELECT * FROM INFORMATION_SCHEMA.COLUMNS WHERE TABLE_NAME = 'r_comandas' AND COLUMN_NAME = 'confComandera')"
                            + "ALTER TABLE r_comandas ADD confComandera INTEGER DEFAULT 0;"));

            logFile("Crea columna: " +
                sql.SQLExec("IF NOT EXISTS (SELECT * FROM INFORMATION_SCHEMA.COLUMNS WHERE TABLE_NAME = 'r_comandas' AND COLUMN_NAME = 'actualizado')"
                            + "ALTER TABLE r_comandas ADD actualizado INTEGER DEFAULT 0;"));

            logFile("Crea columna: " +
                sql.SQLExec("IF NOT EXISTS (SELECT * FROM INFORMATION_SCHEMA.COLUMNS WHERE TABLE_NAME = 'r_seleccioncomensal' AND COLUMN_NAME = 'actualizado')"
                            + "ALTER TABLE r_seleccioncomensal ADD actualizado INTEGER DEFAULT 0;"));

            // This check uses sys.columns with Object_ID instead of INFORMATION_SCHEMA, and its
            // log line has no "Crea columna" prefix.
            logFile(sql.Execute("If Not EXISTS ( SELECT * FROM sys.columns WHERE Name = N'Hora' And Object_ID = Object_ID(N'reservaciones') ) BEGIN ALTER TABLE reservaciones ADD Hora NVARCHAR (30); End"));

            logFile(sql.Execute("If Not EXISTS ( Select * FROM sys.columns WHERE Name = N'idComanda2' And Object_ID = Object_ID(N'r_seleccioncomensal') ) BEGIN ALTER TABLE r_seleccioncomensal ADD idComanda2 INT; End"));

        }
        catch (Exception ex)
        {
            logFile("Error al actualizar: " + ex.ToString());
        }

    }

    public object cNull(object dato)
    {
        object result;
        // A null dato throws here, and the catch returns an empty string; otherwise " ab " becomes
        // "ab".
        try { result = dato.ToString().Trim(); }
        catch (Exception) { result = ""; }
        return result;
    }

    public void logFile(string sData)
    {
        string sDataf = String.Concat(sData, Constants.vbCrLf);
        // The yyyyMMdd pattern gives one log file per calendar day.
        object filePath = string.Format("{0}\\Temp\\LogRES_UPDATE{1:yyyyMMdd}.txt", AppPath, DateAndTime.Now);

        try
        {
            System.IO.File.AppendAllText(Conversions.ToString(filePath), String.Concat(DateAndTime.Now, " --- ",sDataf));
        }
        catch { }
        // The console write still runs when the file append fails, because that error is swallowed
        // above.
        Console.Write(sDataf);
    }
}
