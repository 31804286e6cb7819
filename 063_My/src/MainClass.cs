/*
 * Asks the user for a phone number in a modal dialog. Main builds the controls and blocks in
 * ShowDialog until a button calls Close. Accept validates the text and leaves it, trimmed, in
 * ReturnValue; Cancel empties ReturnValue. Error messages go through EjecutaNetScript, which loads
 * a named script from the formatosdelta table and runs it. Form_Resize rescales the top-level
 * controls and their fonts in proportion to each size change.
 */
using System;
using System.Data;
using System.Drawing;
using System.Runtime.CompilerServices;
using System.Windows.Forms;
using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;

public partial class MainClass : Form
{
    /// <summary>
    /// ConnectionString is only forwarded to RunAssembly; scriptsConnectionString is used both for
    /// the script lookup query and for RunAssembly.
    /// </summary>
    public string ConnectionString;
    public string scriptsConnectionString;

    public SQLCloudV24.GlobalFunctions gf;
    public string AppPath;
    public string Uid;
    public string Estacion;
    public string MyParameters;
    /// <summary>
    /// The caller reads this after ShowDialog returns: it holds the trimmed number on accept and is
    /// empty on cancel or if the dialog is closed otherwise.
    /// </summary>
    public string ReturnValue;
    public string Valida;

    public MainClass()
    {
        // Handlers are attached here, but the controls only exist once Main runs
        // InitializeComponent, so Diseno in the Load handler depends on Main having been used.
        Load += new EventHandler(Form7_Load);
        Resize += new EventHandler(Form_Resize);
        ConnectionString = "";
        gf = new SQLCloudV24.GlobalFunctions();
        AppPath = "";
        Uid = "";
        Estacion = "";
        MyParameters = "";
        ReturnValue = "";
        Valida = "";

    }

    /// <summary>
    /// Use this instead of a bare ShowDialog, because the constructor never calls
    /// InitializeComponent.
    /// </summary>
    public void Main(){
        InitializeComponent();
        ShowDialog();
    }

    /// <summary>
    /// A zero width or height means no baseline has been captured yet; the Actual pair holds the
    /// size from the previous resize, which is the reference for the next scaling.
    /// </summary>
    float AltoMinimo;
    float AnchoMinimo;
    float AltoActual;
    float AnchoActual;

    /// <summary>
    /// The first call records the size and an 80% minimum. For example, Width 400 gives AnchoMinimo
    /// 320. AltoActual starts 20 below Height, so the first pass already scales controls vertically
    /// by that 20-pixel difference.
    /// </summary>
    void Form_Resize(object sender, EventArgs e)
    {
        if (AnchoActual == 0)
        {
            AnchoActual = Width;
            AnchoMinimo = (float)(Width * 0.8);
        }

        if (AltoActual == 0)
        {
            AltoActual = Height - 20;
            AltoMinimo = (float)(Height * 0.8);
        }

        // Keeps the form from shrinking below 80% of the first size it was seen at.
        if (Height < AltoMinimo)
            Height = (int)Math.Round((double)AltoMinimo);
        if (Width < AnchoMinimo)
            Width = (int)Math.Round((double)AnchoMinimo);

        if (WindowState != FormWindowState.Maximized)
        {
            if (Height < AltoMinimo)
                Height = (int)Math.Round((double)(AltoMinimo - 100));
            if (Width < AnchoMinimo)
                Width = (int)Math.Round((double)(AnchoMinimo - 100));
        }
        // Call the general function to adjust the form's controls based on its new size
        AjustaControlesForm(this, AltoActual, AnchoActual);

        // Update the global variables with the new heights and widths
        AltoActual = Height;
        // Stored after scaling, so the next resize is measured against this size rather than the
        // original one.
        AnchoActual = Width;
    }

    /// <summary>
    /// Scales every direct child of Formulario by the percentage change from the previous size.
    /// Nested controls are not visited. For example, a width change from 400 to 500 is +25%: Left
    /// 12 becomes 15, Width 140 becomes 175, and a 12pt font becomes 12 + 0.8×25×12/100 = 14.4pt.
    /// </summary>
    public void AjustaControlesForm(Form Formulario, float AntHeight, float AntWidth)
    {
        // Verify if the form has been resized
        if ((Formulario.Height != AntHeight) | (Formulario.Width != AntWidth))
        {
            // Calculate the percentages that you changed your height and width
            double AltoPorcentaje = ((Formulario.Height - AntHeight) * 100) / (double)AntHeight;
            double AnchoPorcentaje = ((Formulario.Width - AntWidth) * 100) / (double)AntWidth;

            // With the percentages calculated we iterate all the controls and we ajust his size
            foreach (Control Controles in Formulario.Controls)
            {
                // Top and Height follow the height percentage, while Left and Width follow the
                // width percentage, so positions stretch away from the form's top-left corner.
                Controles.Top = (int)Math.Round(Controles.Top + (AltoPorcentaje * Controles.Top) / 100);
                Controles.Left = (int)Math.Round(Controles.Left + (AnchoPorcentaje * Controles.Left) / 100);
                Controles.Width = (int)Math.Round(Controles.Width + (AnchoPorcentaje * Controles.Width) / 100);
                Controles.Height = (int)Math.Round(Controles.Height + (AltoPorcentaje * Controles.Height) / 100);

                // Aumento la Fuente al Tamaño segun le corresponda :)
                float FuenteSize = (float)(Controles.Font.Size + ((AnchoPorcentaje * 0.8 * Controles.Font.Size) / 100));
                // The font follows only the width change, at 80% of its rate, and keeps its family
                // and style.
                Controles.Font = new Font(Controles.Font.FontFamily, FuenteSize,
                Controles.Font.Style);
            }
        }
    }

    private void Form7_Load(object sender, EventArgs e)
    {
        Diseno();
    }

    private void btnAceptar_Click(object sender, EventArgs e)
    {
        // The input is rejected when gf.Val2 returns 0, or when the raw text is not exactly 10
        // characters. Both cases show the same message and keep the dialog open.
        if (gf.Val2(txtMensaje.Text) == 0)
            MyMessage("Error el teléfono no es válido");
        else if (txtMensaje.Text.Length != 10)
            MyMessage("Error el teléfono no es válido");
        else
        {
            // Trimming happens after the length check on the raw text, so surrounding spaces count
            // toward the 10 characters.
            ReturnValue = txtMensaje.Text.Trim();
            Close();
        }
    }

    /// <summary>
    /// Pressing Enter goes through the Accept button, so it gets the same validation.
    /// </summary>
    private void txtMensaje_KeyDown(object sender, KeyEventArgs e)
    {
        if (e.KeyCode == Keys.Enter)
            btnAceptar.PerformClick();
    }

    private void btnCancelar_Click(object sender, EventArgs e)
    {
        ReturnValue = "";
        Close();
    }

    private void Diseno()
    {
        btnAceptar.BackColor = Color.FromArgb(22, 160, 134);
        btnCancelar.BackColor = Color.FromArgb(205, 97, 85);
        btnAceptar.ForeColor = Color.FromArgb(236, 240, 241);
        btnCancelar.ForeColor = Color.FromArgb(236, 240, 241);

        Text = "Némero de teléfono";
        Label1.Text = "Ingrese su número de teléfono";
        txtMensaje.Text = "";
    }

    /// <summary>
    /// Returns the trimmed text. If Trim throws, for instance on a null dato, it returns ""
    /// instead.
    /// </summary>
    private string cNull(string dato)
    {
        string cNullRet = default;

        try
        {
            cNullRet = dato.Trim();
        }
        catch (Exception ex)
        {
            ProjectData.SetProjectError(ex);
            cNullRet = "";
            ProjectData.ClearProjectError();
        }

        return cNullRet;
    }

    private void MyMessage(string mensaje)
    {
        // Builds a "?name=value" parameter string in the format ObtieneParametro parses and runs
        // the MENSAJE script; its return value is discarded.
        EjecutaNetScript("MENSAJE", "", Uid, Estacion, true, "?Mensaje=" + mensaje + "?Imagen=1?Titulo=FenriBex POS");
    }

    /// <summary>
    /// Looks up the script's code, date and references by name and runs them through SQLCloudTools.
    /// It returns the script's return value, "" when no row matches, or an "Error: …" text on any
    /// exception.
    /// </summary>
    public string EjecutaNetScript(string Procedimiento, string Referencias, string Uid, string Estacion, bool CompileOnMemory, string MyParameters, object NetObject = null)
    {
        string EjecutaNetScriptRet = default;

        try
        {
            DataTable MyQuery;
            SQLCloudV24.SQLCloudTools MyNetTools = new SQLCloudV24.SQLCloudTools();
            // Single quotes in the name are doubled so the value stays inside the SQL string
            // literal.
            MyQuery = gf.SQLTable("SELECT codigo, usufecha, referencias FROM formatosdelta WHERE formato = '" + Strings.Replace(Procedimiento, "'", "''") + "'", scriptsConnectionString);

            if (MyQuery == null | MyQuery.Rows.Count == 0)
            {
                EjecutaNetScriptRet = "";
                return EjecutaNetScriptRet;
            }
            // The caller's references come first, joined with ";" to the stored ones, and every
            // "{app}" is replaced by AppPath. For example, "a.dll" plus "{app}\b.dll" with AppPath
            // "D" gives "a.dll;D\b.dll".
            if (Referencias != "")
                Referencias = Referencias + ";" + Strings.Replace(MyQuery.Rows[0]["referencias"].ToString(), "{app}", AppPath, 1, -1);
            else
            {
                Referencias = "" + Strings.Replace(MyQuery.Rows[0]["referencias"].ToString(), "{app}", AppPath, 1, -1);
            }

            Console.WriteLine(MyNetTools.RunAssembly(MyQuery.Rows[0]["codigo"].ToString(), Procedimiento, Conversions.ToDate(MyQuery.Rows[0]["usufecha"].ToString()), Referencias, Uid, Estacion, AppPath, ConnectionString, CompileOnMemory, MyParameters, null, "", scriptsConnectionString));

            EjecutaNetScriptRet = MyNetTools.getReturnValue();
        }
        catch (Exception exception1)
        {
            ProjectData.SetProjectError(exception1);
            Exception ex = exception1;
            EjecutaNetScriptRet = "Error: " + ex.Message + "\r\n\r\nVerifique que cuenta con la versión correcta de SQLCloud";
            ProjectData.ClearProjectError();
        }

        return EjecutaNetScriptRet;
    }

    /// <summary>
    /// Returns the value after "?name=" in the MyParameters field, up to the next "?", with a
    /// case-insensitive name match. For example, "?Mensaje=Hola?Imagen=1" gives "Hola" for
    /// "mensaje" and "1" for "Imagen". An unknown name or empty parameters return "".
    /// </summary>
    public string ObtieneParametro(string strParametro)
    {
        bool BuscaParametro;
        int intPos1, intPos2;
        string strCadena;
        string strValorParametro = MyParameters;

        BuscaParametro = true;

        if (MyParameters == "")
            return "";
        while (BuscaParametro)
        {
            intPos1 = strValorParametro.IndexOf("?");
            intPos2 = strValorParametro.IndexOf("=");
            if ((intPos1 >= 0) & (intPos2 >= 0))
            {
                // Mid is 1-based: the start intPos1+2 skips the "?", and the length intPos2-1
                // equals the name length because the loop keeps the "?" at index 0.
                strCadena = Strings.Mid(strValorParametro, intPos1 + 2, intPos2 - 1);
                if (Strings.UCase(strCadena) == Strings.UCase(strParametro))
                {
                    BuscaParametro = false;
                    intPos1 = intPos2 + 2;
                    strValorParametro = Strings.Mid(strValorParametro, intPos1);
                    intPos2 = strValorParametro.IndexOf("?");
                    if (intPos2 >= 0)
                        strValorParametro = Strings.Mid(strValorParametro, 1, intPos2);
                }
                else
                {
                    // Drops everything through the current "=", then cuts the string back to the
                    // next "?". If no further pair exists, the search ends with "".
                    strValorParametro = Strings.Mid(strValorParametro, intPos2 + 2);
                    intPos1 = strValorParametro.IndexOf("?");
                    intPos2 = strValorParametro.IndexOf("=");
                    if ((intPos1 >= 0) & (intPos2 >= 0))
                        strValorParametro = Strings.Mid(strValorParametro, intPos1 + 1);
                    else
                    {
                        BuscaParametro = false;
                        strValorParametro = "";
                    }
                }
            }
            else
            {
                BuscaParametro = false;
                strValorParametro = "";
            }
        }
        return strValorParametro;
    }

    /// <summary>
    /// Appends the timestamped line to a dated LogInputBox file under AppPath\Temp. Beforehand, it
    /// deletes only the file stamped exactly ten days back. Write failures are swallowed, and the
    /// text is always echoed to the console.
    /// </summary>
    public void logErrorFile(string sData)
    {
        sData = sData + "\r\n";
        var LogPath = "LogInputBox";

        {
            var withBlock = DateAndTime.Now;
            string strPath_Log = string.Format(@"{0}\Temp\{1}{2:yyyyMMdd}.txt", AppPath, LogPath, withBlock.AddDays(-10d)); // Para borrar archivos de hace mas de 10 días

            if (System.IO.File.Exists(strPath_Log))
                System.IO.File.Delete(strPath_Log);
            strPath_Log = string.Format(@"{0}\Temp\{1}{2:yyyyMMdd}.txt", AppPath, LogPath, withBlock);

            try
            {
                System.IO.File.AppendAllText(strPath_Log, withBlock.ToString() + " --- " + sData);
            }
            catch (Exception ex)
            {
                ProjectData.SetProjectError(ex);
                ProjectData.ClearProjectError();
            }
        }
        Console.Write(sData);
    }
}
