/*
 * A Windows Forms dialog that edits integer flag columns of one row in the estaciones table,
 * chosen by station name. Main builds the controls, points the shared SQL helper at
 * ConnectionString, adds a missing flag column if needed, and then shows the dialog modally. The
 * Load handler prefills the station from the "Estacion" entry in MyParameters. The user can type a
 * station and press Enter, or press Down to run a search script, and both paths reload the
 * checkboxes from the database. Accept checks that the station exists, writes an update, and
 * closes only when the helper reports success; messages and searches run as stored scripts fetched
 * by name.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Data;
using System.Diagnostics;
using System.Drawing;
using System.IO;
using System.Runtime.CompilerServices;
using System.Windows.Forms;
using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;
using SQLCloudV24;
public class MainClass : Form
{
	// Variables to change by procedure to another

	public string ConnectionString;

	public string Uid;

	public string Estacion;

	public string AppPath;

	/// <summary>
	/// A list of ?name=value pairs that ObtieneParametro reads, for example
	/// "?Estacion=CAJA1?Modo=X".
	/// </summary>
	public string MyParameters;

	public string cModo;

	public SQLServerTools sql;

	public GlobalFunctions gf;

	/// <summary>
	/// Not set by the constructor. EjecutaNetScript loads script code from the formatosdelta table
	/// through this connection.
	/// </summary>
	public string scriptsConnectionString;

	// Parametros
	public string imagen;

	// returnvalue (devolución de parámetros)
	public string ReturnValue;

	private System.ComponentModel.IContainer components;

	[AccessedThroughProperty("Label1")]
	private Label _Label1;

	[AccessedThroughProperty("txtEstacion")]
	private TextBox _txtEstacion;

	[AccessedThroughProperty("btnAceptar")]
	private Button _btnAceptar;

	[AccessedThroughProperty("btnCancelar")]
	private Button _btnCancelar;

	[AccessedThroughProperty("chkFreeCommerce")]
	private CheckBox _chkFreeCommerce;

	[AccessedThroughProperty("chkTeclado")]
	private CheckBox _chkTeclado;

	[AccessedThroughProperty("chkPines")]
	private CheckBox _chkPines;

	/// <summary>
	/// Previous and minimum form sizes used by MainClass_Resize. A value of zero means the size has
	/// not been captured yet.
	/// </summary>
	private float MarcoAnteriorAncho;

	private float MarcoAnteriorMinAlto;

	private float MarcoAnteriorMinAncho;

	private float MarcoAnteriorAlto;

	internal virtual Label Label1
	{
		[DebuggerNonUserCode]
		get
		{
			return _Label1;
		}
		[MethodImpl(MethodImplOptions.Synchronized)][DebuggerNonUserCode]

		set
		{
			_Label1 = value;
		}
	}

	internal virtual TextBox txtEstacion
	{
		[DebuggerNonUserCode]
		get
		{
			return _txtEstacion;
		}
		[MethodImpl(MethodImplOptions.Synchronized)][DebuggerNonUserCode]

		set
		{
			// Unhooks the handler from the old box before hooking the new one, so KeyDown never
			// fires twice or on a replaced control.
			KeyEventHandler value2 = txtEstacion_KeyDown;
			if (_txtEstacion != null)
			{
				_txtEstacion.KeyDown -= value2;
			}
			_txtEstacion = value;
			if (_txtEstacion != null)
			{
				_txtEstacion.KeyDown += value2;
			}
		}
	}

	internal virtual Button btnAceptar
	{
		[DebuggerNonUserCode]
		get
		{
			return _btnAceptar;
		}
		[MethodImpl(MethodImplOptions.Synchronized)][DebuggerNonUserCode]

		set
		{
			// Same pattern as txtEstacion: the Click handler moves with the button that is
			// assigned.
			EventHandler value2 = btnAceptar_Click;
			if (_btnAceptar != null)
			{
				_btnAceptar.Click -= value2;
			}
			_btnAceptar = value;
			if (_btnAceptar != null)
			{
				_btnAceptar.Click += value2;
			}
		}
	}

	internal virtual Button btnCancelar
	{
		[DebuggerNonUserCode]
		get
		{
			return _btnCancelar;
		}
		[MethodImpl(MethodImplOptions.Synchronized)][DebuggerNonUserCode]

		set
		{
			EventHandler value2 = btnCancelar_Click;
			if (_btnCancelar != null)
			{
				_btnCancelar.Click -= value2;
			}
			_btnCancelar = value;
			if (_btnCancelar != null)
			{
				_btnCancelar.Click += value2;
			}
		}
	}

	internal virtual CheckBox chkFreeCommerce
	{
		[DebuggerNonUserCode]
		get
		{
			return _chkFreeCommerce;
		}
		[MethodImpl(MethodImplOptions.Synchronized)][DebuggerNonUserCode]

		set
		{
			_chkFreeCommerce = value;
		}
	}

	internal virtual CheckBox chkTeclado
	{
		[DebuggerNonUserCode]
		get
		{
			return _chkTeclado;
		}
		[MethodImpl(MethodImplOptions.Synchronized)][DebuggerNonUserCode]
		set
		{
			_chkTeclado = value;
		}
	}

	internal virtual CheckBox chkPines
	{
		[DebuggerNonUserCode]
		get
		{
			return _chkPines;
		}
		[MethodImpl(MethodImplOptions.Synchronized)][DebuggerNonUserCode]
		set
		{
			_chkPines = value;
		}
	}

	/// <summary>
	/// Only event handlers and default field values are set up here. Controls exist only after Main
	/// calls InitializeComponent, so nothing here may touch them.
	/// </summary>
	public MainClass()
	{
		base.Load += frmConceptosCobro_Load;
		base.Resize += MainClass_Resize;
		ConnectionString = "";
		Uid = "";
		Estacion = "";
		AppPath = "";
		MyParameters = "";
		cModo = "ALTA";
		sql = new SQLServerTools();
		gf = new GlobalFunctions();
		imagen = "";
		ReturnValue = "";
	}

	/// <summary>
	/// The order matters: controls must exist before any handler uses them, and the connection must
	/// be set before ActualizaDB. ShowDialog raises Load, so TraeDatos runs after the column check
	/// and blocks until the form closes.
	/// </summary>
	public void Main()
	{
		InitializeComponent();
		logFile("Inicia Forma frmConceptosCobro");
		sql.SetConnection(ConnectionString);

		ActualizaDB();
		ShowDialog();
	}

	// Evento LOAD del formulario.
	// Se ejecuta al iniciar la ventana.
	private void frmConceptosCobro_Load(object sender, EventArgs e)
	{
		TraeDatos();
	}

	/// <summary>
	/// The DDL only adds the column, with default 0, when it is missing, so repeated runs are
	/// harmless. Errors are logged and swallowed so the dialog still opens.
	/// </summary>
	private void ActualizaDB()
	{
		try
		{
			logFile("Crea columna: " + sql.SQLExec("IF NOT EXISTS(SELECT * FROM information_schema.columns WHERE table_name = 'estaciones' AND column_name = 'FreeCommerce')ALTER TABLE estaciones ADD FreeCommerce INT NOT NULL DEFAULT(0)"));
		}
		catch (Exception ex)
		{
			ProjectData.SetProjectError(ex);
			logFile("Error al actualizar la base de datos: " + ex.ToString());
			ProjectData.ClearProjectError();
		}
	}

	private void TraeDatos()
	{
		try
		{
			// With no Estacion parameter, the box stays editable and the checkboxes stay
			// unchecked.
			txtEstacion.Text = ObtieneParametro("Estacion");
			if (Operators.CompareString(txtEstacion.Text, "", false) == 0)
			{
				return;
			}
			// Locking the box also disables the Down-key search, which requires ReadOnly to be
			// false.
			txtEstacion.ReadOnly = true;

			DataTable dataTable = sql.SQLTable("SELECT FreeCommerce, TecladoCobro, Pines FROM estaciones WHERE estacion = '" + Strings.Replace(txtEstacion.Text, "'", "''") + "'");
			// If no row matches, the boxes keep their defaults. If several rows match, the last
			// one wins.
			foreach (DataRow item in dataTable.Rows)
			{
				chkFreeCommerce.Checked = ValIntBol(Conversions.ToInteger(item["FreeCommerce"]));
				chkTeclado.Checked = ValIntBol(Conversions.ToInteger(item["TecladoCobro"]));
				chkPines.Checked = ValIntBol(Conversions.ToInteger(item["Pines"]));
			}
			dataTable.Dispose();
		}
		catch (Exception ex)
		{
			ProjectData.SetProjectError(ex);
			logFile("Error al traer los datos: " + ex.ToString());
			ProjectData.ClearProjectError();
		}
	}

	private void txtEstacion_KeyDown(object sender, KeyEventArgs e)
	{
		// Enter reloads the flags for the trimmed text. Focus moves on even when the station is
		// not found and a message is shown.
		if (e.KeyCode == Keys.Return)
		{
			LlenaEstacion(Strings.Trim(txtEstacion.Text));
			chkFreeCommerce.Focus();
		}
		if (e.KeyData == Keys.Down && !txtEstacion.ReadOnly)
		{
			// The % signs are stripped and quotes doubled before the text is wrapped in a LIKE
			// pattern, so "a%b" becomes '%ab%'.
			string text = "SELECT estacion AS 'Estacion', FreeCommerce, TecladoCobro  FROM estaciones WHERE estacion LIKE '%" + txtEstacion.Text.Trim().Replace("%", "").Replace("'", "''") + "%'";
			// The search script returns the chosen station name. An "Error:" result, which
			// EjecutaNetScript produces on exceptions, clears the box; an empty result leaves the
			// text as it was.
			string text2 = EjecutaNetScript("BUSQUEDA", "", Uid, Estacion, true, "?ConsultaSQL=" + text + "?Titulo=FenriBex POS?Ancho=500");
			if (text2.IndexOf("Error:") >= 0)
			{
				txtEstacion.Text = "";
			}
			else if (Operators.CompareString(text2.Trim(), "", false) != 0)
			{
				txtEstacion.Text = text2;
				LlenaEstacion(Strings.Trim(txtEstacion.Text));
				chkFreeCommerce.Focus();
			}
		}
	}

	/// <summary>
	/// Reads only the first matching row. When there is no row, it shows a message and leaves the
	/// checkboxes unchanged.
	/// </summary>
	private void LlenaEstacion(string cEstacion)
	{
		try
		{
			DataTable dataTable = sql.SQLTable("SELECT freecommerce, TecladoCobro, Pines FROM estaciones WHERE estacion = '" + Strings.Replace(cEstacion, "'", "''") + "'");
			if (dataTable.Rows.Count == 0)
			{
				MyMessage("La Estacion no existe");
			}
			else
			{
				chkFreeCommerce.Checked = ValIntBol(Conversions.ToInteger(dataTable.Rows[0]["FreeCommerce"]));
				chkTeclado.Checked = ValIntBol(Conversions.ToInteger(dataTable.Rows[0]["TecladoCobro"]));
				chkPines.Checked = ValIntBol(Conversions.ToInteger(dataTable.Rows[0]["Pines"]));
				dataTable.Dispose();
			}
		}
		catch (Exception ex)
		{
			ProjectData.SetProjectError(ex);
			logFile("Error al llenar la estacion: " + ex.ToString());
			ProjectData.ClearProjectError();
		}
	}

	/// <summary>
	/// Returns true when at least one row matches. Any exception is logged and counted as not
	/// found.
	/// </summary>
	private bool cExisteFormato(string tabla, string columna, string dato)
	{
		bool result;
		try
		{
			DataTable dataTable = sql.SQLTable("SELECT * FROM " + tabla + " WHERE " + columna + " = '" + Strings.Replace(dato, "'", "''") + "'");
			if (dataTable.Rows.Count == 0)
			{
				result = false;
			}
			else
			{
				dataTable.Dispose();
				result = true;
			}
		}
		catch (Exception ex)
		{
			ProjectData.SetProjectError(ex);
			logFile("Error al validar si existe el dato: " + ex.ToString());
			result = false;
			ProjectData.ClearProjectError();
		}
		return result;
	}

	/// <summary>
	/// Only exactly 1 maps to true, so 0, 2 or -1 all give false.
	/// </summary>
	private bool ValIntBol(int dato)
	{
		bool result;
		try
		{
			if (dato == 1)
			{
				result = true;
			}
			else
			{
				result = false;
			}
		}
		catch (Exception ex)
		{
			ProjectData.SetProjectError(ex);
			result = false;
			ProjectData.ClearProjectError();
		}
		return result;
	}

	/// <summary>
	/// The inverse of ValIntBol: true gives 1 and false gives 0.
	/// </summary>
	private int ValBolInt(bool dato)
	{
		if (dato)
		{
			return 1;
		}
		return 0;
	}

	private void btnAceptar_Click(object sender, EventArgs e)
	{
		if (!cExisteFormato("Estaciones", "Estacion", txtEstacion.Text))
		{
			MyMessage("La estación no existe");
		}
		else
		{
			Guarda();
		}
	}

	/// <summary>
	/// Reset clears any earlier statement in the helper before the update is built. The row is
	/// chosen by estacion equal to the quote-escaped text.
	/// </summary>
	private void Guarda()
	{
		try
		{
			sql.Reset();
			sql.CreateUpdate("estaciones", "estacion = '" + Strings.Replace(txtEstacion.Text, "'", "''") + "'");
			sql.AddField("FreeCommerce", ValBolInt(chkFreeCommerce.Checked));
			sql.AddField("TecladoCobro", ValBolInt(chkTeclado.Checked));
			sql.AddField("Pines", 0);
			string text = sql.Exec();
			logFile("Guarda [" + chkFreeCommerce.Text + "]: " + text);
			// Only the exact string "Ok." closes the form. Any other result is shown to the user
			// and the form stays open for another try.
			if (Operators.CompareString(text, "Ok.", false) != 0)
			{
				MyMessage("Error, no se pudo completar el registro: " + text);
			}
			else
			{
				Close();
			}
		}
		catch (Exception ex)
		{
			ProjectData.SetProjectError(ex);
			logFile("Error al guardar: " + ex.ToString());
			ProjectData.ClearProjectError();
		}
	}

	private void btnCancelar_Click(object sender, EventArgs e)
	{
		Close();
	}

	/// <summary>
	/// Returns the trimmed string. A null argument throws inside the try and yields an empty
	/// string.
	/// </summary>
	private string cNull(object dato)
	{
		string result;
		try
		{
			result = dato.ToString().Trim();
		}
		catch (Exception ex)
		{
			ProjectData.SetProjectError(ex);
			result = "";
			ProjectData.ClearProjectError();
		}
		return result;
	}

	/// <summary>
	/// The string must start with "?". Each pass checks the name between the leading "?" and the
	/// first "=". For "?Estacion=CAJA1?Modo=X", the name is Mid(text,2,8)="Estacion"; on a
	/// case-insensitive match, the value is the text after "=" up to the next "?", giving "CAJA1".
	/// For "Modo", the text is cut to "?Modo=X" and checked again, giving "X". An empty string or a
	/// missing name returns "".
	/// </summary>
	public string ObtieneParametro(string strParametro)
	{
		string text = MyParameters;
		bool flag = true;
		if (Operators.CompareString(MyParameters, "", false) == 0)
		{
			return "";
		}
		while (flag)
		{
			int num = text.IndexOf("?");
			int num2 = text.IndexOf("=");
			if (num >= 0 & num2 >= 0)
			{
				string text2 = Strings.Mid(text, num + 2, checked(num2 - 1));
				if (Operators.CompareString(Strings.UCase(text2), Strings.UCase(strParametro), false) == 0)
				{
					flag = false;
					num = checked(num2 + 2);
					text = Strings.Mid(text, num);
					num2 = text.IndexOf("?");
					if (num2 >= 0)
					{
						text = Strings.Mid(text, 1, num2);
					}
				}
				else
				{
					text = Strings.Mid(text, checked(num2 + 2));
					num = text.IndexOf("?");
					num2 = text.IndexOf("=");
					if (num >= 0 & num2 >= 0)
					{
						text = Strings.Mid(text, checked(num + 1));
						continue;
					}
					flag = false;
					text = "";
				}
				continue;
			}
			text = "";
			break;
		}
		return text;
	}

	/// <summary>
	/// Runs the MENSAJE script with the text as a parameter and ignores its result.
	/// </summary>
	public void MyMessage(string mensaje)
	{
		EjecutaNetScript("MENSAJE", "", Uid, Estacion, true, "?Mensaje=" + mensaje + "?Titulo=FenriBex POS?Imagen=1");
	}

	/// <summary>
	/// The Uid, Estacion and MyParameters parameters shadow the fields of the same names, so the
	/// values passed in are the ones forwarded. ConnectionString and AppPath come from the fields.
	/// </summary>
	public string EjecutaNetScript(string Procedimiento, string Referencias, string Uid, string Estacion, bool CompileOnMemory, string MyParameters, object NetObject = null)
	{
		string result;
		try
		{
			SQLCloudTools sQLCloudTools = new SQLCloudTools();
			DataTable dataTable = gf.SQLTable("SELECT codigo, usufecha, referencias FROM formatosdelta WHERE formato = '" + Strings.Replace(Procedimiento, "'", "''") + "'", scriptsConnectionString);
			// No script stored under that name gives an empty result.
			if (dataTable == null | dataTable.Rows.Count == 0)
			{
				result = "";

				return result;
			}
			// {app} in the stored references becomes AppPath. Caller references, if any, come
			// first with a ";" separator: "x.dll" plus "{app}\a.dll" gives "x.dll;" + AppPath +
			// "\a.dll".
			Referencias = ((!(Operators.CompareString(Referencias, "", false) != 0)) ? ("" + Strings.Replace(dataTable.Rows[0]["referencias"].ToString(), "{app}", AppPath, 1, -1, CompareMethod.Binary)) : (Referencias + ";" + Strings.Replace(dataTable.Rows[0]["referencias"].ToString(), "{app}", AppPath, 1, -1, CompareMethod.Binary)));
			Console.WriteLine(sQLCloudTools.RunAssembly(dataTable.Rows[0]["codigo"].ToString(), Procedimiento, Conversions.ToDate(dataTable.Rows[0]["usufecha"].ToString()), Referencias, Uid, Estacion, AppPath, ConnectionString, CompileOnMemory, MyParameters, null, "", scriptsConnectionString));
			// The script's output goes only to the console; the caller gets the value the script
			// set as its return value.
			result = sQLCloudTools.getReturnValue();
		}
		catch (Exception ex)
		{
			ProjectData.SetProjectError(ex);
			// Callers detect this failure by searching for the "Error:" prefix.
			result = "Error: " + ex.Message + "\r\n\r\nVerifique que cuenta con la versión correcta de SQLCloud";
			ProjectData.ClearProjectError();
		}

		return result;
	}

	// Genera log de errores
	public void logFile(string sData)
	{
		sData += "\r\n";
		string text = string.Format("{0}\\Temp\\LogEstacionesA{1:yyyyMMdd}.txt", AppPath, DateAndTime.Now.AddDays(-10.0));
		if (File.Exists(text))
		{
			File.Delete(text);
		}
		object expression = string.Format("{0}\\Temp\\LogEstacionesA{1:yyyyMMdd}.txt", AppPath, DateAndTime.Now);
		try
		{
			File.AppendAllText(Conversions.ToString(expression), DateAndTime.Now.ToString() + " --- " + sData);
		}
		catch (Exception ex)
		{
			ProjectData.SetProjectError(ex);
			ProjectData.ClearProjectError();
		}
		Console.Write(DateAndTime.Now.ToString() + " --- " + sData);
	}

	/// <summary>
	/// The first call captures the starting size, with minimums at 80%: a width of 340 gives a
	/// minimum of 272. Each call clamps the form to those minimums, scales the controls from the
	/// previous size, and then records the current size as the next baseline.
	/// </summary>
	private void MainClass_Resize(object sender, EventArgs e)
	{
		if (MarcoAnteriorAncho == 0f)
		{
			MarcoAnteriorAncho = Width;
			MarcoAnteriorMinAncho = (float)(Width * 0.8);
		}
		if (MarcoAnteriorAlto == 0f)
		{
			MarcoAnteriorAlto = checked(Height - 20);
			MarcoAnteriorMinAlto = (float)(Height * 0.8);
		}
		if (Height < MarcoAnteriorMinAlto)
		{
			Height = checked((int)Math.Round((double)MarcoAnteriorMinAlto));
		}
		if (Width < MarcoAnteriorMinAncho)
		{
			Width = checked((int)Math.Round((double)MarcoAnteriorMinAncho));
		}
		if (WindowState != FormWindowState.Maximized)
		{
			if (Height < MarcoAnteriorMinAlto)
			{
				Height = checked((int)Math.Round((double)(MarcoAnteriorMinAlto - 100f)));
			}
			if (Width < MarcoAnteriorMinAncho)
			{
				Width = checked((int)Math.Round((double)(MarcoAnteriorMinAncho - 100f)));
			}
		}
		AjustaControlesForm(this, MarcoAnteriorAlto, MarcoAnteriorAncho);
		MarcoAnteriorAlto = Height;
		MarcoAnteriorAncho = Width;
	}

	/// <summary>
	/// Changes are percentages of the old size. If the width goes from 300 to 360, num2 is 20: Left
	/// 100 becomes 120, Width 50 becomes 60, and a 12-point font becomes 12+20*0.8*12/100=13.92.
	/// Top and Height use the height percentage. Only direct child controls are scaled.
	/// </summary>
	public void AjustaControlesForm(Form Formulario, float AntHeight, float AntWidth)
	{
		if (Formulario.Height != AntHeight | Formulario.Width != AntWidth)
		{
			double num = (Formulario.Height - AntHeight) * 100f / AntHeight;
			double num2 = (Formulario.Width - AntWidth) * 100f / AntWidth;
			IEnumerator enumerator = null;
			try
			{
				enumerator = Formulario.Controls.GetEnumerator();
				while (enumerator.MoveNext())
				{
					Control control = (Control)enumerator.Current;
					control.Top = checked((int)Math.Round(unchecked((double)control.Top + num * (double)control.Top / 100.0)));
					control.Left = checked((int)Math.Round(unchecked((double)control.Left + num2 * (double)control.Left / 100.0)));
					control.Width = checked((int)Math.Round(unchecked((double)control.Width + num2 * (double)control.Width / 100.0)));
					control.Height = checked((int)Math.Round(unchecked((double)control.Height + num * (double)control.Height / 100.0)));
					// Fonts follow only the width change, damped to 80% of it.
					float emSize = (float)((double)control.Font.Size + num2 * 0.8 * (double)control.Font.Size / 100.0);
					control.Font = new Font(control.Font.FontFamily, emSize, control.Font.Style);
				}
			}
			finally
			{
				if (enumerator is IDisposable)
				{
					(enumerator as IDisposable).Dispose();
				}
			}
		}
	}

	/// <summary>
	/// Disposes the designer container before the base form releases its own resources.
	/// </summary>
	[DebuggerNonUserCode]
	protected override void Dispose(bool disposing)
	{
		try
		{
			if (disposing && components != null)
			{
				components.Dispose();
			}
		}
		finally
		{
			base.Dispose(disposing);
		}
	}

	/// <summary>
	/// Designer layout: chkPines is created hidden, so only two flags are shown even though three
	/// are loaded.
	/// </summary>
	[DebuggerStepThrough]
	private void InitializeComponent()
	{
		this.Label1 = new System.Windows.Forms.Label();
		this.txtEstacion = new System.Windows.Forms.TextBox();
		this.btnAceptar = new System.Windows.Forms.Button();
		this.btnCancelar = new System.Windows.Forms.Button();
		this.chkFreeCommerce = new System.Windows.Forms.CheckBox();
		this.chkTeclado = new System.Windows.Forms.CheckBox();
		this.chkPines = new System.Windows.Forms.CheckBox();
		this.SuspendLayout();
		//
		//Label1
		//
		this.Label1.AutoSize = true;
		this.Label1.Location = new System.Drawing.Point(12, 15);
		this.Label1.Name = "Label1";
		this.Label1.Size = new System.Drawing.Size(79, 20);
		this.Label1.TabIndex = 0;
		this.Label1.Text = "Estación";
		//
		//txtEstacion
		//
		this.txtEstacion.Location = new System.Drawing.Point(97, 12);
		this.txtEstacion.Name = "txtEstacion";
		this.txtEstacion.Size = new System.Drawing.Size(202, 26);
		this.txtEstacion.TabIndex = 0;
		//
		//btnAceptar
		//
		this.btnAceptar.Location = new System.Drawing.Point(12, 150);
		this.btnAceptar.Name = "btnAceptar";
		this.btnAceptar.Size = new System.Drawing.Size(140, 49);
		this.btnAceptar.TabIndex = 4;
		this.btnAceptar.Text = "Aceptar";
		this.btnAceptar.UseVisualStyleBackColor = true;
		this.btnAceptar.BackColor = System.Drawing.Color.FromArgb(22, 160, 134);
		this.btnAceptar.ForeColor = System.Drawing.Color.FromArgb(236, 240, 241);
		//
		//btnCancelar
		//
		this.btnCancelar.Location = new System.Drawing.Point(159, 150);
		this.btnCancelar.Name = "btnCancelar";
		this.btnCancelar.Size = new System.Drawing.Size(140, 49);
		this.btnCancelar.TabIndex = 5;
		this.btnCancelar.Text = "Cancelar";
		this.btnCancelar.UseVisualStyleBackColor = true;
		this.btnCancelar.BackColor = System.Drawing.Color.FromArgb(205, 97, 85);
		this.btnCancelar.ForeColor = System.Drawing.Color.FromArgb(236, 240, 241);
		//
		//chkFreeCommerce
		//
		this.chkFreeCommerce.AutoSize = true;
		this.chkFreeCommerce.Location = new System.Drawing.Point(16, 56);
		this.chkFreeCommerce.Name = "chkFreeCommerce";
		this.chkFreeCommerce.Size = new System.Drawing.Size(180, 24);
		this.chkFreeCommerce.TabIndex = 1;
		this.chkFreeCommerce.Text = "Usar FreeCommerce";
		this.chkFreeCommerce.UseVisualStyleBackColor = true;
		//
		//chkTeclado
		//
		this.chkTeclado.AutoSize = true;
		this.chkTeclado.Location = new System.Drawing.Point(16, 89);
		this.chkTeclado.Name = "chkTeclado";
		this.chkTeclado.Size = new System.Drawing.Size(231, 24);
		this.chkTeclado.TabIndex = 2;
		this.chkTeclado.Text = "Teclado en Cobro Rápido";
		this.chkTeclado.UseVisualStyleBackColor = true;
		//
		//chkPines
		//
		this.chkPines.AutoSize = true;
		this.chkPines.Location = new System.Drawing.Point(16, 119);
		this.chkPines.Name = "chkPines";
		this.chkPines.Size = new System.Drawing.Size(134, 24);
		this.chkPines.TabIndex = 3;
		this.chkPines.Text = "Uso de Pines";
		this.chkPines.UseVisualStyleBackColor = true;
		this.chkPines.Visible = false;
		//
		//MainClass
		//
		this.AutoScaleDimensions = new System.Drawing.SizeF(10.0f, 20.0f);
		this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
		this.BackColor = System.Drawing.Color.White;
		this.ClientSize = new System.Drawing.Size(324, 211);
		this.Controls.Add(this.chkPines);
		this.Controls.Add(this.chkTeclado);
		this.Controls.Add(this.chkFreeCommerce);
		this.Controls.Add(this.btnCancelar);
		this.Controls.Add(this.btnAceptar);
		this.Controls.Add(this.txtEstacion);
		this.Controls.Add(this.Label1);
		this.Font = new System.Drawing.Font("Microsoft Sans Serif", 12.0f, System.Drawing.FontStyle.Bold);
		this.Margin = new global::System.Windows.Forms.Padding(4);
		this.Name = "frmEstaciones";
		this.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen;
		this.Text = "Adicionales";
		this.ResumeLayout(false);
		this.PerformLayout();
	}
}
