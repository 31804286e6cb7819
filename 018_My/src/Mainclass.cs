/*
 * Pushes rows of the local concxc table to every database listed in terminales, using linked
 * servers. Main sets the shared sql connection and then calls EnviaFPago(). That method takes a
 * new version number from TraeSiguiente, stamps the pending 'FPago' rows in terminaltareas with
 * it, and loops over the terminals. For each terminal it calls the per-terminal overload and
 * writes the result to that terminal's status column. ConnectionString and AppPath must be
 * assigned before Main runs.
 */
using System;
using Microsoft.VisualBasic.CompilerServices;
using Microsoft.VisualBasic;
using SQLCloudV24;
using System.IO;
using System.Data;
using System.Data.SqlClient;

public class MainClass
{
	public string ConnectionString = "";
	/// <summary>
	/// The one helper that every method queries through. The Reset, CreateUpdate, AddField and Exec
	/// sequence builds its statement inside this object, so those calls must not interleave.
	/// </summary>
	public SQLCloudV24.SQLServerTools sql = new SQLCloudV24.SQLServerTools();
	/// <summary>
	/// Root folder for the Temp log files that logFile writes and prunes.
	/// </summary>
	public string AppPath = "";
	private SQLServerTools sql_terminal = new SQLCloudV24.SQLServerTools();
	public string uid = "";
	public SQLCloudV24.GlobalFunctions gf = new SQLCloudV24.GlobalFunctions();
	public void Main()
	{
		try
		{
			// Must come before any query, including the one inside TraeSiguiente.
			sql.SetConnection(ConnectionString);
			logFile("Inicia SERVICIOMONEDA");
			EnviaFPago();
			logFile("Fin del SERVICIOMONEDA");
		}
		catch (Exception ex)
		{
			// Errors are logged and swallowed, so the caller always sees a normal return.
			Microsoft.VisualBasic.CompilerServices.ProjectData.SetProjectError(ex);
			logFile("Error: " + ex.ToString());
			ProjectData.ClearProjectError();
		}
	}//Main

	/// <summary>
	/// Returns the next counter value for a key. A stored 41 is written back as 42 and 42 is
	/// returned. A key with no row is inserted as 1 and 1 is returned. Any exception yields 0. The
	/// read and the write are separate statements.
	/// </summary>
	public int TraeSiguiente(string sDato)
	{
		int TraeSiguienteRet = default;

		int nSec = 0;
		DataTable dt;
		try
		{
			dt = sql.SQLTable("SELECT consec FROM consec WHERE dato = '" + sqlText(sDato) + "'");
			if (dt.Rows.Count > 0)
			{
				// The late-bound add accepts whatever numeric type the column returns before the
				// value is converted to int.
				nSec = Conversions.ToInteger(Operators.AddObject(dt.Rows[0]["consec"], 1));
				sql.SQLExec("UPDATE consec SET consec = " + Conversions.ToString(nSec) + " WHERE dato = '" + sqlText(sDato) + "'");
				TraeSiguienteRet = nSec;
				return TraeSiguienteRet;
			}
			else
			{
				sql.SQLExec("INSERT INTO consec (consec, dato) VALUES (1, '" + sqlText(sDato) + "')");
				TraeSiguienteRet = 1;
			}
		}
		catch (Exception exSQL)
		{
			Microsoft.VisualBasic.CompilerServices.ProjectData.SetProjectError(exSQL);
			TraeSiguienteRet = 0;
			ProjectData.ClearProjectError();
		}
		return TraeSiguienteRet;
	}//TraeSiguiente

	public void EnviaFPago()
	{
		int nVersion = 0;
		string msg;

		try
		{
			msg = "";
			// Declared as object, so Rows and Dispose are reached through late binding.
			object terminales = sql.SQLTable("SELECT * FROM terminales");

			nVersion = TraeSiguiente("vConcxc");
			// Every 'FPago' task gets the new version as its tipo, and the helper's result text is
			// logged.
			logFile("Creando version: " + sql.SQLExec("UPDATE terminaltareas SET tipo = '" + Conversions.ToString(nVersion) + "' WHERE mensaje = 'FPago'"));

			string sQuery = "UPDATE terminaltareas SET ";
			sQuery = sQuery + "tipo = '0' ";
			// Tasks whose guid is not a concxc.clave_com are reset to '0'. The per-terminal
			// overload filters on tipo = version, so it skips these tasks.
			sQuery = sQuery + " WHERE mensaje = 'FPago' AND guid NOT IN (SELECT clave_com FROM concxc )";
			Console.WriteLine(sQuery);
			logFile("Creando version a cero: " + sql.SQLExec(sQuery));

			foreach (DataRow row_terminal in (System.Collections.IEnumerable)NewLateBinding.LateGet(terminales, null, "Rows", new object[0], null, null, null))
			{
				// The per-terminal try lets the loop continue past a failing terminal.
				try
				{
					msg = EnviaFPago(nVersion, row_terminal);
					logFile(msg);
					sql.Reset();
					sql.CreateUpdate("terminales", "terminal = '" + sqlText(row_terminal["terminal"]) + "'");
					// Every error string the overload returns starts with "Error". Success also
					// records the contact time.
					if (msg.StartsWith("Error"))
						sql.AddField("status", msg);
					else
					{
						sql.AddField("status", "Ok.");
						sql.AddField("ultimocontacto", DateAndTime.Now.ToString("yyy-MM-dd HH:mm:ss"));
					}
					sql.Exec();
				}
				catch (Exception exSQL)
				{
					// If the status write fails, this block makes a second attempt that stores the
					// exception text.
					Microsoft.VisualBasic.CompilerServices.ProjectData.SetProjectError(exSQL);
					sql.Reset();
					sql.CreateUpdate("terminales", "terminal = '" + sqlText(row_terminal["terminal"]) + "'");
					sql.AddField("status", "Error: " + exSQL.ToString());
					sql.Exec();
					logFile("Error: " + exSQL.ToString());
					ProjectData.ClearProjectError();
				}
			}//While
			NewLateBinding.LateCall(terminales, null, "Dispose", new object[0], null, null, null, true);

		}
		catch (Exception exSQL)
		{
			Microsoft.VisualBasic.CompilerServices.ProjectData.SetProjectError(exSQL);
			logFile("Error al subir la forma de pago: " + exSQL.ToString());
			ProjectData.ClearProjectError();
		}
		return;
	}//EnviaFPago
	/// <summary>
	/// Sends the tasks for one terminal and returns "Ok." or an error string. The caller keys on
	/// that text, so it never throws.
	/// </summary>
	public string EnviaFPago(int nVersion, DataRow terminal)
	{
		string EnviaFPagoRet = default;

		DataTable dtTemp;

		string sServer;
		string sQuery;
		string dbterm;
		SqlConnection cnTemp;

		try
		{
			sServer = "";

			// TOP 1 only tests whether this terminal has work. With no work it returns "Ok."
			// without connecting.
			dtTemp = sql.SQLTable("SELECT TOP 1 * FROM terminaltareas WHERE  tipo = '" + Conversions.ToString(nVersion) + "' AND mensaje = 'FPago' AND emisor = '" + sqlText(cNull(terminal["terminal"])) + "'");
			if (dtTemp.Rows.Count == 0)
			{
				dtTemp.Dispose();
				EnviaFPagoRet = "Ok.";

				return EnviaFPagoRet;
			}

			sServer = "Data Source=" + terminal["data_source"] + ";Initial Catalog=" + terminal["initial_catalog"] + ";User ID=" + terminal["user_id"] + ";Password=" + terminal["password"] + ";Persist Security Info=True";
			logFile(Conversions.ToString(terminal["terminal"]));
			Console.WriteLine("Data Source=" + terminal["data_source"] + ";Initial Catalog=" + terminal["initial_catalog"] + ";User ID=" + terminal["user_id"]);
			cnTemp = new SqlConnection(sServer);
			try
			{ //Chequear si la conexion al MSSQL es posible

				// Open throws if the terminal is unreachable. The outer catch then returns an
				// error before any linked server or data step runs.
				cnTemp.Open();
				cnTemp.Close();
				cnTemp.Dispose();
			}
			finally
			{
				if (cnTemp != null) cnTemp.Dispose();
			}
			// The linked server and its login, taken from the terminal's own row, are created only
			// when sys.servers has no entry with that name.
			dtTemp = sql.SQLTable("SELECT 1 FROM sys.servers WHERE name = '" + sqlText(cNull(terminal["terminal"])) + "'");
			if (dtTemp.Rows.Count == 0)
			{
				logFile(sql.SQLExec("EXEC sp_addlinkedserver @server='" + sqlText(cNull(terminal["terminal"])) + "', @srvproduct='', @provider='SQLNCLI', @datasrc='" + sqlText(cNull(terminal["data_source"])) + "';"));
				logFile(sql.SQLExec("EXEC sp_addlinkedsrvlogin @rmtsrvname='" + sqlText(cNull(terminal["terminal"])) + "', @useself='false',@rmtuser='" + sqlText(cNull(terminal["user_id"])) + "',@rmtpassword='" + sqlText(cNull(terminal["password"])) + "';"));
			}
			dtTemp.Dispose();
			// AGREGA REGISTROS

			dbterm = "[" + sqlName(cNull(terminal["terminal"])) + "].[" + sqlName(cNull(terminal["initial_catalog"])) + "].dbo.";
			// dbterm is a "[server].[catalog].dbo." prefix. sqlName doubles ']', so a terminal
			// named T]1 becomes [T]]1].
			sQuery = "UPDATE " + dbterm + "concxc SET ";
			sQuery = sQuery + "descrip = p.descrip, ";
			sQuery = sQuery + "tipo_cxc = p.tipo_cxc, ";
			sQuery = sQuery + "fijo = p.fijo, ";
			sQuery = sQuery + "ingreso = p.ingreso, ";
			sQuery = sQuery + "solicitarcuenta = p.solicitarcuenta, ";
			sQuery = sQuery + "formato = p.formato, ";
			sQuery = sQuery + "comision = p.comision, ";
			sQuery = sQuery + "imagen = p.imagen, ";
			sQuery = sQuery + "usuario = p.usuario, ";
			sQuery = sQuery + "usufecha = p.usufecha, ";
			sQuery = sQuery + "usuhora = p.usuhora, ";
			sQuery = sQuery + "vista = p.vista, ";
			sQuery = sQuery + "Orden = p.Orden, ";
			sQuery = sQuery + "nControl = p.nControl ";
			sQuery = sQuery + "FROM concxc p INNER JOIN( SELECT distinct t.guid FROM terminaltareas t ";
			// DISTINCT stops duplicate task rows for one guid from joining a concxc row more than
			// once.
			sQuery = sQuery + "WHERE tipo = '" + Conversions.ToString(nVersion) + "' AND mensaje = 'FPago' AND emisor = '" + sqlText(terminal["terminal"]) + "') As t2 ";
			sQuery = sQuery + "ON p.clave_con = t2.guid  ";
			// This inner join limits the UPDATE to rows already present on the terminal. The
			// INSERT below handles the rest.
			sQuery = sQuery + "INNER JOIN " + dbterm + "concxc AS p2 ON p.clave_con = p2.clave_con  ";
			Console.WriteLine(sQuery);
			string temp = sql.SQLExec(sQuery);
			// A binary comparison, so only the exact text "Ok." counts as success. Anything else
			// is passed back as the error.
			if (Operators.CompareString(temp, "Ok.", false) != 0)
			{
				EnviaFPagoRet = "Error: concxc Update " + temp;
				return EnviaFPagoRet;
			}

			// Copies concxc rows that have tasks but are absent remotely. GROUP BY over all
			// columns collapses rows repeated by multiple task rows.
			sQuery = "INSERT INTO " + dbterm + "concxc( ";
			sQuery = sQuery + "clave_con, ";
			sQuery = sQuery + "descrip, ";
			sQuery = sQuery + "tipo_cxc, ";
			sQuery = sQuery + "fijo, ";
			sQuery = sQuery + "ingreso, ";
			sQuery = sQuery + "solicitarcuenta, ";
			sQuery = sQuery + "formato, ";
			sQuery = sQuery + "comision, ";
			sQuery = sQuery + "imagen, ";
			sQuery = sQuery + "usuario, ";
			sQuery = sQuery + "usufecha, ";
			sQuery = sQuery + "usuhora, ";
			sQuery = sQuery + "vista, ";
			sQuery = sQuery + "Orden, ";
			sQuery = sQuery + "nControl ";
			sQuery = sQuery + ") ";
			sQuery = sQuery + "SELECT ";
			sQuery = sQuery + "p.clave_con, ";
			sQuery = sQuery + "p.descrip, ";
			sQuery = sQuery + "p.tipo_cxc, ";
			sQuery = sQuery + "p.fijo, ";
			sQuery = sQuery + "p.ingreso, ";
			sQuery = sQuery + "p.solicitarcuenta, ";
			sQuery = sQuery + "p.formato, ";
			sQuery = sQuery + "p.comision, ";
			sQuery = sQuery + "p.imagen, ";
			sQuery = sQuery + "p.usuario, ";
			sQuery = sQuery + "p.usufecha, ";
			sQuery = sQuery + "p.usuhora, ";
			sQuery = sQuery + "p.vista, ";
			sQuery = sQuery + "p.Orden, ";
			sQuery = sQuery + "p.nControl ";
			sQuery = sQuery + "FROM concxc p INNER JOIN terminaltareas t ON p.clave_con = t.guid  ";
			sQuery = sQuery + "WHERE t.tipo = '" + Conversions.ToString(nVersion) + "' AND t.mensaje = 'FPago' AND t.emisor = '" + sqlText(terminal["terminal"]) + "' ";
			// NOT EXISTS skips the rows the UPDATE just refreshed, so the two statements together
			// act as an upsert.
			sQuery = sQuery + "AND NOT EXISTS (SELECT 1 FROM " + dbterm + "concxc p1 WHERE  p1.clave_con = p.clave_con ) ";
			sQuery = sQuery + "GROUP BY ";
			sQuery = sQuery + "p.clave_con, ";
			sQuery = sQuery + "p.descrip, ";
			sQuery = sQuery + "p.tipo_cxc, ";
			sQuery = sQuery + "p.fijo, ";
			sQuery = sQuery + "p.ingreso, ";
			sQuery = sQuery + "p.solicitarcuenta, ";
			sQuery = sQuery + "p.formato, ";
			sQuery = sQuery + "p.comision, ";
			sQuery = sQuery + "p.imagen, ";
			sQuery = sQuery + "p.usuario, ";
			sQuery = sQuery + "p.usufecha, ";
			sQuery = sQuery + "p.usuhora, ";
			sQuery = sQuery + "p.vista, ";
			sQuery = sQuery + "p.Orden, ";
			sQuery = sQuery + "p.nControl ";

			Console.WriteLine(sQuery);
			temp = sql.SQLExec(sQuery);
			if (Operators.CompareString(temp, "Ok.", false) != 0)
			{
				EnviaFPagoRet = "Error: monedas Insert " + temp;
				return EnviaFPagoRet;
			}

			// Tasks are deleted only after both statements succeed. After an early error return
			// they stay in place, and the next run re-stamps them with a new version and retries
			// them.
			sql.SQLExec("DELETE FROM terminaltareas WHERE tipo = '" + Conversions.ToString(nVersion) + "' AND  mensaje = 'FPago' AND emisor = '" + sqlText(cNull(terminal["terminal"])) + "' ");
			EnviaFPagoRet = "Ok.";

		}
		catch (Exception exSQL)
		{
			Microsoft.VisualBasic.CompilerServices.ProjectData.SetProjectError(exSQL);
			EnviaFPagoRet = "Error al enviar la forma de pago: " + exSQL.ToString();
			ProjectData.ClearProjectError();
		}
		return EnviaFPagoRet;
	}//EnviaFPago

	/// <summary>
	/// Returns the trimmed text of a value. A null makes ToString throw, and the catch turns that
	/// into "".
	/// </summary>
	private string cNull(object dato)
	{
		string cNullRet = default;

		try
		{
			cNullRet = dato.ToString().Trim();
		}
		catch (Exception ex)
		{
			Microsoft.VisualBasic.CompilerServices.ProjectData.SetProjectError(ex);
			cNullRet = "";
			ProjectData.ClearProjectError();
		}
		return cNullRet;
	}//cNull

	/// <summary>
	/// Doubles single quotes for use inside a quoted SQL literal, so O'Neil becomes O''Neil.
	/// </summary>
	private string sqlText(object dato)
	{
		return Convert.ToString(dato).Replace("'", "''");
	}//sqlText

	/// <summary>
	/// Doubles ']' for use inside a bracketed identifier, and treats null as "".
	/// </summary>
	private string sqlName(string dato)
	{
		return (dato ?? "").Replace("]", "]]");
	}//sqlName


	/// <summary>
	/// Appends a timestamped line to the current day's file and echoes it to the console. Each call
	/// first deletes the file from exactly ten days earlier, so on 20 March it removes the 10 March
	/// file. Files from days it skips are never removed.
	/// </summary>
	public void logFile(string sData)
	{
		object f;

		sData += "\r\n";

		// Must match the name format used for the current file.
		object delFilePath = string.Format(@"{0}\Temp\Concentrador_FPago{1:yyyyMMdd}.txt", AppPath, DateAndTime.Now.AddDays(-10d));
		if (File.Exists(Conversions.ToString(delFilePath)))
			File.Delete(Conversions.ToString(delFilePath));

		// AGREGOS LA LINEA AL ARCHIVO
		f = string.Format(@"{0}\Temp\Concentrador_FPago{1:yyyyMMdd}.txt", AppPath, DateAndTime.Now);

		// A failed append is ignored, and the console still gets the line.
		try
		{
			File.AppendAllText(Conversions.ToString(f), DateAndTime.Now.ToString() + " --- " + sData);
		}
		catch (Exception ex)
		{
			Microsoft.VisualBasic.CompilerServices.ProjectData.SetProjectError(ex);
			ProjectData.ClearProjectError();
		}
		Console.Write(DateAndTime.Now.ToString() + " --- " + sData);
	}//logFile
}
