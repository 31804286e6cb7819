/*
 * Copies the local monedas rows out to the database of each terminal listed in terminales, through
 * SQL Server linked servers. Main opens the shared connection and runs EnviaMoneda(), which gets a
 * new version number from TraeSiguiente and stamps the pending 'moneda' tasks in terminaltareas
 * with it. It then calls the per-terminal overload for each terminales row and writes the result
 * into that row's status. The overload updates the remote rows that already exist, inserts the
 * missing ones and then deletes the tasks it has served. Errors are caught at each level and
 * become log lines or status text, and logFile writes every step to a daily file and to the
 * console.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Data;
using System.Data.SqlClient;
using System.IO;
using System.Runtime.CompilerServices;
using System.Windows.Forms;
using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;
using SQLCloudV24;

public class MainClass
{
    /// <summary>
    /// Must be set before Main runs, because Main hands it to the shared sql helper.
    /// </summary>
    public string ConnectionString = "";

    public SQLServerTools sql = new SQLServerTools();

    /// <summary>
    /// Base folder for the log files; logFile writes into its Temp subfolder.
    /// </summary>
    public string AppPath = "";

    private SQLServerTools sql_terminal = new SQLServerTools();

    public string uid = "";

    public GlobalFunctions gf = new GlobalFunctions();

    public void Main()
    {
        try
        {
            sql.SetConnection(ConnectionString);
            logFile("Inicia SERVICIOMONEDA");
            EnviaMoneda();
            logFile("Fin del SERVICIOMONEDA");
        }
        catch (Exception exception)
        {
            ProjectData.SetProjectError(exception);
            Exception ex = exception;
            logFile("Error: " + ex.ToString());
            ProjectData.ClearProjectError();
        }
    }

    /// <summary>
    /// Returns the next value of the counter row for sDato and saves it. For example, a stored
    /// consec of 41 returns 42 and writes 42 back. A missing row is created with 1 and returns 1.
    /// Any exception returns 0, which EnviaMoneda treats as failure.
    /// </summary>
    public int TraeSiguiente(string sDato)
    {
        int num;
        try
        {
            DataTable dataTable = sql.SQLTable("SELECT consec FROM consec WHERE dato = '" + SqlQuote(sDato) + "'");
            if (dataTable.Rows.Count > 0)
            {
                num = Conversions.ToInteger(Operators.AddObject(dataTable.Rows[0]["consec"], 1));
                sql.SQLExec("UPDATE consec SET consec = " + Conversions.ToString(num) + " WHERE dato = '" + SqlQuote(sDato) + "'");
                return num;
            }
            sql.SQLExec("INSERT INTO consec (consec, dato) VALUES (1, '" + SqlQuote(sDato) + "')");
            num = 1;
        }
        catch (Exception exception)
        {
            ProjectData.SetProjectError(exception);
            Exception ex = exception;
            num = 0;
            ProjectData.ClearProjectError();
        }
        return num;
    }

    public void EnviaMoneda()
    {
        try
        {
            string text = "";
            DataTable dataTable = sql.SQLTable("SELECT * FROM terminales");
            // All later queries filter tasks by this number, so without a valid version nothing
            // would be selected.
            int nVersion = TraeSiguiente("vMoneda");
            if (nVersion == 0)
            {
                logFile("Error: no se pudo obtener la version de moneda");
                return;
            }
            // Stamps every 'moneda' task with the new version, including tasks left from earlier
            // runs whose terminal failed, so those are retried in this run.
            logFile("Creando version: " + sql.SQLExec("UPDATE terminaltareas SET tipo = '" + Conversions.ToString(nVersion) + "' WHERE mensaje = 'moneda'"));
            string text2 = "UPDATE terminaltareas SET ";
            text2 += "tipo = '0' ";
            // Tasks whose guid has no local monedas row are set back to '0', so the per-terminal
            // queries, which match only nVersion, skip them.
            text2 += " WHERE mensaje = 'moneda' AND guid NOT IN (SELECT moneda FROM monedas )";
            Console.WriteLine(text2);
            logFile("Creando version a cero: " + sql.SQLExec(text2));
            IEnumerator enumerator = default(IEnumerator);
            try
            {
                enumerator = ((IEnumerable)NewLateBinding.LateGet(dataTable, null, "Rows", new object[0], null, null, null)).GetEnumerator();
                while (enumerator.MoveNext())
                {
                    DataRow dataRow = (DataRow)enumerator.Current;
                    // The try is per row, so one terminal's failure is recorded in its status and
                    // the loop goes on with the next terminal.
                    try
                    {
                        text = EnviaMoneda(nVersion, dataRow);
                        logFile(text);
                        // The same sql builder is used for every row, so it is reset before each
                        // update is built.
                        sql.Reset();
                        sql.CreateUpdate("terminales", Conversions.ToString(Operators.ConcatenateObject(Operators.ConcatenateObject("terminal = '", SqlQuote(dataRow["terminal"])), "'")));
                        // The overload reports failure only as text starting with "Error". Success
                        // writes "Ok." and refreshes ultimocontacto, while failure leaves the last
                        // contact time unchanged.
                        if (text.StartsWith("Error"))
                        {
                            sql.AddField("status", text);
                        }
                        else
                        {
                            sql.AddField("status", "Ok.");
                            sql.AddField("ultimocontacto", DateAndTime.Now.ToString("yyy-MM-dd HH:mm:ss"));
                        }
                        sql.Exec();
                    }
                    catch (Exception exception)
                    {
                        ProjectData.SetProjectError(exception);
                        Exception ex = exception;
                        sql.Reset();
                        sql.CreateUpdate("terminales", Conversions.ToString(Operators.ConcatenateObject(Operators.ConcatenateObject("terminal = '", SqlQuote(dataRow["terminal"])), "'")));
                        sql.AddField("status", "Error: " + ex.ToString());
                        sql.Exec();
                        logFile("Error: " + ex.ToString());
                        ProjectData.ClearProjectError();
                    }
                }
            }
            finally
            {
                if (enumerator is IDisposable)
                {
                    (enumerator as IDisposable).Dispose();
                }
            }
            NewLateBinding.LateCall(dataTable, null, "Dispose", new object[0], null, null, null, true);
        }
        catch (Exception exception2)
        {
            ProjectData.SetProjectError(exception2);
            Exception ex2 = exception2;
            logFile("Error al subir la moneda: " + ex2.ToString());
            ProjectData.ClearProjectError();
        }
    }

    /// <summary>
    /// Returns "Ok." or text starting with "Error" and never throws, because the outer loop relies
    /// on that string for the terminal's status.
    /// </summary>
    public string EnviaMoneda(int nVersion, DataRow terminal)
    {
        string dato;
        try
        {
            dato = "";
            // TOP 1 only checks whether this terminal has any task for this version. With none,
            // the terminal is not contacted and the result is "Ok.".
            DataTable dataTable = sql.SQLTable("SELECT TOP 1 * FROM terminaltareas WHERE  tipo = '" + Conversions.ToString(nVersion) + "' AND mensaje = 'moneda' AND emisor = '" + SqlQuote(cNull(terminal["terminal"])) + "'");
            if (dataTable.Rows.Count == 0)
            {
                dataTable.Dispose();
                return "Ok.";
            }
            // The connection string comes from the terminal row's data_source, initial_catalog,
            // user_id and password columns.
            string str = Conversions.ToString(Operators.ConcatenateObject(Operators.ConcatenateObject(Operators.ConcatenateObject(Operators.ConcatenateObject(Operators.ConcatenateObject(Operators.ConcatenateObject(Operators.ConcatenateObject(Operators.ConcatenateObject("Data Source=", terminal["data_source"]), ";Initial Catalog="), terminal["initial_catalog"]), ";User ID="), terminal["user_id"]), ";Password="), terminal["password"]), ";Persist Security Info=True"));
            logFile(Conversions.ToString(terminal["terminal"]));
            SqlConnection sqlConnection = new SqlConnection(str);
            try
            {
                // Opening and closing at once tests only that the terminal can be reached. A
                // failure throws into the catch below and becomes the error status before any
                // linked-server work is done.
                sqlConnection.Open();
                sqlConnection.Close();
                sqlConnection.Dispose();
            }
            finally
            {
                if (sqlConnection != null)
                {
                    sqlConnection.Dispose();
                }
            }
            // The linked server is named after the terminal and is created only when sys.servers
            // does not list it yet. Its login mapping uses the row's credentials.
            DataTable dataTable2 = sql.SQLTable("SELECT 1 FROM sys.servers WHERE name = '" + SqlQuote(cNull(terminal["terminal"])) + "'");
            if (dataTable2.Rows.Count == 0)
            {
                logFile(sql.SQLExec("EXEC sp_addlinkedserver @server='" + SqlQuote(cNull(terminal["terminal"])) + "', @srvproduct='', @provider='SQLNCLI', @datasrc='" + SqlQuote(cNull(terminal["data_source"])) + "';"));
                logFile(sql.SQLExec("EXEC sp_addlinkedsrvlogin @rmtsrvname='" + SqlQuote(cNull(terminal["terminal"])) + "', @useself='false',@rmtuser='" + SqlQuote(cNull(terminal["user_id"])) + "',@rmtpassword='" + SqlQuote(cNull(terminal["password"])) + "';"));
            }
            dataTable2.Dispose();
            // Builds a four-part prefix with any ']' doubled for bracket quoting. For example,
            // terminal T1 and catalog Pos give "[T1].[Pos].dbo.".
            string text = "[" + cNull(terminal["terminal"]).Replace("]", "]]") + "].[" + cNull(terminal["initial_catalog"]).Replace("]", "]]") + "].dbo.";
            // Updates the remote rows whose moneda matches a task guid for this terminal and
            // version, copying every column from the local row p. DISTINCT keeps duplicate tasks
            // from producing duplicate join rows.
            string text2 = "UPDATE " + text + "monedas SET ";
            text2 += "nombre = p.nombre, ";
            text2 += "descrip = p.descrip, ";
            text2 += "tc = p.tc, ";
            text2 += "base = p.base, ";
            text2 += "usuario = p.usuario, ";
            text2 += "usufecha = p.usufecha, ";
            text2 += "usuhora = p.usuhora, ";
            text2 += "imagen = p.imagen ";
            text2 += "FROM monedas p INNER JOIN( SELECT distinct t.guid FROM terminaltareas t ";
            text2 = Conversions.ToString(Operators.ConcatenateObject(Operators.ConcatenateObject(text2 + "WHERE tipo = '" + Conversions.ToString(nVersion) + "' AND mensaje = 'moneda' AND emisor = '", SqlQuote(terminal["terminal"])), "') As t2 "));
            text2 += "ON p.moneda = t2.guid  ";
            text2 = text2 + "INNER JOIN " + text + "monedas AS p2 ON p.moneda = p2.moneda  ";
            Console.WriteLine(text2);
            str = sql.SQLExec(text2);
            // SQLExec returns "Ok." on success. Any other text, compared case-sensitively, is
            // treated as the error message, and the function stops before inserting.
            if (!Operators.CompareString(str, "Ok.", TextCompare: false).Equals(0))
            {
                dato = "Error: monedas Update " + str;
                return dato;
            }
            // Inserts only the task rows that are missing remotely (NOT EXISTS). GROUP BY on every
            // column collapses several tasks for the same guid into one insert.
            text2 = "INSERT INTO " + text + "monedas( ";
            text2 += "moneda, ";
            text2 += "nombre, ";
            text2 += "descrip, ";
            text2 += "tc, ";
            text2 += "base, ";
            text2 += "usuario, ";
            text2 += "usufecha, ";
            text2 += "usuhora, ";
            text2 += "imagen";
            text2 += ") ";
            text2 += "SELECT ";
            text2 += "p.moneda, ";
            text2 += "p.nombre, ";
            text2 += "p.descrip, ";
            text2 += "p.tc, ";
            text2 += "p.base, ";
            text2 += "p.usuario, ";
            text2 += "p.usufecha, ";
            text2 += "p.usuhora, ";
            text2 += "p.imagen ";
            text2 += "FROM monedas p INNER JOIN terminaltareas t ON p.moneda = t.guid  ";
            text2 = Conversions.ToString(Operators.ConcatenateObject(Operators.ConcatenateObject(text2 + "WHERE t.tipo = '" + Conversions.ToString(nVersion) + "' AND t.mensaje = 'moneda' AND t.emisor = '", SqlQuote(terminal["terminal"])), "' "));
            text2 = text2 + "AND NOT EXISTS (SELECT 1 FROM " + text + "monedas p1 WHERE  p1.moneda = p.moneda ) ";
            text2 += "GROUP BY ";
            text2 += "p.moneda, ";
            text2 += "p.nombre, ";
            text2 += "p.descrip, ";
            text2 += "p.tc, ";
            text2 += "p.base, ";
            text2 += "p.usuario, ";
            text2 += "p.usufecha, ";
            text2 += "p.usuhora, ";
            text2 += "p.imagen";
            Console.WriteLine(text2);
            str = sql.SQLExec(text2);
            if (!Operators.CompareString(str, "Ok.", TextCompare: false).Equals(0))
            {
                dato = "Error: monedas Insert " + str;
                return dato;
            }
            // Tasks are deleted only after both the update and the insert succeed, so a failed
            // terminal keeps its tasks for the next run. The result of this delete is not checked.
            sql.SQLExec("DELETE FROM terminaltareas WHERE tipo = '" + Conversions.ToString(nVersion) + "' AND  mensaje = 'moneda' AND emisor = '" + SqlQuote(cNull(terminal["terminal"])) + "' ");
            dato = "Ok.";
        }
        catch (Exception exception)
        {
            ProjectData.SetProjectError(exception);
            Exception ex = exception;
            dato = "Error al enviar la moneda: " + ex.ToString();
            ProjectData.ClearProjectError();
        }
        return dato;
    }

    /// <summary>
    /// Returns the trimmed text of a value, or "" when calling ToString throws, for example on
    /// null.
    /// </summary>
    private string cNull(object dato)
    {
        try
        {
            return dato.ToString().Trim();
        }
        catch (Exception exception)
        {
            ProjectData.SetProjectError(exception);
            Exception ex = exception;
            string result = "";
            ProjectData.ClearProjectError();
            return result;
        }
    }

    /// <summary>
    /// Doubles single quotes so the value can sit inside a '...' SQL literal. A null value becomes
    /// "".
    /// </summary>
    private string SqlQuote(object dato)
    {
        return Convert.ToString(dato).Replace("'", "''");
    }

    /// <summary>
    /// Each call first deletes the log dated exactly ten days back. A day on which no call was made
    /// never gets its old file removed.
    /// </summary>
    public void logFile(string sData)
    {
        sData += "\r\n";
        object obj = $"{AppPath}\\Temp\\Concentrador_Moneda{DateAndTime.Now.AddDays(-10.0):yyyyMMdd}.txt";
        if (File.Exists(Conversions.ToString(obj)))
        {
            File.Delete(Conversions.ToString(obj));
        }
        object obj2 = $"{AppPath}\\Temp\\Concentrador_Moneda{DateAndTime.Now:yyyyMMdd}.txt";
        try
        {
            // A failed write is ignored so logging never stops the job, and the console line below
            // is still written.
            File.AppendAllText(Conversions.ToString(obj2), DateAndTime.Now.ToString() + " --- " + sData);
        }
        catch (Exception exception)
        {
            ProjectData.SetProjectError(exception);
            ProjectData.ClearProjectError();
        }
        Console.Write(DateAndTime.Now.ToString() + " --- " + sData);
    }
}
