/*
 * Fills and outputs an order report. Main reads its settings from the "?Name=Value" text in
 * MyParameters through ObtieneParametro, loads a layout into a late-bound ReportesCLOUD object and
 * checks the order row through GlobalFunctions.SQLTable. It then binds four named queries and
 * either shows or prints the report. Failures go out as a "?Mensaje=..." parameter string to
 * EjecutaNetScript, which looks up a stored script by name in formatosdelta and runs it through a
 * COM tools object. ConnectionString and AppPath are shared state: a call that takes them by
 * reference can write a new value back into these fields, and later calls use it.
 */
using System;
using System.Data;
using System.Globalization;
using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;

public class MainClass
{
    /// <summary>
    /// Late-bound object whose SQLTable method runs a query; Main and EjecutaNetScript treat a null
    /// result as no rows.
    /// </summary>
    public object GlobalFunctions;
    /// <summary>
    /// Passed into each query call and copied back when the callee takes it by reference, so a
    /// value changed by one call is used by the next.
    /// </summary>
    public string ConnectionString;
    /// <summary>
    /// Parameter text of the form "?Name=Value?Name2=Value2", read by ObtieneParametro.
    /// </summary>
    public string MyParameters;
    /// <summary>
    /// Base folder for the report layout path; it is also passed to RunAssembly, which may replace
    /// it.
    /// </summary>
    public string AppPath;
    public string sEmpresa;
    public string sUsuario;
    public string sNombre;
    public string sEstacion;
    public string sPorPantalla;
    public string sImpresora;
    public string sIdDocumento;
    public string sTotalLetra;

    public MainClass()
    {
        // With these empty, ObtieneParametro returns "" for every name and the layout path becomes
        // "\mrt\Ordenv24.mrt" until the caller fills them in.
        MyParameters = "";
        AppPath = "";
    }

    public void Main()
    {
        object oReports;
        object fromDs;
        object valor;
        object[] args;
        bool[] copyBack;

        oReports = new SQLCloudV24.ReportesCLOUD();

        // Each lookup ignores case and yields "" for an absent name, so a missing IdDocumento
        // becomes order 0 below.
        sEmpresa = ObtieneParametro("Empresa");
        sUsuario = ObtieneParametro("Usuario");
        sNombre = ObtieneParametro("Nombre");
        sEstacion = ObtieneParametro("Estacion");
        sPorPantalla = ObtieneParametro("PorPantalla");
        sImpresora = ObtieneParametro("Impresora");
        sIdDocumento = ObtieneParametro("IdDocumento");
        sTotalLetra = ObtieneParametro("TotalLetra");

        // The layout must be loaded before limpiaDatos and the ReportQuery calls fill its data
        // sources.
        NewLateBinding.LateCall(
            oReports,
            null,
            "LoadReport",
            new object[] { AppPath + @"\mrt\Ordenv24.mrt" },
            null,
            null,
            null,
            true
        );

        // Val keeps only the leading number, so "125abc" gives 125 and "" gives 0. Invariant
        // formatting keeps a '.' decimal separator in any culture.
        args = new object[] {
            "SELECT * FROM orden WHERE orden = " + Conversion.Val(sIdDocumento).ToString(CultureInfo.InvariantCulture),
            ConnectionString
        };
        // The true flag lets SQLTable take ConnectionString by reference; after the call the flag
        // says whether it did, and only then is the field overwritten.
        copyBack = new bool[] { false, true };
        object dsTemp = NewLateBinding.LateGet(
            GlobalFunctions,
            null,
            "SQLTable",
            args, null, null, copyBack);
        if (copyBack[1]) ConnectionString = Conversions.ToString(args[1]);
        // A null result casts to null, while a result of any other non-DataTable type throws here.
        DataTable ds=((DataTable)dsTemp);
        // Without an order row there is nothing to print, so the user gets an error through the
        // MENSAJE script and no report is shown.
        if (ds == null || ds.Rows.Count == 0)
        {
            EjecutaNetScript("MENSAJE", "", sUsuario, sEstacion, true,
                "?Mensaje=Error, no se puede mostrar el reporte?Imagen=4?Titulo=FenriBex POS");
            return;
        }


        // Clears data left from any earlier run before the four data sources are bound.
        NewLateBinding.LateCall(
            oReports,
            null,
            "limpiaDatos",
            new object[] { },
            null,
            null,
            null,
            true
        );

        // The first argument names the report data source the query fills; the order number comes
        // from the row just read, trimmed.
        args = new object[] {
            "encabezado",
            "SELECT * FROM orden WHERE orden = " + ds.Rows[0]["orden"].ToString().Trim(),
            ConnectionString
        };
        copyBack = new bool[] { false, false, true };
        fromDs = NewLateBinding.LateGet(
            oReports,
            null,
            "ReportQuery",
            args, null, null, copyBack);
        if (copyBack[2]) ConnectionString = Conversions.ToString(args[2]);

        // valor is overwritten after every ReportQuery, so only the DatosEmpresa result reaches
        // the "Ok." check.
        valor = fromDs;

        args = new object[] {
            "partidas",
            "SELECT * FROM ordpar WHERE orden =" + ds.Rows[0]["orden"].ToString().Trim(),
            ConnectionString
        };
        copyBack = new bool[] { false, false, true };
        fromDs = NewLateBinding.LateGet(
            oReports,
            null,
            "ReportQuery",
            args, null, null, copyBack);
        if (copyBack[2]) ConnectionString = Conversions.ToString(args[2]);

        valor = fromDs;

        // Single quotes in the proveedor value are doubled so it stays inside the SQL literal,
        // e.g. A'B becomes A''B.
        args = new object[] {
            "proveedor",
            "SELECT * FROM proveed WHERE proveedor = '" +
            ds.Rows[0]["proveedor"].ToString().Trim().Replace("'", "''") + "'",
            ConnectionString
        };
        copyBack = new bool[] { false, false, true };
        fromDs = NewLateBinding.LateGet(
            oReports,
            null,
            "ReportQuery",
            args, null, null, copyBack);
        if (copyBack[2]) ConnectionString = Conversions.ToString(args[2]);

        valor = fromDs;

        args = new object[] {
            "DatosEmpresa",
            "SELECT direccion1, telefonos, cp, web, email FROM econfig",
            ConnectionString
        };
        copyBack = new bool[] { false, false, true };
        fromDs = NewLateBinding.LateGet(
            oReports,
            null,
            "ReportQuery",
            args, null, null, copyBack);
        if (copyBack[2]) ConnectionString = Conversions.ToString(args[2]);

        valor = fromDs;

        // Runs after all four sources are loaded and before the variables are added.
        NewLateBinding.LateCall(
            oReports,
            null,
            "SincronizaDatos",
            new object[] { },
            null,
            null,
            null,
            true
        );

        // Binary comparison, so only the exact text "Ok." passes; "ok." or any other text goes to
        // the error branch.
        if (Operators.ConditionalCompareObjectEqual(valor, "Ok.", false))
        {
            args = new object[] {
                "Empresa",
                sEmpresa
            };
            copyBack = new bool[] { false, true };
            NewLateBinding.LateCall(
                oReports,
                null,
                "AddVariable",
                args, null, null, copyBack, true);
            if (copyBack[1]) sEmpresa = Conversions.ToString(args[1]);

            args = new object[] {
                "Usuario",
                sUsuario
            };
            copyBack = new bool[] { false, true };
            NewLateBinding.LateCall(
                oReports,
                null,
                "AddVariable",
                args, null, null, copyBack, true);
            if (copyBack[1]) sUsuario = Conversions.ToString(args[1]);

            args = new object[] {
                "totalConLetra",
                sTotalLetra
            };
            copyBack = new bool[] { false, true };
            NewLateBinding.LateCall(
                oReports,
                null,
                "AddVariable",
                args, null, null, copyBack, true);
            if (copyBack[1]) sTotalLetra = Conversions.ToString(args[1]);

            // A nonzero PorPantalla such as "1" shows the report on screen. Otherwise a non-empty
            // Impresora, e.g. PorPantalla "0" with printer "X", prints to that printer, and with
            // both empty the report is shown on screen.
            if (Conversion.Val(sPorPantalla) != 0)
            {
                NewLateBinding.LateCall(
                    oReports,
                    null,
                    "ShowReport",
                    new object[] { },
                    null,
                    null,
                    null,
                    true);
            }
            else
            {
                if (Operators.CompareString(sImpresora, "", false) != 0)
                {
                    // Only the printer name may be copied back; the second argument is always
                    // false.
                    args = new object[] { sImpresora, false };
                    copyBack = new bool[] { true, false };
                    NewLateBinding.LateCall(
                        oReports,
                        null,
                        "PrintReport",
                        args,
                        null,
                        null,
                        copyBack,
                        true);
                    if (copyBack[0]) sImpresora = Conversions.ToString(args[0]);
                }
                else
                {
                    NewLateBinding.LateCall(
                        oReports,
                        null,
                        "ShowReport",
                        new object[] { },
                        null,
                        null,
                        null,
                        true);
                }
            }
        }
        else
        {
            // The last ReportQuery text is placed after the message so the user sees why the
            // report failed, ahead of the ?Imagen and ?Titulo pairs.
            EjecutaNetScript(
                "MENSAJE",
                "",
                sUsuario,
                sEstacion,
                true,
                Conversions.ToString(
                    Operators.ConcatenateObject(
                        Operators.ConcatenateObject(
                            "?Mensaje=Error, no se puede mostrar el reporte\r\n\r\n",
                            valor
                        ),
                        "?Imagen=4?Titulo=FenriBex POS"
                    )
                )
            );
        }
    }

    /// <summary>
    /// Finds a name in MyParameters and returns its value. With "?Empresa=01?Usuario=ADMIN",
    /// "usuario" first reads "Empresa", skips to "?Usuario=ADMIN", matches and returns "ADMIN";
    /// "Empresa" returns "01"; an unknown name returns "".
    /// </summary>
    public string ObtieneParametro(string strParametro)
    {
        bool blnParametro;
        int intPos;
        int intPos1;
        string strTmp;
        string strRegreso;

        strRegreso = MyParameters;
        blnParametro = true;

        if (Operators.CompareString(MyParameters, "", false) == 0)
            return "";

        while (blnParametro)
        {
            intPos = strRegreso.IndexOf("?");
            intPos1 = strRegreso.IndexOf("=");

            if (intPos >= 0 & intPos1 >= 0)
            {
                // Mid is 1-based: intPos + 2 skips the '?'. Length intPos1 - 1 equals the name
                // length only while '?' is the first character, which the else branch keeps true
                // by trimming to the next '?'.
                strTmp = Strings.Mid(strRegreso, intPos + 2, intPos1 - 1);

                if (Operators.CompareString(Strings.UCase(strTmp), Strings.UCase(strParametro), false) == 0)
                {
                    blnParametro = false;
                    // intPos1 + 2 is the 1-based position just after '='; the value then runs to
                    // the next '?' or to the end of the text.
                    intPos = intPos1 + 2;
                    strRegreso = Strings.Mid(strRegreso, intPos);

                    intPos1 = strRegreso.IndexOf("?");
                    if (intPos1 >= 0)
                        strRegreso = Strings.Mid(strRegreso, 1, intPos1);
                }
                else
                {
                    // Skips past the '=' of the unmatched pair, then realigns on the next '?' so
                    // the next pass starts with a name again.
                    strRegreso = Strings.Mid(strRegreso, intPos1 + 2);
                    intPos = strRegreso.IndexOf("?");
                    intPos1 = strRegreso.IndexOf("=");

                    if (intPos >= 0 & intPos1 >= 0)
                        strRegreso = Strings.Mid(strRegreso, intPos + 1);
                    else
                    {
                        // No pair remains after the unmatched one, so the name is absent and "" is
                        // returned.
                        blnParametro = false;
                        strRegreso = "";
                    }
                }
            }
            else
            {
                blnParametro = false;
                strRegreso = "";
            }
        }

        return strRegreso;
    }

    /// <summary>
    /// Runs a stored script by name and returns its text result: "" when formatosdelta has no row
    /// for Procedimiento, or "Error: ..." when any step throws. The MyParameters argument hides the
    /// field of the same name here.
    /// </summary>
    public string EjecutaNetScript(
        string Procedimiento,
        string Referencias,
        string Uid,
        string Estacion,
        bool CompileOnMemory,
        string MyParameters,
        object NetObject = null)
    {
        string returnValue = "";
        DataTable dtRs;
        object SQLTools;
        object[] args;
        bool[] copyBack;

        try
        {
            SQLTools = Interaction.CreateObject("SQLCloudV20.SQLCloudToolsV20", "");

            // Quotes in Procedimiento are doubled so the name stays inside the SQL literal.
            args = new object[] {
                "SELECT codigo, usufecha FROM formatosdelta WHERE formato = '" + Strings.Replace(Procedimiento, "'", "''") + "'",
                ConnectionString
            };
            copyBack = new bool[] { false, true };
            object dsTemp = NewLateBinding.LateGet(
            GlobalFunctions,
            null,
            "SQLTable",
            args, null, null, copyBack);
            if (copyBack[1]) ConnectionString = Conversions.ToString(args[1]);
            dtRs=((DataTable)dsTemp);

            if (dtRs == null || dtRs.Rows.Count == 0)
            {
                return "";
            }

            // Stored code, script name and usufecha from the row come first, then the caller's
            // context. This MyParameters is the argument, not the field.
            args = new object[] {
                dtRs.Rows[0]["codigo"].ToString(),
                Procedimiento,
                dtRs.Rows[0]["usufecha"].ToString(),
                Referencias,
                Uid,
                Estacion,
                AppPath,
                ConnectionString,
                CompileOnMemory,
                MyParameters
            };
            // Several arguments may come back by reference, but only AppPath and ConnectionString
            // are stored below; other returned values are dropped.
            copyBack = new bool[] { false, true, false, true, true, true, true, true, true, true };
            NewLateBinding.LateCall(
                SQLTools,
                null,
                "RunAssembly",
                args, null, null, copyBack, true);
            if (copyBack[6]) AppPath = Conversions.ToString(args[6]);
            if (copyBack[7]) ConnectionString = Conversions.ToString(args[7]);

            // The result is read in a second call after RunAssembly, not from RunAssembly itself.
            returnValue = Conversions.ToString(
                NewLateBinding.LateGet(SQLTools, null, "getReturnValue", new object[] { }, null, null, null)
            );
        }
        catch (Exception ex)
        {
            // Any failure from CreateObject through getReturnValue becomes returned text instead
            // of an exception, so callers must inspect the string.
            ProjectData.SetProjectError(ex);
            returnValue = "Error: " + ex.Message + "\r\n\r\nVerifique que cuenta con la versión correcta de SQLCloud";
            ProjectData.ClearProjectError();
        }

        return returnValue;
    }
}
