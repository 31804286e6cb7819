/*
 * A Windows Forms dialog that lists the terminals stored in the terminales table, tests whether
 * each terminal's own SQL Server accepts a connection, and queues chosen forms or formats as tasks
 * for the checked terminals. The caller sets the public connection strings, AppPath, uid and
 * Estacion, then calls Main, which builds the controls and shows the dialog; Load then binds the
 * shared sql helper and fills the list. The user looks up entries in txtFormato, by exact code or
 * through a search script, and adds them to the grid. Guardar writes one terminaltareas row per
 * grid row and checked terminal. Testing and saving run on worker threads with Parallel.For and
 * reach controls through EnUI and LeeUI, while EnviaFormato, ImportaFormato and SalvaPaquete copy
 * the formatosdelta row of each pending 'formatos' task to the terminal it names.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Data;
using System.Diagnostics;
using System.Drawing;
using System.Linq;
using System.Runtime.CompilerServices;
using System.Threading;
using System.Threading.Tasks;
using System.Windows.Forms;
using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;
using SQLCloudV24;

public class MainClass : Form
{

	public MainClass()
	{
		// Only the Load handler is hooked here; the controls are built in Main, so the form has to
		// be shown through Main.
		Load += frmControlUsuarios_Load;
	}

	//Form overrides dispose to clean up the component list.
	[System.Diagnostics.DebuggerNonUserCode()]
	protected override void Dispose(bool disposing)
	{
		try
		{
			// components is never assigned in InitializeComponent, so the null check skips its
			// disposal.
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

	//Required by the Windows Form Designer
	private System.ComponentModel.IContainer components;

	//NOTE: The following procedure is required by the Windows Form Designer
	//It can be modified using the Windows Form Designer.  
	//Do not modify it using the code editor.
	[System.Diagnostics.DebuggerStepThrough()]
	private void InitializeComponent()
	{
		this.GroupBox1 = new System.Windows.Forms.GroupBox();
		this.btnGuardar = new System.Windows.Forms.Button();
		this.txtNombre = new System.Windows.Forms.TextBox();
		this.Label2 = new System.Windows.Forms.Label();
		this.btnRemover = new System.Windows.Forms.Button();
		this.txtFormato = new System.Windows.Forms.TextBox();
		this.Label1 = new System.Windows.Forms.Label();
		this.lblNombre = new System.Windows.Forms.Label();
		this.btnAgregar = new System.Windows.Forms.Button();
		this.dgvFormato = new System.Windows.Forms.DataGridView();
		this.btnActualizar = new System.Windows.Forms.Button();
		this.lsADN = new System.Windows.Forms.ListView();
		this.chkSeleccionar = new System.Windows.Forms.CheckBox();
		this.chx_Formas = new System.Windows.Forms.CheckBox();
		this.Formato = new System.Windows.Forms.DataGridViewTextBoxColumn();
		this.DecripF = new System.Windows.Forms.DataGridViewTextBoxColumn();
		this.Tipo = new System.Windows.Forms.DataGridViewTextBoxColumn();
		this.txt_Tipo = new System.Windows.Forms.TextBox();
		this.GroupBox1.SuspendLayout();
		((System.ComponentModel.ISupportInitialize)this.dgvFormato).BeginInit();
		this.SuspendLayout();
		//
		//GroupBox1
		//
		this.GroupBox1.Controls.Add(this.txt_Tipo);
		this.GroupBox1.Controls.Add(this.chx_Formas);
		this.GroupBox1.Controls.Add(this.btnGuardar);
		this.GroupBox1.Controls.Add(this.txtNombre);
		this.GroupBox1.Controls.Add(this.Label2);
		this.GroupBox1.Controls.Add(this.btnRemover);
		this.GroupBox1.Controls.Add(this.txtFormato);
		this.GroupBox1.Controls.Add(this.Label1);
		this.GroupBox1.Controls.Add(this.lblNombre);
		this.GroupBox1.Controls.Add(this.btnAgregar);
		this.GroupBox1.Controls.Add(this.dgvFormato);
		this.GroupBox1.Location = new System.Drawing.Point(525, 17);
		this.GroupBox1.Name = "GroupBox1";
		this.GroupBox1.Size = new System.Drawing.Size(576, 425);
		this.GroupBox1.TabIndex = 1;
		this.GroupBox1.TabStop = false;
		//
		//btnGuardar
		//
		this.btnGuardar.BackColor = System.Drawing.SystemColors.Control;
		this.btnGuardar.Location = new System.Drawing.Point(24, 381);
		this.btnGuardar.Name = "btnGuardar";
		this.btnGuardar.Size = new System.Drawing.Size(260, 38);
		this.btnGuardar.TabIndex = 10;
		this.btnGuardar.Text = "Guardar";
		this.btnGuardar.UseVisualStyleBackColor = false;
		//
		//txtNombre
		//
		this.txtNombre.Location = new System.Drawing.Point(77, 75);
		this.txtNombre.Name = "txtNombre";
		this.txtNombre.ReadOnly = true;
		this.txtNombre.Size = new System.Drawing.Size(253, 24);
		this.txtNombre.TabIndex = 9;
		//
		//Label2
		//
		this.Label2.AutoSize = true;
		this.Label2.Location = new System.Drawing.Point(6, 82);
		this.Label2.Name = "Label2";
		this.Label2.Size = new System.Drawing.Size(62, 18);
		this.Label2.TabIndex = 8;
		this.Label2.Text = "Nombre";
		//
		//btnRemover
		//
		this.btnRemover.BackColor = System.Drawing.SystemColors.Control;
		this.btnRemover.Location = new System.Drawing.Point(381, 82);
		this.btnRemover.Name = "btnRemover";
		this.btnRemover.Size = new System.Drawing.Size(140, 38);
		this.btnRemover.TabIndex = 7;
		this.btnRemover.Text = "Remover";
		this.btnRemover.UseVisualStyleBackColor = false;
		//
		//txtFormato
		//
		this.txtFormato.Location = new System.Drawing.Point(77, 30);
		this.txtFormato.Name = "txtFormato";
		this.txtFormato.Size = new System.Drawing.Size(253, 24);
		this.txtFormato.TabIndex = 6;
		//
		//Label1
		//
		this.Label1.AutoSize = true;
		this.Label1.Location = new System.Drawing.Point(6, 37);
		this.Label1.Name = "Label1";
		this.Label1.Size = new System.Drawing.Size(65, 18);
		this.Label1.TabIndex = 5;
		this.Label1.Text = "Formato";
		//
		//lblNombre
		//
		this.lblNombre.AutoSize = true;
		this.lblNombre.Font = new System.Drawing.Font("Microsoft Sans Serif", 11.25f, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, 0);
		this.lblNombre.Location = new System.Drawing.Point(177, 33);
		this.lblNombre.Name = "lblNombre";
		this.lblNombre.Size = new System.Drawing.Size(0, 18);
		this.lblNombre.TabIndex = 4;
		//
		//btnAgregar
		//
		this.btnAgregar.BackColor = System.Drawing.SystemColors.Control;
		this.btnAgregar.Location = new System.Drawing.Point(381, 23);
		this.btnAgregar.Name = "btnAgregar";
		this.btnAgregar.Size = new System.Drawing.Size(140, 38);
		this.btnAgregar.TabIndex = 3;
		this.btnAgregar.Text = "Agregar";
		this.btnAgregar.UseVisualStyleBackColor = false;
		//
		//dgvFormato
		//
		this.dgvFormato.AllowUserToAddRows = false;
		this.dgvFormato.AllowUserToDeleteRows = false;
		this.dgvFormato.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize;
		this.dgvFormato.Columns.AddRange(new System.Windows.Forms.DataGridViewColumn[] {
			this.Formato,
			this.DecripF,
			this.Tipo
		});
		this.dgvFormato.Location = new System.Drawing.Point(7, 131);
		this.dgvFormato.Margin = new System.Windows.Forms.Padding(4);
		this.dgvFormato.MultiSelect = false;
		this.dgvFormato.Name = "dgvFormato";
		this.dgvFormato.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect;
		this.dgvFormato.Size = new System.Drawing.Size(554, 243);
		this.dgvFormato.TabIndex = 3;
		//
		//btnActualizar
		//
		this.btnActualizar.BackColor = System.Drawing.SystemColors.Control;
		this.btnActualizar.Location = new System.Drawing.Point(12, 404);
		this.btnActualizar.Name = "btnActualizar";
		this.btnActualizar.Size = new System.Drawing.Size(500, 38);
		this.btnActualizar.TabIndex = 2;
		this.btnActualizar.Text = "Actualizar";
		this.btnActualizar.UseVisualStyleBackColor = false;
		//
		//lsADN
		//
		this.lsADN.CheckBoxes = true;
		this.lsADN.FullRowSelect = true;
		this.lsADN.HideSelection = false;
		this.lsADN.Location = new System.Drawing.Point(18, 29);
		this.lsADN.Name = "lsADN";
		this.lsADN.Size = new System.Drawing.Size(489, 362);
		this.lsADN.TabIndex = 6;
		this.lsADN.UseCompatibleStateImageBehavior = false;
		this.lsADN.View = System.Windows.Forms.View.Details;
		//
		//chkSeleccionar
		//
		this.chkSeleccionar.AutoSize = true;
		this.chkSeleccionar.Location = new System.Drawing.Point(18, 1);
		this.chkSeleccionar.Name = "chkSeleccionar";
		this.chkSeleccionar.Size = new System.Drawing.Size(146, 22);
		this.chkSeleccionar.TabIndex = 7;
		this.chkSeleccionar.Text = "Seleccionar todas";
		this.chkSeleccionar.UseVisualStyleBackColor = true;
		//
		//chx_Formas
		//
		this.chx_Formas.AutoSize = true;
		this.chx_Formas.Location = new System.Drawing.Point(482, 387);
		this.chx_Formas.Name = "chx_Formas";
		this.chx_Formas.Size = new System.Drawing.Size(79, 22);
		this.chx_Formas.TabIndex = 11;
		this.chx_Formas.Text = "Formas";
		this.chx_Formas.UseVisualStyleBackColor = true;
		//
		//Formato
		//
		this.Formato.HeaderText = "Formato";
		this.Formato.Name = "Formato";
		this.Formato.ReadOnly = true;
		this.Formato.Width = 200;
		//
		//DecripF
		//
		this.DecripF.HeaderText = "Descripción";
		this.DecripF.Name = "DecripF";
		this.DecripF.ReadOnly = true;
		this.DecripF.Width = 300;
		//
		//Tipo
		//
		this.Tipo.HeaderText = "Tipo";
		this.Tipo.Name = "Tipo";
		this.Tipo.ReadOnly = true;
		this.Tipo.Visible = false;
		//
		//txt_Tipo
		//
		this.txt_Tipo.Enabled = false;
		this.txt_Tipo.Location = new System.Drawing.Point(77, 104);
		this.txt_Tipo.Name = "txt_Tipo";
		this.txt_Tipo.Size = new System.Drawing.Size(100, 24);
		this.txt_Tipo.TabIndex = 12;
		this.txt_Tipo.Visible = false;
		//
		//Form1
		//
		this.AutoScaleDimensions = new System.Drawing.SizeF(9.0f, 18.0f);
		this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
		this.BackColor = System.Drawing.Color.White;
		this.ClientSize = new System.Drawing.Size(1127, 454);
		this.Controls.Add(this.chkSeleccionar);
		this.Controls.Add(this.lsADN);
		this.Controls.Add(this.btnActualizar);
		this.Controls.Add(this.GroupBox1);
		this.Font = new System.Drawing.Font("Microsoft Sans Serif", 11.25f, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, 0);
		this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle;
		this.Margin = new System.Windows.Forms.Padding(4);
		this.MaximizeBox = false;
		this.MinimizeBox = false;
		this.Name = "Form1";
		this.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen;
		this.Text = "Paquetes";
		this.GroupBox1.ResumeLayout(false);
		this.GroupBox1.PerformLayout();
		((System.ComponentModel.ISupportInitialize)this.dgvFormato).EndInit();
		this.ResumeLayout(false);
		this.PerformLayout();

	}
	/// <summary>
	/// Each control sits behind a property whose setter locks the form instance through the
	/// Synchronized attribute; plain ones only store the value.
	/// </summary>
	internal virtual GroupBox GroupBox1 {
		get {
			return _GroupBox1;
		}
		[MethodImpl(MethodImplOptions.Synchronized)]
		[DebuggerNonUserCode()]
		set {
			_GroupBox1 = value;
		}
	}

	private GroupBox _GroupBox1;

	internal virtual Label lblNombre {
		get {
			return _lblNombre;
		}
		[MethodImpl(MethodImplOptions.Synchronized)]
		[DebuggerNonUserCode()]
		set {
			_lblNombre = value;
		}
	}

	private Label _lblNombre;

	/// <summary>
	/// Setting this moves the Click handler from the old button to the new one, so the assignment
	/// in InitializeComponent is what wires btnAgregar_Click, and assigning null just unhooks it.
	/// </summary>
	internal virtual Button btnAgregar {
		get {
			return _btnAgregar;
		}
		[MethodImpl(MethodImplOptions.Synchronized)]
		[DebuggerNonUserCode()]
		set {
			EventHandler _btnAgregar_Click = btnAgregar_Click;
			if (_btnAgregar != null) {
				_btnAgregar.Click -= _btnAgregar_Click;
			}
			_btnAgregar = value;
			if (_btnAgregar != null) {
				_btnAgregar.Click += _btnAgregar_Click;
			}
		}
	}

	private Button _btnAgregar;

	internal virtual DataGridView dgvFormato {
		get {
			return _dgvFormato;
		}
		[MethodImpl(MethodImplOptions.Synchronized)]
		[DebuggerNonUserCode()]
		set {
			_dgvFormato = value;
		}
	}

	private DataGridView _dgvFormato;

	/// <summary>
	/// Same handler moving as btnAgregar, for btnActualizar_Click.
	/// </summary>
	internal virtual Button btnActualizar {
		get {
			return _btnActualizar;
		}
		[MethodImpl(MethodImplOptions.Synchronized)]
		[DebuggerNonUserCode()]
		set {
			EventHandler _btnActualizar_Click = btnActualizar_Click;
			if (_btnActualizar != null) {
				_btnActualizar.Click -= _btnActualizar_Click;
			}
			_btnActualizar = value;
			if (_btnActualizar != null) {
				_btnActualizar.Click += _btnActualizar_Click;
			}
		}
	}

	private Button _btnActualizar;

	/// <summary>
	/// Same handler moving, for the KeyDown handler that drives lookup and search.
	/// </summary>
	internal virtual TextBox txtFormato {
		get {
			return _txtFormato;
		}
		[MethodImpl(MethodImplOptions.Synchronized)]
		[DebuggerNonUserCode()]
		set {
			KeyEventHandler _txtFormato_KeyDown = txtFormato_KeyDown;
			if (_txtFormato != null) {
				_txtFormato.KeyDown -= _txtFormato_KeyDown;
			}
			_txtFormato = value;
			if (_txtFormato != null) {
				_txtFormato.KeyDown += _txtFormato_KeyDown;
			}
		}
	}

	private TextBox _txtFormato;

	internal virtual Label Label1 {
		get {
			return _Label1;
		}
		[MethodImpl(MethodImplOptions.Synchronized)]
		[DebuggerNonUserCode()]
		set {
			_Label1 = value;
		}
	}

	private Label _Label1;

	internal virtual ListView lsADN {
		get {
			return _lsADN;
		}
		[MethodImpl(MethodImplOptions.Synchronized)]
		[DebuggerNonUserCode()]
		set {
			_lsADN = value;
		}
	}

	private ListView _lsADN;

	/// <summary>
	/// Same handler moving, for btnRemover_Click.
	/// </summary>
	internal virtual Button btnRemover {
		get {
			return _btnRemover;
		}
		[MethodImpl(MethodImplOptions.Synchronized)]
		[DebuggerNonUserCode()]
		set {
			EventHandler _btnRemover_Click = btnRemover_Click;
			if (_btnRemover != null) {
				_btnRemover.Click -= _btnRemover_Click;
			}
			_btnRemover = value;
			if (_btnRemover != null) {
				_btnRemover.Click += _btnRemover_Click;
			}
		}
	}

	private Button _btnRemover;

	internal virtual TextBox txtNombre {
		get {
			return _txtNombre;
		}
		[MethodImpl(MethodImplOptions.Synchronized)]
		[DebuggerNonUserCode()]
		set {
			_txtNombre = value;
		}
	}

	private TextBox _txtNombre;

	internal virtual Label Label2 {
		get {
			return _Label2;
		}
		[MethodImpl(MethodImplOptions.Synchronized)]
		[DebuggerNonUserCode()]
		set {
			_Label2 = value;
		}
	}

	private Label _Label2;

	/// <summary>
	/// Same handler moving, for btnGuardar_Click.
	/// </summary>
	internal virtual Button btnGuardar {
		get {
			return _btnGuardar;
		}
		[MethodImpl(MethodImplOptions.Synchronized)]
		[DebuggerNonUserCode()]
		set {
			EventHandler _btnGuardar_Click = btnGuardar_Click;
			if (_btnGuardar != null) {
				_btnGuardar.Click -= _btnGuardar_Click;
			}
			_btnGuardar = value;
			if (_btnGuardar != null) {
				_btnGuardar.Click += _btnGuardar_Click;
			}
		}
	}

	private Button _btnGuardar;

	/// <summary>
	/// Same handler moving, for the select-all CheckedChanged handler.
	/// </summary>
	internal virtual CheckBox chkSeleccionar {
		get {
			return _chkSeleccionar;
		}
		[MethodImpl(MethodImplOptions.Synchronized)]
		[DebuggerNonUserCode()]
		set {
			EventHandler _chkSeleccionar_CheckedChanged = chkSeleccionar_CheckedChanged;
			if (_chkSeleccionar != null) {
				_chkSeleccionar.CheckedChanged -= _chkSeleccionar_CheckedChanged;
			}
			_chkSeleccionar = value;
			if (_chkSeleccionar != null) {
				_chkSeleccionar.CheckedChanged += _chkSeleccionar_CheckedChanged;
			}
		}
	}

	private CheckBox _chkSeleccionar;

	internal virtual CheckBox chx_Formas {
		get {
			return _chx_Formas;
		}
		[MethodImpl(MethodImplOptions.Synchronized)]
		[DebuggerNonUserCode()]
		set {
			_chx_Formas = value;
		}
	}

	private CheckBox _chx_Formas;

	internal virtual DataGridViewTextBoxColumn Formato {
		get {
			return _Formato;
		}
		[MethodImpl(MethodImplOptions.Synchronized)]
		[DebuggerNonUserCode()]
		set {
			_Formato = value;
		}
	}

	private DataGridViewTextBoxColumn _Formato;

	internal virtual DataGridViewTextBoxColumn DecripF {
		get {
			return _DecripF;
		}
		[MethodImpl(MethodImplOptions.Synchronized)]
		[DebuggerNonUserCode()]
		set {
			_DecripF = value;
		}
	}

	private DataGridViewTextBoxColumn _DecripF;

	internal virtual DataGridViewTextBoxColumn Tipo {
		get {
			return _Tipo;
		}
		[MethodImpl(MethodImplOptions.Synchronized)]
		[DebuggerNonUserCode()]
		set {
			_Tipo = value;
		}
	}

	private DataGridViewTextBoxColumn _Tipo;

	internal virtual TextBox txt_Tipo {
		get {
			return _txt_Tipo;
		}
		[MethodImpl(MethodImplOptions.Synchronized)]
		[DebuggerNonUserCode()]
		set {
			_txt_Tipo = value;
		}
	}

	private TextBox _txt_Tipo;
	/// <summary>
	/// Main database with terminales, formatosdelta, formasdelta and terminaltareas; it must be set
	/// before Main, since Load binds sql to it.
	/// </summary>
	public string ConnectionString = "";
	/// <summary>
	/// Database that EjecutaNetScript reads script code from; it is also passed on to RunAssembly.
	/// </summary>
	public string scriptsConnectionString = "";

	/// <summary>
	/// Shared helper bound at Load, used by the UI-thread lookups, the terminal tests and the
	/// EnviaFormato path.
	/// </summary>
	public SQLCloudV24.SQLServerTools sql = new SQLCloudV24.SQLServerTools();
	/// <summary>
	/// Replaces {app} in script references and is the root of the Temp log folder.
	/// </summary>
	public string AppPath = "";

	/// <summary>
	/// Each click on Actualizar or Guardar makes a new thread and overwrites these fields; a thread
	/// already running keeps going.
	/// </summary>
	public Thread tr;
	public Thread tr1;
	public Thread tr2;

	public GlobalFunctions gf = new GlobalFunctions();

	/// <summary>
	/// Passed through to the search script run by EjecutaNetScript.
	/// </summary>
	public string uid = "";
	public string Estacion = "";
	/// <summary>
	/// 'formas' or 'formatos', set by the last search or lookup, copied into the hidden Tipo column
	/// by btnAgregar_Click and cleared afterwards.
	/// </summary>
	public string Tipo_F = "";

	/// <summary>
	/// Builds the controls before showing; ShowDialog raises Load and blocks until the dialog
	/// closes.
	/// </summary>
	public void Main()
	{
		InitializeComponent();
		ShowDialog();
	}

	private void frmControlUsuarios_Load(object sender, EventArgs e)
	{
		// Binds the shared helper before IniciaGrid queries through it.
		sql.SetConnection(ConnectionString);

		IniciaGrid();
	}

	/// <summary>
	/// Rebuilds the list from scratch: Clear drops items and columns alike, so the three columns
	/// are added again each time. The third column starts blank and later holds the connection test
	/// result. Errors are only logged.
	/// </summary>
	public void IniciaGrid()
	{
		try
		{
			DataTable dt = sql.SQLTable("SELECT * FROM terminales");

			lsADN.Clear();
			lsADN.Columns.Add("Nombre", 150, HorizontalAlignment.Left);
			lsADN.Columns.Add("Descripción", 200, HorizontalAlignment.Left);
			lsADN.Columns.Add("Observación", 300, HorizontalAlignment.Left);
			foreach (DataRow item in dt.Rows) {
				// cNull turns null and DBNull into an empty string, so missing names or
				// descriptions show as blanks.
				string[] row = { cNull(item["terminal"]), cNull(item["description"]), "" };
				var ADN = new ListViewItem(row);
				lsADN.Items.Add(ADN);
			}
			dt = null;
		}
		catch (Exception ex)
		{
			logErrorFile("Error al iniciar las sucursales: " + ex.ToString());
		}
	}

	private void btnActualizar_Click(object sender, EventArgs e)
	{
		// Runs off the UI thread so the dialog stays responsive while every terminal is tried.
		tr = new Thread(ActualizaSucursal);
		tr.Start();
	}

	private void ActualizaSucursal()
	{
		try
		{
			// Copies the items on the UI thread first. All listed terminals are tested, checked or
			// not, and Parallel.For returns only after each one has finished, so the message box
			// comes last.
			ListViewItem[] items = LeeUI(() => lsADN.Items.Cast<ListViewItem>().ToArray());
			Parallel.For(0, items.Length, Index => {
				analizaSucursal(items[Index]);
			});
			Interaction.MsgBox("Proceso completo!!", MsgBoxStyle.OkOnly);
		}
		catch (Exception ex)
		{
			logErrorFile("Error al actualizar la sucursal: " + ex.ToString());
		}
	}

	private void analizaSucursal(ListViewItem r)
	{
		try
		{
			// Single quotes are doubled so a name such as Sur'1 stays one SQL literal; no row
			// means the terminal has no connection data.
			DataTable dtLocal = sql.SQLTable("SELECT * FROM terminales WHERE terminal = '" + r.Text.Replace("'", "''") + "'");
			if (dtLocal.Rows.Count == 0) {
				EnUI(() => { r.SubItems[2].Text = "Esta terminal no esta configurada"; r.BackColor = Color.Red; });
				return;
			}

			// Builds a SQL Server connection string from that terminal's stored data source,
			// catalog, user and password.
			var ConnectionString = "Data Source = " + cNull(dtLocal.Rows[0]["data_source"]) + ";Initial Catalog=" + cNull(dtLocal.Rows[0]["initial_catalog"]) + ";User ID=" + cNull(dtLocal.Rows[0]["user_id"]) + ";Password=" + cNull(dtLocal.Rows[0]["password"]) + ";Persist Security Info=True";

			// Opening and closing is the whole test: reaching the next line means the server,
			// catalog and credentials were accepted.
			using (System.Data.SqlClient.SqlConnection cn = new System.Data.SqlClient.SqlConnection(ConnectionString)){
			    cn.Open();
			    cn.Close();
			    cn.Dispose();
			}

			EnUI(() => { r.SubItems[2].Text = "Ok."; r.BackColor = Color.LightGreen; });
			dtLocal = null;
		} catch (Exception ex) {
		    EnUI(() => r.BackColor = Color.Red);

			string msg = ex.ToString();
			// Exception text containing this code is shortened to the communication message for
			// both the list and the log; any other error keeps its full text.
			if (msg.IndexOf("0x80131904") >= 0) msg = "Problema de comunicación (VPN)";

			EnUI(() => r.SubItems[2].Text = msg);

			logErrorFile("Error en la terminal " + r.Text + ": " + msg);
		}
	}

	private void chkSeleccionar_CheckedChanged(object sender, EventArgs e)
	{
		// Sets every item to the checkbox state, so unchecking also clears checks made by hand.
		foreach (ListViewItem item in lsADN.Items) {
			item.Checked = chkSeleccionar.Checked;
		}
	}

	private void txtFormato_KeyDown(object sender, KeyEventArgs e)
	{
		// Return looks up the typed code exactly and Down opens a search; KeyCode ignores
		// modifiers while KeyData includes them, so Shift+Return still looks up but Shift+Down
		// does nothing.
		if (e.KeyCode == Keys.Return) {
			LlenaFormato(cNull(txtFormato.Text));
			btnAgregar.Focus();
		} else if ((e.KeyData) == (Keys.Down)) {
			string consulta = "";
			string consulta_val = "";

			// The checkbox picks the table: formasdelta by Forma or formatosdelta by Formato, each
			// also matched on the description.
			if (chx_Formas.Checked) {
				Tipo_F = "formas";

				// Every space becomes a wildcard, so typing 'caja chica' gives the pattern
				// '%caja%chica%' for both columns.
				consulta = "SELECT Forma, Descrip FROM formasdelta WHERE Forma LIKE '%" + Strings.Replace(cNull(txtFormato.Text).Replace("'", "''"), " ", "%", 1) + "%' OR descrip LIKE '%" + Strings.Replace(cNull(txtFormato.Text).Replace("'", "''"), " ", "%", 1) + "%' ORDER BY descrip";
				// The query goes to the BUSQUEDA script as ?-separated parameters; a result
				// containing 'Error:' clears the box, a blank one changes nothing, and anything
				// else is taken as the code to look up.
				consulta_val = EjecutaNetScript("BUSQUEDA", "", uid, Estacion, true, "?ConsultaSQL=" + consulta + "?Titulo=Formatos?Ancho=800");

				if (consulta_val.IndexOf("Error:") >= 0) {
					txtFormato.Text = "";
				} else {
					if ((consulta_val.Trim() != "")) {
						txtFormato.Text = consulta_val;

						LlenaFormato(cNull(txtFormato.Text));
						btnAgregar.Focus();
					}
				}
			} else {
				Tipo_F = "formatos";
				// Same flow as the formas branch, against formatosdelta.
				consulta = "SELECT Formato, Descrip FROM formatosdelta WHERE formato LIKE '%" + Strings.Replace(cNull(txtFormato.Text).Replace("'", "''"), " ", "%", 1) + "%' OR descrip LIKE '%" + Strings.Replace(cNull(txtFormato.Text).Replace("'", "''"), " ", "%", 1) + "%' ORDER BY descrip";
				consulta_val = EjecutaNetScript("BUSQUEDA", "", uid, Estacion, true, "?ConsultaSQL=" + consulta + "?Titulo=Formatos?Ancho=800");

				if (consulta_val.IndexOf("Error:") >= 0) {
					txtFormato.Text = "";
				} else {
					if ((consulta_val.Trim() != "")) {
						txtFormato.Text = consulta_val;

						LlenaFormato(cNull(txtFormato.Text));
						btnAgregar.Focus();
					}
				}
			}
		}
	}

	/// <summary>
	/// Exact lookup that replaces the typed text with the stored code and description and records
	/// the table in Tipo_F. On a miss it clears the code and puts the not-found marker in
	/// txtNombre, which btnAgregar_Click refuses to add.
	/// </summary>
	private void LlenaFormato(string formato)
	{
		try
		{
			if (chx_Formas.Checked) {
				DataTable dt;

				dt = sql.SQLTable("SELECT forma, descrip FROM formasdelta WHERE forma = '" + formato.Replace("'", "''") + "'");
				if (dt.Rows.Count == 0) {
					txtFormato.Text = "";
					txtNombre.Text = "FORMATO NO ENCONTRADO";
					return;
				}
				txtFormato.Text = cNull(dt.Rows[0]["forma"]);
				txtNombre.Text = cNull(dt.Rows[0]["descrip"]);
				Tipo_F = "formas";
			} else {
				DataTable dt;

				dt = sql.SQLTable("SELECT formato, descrip FROM formatosdelta WHERE formato = '" + formato.Replace("'", "''") + "'");
				if (dt.Rows.Count == 0) {
					txtFormato.Text = "";
					txtNombre.Text = "FORMATO NO ENCONTRADO";
					return;
				}
				txtFormato.Text = cNull(dt.Rows[0]["formato"]);
				txtNombre.Text = cNull(dt.Rows[0]["descrip"]);
				Tipo_F = "formatos";
			}
		}
		catch (Exception ex)
		{
			logErrorFile("Error al buscar el formato: " + ex.ToString());
		}
	}

	private void btnAgregar_Click(object sender, EventArgs e)
	{
		// Stops on the not-found marker or an empty code; duplicates are not checked, so the same
		// code can be added twice.
		if (txtNombre.Text == "FORMATO NO ENCONTRADO" | txtFormato.Text == "") {
			return;
		}

		// The third value fills the hidden Tipo column, which Guardar later writes out.
		string[] row = { txtFormato.Text, txtNombre.Text, Tipo_F };
		dgvFormato.Rows.Add(row);

		txtNombre.Text = "";
		txtFormato.Text = "";
		Tipo_F = "";
	}

	private void btnRemover_Click(object sender, EventArgs e)
	{
		// MultiSelect is off, so at most one row can be selected.
		if (dgvFormato.SelectedRows.Count == 0) {
			return;
		}
		dgvFormato.Rows.Remove(dgvFormato.SelectedRows[0]);
	}

	private void btnGuardar_Click(object sender, EventArgs e)
	{
		tr1 = new Thread(IniciaGuardado);
		tr1.Start();
	}

	private void IniciaGuardado()
	{
		// An empty grid ends the save with no message box.
		if (LeeUI(() => dgvFormato.Rows.Count) == 0) {
		    return;
		}

		ListViewItem[] items = LeeUI(() => lsADN.Items.Cast<ListViewItem>().ToArray());
		// One Guardar per terminal, in parallel; the grid is cleared only after all of them have
		// returned.
		Parallel.For(0, items.Length, Index => {
			Guardar(items[Index]);
		});

		EnUI(() => dgvFormato.Rows.Clear());

		Interaction.MsgBox("Proceso completo!!", MsgBoxStyle.OkOnly);
	}

	private void Guardar(ListViewItem r)
	{
		try
		{
			// Only checked terminals get tasks.
			if (!r.Checked) {
				return;
			}

			// Each call builds its inserts on its own instance, because terminals run in parallel.
			var sql = new SQLServerTools();
			// Tasks go into terminaltareas on the main database, with emisor naming the terminal.
			sql.SetConnection(ConnectionString);

			foreach (DataGridViewRow rw in dgvFormato.Rows) {
				Console.WriteLine(r.Text);

				string rz;
				// The terminals run in parallel and share this one builder, so each row is built
				// and sent whole before another terminal's row starts.
				lock (sql) {
				sql.Reset();
				sql.CreateInsert("terminaltareas");
				// Cell 2 is the hidden Tipo value and cell 0 the code: a grid row with code ABC
				// and type formatos gives terminal T1 mensaje and tipo 'formatos', emisor 'T1' and
				// guid 'ABC'.
				sql.AddField("mensaje", (dynamic)rw.Cells[2].Value);
				sql.AddField("tipo", (dynamic)rw.Cells[2].Value);
				sql.AddField("emisor", r.Text);
				sql.AddField("guid", (dynamic)rw.Cells[0].Value);

				rz = sql.Exec();
				}
				// The first failed insert is logged and ends this terminal's loop; rows already
				// inserted stay.
				if (rz != "Ok.") {
					logErrorFile("Error al guardar: " + rz);
					return;
				}
			}
		}
		catch (Exception ex)
		{
			logErrorFile("Error al guardar los terminaltareas: " + ex.ToString());
		}
	}

	/// <summary>
	/// Loads a script's code, date and references from formatosdelta in the scripts database, keyed
	/// by the procedure name, then runs it. Returns the script's return value, an empty string when
	/// no row matches, or 'Error: ...' on an exception, which callers look for.
	/// </summary>
	public string EjecutaNetScript(string Procedimiento, string Referencias, string Uid, string Estacion, bool CompileOnMemory, string MyParameters, object NetObject = null)
	{
		try
		{
			DataTable dtR;
			var SQLCloud = new SQLCloudTools();
			dtR = gf.SQLTable("SELECT codigo, usufecha, referencias FROM formatosdelta WHERE formato = '" + (Procedimiento ?? "").Replace("'", "''") + "'", scriptsConnectionString);
			if (dtR == null | dtR.Rows.Count == 0) {
				return "";
			}
			// Joins the stored references to any given by the caller with a semicolon, after {app}
			// is replaced by AppPath.
			if ((Referencias != "")) {
				Referencias += ";" + Strings.Replace(dtR.Rows[0]["referencias"].ToString(), "{app}", AppPath);
			} else {
				Referencias += Strings.Replace(dtR.Rows[0]["referencias"].ToString(), "{app}", AppPath);
			}
			// RunAssembly's own result is only printed to the console; the caller gets
			// getReturnValue.
			Console.WriteLine(SQLCloud.RunAssembly(dtR.Rows[0]["codigo"].ToString(), Procedimiento, Conversions.ToDate(dtR.Rows[0]["usufecha"].ToString()), Referencias, Uid, Estacion, AppPath, ConnectionString, CompileOnMemory, MyParameters, null, "", scriptsConnectionString));
			return SQLCloud.getReturnValue();
		}
		catch (Exception ex)
		{
			return "Error: " + ex.Message + "\r\n\r\nVerifique que cuenta con la versión correcta de SQLCloud";
		}
	}

	/// <summary>
	/// Handles every pending 'formatos' task in parallel and deletes each by id once ImportaFormato
	/// returns. ImportaFormato reports failures only to the log, so the task is deleted either way.
	/// </summary>
	private void EnviaFormato()
	{
		try
		{
			DataTable dtR = sql.SQLTable("SELECT * FROM terminaltareas WHERE tipo ='formatos'");

			Parallel.For(0, dtR.Rows.Count, Index => {
				ImportaFormato(dtR.Rows[Index]);

				sql.SQLExec("DELETE FROM terminaltareas WHERE id = " + dtR.Rows[Index]["id"]);
			});

			Interaction.MsgBox("Proceso completo!!", MsgBoxStyle.OkOnly);
		}
		catch (Exception ex)
		{
			logErrorFile("Error al iniciar el envio:  " + ex.ToString());
		}
	}

	private void ImportaFormato(DataRow r)
	{
		try
		{
			// Resolves the task's emisor to the terminal's stored connection fields.
			DataTable dtLocal = sql.SQLTable("SELECT * FROM terminales WHERE terminal = '" + cNull(r["emisor"]).Replace("'", "''") + "'", ConnectionString);
			string val = "";
			if (dtLocal.Rows.Count == 0) {
				logErrorFile("Esta sucursal no esta configurada: " + cNull(r["emisor"]));
				return;
			}
			// Each task gets its own helper bound to its terminal, apart from the shared sql.
			var sql2 = new SQLServerTools();

			string ConnectionString2 = "Data Source = " + cNull(dtLocal.Rows[0]["data_source"]) + ";Initial Catalog=" + cNull(dtLocal.Rows[0]["initial_catalog"]) + ";User ID=" + cNull(dtLocal.Rows[0]["user_id"]) + ";Password=" + cNull(dtLocal.Rows[0]["password"]) + ";Persist Security Info=True";
			sql2.SetConnection(ConnectionString2);

			// The source row comes from the main database, keyed by the task's guid.
			var dtRow = sql.SQLTable("SELECT * FROM formatosdelta WHERE formato = '" + cNull(r["guid"]).Replace("'", "''") + "'");
			if (dtRow.Rows.Count == 0) {
				logErrorFile("El formato " + cNull(r["guid"]) + " no existe localmente");
				return;
			}
			// A result other than 'Ok.' ends here unlogged; SalvaPaquete returns its error as
			// text.
			val = SalvaPaquete(dtRow.Rows[0], sql2);
			if (val != "Ok.") {
				return;
			}

			dtRow.Dispose();
		}
		catch (Exception ex)
		{
			string msg = ex.ToString();
			// Same shortening of the communication error as in analizaSucursal.
			if (msg.IndexOf("0x80131904") >= 0) msg = "Problema de comunicación (VPN)";

			logErrorFile("Error en la terminal: " + cNull(r["emisor"]) + ": " + msg);
		}
	}

	public string SalvaPaquete(DataRow r, SQLServerTools sql_terminal)
	{
		try
		{
			string val = "";
			// Upserts one formatosdelta row on the terminal: an existing row with the same formato
			// is updated, otherwise one is inserted. Reset is called before the new statement is
			// started.
			var dtRow = sql_terminal.SQLTable("SELECT * FROM formatosdelta WHERE formato = '" + Convert.ToString(r["formato"]).Replace("'", "''") + "'");
			sql_terminal.Reset();
			if ((dtRow.Rows.Count == 0)) {
				sql_terminal.CreateInsert("formatosdelta");
			} else {
				sql_terminal.CreateUpdate("formatosdelta", "formato = '" + Convert.ToString(r["formato"]).Replace("'", "''") + "'");
			}
			sql_terminal.AddField("codigo", (dynamic)r["codigo"]);
			sql_terminal.AddField("descrip", (dynamic)r["descrip"]);
			sql_terminal.AddField("formato", (dynamic)r["formato"]);
			sql_terminal.AddField("grupo", (dynamic)r["grupo"]);
			sql_terminal.AddField("catalogo", (dynamic)r["catalogo"]);
			sql_terminal.AddField("referencias", (dynamic)r["referencias"]);
			sql_terminal.AddField("tipo", (dynamic)r["tipo"]);
			// Audit fields get a fixed user name and the current local date and time, with the
			// time also as HH:mm:ss text.
			sql_terminal.AddField("usuario", "OPERADOR");
			sql_terminal.AddField("usufecha", DateTime.Now);
			sql_terminal.AddField("usuhora", DateTime.Now.ToString("HH:mm:ss"));
			sql_terminal.CreateQuery();

			val = sql_terminal.Exec();
			// Any Exec result other than 'Ok.' is returned with an 'Error: ' prefix.
			if (val != "Ok.") {
				return "Error: " + val;
			}
			return "Ok.";
		}
		catch (Exception ex)
		{
			return "Error:" + ex.ToString();
		}
	}

	/// <summary>
	/// Returns 0 for null, non-numeric or out-of-range input; int.Parse accepts surrounding spaces,
	/// so ' 42 ' gives 42 while '4.2' gives 0.
	/// </summary>
	private int val(object dato)
	{
		try
		{
			return int.Parse(dato.ToString());
		}
		catch (Exception)
		{
			return 0;
		}
	}

	/// <summary>
	/// Trimmed text of any value; null gives an empty string through the caught exception, and
	/// DBNull gives one through its own ToString.
	/// </summary>
	public string cNull(object dato)
	{
		try
		{
			return dato.ToString().Trim();
		}
		catch (Exception)
		{
			return "";
		}
	}

	private void EnUI(Action accion)
	{
		// From a worker thread the action runs on the UI thread and the caller waits for it; on
		// the UI thread it runs directly.
		if (InvokeRequired) Invoke(accion); else accion();
	}

	private T LeeUI<T>(Func<T> lectura)
	{
		// Reads a value on the UI thread the same way, so workers can copy control data.
		return InvokeRequired ? (T)Invoke(lectura) : lectura();
	}

	public void logErrorFile(string sData)
	{
		sData += "\r\n";
		object f;
		// Deletes only the log dated exactly ten days back, so an old log is removed only if some
		// error is logged exactly ten days after it.
		string fDelete = string.Format("{0}\\Temp\\LogControlFormasFormatos{1:yyyyMMdd}.txt", AppPath, DateAndTime.Now.AddDays(-10));
		if (System.IO.File.Exists(fDelete)) System.IO.File.Delete(fDelete);

		f = string.Format("{0}\\Temp\\LogControlFormasFormatos{1:yyyyMMdd}.txt", AppPath, DateAndTime.Now);
		// A failed write to the file is ignored; the line still goes to the console.
		try {
			System.IO.File.AppendAllText((string)f, DateAndTime.Now + " --- " + sData);
		} catch {
		}

		Console.Write(DateAndTime.Now + " --- " + sData);
	}

	/// <summary>
	/// Repeats EjecutaNetScript step for step, with the same lookups, arguments and return values.
	/// </summary>
	public string EjecutaNetScriptCopia(string Procedimiento, string Referencias, string Uid, string Estacion, bool CompileOnMemory, string MyParameters, object NetObject = null)
	{
		try
		{
			DataTable dtR;
			var SQLCloud = new SQLCloudTools();
			dtR = gf.SQLTable("SELECT codigo, usufecha, referencias FROM formatosdelta WHERE formato = '" + (Procedimiento ?? "").Replace("'", "''") + "'", scriptsConnectionString);
			if (dtR == null | dtR.Rows.Count == 0) {
				return "";
			}
			if ((Referencias != "")) {
				Referencias += ";" + Strings.Replace(dtR.Rows[0]["referencias"].ToString(), "{app}", AppPath);
			} else {
				Referencias += Strings.Replace(dtR.Rows[0]["referencias"].ToString(), "{app}", AppPath);
			}
			Console.WriteLine(SQLCloud.RunAssembly(dtR.Rows[0]["codigo"].ToString(), Procedimiento, Conversions.ToDate(dtR.Rows[0]["usufecha"].ToString()), Referencias, Uid, Estacion, AppPath, ConnectionString, CompileOnMemory, MyParameters, null, "", scriptsConnectionString));
			return SQLCloud.getReturnValue();
		}
		catch (Exception ex)
		{
			return "Error: " + ex.Message + "\r\n\r\nVerifique que cuenta con la versión correcta de SQLCloud";
		}
	}

}
