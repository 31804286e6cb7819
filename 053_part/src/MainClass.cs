/*
 * Builds a yearly sales-by-month report and uploads it as an HTML blob. Main reads the first
 * cfd_datos row for cloud credentials, stops unless SQLCloud grants access, then totals completed
 * sales per month for the current year. txtData turns those rows into chart and table text for
 * cReporte, which renders the HTML. enviaHTML uploads the result, and log writes each step to a
 * daily file and the console. ConnectionString must be set before Main runs.
 */
using System;
using Microsoft.VisualBasic;


using System.Collections.Generic;
using System.Data;
using System.Data.OleDb;
using System.Data.SqlClient;

using SQLCloudV24;

public class MainClass {

    /// <summary>
    /// Must be set before Main; Main uses it for every query that passes it.
    /// </summary>
    public string ConnectionString;
    public SQLServerTools sql = new SQLServerTools();
    /// <summary>
    /// Main's outcome: stays "" when cfd_datos is empty or access is refused, otherwise becomes
    /// "Sin datos.", "Ok." or "Error.".
    /// </summary>
    public string ReturnValue = "";

    /// <summary>
    /// Base folder for log files; log writes under its Temp subfolder.
    /// </summary>
    public string AppPath = "";

    public SQLCloud sq = new SQLCloud();

    /// <summary>
    /// Holds the first cfd_datos row, which Main reads again after the report is built to name the
    /// uploaded file.
    /// </summary>
    public DataTable t;

    public MainClass() {
    }

    public void Main() {
        // An empty result skips the whole run silently and leaves ReturnValue as "".
        t = sql.SQLTable("SELECT * FROM cfd_datos", ConnectionString);

        if (t.Rows.Count == 0) {
        } else { 
            sq.StartSQLCloud(t.Rows[0]["usuarioAzure"].ToString(), t.Rows[0]["passwordazure"].ToString());
            log("Autorizado: " + sq.authorizedAccess().ToString());
            // If access is refused, Main returns before any sales query runs, so ReturnValue stays
            // "".
            if (!sq.authorizedAccess())
                return; 

            sql.SetConnection(ConnectionString);
            // DATENAME returns month names in the session language, so this controls the month
            // label in the Mes key.
            sql.Execute("Set language 'spanish'; ");

            string sSQL = "";
            sSQL += "SELECT ";
            sSQL += @"CONCAT(MONTH(f_emision),' ',LEFT(DATENAME(MONTH,f_emision),3)) AS 'Mes', ";
            // Total is importe plus impuesto per row, summed per month. Utilidad is that sum minus
            // the summed costo; for example, 1000 minus 750 gives 250.
            sSQL += "ROUND(SUM(importe + impuesto),2) AS 'Total', ";
            sSQL += "ROUND(SUM(costo), 2) As 'Costo', ";
            sSQL += "ROUND((SUM(importe+impuesto) - SUM(costo)),2) As Utilidad ";
            sSQL += "FROM ventas ";
            // Only sales dated in the server's current year are counted, which limits the result
            // to at most 12 month rows.
            sSQL += "WHERE YEAR(f_emision) =  YEAR(GETDATE()) ";
            sSQL += "AND ventas.estado = 'CO' AND (ventas.tipo_doc = 'FAC' OR ventas.tipo_doc = 'DV' OR ventas.tipo_doc = 'DEV' Or ventas.tipo_doc = 'REM') AND ventas.cierre = 0";
            sSQL += @"GROUP BY CONCAT(MONTH(f_emision),' ', LEFT(DATENAME(MONTH,f_emision),3))";
            // The key is text such as "10 oct", so rows are ordered by the month number instead.
            sSQL += @"ORDER BY MIN(MONTH(f_emision))";


            DataTable rstData = sql.SQLTable("" + sSQL, ConnectionString);

            if (rstData.Rows.Count == 0) {
                ReturnValue = "Sin datos.";
                log("Sin datos");
            } else {
                DataTable rstConfig;

                string txtDatos = txtData(rstData);

                cReporte reporte = new cReporte();
                // If econfig has no rows, a fixed title is used; otherwise the company name comes
                // from its first row.
                rstConfig = sql.SQLTable("SELECT * FROM econfig");
                if (rstConfig.Rows.Count == 0)
                    reporte.Titulo = "FenriBex POS 20";
                else {
                    reporte.Titulo = rstConfig.Rows[0]["empresa"].ToString();
                }
                reporte.Titulo2 = "Ventas del mes actual " + DateTime.Now.Year;


                // The sums run over the monthly rows. The result is DBNull when no value can be
                // summed, and the else branch then shows zero stats.
                object Total = rstData.Compute("SUM(Total)", string.Empty);
                object Costo = rstData.Compute("SUM(Costo)", string.Empty);

                if (!Total.Equals(DBNull.Value) & !Costo.Equals(DBNull.Value)) {
                    decimal iUtilidad = Convert.ToDecimal(Total) - Convert.ToDecimal(Costo);
                    // This is a margin over Total. With Total 1000 and Costo 750, it is 250 / 1000
                    // = 0.25, which the "0.00%" format shows as "25.00%".
                    decimal iPorcUtilidad = (Convert.ToDecimal(Total) - Convert.ToDecimal(Costo)) / Convert.ToDecimal(Total);
                    // C2 uses the current culture's currency symbol and two decimals.
                    reporte.AddStat("Total $", decimal.Parse(Total.ToString()).ToString("C2"), "");
                    reporte.AddStat("Costo $", decimal.Parse(Costo.ToString()).ToString("C2"), "");
                    reporte.AddStat("Utilidad $", iUtilidad.ToString("C2"), iPorcUtilidad.ToString("0.00%"));
                } else
                {
                    reporte.AddStat("Total $", "$0.00", "");
                    reporte.AddStat("Costo $", "$0.00", "");
                    reporte.AddStat("Utilidad $", "$0.00", "100.00%");
                }
                

                reporte.StatsResponsive = true;

                List<Object> formatoEstadistica;

                formatoEstadistica = new List<Object>();
                // The first element of each list is the stat index in AddStat order: 0 Total, 1
                // Costo, 2 Utilidad. The last list applies a percentage formatter to stat 2's
                // description.
                formatoEstadistica.AddRange(new Object[] { 0, "StatValue", "currencyFormatter", "Direct", 1 });
                reporte.StatsRelations.Add(formatoEstadistica);

                formatoEstadistica = new List<Object>();
                formatoEstadistica.AddRange(new Object[] { 1, "StatValue", "currencyFormatter", "Direct", 2 });
                reporte.StatsRelations.Add(formatoEstadistica);

                formatoEstadistica = new List<Object>();
                formatoEstadistica.AddRange(new Object[] { 2, "StatValue", "currencyFormatter", "Direct", 3 });
                reporte.StatsRelations.Add(formatoEstadistica);

                formatoEstadistica = new List<Object>();
                formatoEstadistica.AddRange(new Object[] { 2, "StatDesc", "percentageFormatter", "Relation", 1, 3 });
                reporte.StatsRelations.Add(formatoEstadistica);


                List<string> tblClass;

                tblClass = new List<string>();
                tblClass.Add("text-right");
                // Keys 1 to 3 are the Total, Costo and Utilidad columns of rstData. They are
                // right-aligned and currency-formatted, and column 0 (Mes) is left as it is.
                reporte.tableProperties.Add(1, tblClass);
                tblClass = new List<string>();
                tblClass.Add("text-right");
                reporte.tableProperties.Add(2, tblClass);
                tblClass = new List<string>();
                tblClass.Add("text-right");
                reporte.tableProperties.Add(3, tblClass);

                reporte.tableFormat.Add(1, "currencyFormatter");
                reporte.tableFormat.Add(2, "currencyFormatter");
                reporte.tableFormat.Add(3, "currencyFormatter");

                reporte.sDivEnc = "";
                reporte.iDivEncAncho = 0;

                reporte.sDivPie = "";
                reporte.iDivPieAncho = 0;

                reporte.txtDatos = txtDatos;

                reporte.bChart = true;
                reporte.bIs3D = false;

                reporte.iChartAnchoDiv = 400;
                reporte.iChartAncho = 400;
                reporte.iChartAlto = 300;

                reporte.sType = "ColumnChart";
                reporte.sLegend = "none";

                // Chart columns 0 to 2 are Mes, Total and Costo. The two chart filters below act
                // on Total (1) and Utilidad (3).
                reporte.iChartColX = "0,1,2";

                reporte.bChartFilter1 = true;
                reporte.iChartfilterColIndex1 = 1;
                reporte.iChartfilterLabelIndex1 = "Venta:";

                reporte.bChartFilter2 = true;
                reporte.iChartfilterColIndex2 = 3;
                reporte.iChartfilterLabelIndex2 = "Utilidad:";


                reporte.bTable = true;
                reporte.iTableAncho = 350;

                reporte.bTableFilter1 = true;
                reporte.bTableAllowMultiple1 = true;
                // The table filter works on column 0, the month key, and allows several months to
                // be chosen.
                reporte.iTablefilterColIndex1 = 0;
                reporte.iTablefilterLabelIndex1 = "Mes:";

                reporte.bTableFilter2 = false;
                reporte.bTableAllowMultiple2 = true;
                reporte.iTablefilterColIndex2 = 4;
                reporte.iTablefilterLabelIndex2 = "";

                string strReporte = reporte.GeneraReporte();

                // A failed upload sets "Error."; "Ok." is set only after the upload succeeds.
                try {
                    // The file name is built from a fixed prefix plus the areadenegocio value of
                    // the first cfd_datos row. Any exception from the upload is caught just below.
                    enviaHTML("WR_VENTAS_VENTASXMES" + t.Rows[0]["areadenegocio"] + ".html", strReporte);
                    ReturnValue = "Ok.";
                } catch (Exception ex) {
                    ReturnValue = "Error.";
                    log("Error: " + ex.ToString());
                }

                log("Terminado!!!");
            }
        }
    }


    public void enviaHTML(string strName, string strHTML) {
        Console.WriteLine(strHTML);
        // The string returned by the blob call is not checked, only logged, so the outcome
        // reported here depends on whether an exception is thrown.
        string s = sq.SetDescriptionCloudBlob("" + strName, "" + strHTML, "Ventas por mes");

        log("SetBlob: " + s);

    }

    public void log(string sData) {
        sData = sData + "\r\n";
        // The file name carries an eight-digit year-month-day stamp, so each day appends to its
        // own file.
        object sFileName = string.Format("{0}\\Temp\\WR_flujo{1:yyyyMMdd}.txt", AppPath, DateAndTime.Now);

        try {
            // A failed file write is swallowed, so the console line below is still written.
            System.IO.File.AppendAllText(sFileName.ToString(), DateAndTime.Now.ToString() + " --- " + sData);
        }  catch (Exception ex) {
        }
        Console.Write(DateAndTime.Now.ToString() + " --- " + sData);
    }


    /// <summary>
    /// Builds text of the form "([['Mes','Total',...],['1 ene',120.5,...],\r\n...]);", with a
    /// header row of column names followed by one row per record. Rows are separated by commas, and
    /// the last row has none.
    /// </summary>
    public string txtData(DataTable rstDatos) {


        string txt = "([";
        txt = txt + "[";

        int iCol = 0;
        foreach (DataColumn col in rstDatos.Columns) {
            iCol++;
            txt = txt + "'" + col.ColumnName + "'";
            if (iCol < rstDatos.Columns.Count)
                txt = txt + ",";
        }
        txt = txt + "],";

        string sCell;
        int iCols;
        int iFila = 0;
        foreach (DataRow row in rstDatos.Rows) {
            iFila = iFila + 1;
            sCell = "[";
            iCols = 0;
            foreach (DataColumn col in rstDatos.Columns) {
                iCols = iCols + 1;
				// Each row text starts as "[" and gets a second "[" here. The Substring(1) at the
				// end drops the first one, so a row comes out as "['1 ene',120.5]".
				if (iCols == 1) sCell += "["; 
				// Numeric columns are written without quotes. Date columns keep only the first 10
				// characters of their text, and all other values are quoted with single quotes
				// escaped.
				if (col.DataType.ToString() == "System.Double" || col.DataType.ToString() == "System.Decimal" || col.DataType.ToString() == "System.Integer")
					sCell += row[col.ColumnName];
				else if (col.DataType.ToString() == "System.DateTime")
					sCell = sCell + "'" + row[col.ColumnName].ToString().Replace("'", "\\'").Substring(0, 10) + "'";
				else {
						// An empty value has nothing to escape and becomes ''.
						if (row[col.ColumnName].ToString() != "") 	
						sCell = sCell + "'" + row[col.ColumnName].ToString().Replace("'", "\\'") + "'";
					else {
						sCell = sCell + "'" + row[col.ColumnName].ToString() + "'";
					}
                }
                if (iCols < rstDatos.Columns.Count)
                    sCell = sCell + ",";
            }
            sCell = sCell + "]";
            if (iFila < rstDatos.Rows.Count)
                sCell = sCell + ",";
            txt = txt + sCell.Substring(1) + "\r\n";
        }
        txt = txt + "]);";

        return txt;
    }

}
