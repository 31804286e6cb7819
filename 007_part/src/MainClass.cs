/*
 * Runs a fixed-size dialog that edits, for one user, the rows of the barras table and the
 * opcionesBarra options under each, building a row of checkboxes and buttons per record at run
 * time. Every row control carries a Tag of ?Key=Value pairs (OrdenBarra or OrdenOpcion,
 * OrdenGlobal, Padre) that ObtieneValor reads back, and the move handlers keep those tags, the
 * rows' Top and the ordenTemporal and barraTemporal columns in step. LlenaDatosDeBarra lays rows
 * out from the saved columns and LlenaDatosDeBarraPorCambioDeOrden from the temporary ones.
 * GuardaDatos copies tag values into the saved columns, btnSalir copies saved back over temporary,
 * and dialogs and searches go through EjecutaNetScript.
 */
using System;
using System.Drawing;
using System.Runtime.CompilerServices;
using System.Windows.Forms;
using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;

/// <summary>
/// ConnectionString, scriptsConnectionString, MyParameters, AppPath and SQLBuilder are read but
/// never assigned in this class, so they must hold their values before Main is called; Main then
/// creates the static controls and shows the form modally.
/// </summary>
public class MainClass : System.Windows.Forms.Form
{
	/// <summary>
	/// Every query and statement in this class is handed as text to gf.SQLTable or gf.ExecSQL
	/// together with ConnectionString, except the script lookup in EjecutaNetScript, which passes
	/// scriptsConnectionString instead.
	/// </summary>
	public SQLCloudV24.GlobalFunctions gf = new SQLCloudV24.GlobalFunctions();
	/// <summary>
	/// ConnectionString serves the barras, opcionesBarra and usuarios queries;
	/// scriptsConnectionString is used for the formatosdelta lookup and is also forwarded to
	/// RunAssembly.
	/// </summary>
	public string ConnectionString, scriptsConnectionString;
	/// <summary>
	/// Holds ?Name=Value pairs that Load reads through ObtieneParametro, for example
	/// "?Usuario=U1?Estacion=E1?UsuarioBarra=U2"; names are matched without regard to case.
	/// </summary>
	public string MyParameters = "";
	/// <summary>
	/// Prefix for every image path and the replacement for {app} in script references;
	/// InitializeComponent loads images with Image.FromFile, which throws when a file is missing,
	/// so this must point at the right folder before Main runs.
	/// </summary>
	public string AppPath = "";
	/// <summary>
	/// Keeps the last user search query built by txtUsuario_KeyDown, which is sent to the BUSQUEDA
	/// script as its ConsultaSQL parameter.
	/// </summary>
	public string strSQL = "";
	/// <summary>
	/// Keeps the last value returned by the BUSQUEDA script; a value containing "Error:" clears the
	/// user box instead of loading it.
	/// </summary>
	public string sValue = "";
	/// <summary>
	/// sUsuario and sEstacion are forwarded to every script call; GuardaDatos writes sUsuario to
	/// usuUsuario only when it is not empty.
	/// </summary>
	public string sUsuario = "";
	public string sEstacion = "";
	/// <summary>
	/// When Load finds a non-empty UsuarioBarra parameter, this user's name and bars are loaded
	/// without a search.
	/// </summary>
	public string sUsuarioBarra = "";
	/// <summary>
	/// Used only through late binding in GuardaDatos, which calls Reset, CreateUpdate, AddField and
	/// CreateQuery and reads SQL, so the object placed here must expose those members or the calls
	/// fail at run time.
	/// </summary>
	public object SQLBuilder;


	public bool bCerrarAlGuardar= false;
	/// <summary>
	/// Running row counter: each build resets it and adds one per bar and per shown option, so
	/// afterwards it equals the number of rows and OrdenGlobal values run from 1 to it. BajarOpcion
	/// and BajarBarra use it to spot the last row, and btnSalir treats a value above 0 as proof
	/// that rows were built.
	/// </summary>
	public int iOrdenGlobal = 0;
	/// <summary>
	/// Equals the vertical pitch of one row (checkbox height 50 plus 5, or expand button height 30
	/// plus 25), so shifting a row's controls by it moves them exactly one row up or down.
	/// </summary>
	public int iFactor = 55;

	private System.ComponentModel.IContainer components;
	/// <summary>
	/// Every dynamic row is positioned from Label1's Left, Top and Height, so moving or resizing
	/// this label moves the whole list.
	/// </summary>
	internal System.Windows.Forms.Label Label1;
	/// <summary>
	/// Its trimmed text is the user key for every query; CharacterCasing.Upper upper-cases what is
	/// typed, and most handlers return at once while it is empty.
	/// </summary>
	internal System.Windows.Forms.TextBox txtUsuario;
	internal System.Windows.Forms.Button btnBuscar;
	internal System.Windows.Forms.TextBox txtNombre;
	internal System.Windows.Forms.Button btnCopiar;
	internal System.Windows.Forms.Button btnAgregarBarra;
	internal System.Windows.Forms.Button btnAgregarOpcion;
	/// <summary>
	/// btnModificarBarra and btnModificarOpcion are created hidden, and the Scroll handler does not
	/// reposition them.
	/// </summary>
	internal System.Windows.Forms.Button btnModificarBarra;
	internal System.Windows.Forms.Button btnModificarOpcion;
	internal System.Windows.Forms.Button btnGuardar;
	internal System.Windows.Forms.Button btnAceptar;
	internal System.Windows.Forms.Button btnSalir;

	/// <summary>
	/// Only wires Load and Scroll; the controls do not exist until Main calls InitializeComponent,
	/// which happens before ShowDialog raises Load.
	/// </summary>
	public MainClass()
	{
		Load += frmDerechosDeBarra_Load;
		Scroll += frmDerechosDeBarra_Scroll;
	}

	/// <summary>
	/// InitializeComponent has to run first because the Load handler touches txtUsuario, btnSalir
	/// and Label1; ShowDialog then blocks until Close is called.
	/// </summary>
	public void Main()
	{
		InitializeComponent();
		ShowDialog();
	}

	/// <summary>
	/// Runs once when the dialog opens: it turns on scrolling so rows below the fixed 620-pixel
	/// height can be reached, reads the caller's parameters, and preloads a user when one was
	/// passed.
	/// </summary>
	private void frmDerechosDeBarra_Load(System.Object sender, System.EventArgs e)
	{
		AutoScroll = true;
		// Pressing Esc clicks btnSalir, so closing with Esc also resets the temporary order
		// columns.
		CancelButton = btnSalir;
		// ObtieneParametro returns "" for a missing name, so with no UsuarioBarra parameter the
		// form opens empty and waits for a search.
		sUsuario = ObtieneParametro("Usuario");
		sEstacion = ObtieneParametro("Estacion");
		sUsuarioBarra = ObtieneParametro("UsuarioBarra");
		
		if (sUsuarioBarra != "")
		{
			txtUsuario.Text = sUsuarioBarra;
			// The name is looked up first, then the rows are built from the saved orden and barra
			// columns.
			LlenaDatosDelUsuario(sUsuarioBarra);
			LlenaDatosDeBarra(sUsuarioBarra);
			bCerrarAlGuardar = true;
			
		}
	}

	
	/// <summary>
	/// Removes every CheckBox from the form; the static layout has none, so only bar and option row
	/// checkboxes go. The list is gathered before the loop, so the loop never enumerates the
	/// collection it removes from.
	/// </summary>
	private void EliminaChecks()
	{
		System.Collections.Generic.List<CheckBox> oControles = GetTypeControls<CheckBox>(this, false);
		Control oControl;
		foreach(Control oControl_loopVariable in oControles)
		{
			oControl = oControl_loopVariable;
			Controls.Remove(oControl);
		}
	}
	/// <summary>
	/// Removes the option image boxes the same way; the static layout has no PictureBox either.
	/// </summary>
	private void EliminaPictures()
	{
		System.Collections.Generic.List<PictureBox> oControles = GetTypeControls<PictureBox>(this, false);
		Control oControl;
		foreach(Control oControl_loopVariable in oControles)
		{
			oControl = oControl_loopVariable;
			Controls.Remove(oControl);
		}
	}
	/// <summary>
	/// Unlike the other two removers this filters by name, because the static action buttons must
	/// survive a rebuild; only names that begin with a row-button prefix are removed.
	/// </summary>
	private void EliminaBotones()
	{
		System.Collections.Generic.List<Button> oControles = GetTypeControls<Button>(this, false);
		Control oControl;
		foreach(Control oControl_loopVariable in oControles)
		{
			oControl = oControl_loopVariable;
			// The 8-character prefixes btnSubir and btnBajar catch both the Barra and Opc
			// variants. Strings.Mid returns the shorter text when a name is shorter than the
			// length asked for, so short names simply fail to match instead of throwing.
			if (Strings.Mid(oControl.Name, 1, 8) == "btnSubir" || Strings.Mid(oControl.Name, 1, 8) == "btnBajar" || Strings.Mid(oControl.Name, 1, 11) == "btnModBarra" || Strings.Mid(oControl.Name, 1, 11) == "btnDelBarra" || Strings.Mid(oControl.Name, 1, 9) == "btnExpand" || Strings.Mid(oControl.Name, 1, 9) == "btnAddOpc" || Strings.Mid(oControl.Name, 1, 9) == "btnModOpc" || Strings.Mid(oControl.Name, 1, 9) == "btnDelOpc" || Strings.Mid(oControl.Name, 1, 9) == "btnExpand")
			{
				Controls.Remove(oControl);
			}
		}
	}
	/// <summary>
	/// Rebuilds every row from the saved columns: bars for the user ordered by orden, and for each
	/// bar whose expand flag is non-zero its options ordered by orden. A bar row gets eight
	/// controls and an option row a checkbox, an image box when it has one, and four buttons; all
	/// of them share one Click or CheckedChanged handler.
	/// </summary>
	private void LlenaDatosDeBarra(string strUsuario)
	{
		Button btnBoton;
		CheckBox chkBoxBarra;
		System.Data.DataTable dts, dts1;
		// Row index used for the vertical position; it counts bars and shown options alike, so
		// hidden options of collapsed bars leave no gaps.
		int intSaltoEn = 0;
		
		// Reset before counting so OrdenGlobal starts at 1 for the first bar on every rebuild.
		iOrdenGlobal = 0;

		// Old row controls must go first: the handlers find controls by name through
		// Controls[name], which returns the first match, so leftover rows with the same names
		// would be found instead of the new ones.
		EliminaChecks();
		EliminaPictures();
		EliminaBotones();
		
		// If the table comes back null no rows are built and iOrdenGlobal stays 0.
		dts = gf.SQLTable("SELECT * FROM barras WHERE usuario = '" + EscapaSQL(strUsuario) + "' ORDER BY orden", ConnectionString);
		
		if (! (dts == null))
		{
			PictureBox pctImagen;
			int i;
			int I;
			Point NewLocation = default(Point);
			Size NewSize = default(Size);
			
			for (i = 0; i <= dts.Rows.Count - 1; i++)
			{
				// Bars and options share this counter in display order; with bar A showing two
				// options and bar B after it, A gets 1, its options 2 and 3, and B gets 4.
				iOrdenGlobal += 1;
				//EL BOTON DE EXPANSION
				btnBoton = new Button();
				btnBoton.Name = "btnExpand" + dts.Rows[i]["barra"].ToString();
				btnBoton.BackColor = Color.White;
				btnBoton.Width = 35;
				btnBoton.Height = 30;
				btnBoton.Visible = true;
				// A new button's Top is 0, so the offset is (0 + 30 + 25) * intSaltoEn = 55 per
				// row, the same as iFactor. The +20 here against +10 for the checkboxes centres
				// the 30-high button inside the 50-high row; row 2, for example, starts 110 pixels
				// below row 0.
				btnBoton.Location = NewLocation = new Point(Label1.Left, Label1.Top + Label1.Height + 20 + ((btnBoton.Top + btnBoton.Height + 25) * intSaltoEn));
				// Conversion.Val returns 0 for an empty or non-numeric value, so a blank expand
				// column counts as collapsed and gets the open icon.
				if (Conversion.Val(dts.Rows[i]["expand"].ToString()) != 0)
				{
					btnBoton.BackgroundImage = Image.FromFile(AppPath + "/interface/imagenes/cerrarelemento.png");
					// A bar tag reads, for example,
					// "?Expand=1?OrdenBarra=2?OrdenGlobal=4?Padre=Yo"; Padre=Yo marks bar rows,
					// while option rows carry their bar key there.
					btnBoton.Tag = "?Expand=" + dts.Rows[i]["expand"].ToString() + "?OrdenBarra=" + dts.Rows[i]["orden"].ToString() + "?OrdenGlobal=" + Conversions.ToString(iOrdenGlobal) + "?Padre=Yo";
				}
				else
				{
					btnBoton.BackgroundImage = Image.FromFile(AppPath + "/interface/imagenes/abrirelemento.png");
					btnBoton.Tag = "?Expand=" + dts.Rows[i]["expand"].ToString() + "?OrdenBarra=" + dts.Rows[i]["orden"].ToString() + "?OrdenGlobal=" + Conversions.ToString(iOrdenGlobal) + "?Padre=Yo";
				}
				
				btnBoton.BackgroundImageLayout = ImageLayout.Stretch;
				btnBoton.UseVisualStyleBackColor = false;
				Controls.Add(btnBoton);
				// All row buttons share Button_Click, which tells them apart only by the prefix of
				// Name, so the prefixes and the bar key appended here must not be changed
				// independently.
				btnBoton.Click += Button_Click;
				
				//EL CHECK BOX DE LA BARRA
				chkBoxBarra = new CheckBox();
				// The bar key is appended after an 11-character prefix, which is why GuardaDatos
				// reads the key with Mid(Name, 12).
				chkBoxBarra.Name = "chkBoxBarra" + dts.Rows[i]["barra"].ToString();
				chkBoxBarra.BackColor = Color.LightGreen;
				chkBoxBarra.Width = 553;
				chkBoxBarra.Height = 50;
				chkBoxBarra.Font = new Font("Microsoft Sans Serif", 12, FontStyle.Bold | FontStyle.Italic, GraphicsUnit.Point, ((byte) (0)));
				chkBoxBarra.Text = dts.Rows[i]["descripcion"].ToString();
				chkBoxBarra.Visible = true;
				// Indented 40 pixels from Label1; the vertical formula gives (0 + 50 + 5) *
				// intSaltoEn, again 55 per row.
				chkBoxBarra.Location = NewLocation = new Point((Label1.Left + 40), Label1.Top + Label1.Height + 10 + ((chkBoxBarra.Top + chkBoxBarra.Height + 5) * intSaltoEn));
				if (Conversion.Val(dts.Rows[i]["activa"].ToString()) != 0)
					chkBoxBarra.Checked = true;
				
				// OrdenBarra comes from the saved orden column here; the other builder fills it
				// from ordenTemporal, and SubirBarra and BajarBarra read it back as the bar's
				// current position.
				chkBoxBarra.Tag = "?OrdenBarra=" + dts.Rows[i]["orden"].ToString() + "?OrdenGlobal=" + Conversions.ToString(iOrdenGlobal) + "?Padre=Yo";
				Controls.Add(chkBoxBarra);
				chkBoxBarra.CheckedChanged += Checked_Changed;
				
				//EL CHECK BOX DE LA EXPANSION
				chkBoxBarra = new CheckBox();
				// Second checkbox of the bar row; its checked state maps to the abierta column and
				// is written only by GuardaDatos.
				chkBoxBarra.Name = "chkBoxExpan" + dts.Rows[i]["barra"].ToString();
				chkBoxBarra.BackColor = Color.LightGreen;
				chkBoxBarra.Width = 82;
				chkBoxBarra.Height = 50;
				chkBoxBarra.Font = new Font("Microsoft Sans Serif", 9, System.Drawing.FontStyle.Italic, GraphicsUnit.Point, ((byte) (0)));
				chkBoxBarra.Text = "Expandida";
				chkBoxBarra.Visible = true;
				// Fixed x of 608, just right of the 553-wide bar checkbox that starts 40 pixels
				// in; chkBoxBarra now refers to this control, so the buttons below are placed from
				// its right edge at 608 + 82 = 690.
				chkBoxBarra.Location = new Point(608, Label1.Top + Label1.Height + 10 + ((chkBoxBarra.Top + chkBoxBarra.Height + 5) * intSaltoEn));
				if (Conversion.Val(dts.Rows[i]["abierta"].ToString()) != 0)
					chkBoxBarra.Checked = true;
				
				chkBoxBarra.Tag = "?OrdenBarra=" + dts.Rows[i]["orden"].ToString() + "?OrdenGlobal=" + Conversions.ToString(iOrdenGlobal) + "?Padre=Yo";
				Controls.Add(chkBoxBarra);
				chkBoxBarra.CheckedChanged += Checked_Changed;
				
				//EL BOTON DE SUBIR
				btnBoton = new Button();
				btnBoton.Name = "btnSubirBarra" + dts.Rows[i]["barra"].ToString();
				btnBoton.BackColor = Color.White;
				btnBoton.Width = 25;
				btnBoton.Height = 23;
				btnBoton.Visible = true;
				// 690 + 5 = 695; the up button shares the row's top.
				btnBoton.Location = new Point(checked(chkBoxBarra.Left + chkBoxBarra.Width + 5), chkBoxBarra.Top);
				
				btnBoton.BackgroundImage = Image.FromFile(AppPath + "/interface/imagenes/arriba.png");
				
				btnBoton.BackgroundImageLayout = ImageLayout.Stretch;
				
				btnBoton.UseVisualStyleBackColor = false;
				btnBoton.Tag = "?OrdenBarra=" + dts.Rows[i]["orden"].ToString() + "?OrdenGlobal=" + Conversions.ToString(iOrdenGlobal) + "?Padre=Yo";
				Controls.Add(btnBoton);
				btnBoton.Click += Button_Click;
				
				//EL BOTON DE BAJAR
				btnBoton = new Button();
				btnBoton.Name = "btnBajarBarra" + dts.Rows[i]["barra"].ToString();
				btnBoton.BackColor = Color.White;
				btnBoton.Width = 25;
				btnBoton.Height = 23;
				btnBoton.Visible = true;
				// 27 pixels down: the 23-high up button plus a 4-pixel gap, so both arrows fit
				// inside the 50-high row.
				btnBoton.Location = NewLocation = new Point(checked(chkBoxBarra.Left + chkBoxBarra.Width + 5), chkBoxBarra.Top + 27);
				
				btnBoton.BackgroundImage = Image.FromFile(AppPath + "/interface/imagenes/abajo.png");
				
				btnBoton.BackgroundImageLayout = ImageLayout.Stretch;
				
				btnBoton.UseVisualStyleBackColor = false;
				btnBoton.Tag = "?OrdenBarra=" + dts.Rows[i]["orden"].ToString() + "?OrdenGlobal=" + Conversions.ToString(iOrdenGlobal) + "?Padre=Yo";
				Controls.Add(btnBoton);
				btnBoton.Click += Button_Click;
				
				//EL BOTON DE MODIFICAR LA BARRA
				btnBoton = new Button();
				btnBoton.Name = "btnModBarra" + dts.Rows[i]["barra"].ToString();
				btnBoton.BackColor = Color.FromArgb(255, 255, 128);
				btnBoton.Font = new Font("Microsoft Sans Serif", 9, System.Drawing.FontStyle.Regular, GraphicsUnit.Point, ((byte) (0)));
				btnBoton.Width = 25;
				btnBoton.Height = 50;
				btnBoton.Visible = true;
				// 690 + 33 = 723; the add and delete buttons follow at 751 and 779, each 25 wide
				// with 3-pixel gaps.
				btnBoton.Location = new Point(checked(chkBoxBarra.Left + chkBoxBarra.Width + 33), chkBoxBarra.Top);

				// Environment.NewLine between letters stacks the caption vertically in the narrow
				// button.
				btnBoton.Text = "M" + Environment.NewLine + "o" + Environment.NewLine + "d";
				btnBoton.UseVisualStyleBackColor = false;
				btnBoton.Tag = "?OrdenBarra=" + dts.Rows[i]["orden"].ToString() + "?OrdenGlobal=" + Conversions.ToString(iOrdenGlobal) + "?Padre=Yo";
				Controls.Add(btnBoton);
				btnBoton.Click += Button_Click;
				
				//EL BOTON DE AGREGAR UNA OPCION
				btnBoton = new Button();
				btnBoton.Name = "btnAddOpc" + dts.Rows[i]["barra"].ToString();
				btnBoton.BackColor = Color.LightGreen;
				btnBoton.Font = new Font("Microsoft Sans Serif", 9, System.Drawing.FontStyle.Regular, GraphicsUnit.Point, ((byte) (0)));
				btnBoton.Width = 25;
				btnBoton.Height = 50;
				btnBoton.Visible = true;
				btnBoton.Location = new Point(checked(chkBoxBarra.Left + chkBoxBarra.Width + 61), chkBoxBarra.Top);

				btnBoton.Text = "A" + Environment.NewLine + "d" + Environment.NewLine + "d";
				btnBoton.UseVisualStyleBackColor = false;
				btnBoton.Tag = "?OrdenBarra=" + dts.Rows[i]["orden"].ToString() + "?OrdenGlobal=" + Conversions.ToString(iOrdenGlobal) + "?Padre=Yo";
				Controls.Add(btnBoton);
				btnBoton.Click += Button_Click;
				
				//EL BOTON DE BORRAR LA BARRA
				btnBoton = new Button();
				btnBoton.Name = "btnDelBarra" + dts.Rows[i]["barra"].ToString();
				btnBoton.BackColor = Color.LightCoral;
				btnBoton.Font = new Font("Microsoft Sans Serif", 9, System.Drawing.FontStyle.Regular, GraphicsUnit.Point, ((byte) (0)));
				btnBoton.Width = 25;
				btnBoton.Height = 50;
				btnBoton.Visible = true;
				btnBoton.Location = new Point(checked(chkBoxBarra.Left + chkBoxBarra.Width + 89), chkBoxBarra.Top);
				btnBoton.Text = "D" + Environment.NewLine + "e" + Environment.NewLine + "l";
				btnBoton.UseVisualStyleBackColor = false;
				btnBoton.Tag = "?OrdenBarra=" + dts.Rows[i]["orden"].ToString() + "?OrdenGlobal=" + Conversions.ToString(iOrdenGlobal) + "?Padre=Yo";
				Controls.Add(btnBoton);
				btnBoton.Click += Button_Click;
				
				// Advanced after the bar row so that the bar's options start on the next row.
				intSaltoEn += 1;
				
				
				// LOS CONTROLES DE LAS OPCIONES
				// **********************************************************
				if (Conversion.Val(dts.Rows[i]["expand"].ToString()) != 0)
				{
					// Options are selected by the saved barra column and ordered by the saved
					// orden column.
					dts1 = gf.SQLTable("SELECT * FROM opcionesBarra WHERE usuario = '" + EscapaSQL(strUsuario) + "'" + " AND barra = '" + Strings.Trim(dts.Rows[i]["barra"].ToString()) + "' ORDER BY orden", ConnectionString);
					
					if (! (dts1 == null))
					{
						for (I = 0; I <= dts1.Rows.Count - 1; I++)
						{
							// Options continue the same global count right after their bar.
							iOrdenGlobal += 1;
							
							// LOS CHECKS
							// *****************
							chkBoxBarra = new CheckBox();
							// Option controls are keyed by the numeric id, not by the bar, so the
							// option handlers pass the text after the prefix straight into WHERE
							// id = clauses.
							chkBoxBarra.Name = "chkBoxOpcion" + dts1.Rows[I]["id"].ToString();
							chkBoxBarra.BackColor = Color.Khaki;
							chkBoxBarra.Width = 500;
							chkBoxBarra.Height = 50;
							chkBoxBarra.Font = new Font("Microsoft Sans Serif", 12, FontStyle.Bold | FontStyle.Italic, GraphicsUnit.Point, ((byte) (0)));
							chkBoxBarra.Text = dts1.Rows[I]["descripcion"].ToString();
							chkBoxBarra.Visible = true;
							// Indented 50 pixels, ten more than the bar checkbox, with the same
							// 55-pixel pitch.
							chkBoxBarra.Location = NewLocation = new Point((Label1.Left + 50), Label1.Top + Label1.Height + 10 + ((chkBoxBarra.Top + chkBoxBarra.Height + 5) * intSaltoEn));
							if (Conversion.Val(dts1.Rows[I]["activa"].ToString()) != 0)
								chkBoxBarra.Checked = true;
							
							// An option tag reads, for example,
							// "?OrdenOpcion=1?OrdenGlobal=5?Padre=B2", where Padre is the bar key
							// of the enclosing bar row.
							chkBoxBarra.Tag = "?OrdenOpcion=" + dts1.Rows[I]["orden"].ToString() + "?OrdenGlobal=" + Conversions.ToString(iOrdenGlobal) + "?Padre=" + dts.Rows[i]["barra"].ToString();
							Controls.Add(chkBoxBarra);
							chkBoxBarra.CheckedChanged += Checked_Changed;
							
							
							// LOS PICTURES
							// ********************
							if (Strings.Trim(dts1.Rows[I]["imagen"].ToString()) != "")
							{
								pctImagen = new PictureBox();
								// ImageLocation is loaded by the PictureBox itself, so a missing
								// file shows its error image instead of throwing as Image.FromFile
								// does for the buttons.
								pctImagen.ImageLocation = AppPath + "\\interface\\imagenes\\" + Strings.Trim(dts1.Rows[I]["imagen"].ToString());
								// Placed at 62 + 500 = 562, flush with the option checkbox's right
								// edge; 100 wide, it ends at 662.
								pctImagen.Location = NewLocation = new Point(checked(chkBoxBarra.Left + chkBoxBarra.Width), chkBoxBarra.Top);
								pctImagen.Name = "PictureBox" + dts1.Rows[I]["id"].ToString();
								pctImagen.Size = NewSize = new Size(100, 50);
								pctImagen.SizeMode = PictureBoxSizeMode.StretchImage;
								pctImagen.TabStop = false;
								pctImagen.Tag = "?Top=" + Conversions.ToString(pctImagen.Top) + "?OrdenGlobal=" + Conversions.ToString(iOrdenGlobal) + "?Padre=" + dts.Rows[i]["barra"].ToString();
								Controls.Add(pctImagen);
							}
							
							// LOS BOTONES PARA SUBIR, BAJAR, EDITAR Y ELIMINAR LA BARRA
							// ***********************************************************
							// EL BOTON DE SUBIR
							btnBoton = new Button();
							btnBoton.Name = "btnSubirOpc" + dts1.Rows[I]["id"].ToString();
							btnBoton.BackColor = Color.White;
							btnBoton.Width = 25;
							btnBoton.Height = 23;
							btnBoton.Visible = true;
							// Option arrows sit at a fixed x of 665, just past the image column,
							// whether or not an image is present.
							btnBoton.Location = new Point(665, chkBoxBarra.Top);
							
							btnBoton.BackgroundImage = Image.FromFile(AppPath + "/interface/imagenes/arriba.png");
							
							btnBoton.BackgroundImageLayout = ImageLayout.Stretch;
							
							btnBoton.UseVisualStyleBackColor = false;
							
							btnBoton.Tag = "?Top=" + Conversions.ToString(btnBoton.Top) + "?OrdenGlobal=" + Conversions.ToString(iOrdenGlobal) + "?Padre=" + dts.Rows[i]["barra"].ToString();
							Controls.Add(btnBoton);
							btnBoton.Click += Button_Click;
							
							// EL BOTON DE BAJAR
							btnBoton = new Button();
							btnBoton.Name = "btnBajarOpc" + dts1.Rows[I]["id"].ToString();
							btnBoton.BackColor = Color.White;
							btnBoton.Width = 25;
							btnBoton.Height = 23;
							btnBoton.Visible = true;
							btnBoton.Location = new Point(665, checked(chkBoxBarra.Top + 27));
							
							btnBoton.BackgroundImage = Image.FromFile(AppPath + "/interface/imagenes/abajo.png");
							
							btnBoton.BackgroundImageLayout = ImageLayout.Stretch;
							
							btnBoton.UseVisualStyleBackColor = false;
							
							btnBoton.Tag = "?Top=" + Conversions.ToString(btnBoton.Top) + "?OrdenGlobal=" + Conversions.ToString(iOrdenGlobal) + "?Padre=" + dts.Rows[i]["barra"].ToString();
							Controls.Add(btnBoton);
							btnBoton.Click += Button_Click;
							
							// EL BOTON DE MODIFICAR ELEMENTO
							btnBoton = new Button();
							btnBoton.Name = "btnModOpc" + dts1.Rows[I]["id"].ToString();
							btnBoton.BackColor = Color.FromArgb(255, 255, 128);
							btnBoton.Font = new Font("Microsoft Sans Serif", 9, System.Drawing.FontStyle.Regular, GraphicsUnit.Point, ((byte) (0)));
							btnBoton.Width = 25;
							btnBoton.Height = 50;
							btnBoton.Visible = true;
							// 562 + 133 = 695 for modify and 562 + 161 = 723 for delete.
							btnBoton.Location = new Point(checked(chkBoxBarra.Left + chkBoxBarra.Width + 133), chkBoxBarra.Top);

							btnBoton.Text = "M" + Environment.NewLine + "o" + Environment.NewLine + "d";
							btnBoton.UseVisualStyleBackColor = false;
							
							btnBoton.Tag = "?Top=" + Conversions.ToString(btnBoton.Top) + "?OrdenGlobal=" + Conversions.ToString(iOrdenGlobal) + "?Padre=" + dts.Rows[i]["barra"].ToString();
							Controls.Add(btnBoton);
							btnBoton.Click += Button_Click;
							
							// EL BOTON PARA ELIMINAR EL ELEMENTO
							btnBoton = new Button();
							btnBoton.Name = "btnDelOpc" + dts1.Rows[I]["id"].ToString();
							btnBoton.BackColor = Color.LightCoral;
							btnBoton.Font = new Font("Microsoft Sans Serif", 9, System.Drawing.FontStyle.Regular, GraphicsUnit.Point, ((byte) (0)));
							btnBoton.Width = 25;
							btnBoton.Height = 50;
							btnBoton.Visible = true;
							btnBoton.Location = new Point(checked(chkBoxBarra.Left + chkBoxBarra.Width + 161), chkBoxBarra.Top);
							btnBoton.Text = "D" + Environment.NewLine + "e" + Environment.NewLine + "l";
							btnBoton.UseVisualStyleBackColor = false;
							
							btnBoton.Tag = "?Top=" + Conversions.ToString(btnBoton.Top) + "?OrdenGlobal=" + Conversions.ToString(iOrdenGlobal) + "?Padre=" + dts.Rows[i]["barra"].ToString();
							Controls.Add(btnBoton);
							btnBoton.Click += Button_Click;
							
							// One row per option, so the next bar starts below its last option.
							intSaltoEn += 1;
						}
					}
				}
			}
		}
	}

	
	
	/// <summary>
	/// Wired to every row checkbox but does nothing; checked states are read only when GuardaDatos
	/// runs.
	/// </summary>
	private void Checked_Changed(System.Object sender, System.EventArgs e)
	{
	}

	/// <summary>
	/// Single handler for all row buttons: it compares the start of Name with each prefix and uses
	/// the text after that prefix as the bar key or option id, so each Mid start position is the
	/// prefix length plus one.
	/// </summary>
	private void Button_Click(System.Object sender, System.EventArgs e)
	{
		// Without a user there is nothing to update, so every row action stops here.
		if (Strings.Trim(txtUsuario.Text) == "")
			return;
		
		// btnExpand has 9 characters, so Mid(Name, 10) is the bar key used in the UPDATE.
		if (Strings.Mid(((Button) sender).Name, 1, 9) == "btnExpand")
		{
			// Toggles on the tag's Expand value; any non-zero number counts as expanded.
			if (Conversion.Val(ObtieneValor(Conversions.ToString(((Button) sender).Tag), "Expand")) != 0)
			{
				((Button) sender).Tag = Strings.Replace(Conversions.ToString(((Button) sender).Tag), "?Expand=1", "?Expand=0", 1, -1, CompareMethod.Binary);
				((Button) sender).BackgroundImage = Image.FromFile(AppPath + "/interface/imagenes/abrirelemento.png");
				// The expand flag goes straight into the saved barras.expand column, not a
				// temporary one, so it persists even if the user later leaves with btnSalir.
				gf.ExecSQL("UPDATE barras SET expand = 0 WHERE barra = '" + Strings.Mid(((Button) sender).Name, 10) + "' AND usuario = '" + EscapaSQL(txtUsuario.Text.Trim()) + "'", ConnectionString);
				
				// Rebuilds from the temporary columns so moves not yet saved stay on screen; the
				// rebuild removes and recreates this button, so the database value decides its new
				// icon and tag.
				LlenaDatosDeBarraPorCambioDeOrden(txtUsuario.Text.Trim());
			}
			else
			{
				((Button) sender).Tag = Strings.Replace(Conversions.ToString(((Button) sender).Tag), "?Expand=0", "?Expand=1", 1, -1, CompareMethod.Binary);
				((Button) sender).BackgroundImage = Image.FromFile(AppPath + "/interface/imagenes/cerrarelemento.png");
				gf.ExecSQL("UPDATE barras SET expand = 1 WHERE barra = '" + Strings.Mid(((Button) sender).Name, 10) + "' AND usuario = '" + EscapaSQL(txtUsuario.Text.Trim()) + "'", ConnectionString);
				LlenaDatosDeBarraPorCambioDeOrden(txtUsuario.Text.Trim());
			}
		}
		else if (Strings.Mid(((Button) sender).Name, 1, 13) == "btnSubirBarra")
		{
			SubirBarra((Button) sender);
		}
		else if (Strings.Mid(((Button) sender).Name, 1, 13) == "btnBajarBarra")
		{
			BajarBarra((Button) sender);
		}
		else if (Strings.Mid(((Button) sender).Name, 1, 11) == "btnModBarra")
		{
			//Modifica una barra
			//*****************************************
			if (EjecutaNetScript("CONFIGBARRA", "", sUsuario, sEstacion, true, "?Operacion=MODIFICACION?Usuario=" + sUsuario + "?Estacion=" + sEstacion + "?UsuBarra=" + Strings.Trim(txtUsuario.Text) + "?Barra=" + Strings.Mid(((Button) sender).Name, 12), null) == "REFRESH")
				LlenaDatosDeBarraPorCambioDeOrden(txtUsuario.Text.Trim());


		}
		else if (Strings.Mid(((Button) sender).Name, 1, 11) == "btnDelBarra")
		{
			//Elimina la barra
			//***********************************************
			if (Operators.ConditionalCompareObjectGreater(NumeroDeElementos(Strings.Mid(((Button) sender).Name, 12)), 0, false))
				EjecutaNetScript("MENSAJE", "", sUsuario, sEstacion, true, "?Mensaje=No se puede eliminar la barra indicada porque contiene opciones, para poder hacerlo debe eliminar las opciones de la barra?Imagen=1?Titulo=Configuración de barras", null);
			else
			{
				// Only the exact answer "Si" deletes; an empty return from a missing script or an
				// "Error:" text leaves the bar alone.
				if (EjecutaNetScript("PREGUNTA", "", sUsuario, sEstacion, true, "?Mensaje=Eliminar una barra provocará que el usuario ya no pueda acceder a ella, desea eliminar la barra: " + Strings.Mid(((Button) sender).Name, 12), null) == "Si")
				{
					// Removes the bar row for this user only.
					gf.ExecSQL("DELETE FROM barras WHERE usuario = '" + EscapaSQL(txtUsuario.Text.Trim()) + "' AND barra = '" + Strings.Mid(((Button) sender).Name, 12) + "'", ConnectionString);
					// Rebuilds from the saved columns, so any unsaved reordering disappears from
					// the screen, although the temporary columns keep it.
					LlenaDatosDeBarra(txtUsuario.Text.Trim());
				}
			}
		}
		else if (Strings.Mid(((Button) sender).Name, 1, 9) == "btnAddOpc")
		{
			// Adds an option through the CONFIGOPCION script, passing the bar key after the
			// 9-character btnAddOpc prefix.
			if (EjecutaNetScript("CONFIGOPCION", "", sUsuario, sEstacion, true, "?Operacion=ALTA?Usuario=" + sUsuario + "?Estacion=" + sEstacion + "?UsuBarra=" + Strings.Trim(txtUsuario.Text) + "?Barra=" + Strings.Mid(((Button) sender).Name, 10), null) == "REFRESH")
				LlenaDatosDeBarraPorCambioDeOrden(txtUsuario.Text.Trim());
		}
		else if (Strings.Mid(((Button) sender).Name, 1, 11) == "btnSubirOpc")
		{
			SubirOpcion((Button) sender);
		}
		else if (Strings.Mid(((Button) sender).Name, 1, 11) == "btnBajarOpc")
		{
			BajarOpcion((Button) sender);
		}
		else if (Strings.Mid(((Button) sender).Name, 1, 9) == "btnModOpc")
		{
			// The option id after the 9-character btnModOpc prefix is passed as idOpcion.
			if (EjecutaNetScript("CONFIGOPCION", "", sUsuario, sEstacion, true, "?Operacion=MODIFICACION?Usuario=" + sUsuario + "?Estacion=" + sEstacion + "?UsuBarra=" + Strings.Trim(txtUsuario.Text) + "?idOpcion=" + Strings.Mid(((Button) sender).Name, 10), null) == "REFRESH")
				LlenaDatosDeBarraPorCambioDeOrden(txtUsuario.Text.Trim());
		}
		else if (Strings.Mid(((Button) sender).Name, 1, 9) == "btnDelOpc")
		{
			//Elimina la opción seleccionada
			//****************************************
			if (EjecutaNetScript("PREGUNTA", "", sUsuario, sEstacion, true, "?Mensaje=Eliminar una opción provocará que el usuario ya no pueda acceder a ella, desea eliminar la opción seleccionada", null) == "Si")
			{
				// Deletes the option by id alone, then rebuilds from the saved columns.
				gf.ExecSQL("DELETE FROM opcionesBarra WHERE id = " + Strings.Mid(((Button) sender).Name, 10), ConnectionString);
				LlenaDatosDeBarra(txtUsuario.Text.Trim());
			}
		}
	}
	
	
	/// <summary>
	/// Counts the options whose saved barra column names this bar for the current user; options
	/// moved here only in barraTemporal are not counted.
	/// </summary>
	public object NumeroDeElementos(string strBarra)
	{
		//Obtiene el número de opciones que contiene la barra seleccionada
		//************************************************
		//
		System.Data.DataTable dts;
		int iNumero = 0;
		
		// COUNT returns one row even when no option matches, so the result is 0 rather than no
		// row.
		dts = gf.SQLTable("SELECT ISNULL(COUNT(id), 0) AS 'cuantos' FROM opcionesBarra WHERE usuario = '" + EscapaSQL(txtUsuario.Text.Trim()) + "' AND barra = '" + strBarra + "'", ConnectionString);
		
		// A null table or no row gives 0, which lets the delete go ahead.
		if (dts == null  || dts.Rows.Count == 0)
			iNumero = 0;
		else
		{
			iNumero = Convert.ToInt32(dts.Rows[0]["cuantos"].ToString());
		}
		
		dts = null;
		
		return iNumero;

	}

	/// <summary>
	/// Starts an option's move up from its up button: the clicked option's controls move one row
	/// up, then the row above is found by global number and handed to the three-argument
	/// BajarOpcion, which moves that row down and fixes tags and temporary columns. Example: option
	/// id 9 at global 4 under an option at global 3 swaps places with it.
	/// </summary>
	public void SubirOpcion(object Objeto)
	{
		//VALIDA QUE NO SEA LA PRIMERA OPCION PARA PODERLA SUBIR
		int intOGlobalAnterior = 0;
		
		// A tag without OrdenGlobal leaves the value at 0, so the guard below skips the move.
		if (ObtieneValor(Conversions.ToString(NewLateBinding.LateGet(Objeto, null, "Tag", new object[]{}, null, null, null)), "OrdenGlobal") != "")
			intOGlobalAnterior = Convert.ToInt32(ObtieneValor(Conversions.ToString(NewLateBinding.LateGet(Objeto, null, "Tag", new object[]{}, null, null, null)), "OrdenGlobal"));

		// Global 1 is always the first bar, and an option at global 2 can only be the first option
		// of that bar, so nothing above it can be passed.
		if (intOGlobalAnterior > 2)
		{
			//OBTIENE EL NOMBRE DEL CONTROL
			string strIdOpcion = "";
			// btnSubirOpc is 11 characters, so Mid from 12 yields the option id.
			strIdOpcion = Strings.Mid(Conversions.ToString(NewLateBinding.LateGet(Objeto, null, "Name", new object[]{}, null, null, null)), 12);
			
			//MUEVE LA OPCION ACTUAL ARRIBA
			Controls["chkBoxOpcion" + strIdOpcion].Top -= iFactor;
			// An option without an image has no PictureBox, so ObtienePicture stands in for it.
			ObtienePicture("PictureBox" + strIdOpcion).Top -= iFactor;
			Controls["btnSubirOpc" + strIdOpcion].Top -= iFactor;
			Controls["btnBajarOpc" + strIdOpcion].Top -= iFactor;
			Controls["btnModOpc" + strIdOpcion].Top -= iFactor;
			Controls["btnDelOpc" + strIdOpcion].Top -= iFactor;
			
			//MUEVE LA OPCION ANTERIOR ABAJO
			BajarOpcion(ObtieneControlAnterior(intOGlobalAnterior), Conversions.ToInteger(strIdOpcion), intOGlobalAnterior);
		}
	}
	
	
	/// <summary>
	/// Second half of an option's move down, with Objeto being the down button of the row below.
	/// When that row is an option of the same bar the two swap; when it is a bar, the moving option
	/// was the last of its bar and joins the next bar as its first option.
	/// </summary>
	public void SubirOpcion(object Objeto, int idOpcAnterior, int intOGlobalAnterior)
	{
		//VALIDA QUE NO SEA LA PRIMERA OPCION PARA PODERLA SUBIR
		
		int intOGlobal = 0;

		// intOGlobal is the global number of the row below, one more than the clicked option's.
		if (ObtieneValor(Conversions.ToString(NewLateBinding.LateGet(Objeto, null, "Tag", new object[]{}, null, null, null)), "OrdenGlobal") != "")
			intOGlobal = Convert.ToInt32(ObtieneValor(Conversions.ToString(NewLateBinding.LateGet(Objeto, null, "Tag", new object[]{}, null, null, null)), "OrdenGlobal"));
		
		if (intOGlobal > 2)
		{
			//ES UNA OPCION
			if (Strings.Mid(Conversions.ToString(NewLateBinding.LateGet(Objeto, null, "Name", new object[]{}, null, null, null)), 1, 11) == "btnBajarOpc")
			{
				//OBTIENE EL NOMBRE DEL CONTROL
				string strIdOpcion = "";
				// These hold the upper option's tags while the two rows exchange them.
				string strChkBoxOpcArriba, strPictureBoxArriba, strBtnSubirOpcArriba, strBtnBajarOpcArriba, strBtnModOpcArriba, strBtnDelOpcArriba;
				
				strIdOpcion = "";
				strChkBoxOpcArriba = "";
				strPictureBoxArriba = "";
				strBtnSubirOpcArriba = "";
				strBtnBajarOpcArriba = "";
				strBtnModOpcArriba = "";
				strBtnDelOpcArriba = "";
				strIdOpcion = Strings.Mid(Conversions.ToString(NewLateBinding.LateGet(Objeto, null, "Name", new object[]{}, null, null, null)), 12);
				
				//MUEVE LA OPCION ACTUAL ARRIBA
				Controls["chkBoxOpcion" + strIdOpcion].Top -= iFactor;
				ObtienePicture("PictureBox" + strIdOpcion).Top -= iFactor;
				Controls["btnSubirOpc" + strIdOpcion].Top -= iFactor;
				Controls["btnBajarOpc" + strIdOpcion].Top -= iFactor;
				Controls["btnModOpc" + strIdOpcion].Top -= iFactor;
				Controls["btnDelOpc" + strIdOpcion].Top -= iFactor;
				
				//CLAVES DE EDICION
				strChkBoxOpcArriba = Conversions.ToString(Controls["chkBoxOpcion" + strIdOpcion].Tag);
				strPictureBoxArriba = Conversions.ToString(ObtienePicture("PictureBox" + strIdOpcion).Tag);
				strBtnSubirOpcArriba = Conversions.ToString(Controls["btnSubirOpc" + strIdOpcion].Tag);
				strBtnBajarOpcArriba = Conversions.ToString(Controls["btnBajarOpc" + strIdOpcion].Tag);
				strBtnModOpcArriba = Conversions.ToString(Controls["btnModOpc" + strIdOpcion].Tag);
				strBtnDelOpcArriba = Conversions.ToString(Controls["btnDelOpc" + strIdOpcion].Tag);
				
				// Example: clicked option 7 with OrdenOpcion 1 at global 3 and option 9 with 2 at
				// global 4 below; afterwards 9 holds 1 and 3 and 7 holds 2 and 4.
				Controls["chkBoxOpcion" + strIdOpcion].Tag = Controls["chkBoxOpcion" + Conversions.ToString(idOpcAnterior)].Tag;
				ObtienePicture("PictureBox" + strIdOpcion).Tag = ObtienePicture("PictureBox" + Conversions.ToString(idOpcAnterior)).Tag;
				Controls["btnSubirOpc" + strIdOpcion].Tag = Controls["btnSubirOpc" + Conversions.ToString(idOpcAnterior)].Tag;
				Controls["btnBajarOpc" + strIdOpcion].Tag = Controls["btnBajarOpc" + Conversions.ToString(idOpcAnterior)].Tag;
				Controls["btnModOpc" + strIdOpcion].Tag = Controls["btnModOpc" + Conversions.ToString(idOpcAnterior)].Tag;
				Controls["btnDelOpc" + strIdOpcion].Tag = Controls["btnDelOpc" + Conversions.ToString(idOpcAnterior)].Tag;
				
				// The rising option's new OrdenOpcion goes to its ordenTemporal, so the next
				// rebuild orders it the same way.
				gf.ExecSQL("UPDATE opcionesBarra SET ordenTemporal = " + ObtieneValor(Conversions.ToString(Controls["chkBoxOpcion" + strIdOpcion].Tag), "OrdenOpcion") + " WHERE id = " + strIdOpcion, ConnectionString);
				
				// The clicked option receives the tags saved from the row below.
				Controls["chkBoxOpcion" + Conversions.ToString(idOpcAnterior)].Tag = strChkBoxOpcArriba;
				ObtienePicture("PictureBox" + Conversions.ToString(idOpcAnterior)).Tag = strPictureBoxArriba;
				Controls["btnSubirOpc" + Conversions.ToString(idOpcAnterior)].Tag = strBtnSubirOpcArriba;
				Controls["btnBajarOpc" + Conversions.ToString(idOpcAnterior)].Tag = strBtnBajarOpcArriba;
				Controls["btnModOpc" + Conversions.ToString(idOpcAnterior)].Tag = strBtnModOpcArriba;
				Controls["btnDelOpc" + Conversions.ToString(idOpcAnterior)].Tag = strBtnDelOpcArriba;
				
				// Its new OrdenOpcion goes to ordenTemporal the same way, completing the swap in
				// the database.
				gf.ExecSQL("UPDATE opcionesBarra SET ordenTemporal = " + ObtieneValor(Conversions.ToString(Controls["chkBoxOpcion" + Conversions.ToString(idOpcAnterior)].Tag), "OrdenOpcion") + " WHERE id = " + Conversions.ToString(idOpcAnterior), ConnectionString);
			}
			else if (Strings.Mid(Conversions.ToString(NewLateBinding.LateGet(Objeto, null, "Name", new object[]{}, null, null, null)), 1, 13) == "btnBajarBarra")
			{
				//OBTIENE EL NOMBRE DEL CONTROL
				string strBarra = Strings.Mid(Conversions.ToString(NewLateBinding.LateGet(Objeto, null, "Name", new object[]{}, null, null, null)), 14);
				string strBarraAnterior = "";
				
				//SUBE LA BARRA ACTUAL
				Controls["btnExpand" + strBarra].Top -= iFactor;
				Controls["chkBoxBarra" + strBarra].Top -= iFactor;
				Controls["chkBoxExpan" + strBarra].Top -= iFactor;
				Controls["btnSubirBarra" + strBarra].Top -= iFactor;
				Controls["btnBajarBarra" + strBarra].Top -= iFactor;
				Controls["btnModBarra" + strBarra].Top -= iFactor;
				Controls["btnAddOpc" + strBarra].Top -= iFactor;
				Controls["btnDelBarra" + strBarra].Top -= iFactor;
				
				//CAMBIA LAS CLAVES EN LA BARRA MOVIDA
				Controls["btnExpand" + strBarra].Tag = Strings.Replace(Conversions.ToString(Controls["btnExpand" + strBarra].Tag), "?OrdenGlobal=" + Conversions.ToString(intOGlobal), "?OrdenGlobal=" + Conversions.ToString(intOGlobalAnterior), 1, -1, CompareMethod.Binary);
				Controls["chkBoxBarra" + strBarra].Tag = Strings.Replace(Conversions.ToString(Controls["chkBoxBarra" + strBarra].Tag), "?OrdenGlobal=" + Conversions.ToString(intOGlobal), "?OrdenGlobal=" + Conversions.ToString(intOGlobalAnterior), 1, -1, CompareMethod.Binary);
				Controls["chkBoxExpan" + strBarra].Tag = Strings.Replace(Conversions.ToString(Controls["chkBoxExpan" + strBarra].Tag), "?OrdenGlobal=" + Conversions.ToString(intOGlobal), "?OrdenGlobal=" + Conversions.ToString(intOGlobalAnterior), 1, -1, CompareMethod.Binary);
				Controls["btnSubirBarra" + strBarra].Tag = Strings.Replace(Conversions.ToString(Controls["btnSubirBarra" + strBarra].Tag), "?OrdenGlobal=" + Conversions.ToString(intOGlobal), "?OrdenGlobal=" + Conversions.ToString(intOGlobalAnterior), 1, -1, CompareMethod.Binary);
				Controls["btnBajarBarra" + strBarra].Tag = Strings.Replace(Conversions.ToString(Controls["btnBajarBarra" + strBarra].Tag), "?OrdenGlobal=" + Conversions.ToString(intOGlobal), "?OrdenGlobal=" + Conversions.ToString(intOGlobalAnterior), 1, -1, CompareMethod.Binary);
				Controls["btnModBarra" + strBarra].Tag = Strings.Replace(Conversions.ToString(Controls["btnModBarra" + strBarra].Tag), "?OrdenGlobal=" + Conversions.ToString(intOGlobal), "?OrdenGlobal=" + Conversions.ToString(intOGlobalAnterior), 1, -1, CompareMethod.Binary);
				Controls["btnAddOpc" + strBarra].Tag = Strings.Replace(Conversions.ToString(Controls["btnAddOpc" + strBarra].Tag), "?OrdenGlobal=" + Conversions.ToString(intOGlobal), "?OrdenGlobal=" + Conversions.ToString(intOGlobalAnterior), 1, -1, CompareMethod.Binary);
				Controls["btnDelBarra" + strBarra].Tag = Strings.Replace(Conversions.ToString(Controls["btnDelBarra" + strBarra].Tag), "?OrdenGlobal=" + Conversions.ToString(intOGlobal), "?OrdenGlobal=" + Conversions.ToString(intOGlobalAnterior), 1, -1, CompareMethod.Binary);
				//CAMBIA LAS CLAVES EN LA OPCION ANTERIOR
				Controls["chkBoxOpcion" + Conversions.ToString(idOpcAnterior)].Tag = Strings.Replace(Conversions.ToString(Controls["chkBoxOpcion" + Conversions.ToString(idOpcAnterior)].Tag), "?OrdenGlobal=" + Conversions.ToString(intOGlobalAnterior), "?OrdenGlobal=" + Conversions.ToString(intOGlobal), 1, -1, CompareMethod.Binary);
				ObtienePicture("PictureBox" + Conversions.ToString(idOpcAnterior)).Tag = Strings.Replace(Conversions.ToString(ObtienePicture("PictureBox" + Conversions.ToString(idOpcAnterior)).Tag), "?OrdenGlobal=" + Conversions.ToString(intOGlobalAnterior), "?OrdenGlobal=" + Conversions.ToString(intOGlobal), 1, -1, CompareMethod.Binary);
				Controls["btnSubirOpc" + Conversions.ToString(idOpcAnterior)].Tag = Strings.Replace(Conversions.ToString(Controls["btnSubirOpc" + Conversions.ToString(idOpcAnterior)].Tag), "?OrdenGlobal=" + Conversions.ToString(intOGlobalAnterior), "?OrdenGlobal=" + Conversions.ToString(intOGlobal), 1, -1, CompareMethod.Binary);
				Controls["btnBajarOpc" + Conversions.ToString(idOpcAnterior)].Tag = Strings.Replace(Conversions.ToString(Controls["btnBajarOpc" + Conversions.ToString(idOpcAnterior)].Tag), "?OrdenGlobal=" + Conversions.ToString(intOGlobalAnterior), "?OrdenGlobal=" + Conversions.ToString(intOGlobal), 1, -1, CompareMethod.Binary);
				Controls["btnModOpc" + Conversions.ToString(idOpcAnterior)].Tag = Strings.Replace(Conversions.ToString(Controls["btnModOpc" + Conversions.ToString(idOpcAnterior)].Tag), "?OrdenGlobal=" + Conversions.ToString(intOGlobalAnterior), "?OrdenGlobal=" + Conversions.ToString(intOGlobal), 1, -1, CompareMethod.Binary);
				Controls["btnDelOpc" + Conversions.ToString(idOpcAnterior)].Tag = Strings.Replace(Conversions.ToString(Controls["btnDelOpc" + Conversions.ToString(idOpcAnterior)].Tag), "?OrdenGlobal=" + Conversions.ToString(intOGlobalAnterior), "?OrdenGlobal=" + Conversions.ToString(intOGlobal), 1, -1, CompareMethod.Binary);
				
				//OBTIENE EL NOMBRE DE LA BARRA ANTERIOR
				strBarraAnterior = ObtieneValor(Conversions.ToString(Controls["chkBoxOpcion" + Conversions.ToString(idOpcAnterior)].Tag), "Padre");

				// Every tag of the option now names the bar it moved into.
				Controls["chkBoxOpcion" + Conversions.ToString(idOpcAnterior)].Tag = Strings.Replace(Conversions.ToString(Controls["chkBoxOpcion" + Conversions.ToString(idOpcAnterior)].Tag), "?Padre=" + strBarraAnterior, "?Padre=" + strBarra, 1, -1, CompareMethod.Binary);
				ObtienePicture("PictureBox" + Conversions.ToString(idOpcAnterior)).Tag = Strings.Replace(Conversions.ToString(ObtienePicture("PictureBox" + Conversions.ToString(idOpcAnterior)).Tag), "?Padre=" + strBarraAnterior, "?Padre=" + strBarra, 1, -1, CompareMethod.Binary);
				Controls["btnSubirOpc" + Conversions.ToString(idOpcAnterior)].Tag = Strings.Replace(Conversions.ToString(Controls["btnSubirOpc" + Conversions.ToString(idOpcAnterior)].Tag), "?Padre=" + strBarraAnterior, "?Padre=" + strBarra, 1, -1, CompareMethod.Binary);
				Controls["btnBajarOpc" + Conversions.ToString(idOpcAnterior)].Tag = Strings.Replace(Conversions.ToString(Controls["btnBajarOpc" + Conversions.ToString(idOpcAnterior)].Tag), "?Padre=" + strBarraAnterior, "?Padre=" + strBarra, 1, -1, CompareMethod.Binary);
				Controls["btnModOpc" + Conversions.ToString(idOpcAnterior)].Tag = Strings.Replace(Conversions.ToString(Controls["btnModOpc" + Conversions.ToString(idOpcAnterior)].Tag), "?Padre=" + strBarraAnterior, "?Padre=" + strBarra, 1, -1, CompareMethod.Binary);
				Controls["btnDelOpc" + Conversions.ToString(idOpcAnterior)].Tag = Strings.Replace(Conversions.ToString(Controls["btnDelOpc" + Conversions.ToString(idOpcAnterior)].Tag), "?Padre=" + strBarraAnterior, "?Padre=" + strBarra, 1, -1, CompareMethod.Binary);
				
				// The modify button of the moved option stays disabled until a rebuild recreates
				// it.
				Controls["btnModOpc" + Conversions.ToString(idOpcAnterior)].Enabled = false;
				
				//BORRA LA POSICION ORIGINAL
				Controls["chkBoxOpcion" + Conversions.ToString(idOpcAnterior)].Tag = Strings.Replace(Conversions.ToString(Controls["chkBoxOpcion" + Conversions.ToString(idOpcAnterior)].Tag), "?OrdenOpcion=" + ObtieneValor(Conversions.ToString(Controls["chkBoxOpcion" + Conversions.ToString(idOpcAnterior)].Tag), "OrdenOpcion"), "?OrdenOpcion=0", 1, -1, CompareMethod.Binary);

				//GUARDA EL CAMBIO EN LA BASE DE DATOS
				gf.ExecSQL("UPDATE opcionesBarra SET barraTemporal = '" + strBarra + "', ordenTemporal = " + ObtieneValor(Conversions.ToString(Controls["chkBoxOpcion" + Conversions.ToString(idOpcAnterior)].Tag), "OrdenOpcion") + " WHERE id = " + Conversions.ToString(idOpcAnterior), ConnectionString);
				
				// Adds 1 to every shown option of the target bar, the moved one included: existing
				// 1 and 2 become 2 and 3 and the moved 0 becomes 1. The bar it left needs no
				// renumbering, because it had been that bar's last option.
				ModificaOrdenDeOpcionesPorBajarAOtraBarra(strBarra);
			}
		}
	}
	
	
	/// <summary>
	/// Returns the up button whose Tag holds global number iOrdenGbl - 1, or null. Every tag has
	/// "?Padre=" after that number, so the search takes in the "?" and 1 does not match 10.
	/// </summary>
	public object ObtieneControlAnterior(int iOrdenGbl)
	{
		System.Collections.Generic.List<Button> oControles = GetTypeControls<Button>(this, false);
		Control oControl;
		foreach(Control oControl_loopVariable in oControles)
		{
			oControl = oControl_loopVariable;
			// Each row has exactly one up button, so this filter visits one control per row.
			if (Strings.Mid(oControl.Name, 1, 11) == "btnSubirOpc" || Strings.Mid(oControl.Name, 1, 13) == "btnSubirBarra")
			{
				// The tag is a string, so the late-bound call is String.IndexOf, which returns -1
				// when the text is absent.
				if (Operators.ConditionalCompareObjectGreaterEqual(NewLateBinding.LateGet(oControl.Tag, null, "IndexOf", new object[]{"?OrdenGlobal=" + Conversions.ToString(iOrdenGbl - 1) + "?"}, null, null, null), 0, false))
					return oControl;
			}
		}
		
		// Null when no row has the requested number, as for a request made from global 1.
		return null;
	}
	
	
	/// <summary>
	/// Shifts every shown option of one bar down one place in order, in the tags and in
	/// ordenTemporal. strBar is compared late-bound with the tag's Padre text, so a string key is
	/// expected; only option checkboxes present on the form are visited.
	/// </summary>
	public void ModificaOrdenDeOpcionesPorBajarAOtraBarra(object strBar)
	{
		System.Collections.Generic.List<CheckBox> oControles = GetTypeControls<CheckBox>(this, false);
		int iOrden = 0;
		Control oControl;
		foreach(Control oControl_loopVariable in oControles)
		{
			oControl = oControl_loopVariable;
			if (Strings.Mid(oControl.Name, 1, 12) == "chkBoxOpcion")
			{
				if (Operators.ConditionalCompareObjectEqual(ObtieneValor(Conversions.ToString(oControl.Tag), "Padre"), strBar, false))
				{
					// OrdenOpcion is read from the tag, so the tag must hold a number or
					// Convert.ToInt32 throws.
					iOrden = Convert.ToInt32(ObtieneValor(Conversions.ToString(oControl.Tag), "OrdenOpcion"));
					oControl.Tag = Strings.Replace(Conversions.ToString(oControl.Tag), "?OrdenOpcion=" + Conversions.ToString(iOrden), "?OrdenOpcion=" + Conversions.ToString(iOrden + 1), 1, -1, CompareMethod.Binary);
					// chkBoxOpcion is 12 characters, so Mid from 13 yields the option id used in
					// the WHERE clause.
					gf.ExecSQL("UPDATE opcionesBarra SET ordenTemporal = " + Conversions.ToString(iOrden + 1) + " WHERE id = " + Strings.Mid(oControl.Name, 13), ConnectionString);
				}
			}
		}
	}
	
	
	/// <summary>
	/// Starts an option's move down from its down button: its controls go one row down, then the
	/// row below is found by global number and handed to the three-argument SubirOpcion.
	/// </summary>
	public void BajarOpcion(object Objeto)
	{
		//VALIDA QUE NO SEA EL ULTIMO ELEMENTO PARA PODERLA bajar
		
		int intOGlobalAnterior = 0;
		if (ObtieneValor(Conversions.ToString(NewLateBinding.LateGet(Objeto, null, "Tag", new object[]{}, null, null, null)), "OrdenGlobal") != "")
			intOGlobalAnterior = Convert.ToInt32(ObtieneValor(Conversions.ToString(NewLateBinding.LateGet(Objeto, null, "Tag", new object[]{}, null, null, null)), "OrdenGlobal"));

		// The last row has global number iOrdenGlobal, so nothing can move below it.
		if (intOGlobalAnterior < iOrdenGlobal)
		{
			//OBTIENE EL NOMBRE DEL CONTROL
			string strIdOpcion = "";
			// btnBajarOpc is also 11 characters, so Mid from 12 yields the option id.
			strIdOpcion = Strings.Mid(Conversions.ToString(NewLateBinding.LateGet(Objeto, null, "Name", new object[]{}, null, null, null)), 12);
			
			//MUEVE LA OPCION ACTUAL ABAJO
			Controls["chkBoxOpcion" + strIdOpcion].Top += iFactor;
			ObtienePicture("PictureBox" + strIdOpcion).Top += iFactor;
			Controls["btnSubirOpc" + strIdOpcion].Top += iFactor;
			Controls["btnBajarOpc" + strIdOpcion].Top += iFactor;
			Controls["btnModOpc" + strIdOpcion].Top += iFactor;
			Controls["btnDelOpc" + strIdOpcion].Top += iFactor;
			
			//MUEVE LA OPCION SIGUIENTE ARRIBA
			SubirOpcion(ObtieneControlSiguiente(intOGlobalAnterior), Conversions.ToInteger(strIdOpcion), intOGlobalAnterior);
		}
	}
	
	
	/// <summary>
	/// Second half of an option's move up, with Objeto being the up button of the row above. An
	/// option row above means a swap within the bar; a bar row above is the option's own bar, so
	/// the option was first in it and moves to the end of the previous bar's group.
	/// </summary>
	public void BajarOpcion(object Objeto, int idOpcAnterior, int intOGlobalAnterior)
	{
		//VALIDA QUE NO SEA EL ULTIMO ELEMENTO PARA PODERLA bajar
		
		int intOGlobal = 0;
		if (ObtieneValor(Conversions.ToString(NewLateBinding.LateGet(Objeto, null, "Tag", new object[]{}, null, null, null)), "OrdenGlobal") != "")
			intOGlobal = Convert.ToInt32(ObtieneValor(Conversions.ToString(NewLateBinding.LateGet(Objeto, null, "Tag", new object[]{}, null, null, null)), "OrdenGlobal"));
		
		// intOGlobal is the row above, one below the clicked option's number, so this test holds
		// on this path.
		if (intOGlobal < iOrdenGlobal)
		{
			//ES UNA OPCION
			if (Strings.Mid(Conversions.ToString(NewLateBinding.LateGet(Objeto, null, "Name", new object[]{}, null, null, null)), 1, 11) == "btnSubirOpc")
			{
				//OBTIENE EL NOMBRE DEL CONTROL
				string strIdOpcion = "";
				string strChkBoxOpcArriba, strPictureBoxArriba, strBtnSubirOpcArriba, strBtnBajarOpcArriba, strBtnModOpcArriba, strBtnDelOpcArriba;
				
				strIdOpcion = "";
				strChkBoxOpcArriba = "";
				strPictureBoxArriba = "";
				strBtnSubirOpcArriba = "";
				strBtnBajarOpcArriba = "";
				strBtnModOpcArriba = "";
				strBtnDelOpcArriba = "";
				
				// Here strIdOpcion is the option above, which moves down; idOpcAnterior is the
				// clicked option, which has already moved up.
				strIdOpcion = Strings.Mid(Conversions.ToString(NewLateBinding.LateGet(Objeto, null, "Name", new object[]{}, null, null, null)), 12);
				
				//MUEVE LA OPCION ACTUAL ABAJO
				Controls["chkBoxOpcion" + strIdOpcion].Top += iFactor;
				ObtienePicture("PictureBox" + strIdOpcion).Top += iFactor;
				Controls["btnSubirOpc" + strIdOpcion].Top += iFactor;
				Controls["btnBajarOpc" + strIdOpcion].Top += iFactor;
				Controls["btnModOpc" + strIdOpcion].Top += iFactor;
				Controls["btnDelOpc" + strIdOpcion].Top += iFactor;
				
				//CLAVES DE EDICION
				strChkBoxOpcArriba = Conversions.ToString(Controls["chkBoxOpcion" + strIdOpcion].Tag);
				strPictureBoxArriba = Conversions.ToString(ObtienePicture("PictureBox" + strIdOpcion).Tag);
				strBtnSubirOpcArriba = Conversions.ToString(Controls["btnSubirOpc" + strIdOpcion].Tag);
				strBtnBajarOpcArriba = Conversions.ToString(Controls["btnBajarOpc" + strIdOpcion].Tag);
				strBtnModOpcArriba = Conversions.ToString(Controls["btnModOpc" + strIdOpcion].Tag);
				strBtnDelOpcArriba = Conversions.ToString(Controls["btnDelOpc" + strIdOpcion].Tag);
				
				// The lower slot's tags, with the higher OrdenOpcion and OrdenGlobal, go to the
				// option that moved down.
				Controls["chkBoxOpcion" + strIdOpcion].Tag = Controls["chkBoxOpcion" + Conversions.ToString(idOpcAnterior)].Tag;
				ObtienePicture("PictureBox" + strIdOpcion).Tag = ObtienePicture("PictureBox" + Conversions.ToString(idOpcAnterior)).Tag;
				Controls["btnSubirOpc" + strIdOpcion].Tag = Controls["btnSubirOpc" + Conversions.ToString(idOpcAnterior)].Tag;
				Controls["btnBajarOpc" + strIdOpcion].Tag = Controls["btnBajarOpc" + Conversions.ToString(idOpcAnterior)].Tag;
				Controls["btnModOpc" + strIdOpcion].Tag = Controls["btnModOpc" + Conversions.ToString(idOpcAnterior)].Tag;
				Controls["btnDelOpc" + strIdOpcion].Tag = Controls["btnDelOpc" + Conversions.ToString(idOpcAnterior)].Tag;
				
				// Its ordenTemporal takes the OrdenOpcion it just received.
				gf.ExecSQL("UPDATE opcionesBarra SET ordenTemporal = " + ObtieneValor(Conversions.ToString(Controls["chkBoxOpcion" + strIdOpcion].Tag), "OrdenOpcion") + " WHERE id = " + strIdOpcion, ConnectionString);
				
				// The clicked option gets the upper slot's saved tags and, below, the matching
				// ordenTemporal.
				Controls["chkBoxOpcion" + Conversions.ToString(idOpcAnterior)].Tag = strChkBoxOpcArriba;
				ObtienePicture("PictureBox" + Conversions.ToString(idOpcAnterior)).Tag = strPictureBoxArriba;
				Controls["btnSubirOpc" + Conversions.ToString(idOpcAnterior)].Tag = strBtnSubirOpcArriba;
				Controls["btnBajarOpc" + Conversions.ToString(idOpcAnterior)].Tag = strBtnBajarOpcArriba;
				Controls["btnModOpc" + Conversions.ToString(idOpcAnterior)].Tag = strBtnModOpcArriba;
				Controls["btnDelOpc" + Conversions.ToString(idOpcAnterior)].Tag = strBtnDelOpcArriba;
				
				gf.ExecSQL("UPDATE opcionesBarra SET ordenTemporal = " + ObtieneValor(Conversions.ToString(Controls["chkBoxOpcion" + Conversions.ToString(idOpcAnterior)].Tag), "OrdenOpcion") + " WHERE id = " + Conversions.ToString(idOpcAnterior), ConnectionString);
			}
			else if (Strings.Mid(Conversions.ToString(NewLateBinding.LateGet(Objeto, null, "Name", new object[]{}, null, null, null)), 1, 13) == "btnSubirBarra")
			{
				//OBTIENE EL NOMBRE DEL CONTROL
				string strBarra = Strings.Mid(Conversions.ToString(NewLateBinding.LateGet(Objeto, null, "Name", new object[]{}, null, null, null)), 14);
				string strBarraAnterior = "";
				
				//BAJA LA BARRA ACTUAL
				Controls["btnExpand" + strBarra].Top += iFactor;
				Controls["chkBoxBarra" + strBarra].Top += iFactor;
				Controls["chkBoxExpan" + strBarra].Top += iFactor;
				Controls["btnSubirBarra" + strBarra].Top += iFactor;
				Controls["btnBajarBarra" + strBarra].Top += iFactor;
				Controls["btnModBarra" + strBarra].Top += iFactor;
				Controls["btnAddOpc" + strBarra].Top += iFactor;
				Controls["btnDelBarra" + strBarra].Top += iFactor;
				
				//CAMBIA LAS CLAVES EN LA BARRA MOVIDA
				Controls["btnExpand" + strBarra].Tag = Strings.Replace(Conversions.ToString(Controls["btnExpand" + strBarra].Tag), "?OrdenGlobal=" + Conversions.ToString(intOGlobal), "?OrdenGlobal=" + Conversions.ToString(intOGlobalAnterior), 1, -1, CompareMethod.Binary);
				Controls["chkBoxBarra" + strBarra].Tag = Strings.Replace(Conversions.ToString(Controls["chkBoxBarra" + strBarra].Tag), "?OrdenGlobal=" + Conversions.ToString(intOGlobal), "?OrdenGlobal=" + Conversions.ToString(intOGlobalAnterior), 1, -1, CompareMethod.Binary);
				Controls["chkBoxExpan" + strBarra].Tag = Strings.Replace(Conversions.ToString(Controls["chkBoxExpan" + strBarra].Tag), "?OrdenGlobal=" + Conversions.ToString(intOGlobal), "?OrdenGlobal=" + Conversions.ToString(intOGlobalAnterior), 1, -1, CompareMethod.Binary);
				Controls["btnSubirBarra" + strBarra].Tag = Strings.Replace(Conversions.ToString(Controls["btnSubirBarra" + strBarra].Tag), "?OrdenGlobal=" + Conversions.ToString(intOGlobal), "?OrdenGlobal=" + Conversions.ToString(intOGlobalAnterior), 1, -1, CompareMethod.Binary);
				Controls["btnBajarBarra" + strBarra].Tag = Strings.Replace(Conversions.ToString(Controls["btnBajarBarra" + strBarra].Tag), "?OrdenGlobal=" + Conversions.ToString(intOGlobal), "?OrdenGlobal=" + Conversions.ToString(intOGlobalAnterior), 1, -1, CompareMethod.Binary);
				Controls["btnModBarra" + strBarra].Tag = Strings.Replace(Conversions.ToString(Controls["btnModBarra" + strBarra].Tag), "?OrdenGlobal=" + Conversions.ToString(intOGlobal), "?OrdenGlobal=" + Conversions.ToString(intOGlobalAnterior), 1, -1, CompareMethod.Binary);
				Controls["btnAddOpc" + strBarra].Tag = Strings.Replace(Conversions.ToString(Controls["btnAddOpc" + strBarra].Tag), "?OrdenGlobal=" + Conversions.ToString(intOGlobal), "?OrdenGlobal=" + Conversions.ToString(intOGlobalAnterior), 1, -1, CompareMethod.Binary);
				Controls["btnDelBarra" + strBarra].Tag = Strings.Replace(Conversions.ToString(Controls["btnDelBarra" + strBarra].Tag), "?OrdenGlobal=" + Conversions.ToString(intOGlobal), "?OrdenGlobal=" + Conversions.ToString(intOGlobalAnterior), 1, -1, CompareMethod.Binary);
				
				//CAMBIA LAS CLAVES EN LA OPCION ANTERIOR
				Controls["chkBoxOpcion" + Conversions.ToString(idOpcAnterior)].Tag = Strings.Replace(Conversions.ToString(Controls["chkBoxOpcion" + Conversions.ToString(idOpcAnterior)].Tag), "?OrdenGlobal=" + Conversions.ToString(intOGlobalAnterior), "?OrdenGlobal=" + Conversions.ToString(intOGlobal), 1, -1, CompareMethod.Binary);
				ObtienePicture("PictureBox" + Conversions.ToString(idOpcAnterior)).Tag = Strings.Replace(Conversions.ToString(ObtienePicture("PictureBox" + Conversions.ToString(idOpcAnterior)).Tag), "?OrdenGlobal=" + Conversions.ToString(intOGlobalAnterior), "?OrdenGlobal=" + Conversions.ToString(intOGlobal), 1, -1, CompareMethod.Binary);
				Controls["btnSubirOpc" + Conversions.ToString(idOpcAnterior)].Tag = Strings.Replace(Conversions.ToString(Controls["btnSubirOpc" + Conversions.ToString(idOpcAnterior)].Tag), "?OrdenGlobal=" + Conversions.ToString(intOGlobalAnterior), "?OrdenGlobal=" + Conversions.ToString(intOGlobal), 1, -1, CompareMethod.Binary);
				Controls["btnBajarOpc" + Conversions.ToString(idOpcAnterior)].Tag = Strings.Replace(Conversions.ToString(Controls["btnBajarOpc" + Conversions.ToString(idOpcAnterior)].Tag), "?OrdenGlobal=" + Conversions.ToString(intOGlobalAnterior), "?OrdenGlobal=" + Conversions.ToString(intOGlobal), 1, -1, CompareMethod.Binary);
				Controls["btnModOpc" + Conversions.ToString(idOpcAnterior)].Tag = Strings.Replace(Conversions.ToString(Controls["btnModOpc" + Conversions.ToString(idOpcAnterior)].Tag), "?OrdenGlobal=" + Conversions.ToString(intOGlobalAnterior), "?OrdenGlobal=" + Conversions.ToString(intOGlobal), 1, -1, CompareMethod.Binary);
				Controls["btnDelOpc" + Conversions.ToString(idOpcAnterior)].Tag = Strings.Replace(Conversions.ToString(Controls["btnDelOpc" + Conversions.ToString(idOpcAnterior)].Tag), "?OrdenGlobal=" + Conversions.ToString(intOGlobalAnterior), "?OrdenGlobal=" + Conversions.ToString(intOGlobal), 1, -1, CompareMethod.Binary);
	
				//OBTIENE EL NOMBRE DE LA BARRA ANTERIOR
				strBarraAnterior = ObtieneValor(Conversions.ToString(NewLateBinding.LateGet(ObtieneControlAnterior(intOGlobal), null, "Tag", new object[]{}, null, null, null)), "Padre");
				// For a bar row the key is taken from the button name after the 13-character
				// btnSubirBarra prefix. Example: collapsed bar B1 at global 1 and bar B2 at 2 with
				// option X at 3; moving X up finds btnSubirBarraB1, so X joins B1.
				if (strBarraAnterior == "Yo")
					strBarraAnterior = Strings.Mid(Conversions.ToString(NewLateBinding.LateGet(ObtieneControlAnterior(intOGlobal), null, "Name", new object[]{}, null, null, null)), 14);
				
				// Every tag of the option now names the previous bar.
				Controls["chkBoxOpcion" + Conversions.ToString(idOpcAnterior)].Tag = Strings.Replace(Conversions.ToString(Controls["chkBoxOpcion" + Conversions.ToString(idOpcAnterior)].Tag), "?Padre=" + strBarra, "?Padre=" + strBarraAnterior, 1, -1, CompareMethod.Binary);
				ObtienePicture("PictureBox" + Conversions.ToString(idOpcAnterior)).Tag = Strings.Replace(Conversions.ToString(ObtienePicture("PictureBox" + Conversions.ToString(idOpcAnterior)).Tag), "?Padre=" + strBarra, "?Padre=" + strBarraAnterior, 1, -1, CompareMethod.Binary);
				Controls["btnSubirOpc" + Conversions.ToString(idOpcAnterior)].Tag = Strings.Replace(Conversions.ToString(Controls["btnSubirOpc" + Conversions.ToString(idOpcAnterior)].Tag), "?Padre=" + strBarra, "?Padre=" + strBarraAnterior, 1, -1, CompareMethod.Binary);
				Controls["btnBajarOpc" + Conversions.ToString(idOpcAnterior)].Tag = Strings.Replace(Conversions.ToString(Controls["btnBajarOpc" + Conversions.ToString(idOpcAnterior)].Tag), "?Padre=" + strBarra, "?Padre=" + strBarraAnterior, 1, -1, CompareMethod.Binary);
				Controls["btnModOpc" + Conversions.ToString(idOpcAnterior)].Tag = Strings.Replace(Conversions.ToString(Controls["btnModOpc" + Conversions.ToString(idOpcAnterior)].Tag), "?Padre=" + strBarra, "?Padre=" + strBarraAnterior, 1, -1, CompareMethod.Binary);
				Controls["btnDelOpc" + Conversions.ToString(idOpcAnterior)].Tag = Strings.Replace(Conversions.ToString(Controls["btnDelOpc" + Conversions.ToString(idOpcAnterior)].Tag), "?Padre=" + strBarra, "?Padre=" + strBarraAnterior, 1, -1, CompareMethod.Binary);
				
				// The modify button of the moved option stays disabled until a rebuild recreates
				// it.
				Controls["btnModOpc" + Conversions.ToString(idOpcAnterior)].Enabled = false;
				
				//BORRA LA POSICION ORIGINAL
				Controls["chkBoxOpcion" + Conversions.ToString(idOpcAnterior)].Tag = Strings.Replace(Conversions.ToString(Controls["chkBoxOpcion" + Conversions.ToString(idOpcAnterior)].Tag), "?OrdenOpcion=" + ObtieneValor(Conversions.ToString(Controls["chkBoxOpcion" + Conversions.ToString(idOpcAnterior)].Tag), "OrdenOpcion"), "?OrdenOpcion=0", 1, -1, CompareMethod.Binary);
				// The option goes after the shown options of the previous bar: two shown options
				// give 3, and a collapsed bar, which shows none, gives 1.
				Controls["chkBoxOpcion" + Conversions.ToString(idOpcAnterior)].Tag = Strings.Replace(Conversions.ToString(Controls["chkBoxOpcion" + Conversions.ToString(idOpcAnterior)].Tag), "?OrdenOpcion=" + ObtieneValor(Conversions.ToString(Controls["chkBoxOpcion" + Conversions.ToString(idOpcAnterior)].Tag), "OrdenOpcion"), "?OrdenOpcion=" + Conversions.ToString(CuentaOpcionesDeBarra(strBarraAnterior) + 1), 1, -1, CompareMethod.Binary);
				
				// Moves the option to the previous bar in the temporary columns only.
				gf.ExecSQL("UPDATE opcionesBarra SET barraTemporal = '" + strBarraAnterior + "', ordenTemporal = " + ObtieneValor(Conversions.ToString(Controls["chkBoxOpcion" + Conversions.ToString(idOpcAnterior)].Tag), "OrdenOpcion") + " WHERE id = " + Conversions.ToString(idOpcAnterior), ConnectionString);
				
				// The bar it left loses its first option, so its remaining shown options move up
				// one place: 2 and 3 become 1 and 2.
				ModificaOrdenDeOpcionesDeBarraAnterior(strBarra);
			}
		}
	}
	
	
	/// <summary>
	/// Works like ObtieneControlAnterior but looks for down buttons with global number iOrdenGbl +
	/// 1.
	/// </summary>
	public object ObtieneControlSiguiente(int iOrdenGbl)
	{
		System.Collections.Generic.List<Button> oControles = GetTypeControls<Button>(this, false);
		Control oControl;
		foreach(Control oControl_loopVariable in oControles)
		{
			oControl = oControl_loopVariable;
			if (Strings.Mid(oControl.Name, 1, 11) == "btnBajarOpc" || Strings.Mid(oControl.Name, 1, 13) == "btnBajarBarra")
			{
				// As in ObtieneControlAnterior, the trailing "?" in the search text stops 1 from
				// matching 10.
				if (Operators.ConditionalCompareObjectGreaterEqual(NewLateBinding.LateGet(oControl.Tag, null, "IndexOf", new object[]{"?OrdenGlobal=" + Conversions.ToString(iOrdenGbl + 1) + "?"}, null, null, null), 0, false))
					return oControl;
			}
		}
		return null;
	}


	/// <summary>
	/// Counts option controls under strBar whose OrdenOpcion is above 0. The caller uses this as
	/// the count before an option is appended. Nothing is changed.
	/// </summary>
	public int CuentaOpcionesDeBarra(string strBar)
	{
		System.Collections.Generic.List<CheckBox> oControles = GetTypeControls<CheckBox>(this, false);
		int iOrden, iNuevoOrden;
		
		iOrden = 0;
		iNuevoOrden = 0;
		Control oControl;
		foreach(Control oControl_loopVariable in oControles)
		{
			oControl = oControl_loopVariable;
			if (Strings.Mid(oControl.Name, 1, 12) == "chkBoxOpcion")
			{
				if (ObtieneValor(Conversions.ToString(oControl.Tag), "Padre") == strBar)
				{
					iOrden = Convert.ToInt32(ObtieneValor(Conversions.ToString(oControl.Tag), "OrdenOpcion"));
					// Zero marks an option in the middle of a move, so skipping it keeps that
					// option out of the count.
					if (iOrden > 0)
						iNuevoOrden += 1;
				}
			}
		}
		
		return iNuevoOrden;
	}
	
	
	/// <summary>
	/// Mirror of ModificaOrdenDeOpcionesPorBajarAOtraBarra: subtracts 1 from OrdenOpcion in the tag
	/// and in ordenTemporal for each shown option of the bar.
	/// </summary>
	public void ModificaOrdenDeOpcionesDeBarraAnterior(string strBar)
	{
		System.Collections.Generic.List<CheckBox> oControles = GetTypeControls<CheckBox>(this, false);
		int iOrden = 0;
		Control oControl;
		foreach(Control oControl_loopVariable in oControles)
		{
			oControl = oControl_loopVariable;
			if (Strings.Mid(oControl.Name, 1, 12) == "chkBoxOpcion")
			{
				// The option just moved away no longer carries this bar in Padre, so it is left
				// alone.
				if (ObtieneValor(Conversions.ToString(oControl.Tag), "Padre") == strBar)
				{
					iOrden = Convert.ToInt32(ObtieneValor(Conversions.ToString(oControl.Tag), "OrdenOpcion"));
					oControl.Tag = Strings.Replace(Conversions.ToString(oControl.Tag), "?OrdenOpcion=" + Conversions.ToString(iOrden), "?OrdenOpcion=" + Conversions.ToString(iOrden - 1), 1, -1, CompareMethod.Binary);
					
					gf.ExecSQL("UPDATE opcionesBarra SET ordenTemporal = " + Conversions.ToString((iOrden - 1)) + " WHERE id = " + Strings.Mid(oControl.Name, 13), ConnectionString);
				}
			}
		}
	}



	/// <summary>
	/// Moves a bar up by swapping its ordenTemporal with the bar one place above, then rebuilds
	/// from the temporary columns; nothing is written to orden until GuardaDatos.
	/// </summary>
	public void SubirBarra(object Objeto)
	{
		//VALIDA QUE NO SEA LA PRIMERA BARRA PARA PODERLA SUBIR
		int intOGlobal = 0;
		if (ObtieneValor(Conversions.ToString(NewLateBinding.LateGet(Objeto, null, "Tag", new object[]{}, null, null, null)), "OrdenGlobal") != "")
			intOGlobal = Convert.ToInt32(ObtieneValor(Conversions.ToString(NewLateBinding.LateGet(Objeto, null, "Tag", new object[]{}, null, null, null)), "OrdenGlobal"));
		
		// Global 1 is always the first bar, which cannot rise.
		if (intOGlobal > 1)
		{
			//OBTIENE EL NOMBRE DEL CONTROL
			int intOrden;
			string strBarra = "";
			intOrden = 0;
			strBarra = Strings.Mid(Conversions.ToString(NewLateBinding.LateGet(Objeto, null, "Name", new object[]{}, null, null, null)), 14);
			// OrdenBarra holds orden after LlenaDatosDeBarra and ordenTemporal after
			// LlenaDatosDeBarraPorCambioDeOrden.
			intOrden = Convert.ToInt32(ObtieneValor(Conversions.ToString(NewLateBinding.LateGet(Objeto, null, "Tag", new object[]{}, null, null, null)), "OrdenBarra"));
			
			// Example: bars A and B at 1 and 2; moving B up sets B to 1 here, and the next
			// statement moves A, the other bar already at 1, to 2.
			gf.ExecSQL("UPDATE barras SET ordenTemporal = " + Conversions.ToString(intOrden - 1) + " WHERE barra = '" + strBarra + "' AND usuario = '" + EscapaSQL(txtUsuario.Text.Trim()) + "'", ConnectionString);
			// barra <> strBarra keeps this statement from touching the bar that was just moved
			// into the slot.
			gf.ExecSQL("UPDATE barras SET ordenTemporal = " + Conversions.ToString(intOrden) + " WHERE barra <> '" + strBarra + "' AND usuario = '" + EscapaSQL(txtUsuario.Text.Trim()) + "' AND ordenTemporal = " + Conversions.ToString(intOrden - 1), ConnectionString);
			
			// The rebuild orders by ordenTemporal, so the new order appears at once.
			LlenaDatosDeBarraPorCambioDeOrden(txtUsuario.Text.Trim());
		}

	}

	
	/// <summary>
	/// Mirror of SubirBarra: the bar's ordenTemporal goes to k + 1, and the bar that held k + 1
	/// goes to k.
	/// </summary>
	public void BajarBarra(object Objeto)
	{
		//VALIDA QUE NO SEA LA ULTIMA BARRA PARA PODERLA BAJAR
		
		int intOGlobal = 0;
		if (ObtieneValor(Conversions.ToString(NewLateBinding.LateGet(Objeto, null, "Tag", new object[]{}, null, null, null)), "OrdenGlobal") != "")
			intOGlobal = Convert.ToInt32(ObtieneValor(Conversions.ToString(NewLateBinding.LateGet(Objeto, null, "Tag", new object[]{}, null, null, null)), "OrdenGlobal"));

		// Not the last row overall.
		if (intOGlobal < iOrdenGlobal)
		{
			//OBTIENE EL NOMBRE DEL CONTROL
			int intOrden;
			string strBarra = "";
			intOrden = 0;
			intOrden = Convert.ToInt32(ObtieneValor(Conversions.ToString(NewLateBinding.LateGet(Objeto, null, "Tag", new object[]{}, null, null, null)), "OrdenBarra"));
			
			// The row test alone is not enough, because an expanded last bar is followed by its
			// options; the bar count catches it. With three bars numbered 1 to 3, bar 3 stays put
			// even if its options follow it.
			if (Operators.ConditionalCompareObjectLess(intOrden, NumeroDeBarras(txtUsuario.Text.Trim()), false))
			{
				strBarra = Strings.Mid(Conversions.ToString(NewLateBinding.LateGet(Objeto, null, "Name", new object[]{}, null, null, null)), 14);
				gf.ExecSQL("UPDATE barras SET ordenTemporal = " + Conversions.ToString(intOrden + 1) + " WHERE barra = '" + strBarra + "' AND usuario = '" + EscapaSQL(txtUsuario.Text.Trim()) + "'", ConnectionString);
				// Any other bar already at k + 1 is moved back to k, completing the swap.
				gf.ExecSQL("UPDATE barras SET ordenTemporal = " + Conversions.ToString(intOrden) + " WHERE barra <> '" + strBarra + "' AND usuario = '" + EscapaSQL(txtUsuario.Text.Trim()) + "' AND ordenTemporal = " + Conversions.ToString((intOrden + 1)), ConnectionString);
				
				LlenaDatosDeBarraPorCambioDeOrden(txtUsuario.Text.Trim());
			}
		}
	}



	/// <summary>
	/// Counts the user's bars; BajarBarra uses it as the highest bar position.
	/// </summary>
	public object NumeroDeBarras(string sUsuBarra)
	{
		//Obtiene el número de barras del usuario
		//************************************************
		//
		System.Data.DataTable dts;
		int iNumero = 0;
		
		dts = gf.SQLTable("SELECT ISNULL(COUNT(barra), 0) AS 'numero' FROM barras WHERE usuario = '" + EscapaSQL(sUsuBarra) + "'", ConnectionString);
		
		// COUNT always yields one row, so Rows[0] is present whenever a table comes back.
		if (dts != null)
			iNumero = Convert.ToInt32(dts.Rows[0]["numero"].ToString());
		
		dts = null;
		
		return iNumero;

	}
	
	/// <summary>
	/// Same layout and naming as LlenaDatosDeBarra, but it reads the temporary columns: bars
	/// ordered by ordenTemporal, OrdenBarra tags from it, and options selected by barraTemporal and
	/// ordered by ordenTemporal. The move and expand handlers call it so unsaved changes stay
	/// visible.
	/// </summary>
	private void LlenaDatosDeBarraPorCambioDeOrden(string strUsuario)
	{
		Button btnBoton;
		CheckBox chkBoxBarra;
		System.Data.DataTable dts, dts1;
		int intSaltoEn = 0;
		
		// Counting restarts so the OrdenGlobal numbers match the new order.
		iOrdenGlobal = 0;

		EliminaChecks();
		EliminaPictures();
		EliminaBotones();
		
		// Sorting by ordenTemporal shows bar swaps made by SubirBarra and BajarBarra before they
		// are saved.
		dts = gf.SQLTable("SELECT * FROM barras WHERE usuario = '" + EscapaSQL(strUsuario) + "' ORDER BY ordenTemporal", ConnectionString);
		
		if (! (dts == null))
		{
			PictureBox pctImagen;
			int i;
			int I;
			Point NewLocation = default(Point);
			Size NewSize = default(Size);
			
			for (i = 0; i <= dts.Rows.Count - 1; i++)
			{
				
				iOrdenGlobal += 1;
				//EL BOTON DE EXPANSION
				btnBoton = new Button();
				btnBoton.Name = "btnExpand" + dts.Rows[i]["barra"].ToString();
				btnBoton.BackColor = Color.White;
				btnBoton.Width = 35;
				btnBoton.Height = 30;
				btnBoton.Visible = true;
				// Same 55-pixel row pitch and 10-pixel offset for the expand button as in the
				// saved-order builder.
				btnBoton.Location = NewLocation = new Point(Label1.Left, Label1.Top + Label1.Height + 20 + ((btnBoton.Top + btnBoton.Height + 25) * intSaltoEn));
				if (Conversion.Val(dts.Rows[i]["expand"].ToString()) != 0)
				{
					btnBoton.BackgroundImage = Image.FromFile(AppPath + "/interface/imagenes/cerrarelemento.png");
					// OrdenBarra comes from ordenTemporal here, so a further move continues from
					// the unsaved position.
					btnBoton.Tag = "?Expand=" + dts.Rows[i]["expand"].ToString() + "?OrdenBarra=" + dts.Rows[i]["ordenTemporal"].ToString() + "?OrdenGlobal=" + Conversions.ToString(iOrdenGlobal) + "?Padre=Yo";
				}
				else
				{
					btnBoton.BackgroundImage = Image.FromFile(AppPath + "/interface/imagenes/abrirelemento.png");
					btnBoton.Tag = "?Expand=" + dts.Rows[i]["expand"].ToString() + "?OrdenBarra=" + dts.Rows[i]["ordenTemporal"].ToString() + "?OrdenGlobal=" + Conversions.ToString(iOrdenGlobal) + "?Padre=Yo";
				}
				
				btnBoton.BackgroundImageLayout = ImageLayout.Stretch;
				btnBoton.UseVisualStyleBackColor = false;
				Controls.Add(btnBoton);
				btnBoton.Click += Button_Click;
				
				//EL CHECK BOX DE LA BARRA
				chkBoxBarra = new CheckBox();
				chkBoxBarra.Name = "chkBoxBarra" + dts.Rows[i]["barra"].ToString();
				chkBoxBarra.BackColor = Color.LightGreen;
				chkBoxBarra.Width = 553;
				chkBoxBarra.Height = 50;
				chkBoxBarra.Font = new Font("Microsoft Sans Serif", 12, FontStyle.Bold | FontStyle.Italic, GraphicsUnit.Point, ((byte) (0)));
				chkBoxBarra.Text = dts.Rows[i]["descripcion"].ToString();
				chkBoxBarra.Visible = true;
				chkBoxBarra.Location = NewLocation = new Point((Label1.Left + 40), Label1.Top + Label1.Height + 10 + ((chkBoxBarra.Top + chkBoxBarra.Height + 5) * intSaltoEn));
				if (Conversion.Val(dts.Rows[i]["activa"].ToString()) != 0)
					chkBoxBarra.Checked = true;
				
				chkBoxBarra.Tag = "?OrdenBarra=" + dts.Rows[i]["ordenTemporal"].ToString() + "?OrdenGlobal=" + Conversions.ToString(iOrdenGlobal) + "?Padre=Yo";
				Controls.Add(chkBoxBarra);
				chkBoxBarra.CheckedChanged += Checked_Changed;
				
				//EL CHECK BOX DE LA EXPANSION
				chkBoxBarra = new CheckBox();
				chkBoxBarra.Name = "chkBoxExpan" + dts.Rows[i]["barra"].ToString();
				chkBoxBarra.BackColor = Color.LightGreen;
				chkBoxBarra.Width = 82;
				chkBoxBarra.Height = 50;
				chkBoxBarra.Font = new Font("Microsoft Sans Serif", 9, System.Drawing.FontStyle.Italic, GraphicsUnit.Point, ((byte) (0)));
				chkBoxBarra.Text = "Expandida";
				chkBoxBarra.Visible = true;
				chkBoxBarra.Location = new Point(608, Label1.Top + Label1.Height + 10 + ((chkBoxBarra.Top + chkBoxBarra.Height + 5) * intSaltoEn));
				if (Conversion.Val(dts.Rows[i]["abierta"].ToString()) != 0)
					chkBoxBarra.Checked = true;
				
				chkBoxBarra.Tag = "?OrdenBarra=" + dts.Rows[i]["ordenTemporal"].ToString() + "?OrdenGlobal=" + Conversions.ToString(iOrdenGlobal) + "?Padre=Yo";
				Controls.Add(chkBoxBarra);
				chkBoxBarra.CheckedChanged += Checked_Changed;
				
				//EL BOTON DE SUBIR
				btnBoton = new Button();
				btnBoton.Name = "btnSubirBarra" + dts.Rows[i]["barra"].ToString();
				btnBoton.BackColor = Color.White;
				btnBoton.Width = 25;
				btnBoton.Height = 23;
				btnBoton.Visible = true;
				btnBoton.Location = new Point(checked(chkBoxBarra.Left + chkBoxBarra.Width + 5), chkBoxBarra.Top);
				
				btnBoton.BackgroundImage = Image.FromFile(AppPath + "/interface/imagenes/arriba.png");
				
				btnBoton.BackgroundImageLayout = ImageLayout.Stretch;
				
				btnBoton.UseVisualStyleBackColor = false;
				btnBoton.Tag = "?OrdenBarra=" + dts.Rows[i]["ordenTemporal"].ToString() + "?OrdenGlobal=" + Conversions.ToString(iOrdenGlobal) + "?Padre=Yo";
				Controls.Add(btnBoton);
				btnBoton.Click += Button_Click;
				
				//EL BOTON DE BAJAR
				btnBoton = new Button();
				btnBoton.Name = "btnBajarBarra" + dts.Rows[i]["barra"].ToString();
				btnBoton.BackColor = Color.White;
				btnBoton.Width = 25;
				btnBoton.Height = 23;
				btnBoton.Visible = true;
				btnBoton.Location = NewLocation = new Point(checked(chkBoxBarra.Left + chkBoxBarra.Width + 5), chkBoxBarra.Top + 27);
				
				btnBoton.BackgroundImage = Image.FromFile(AppPath + "/interface/imagenes/abajo.png");
				
				btnBoton.BackgroundImageLayout = ImageLayout.Stretch;
				
				btnBoton.UseVisualStyleBackColor = false;
				btnBoton.Tag = "?OrdenBarra=" + dts.Rows[i]["ordenTemporal"].ToString() + "?OrdenGlobal=" + Conversions.ToString(iOrdenGlobal) + "?Padre=Yo";
				Controls.Add(btnBoton);
				btnBoton.Click += Button_Click;
				
				//EL BOTON DE MODIFICAR LA BARRA
				btnBoton = new Button();
				btnBoton.Name = "btnModBarra" + dts.Rows[i]["barra"].ToString();
				btnBoton.BackColor = Color.FromArgb(255, 255, 128);
				btnBoton.Font = new Font("Microsoft Sans Serif", 9, System.Drawing.FontStyle.Regular, GraphicsUnit.Point, ((byte) (0)));
				btnBoton.Width = 25;
				btnBoton.Height = 50;
				btnBoton.Visible = true;
				btnBoton.Location = new Point(checked(chkBoxBarra.Left + chkBoxBarra.Width + 33), chkBoxBarra.Top);

				btnBoton.Text = "M" + Environment.NewLine + "o" + Environment.NewLine + "d";
				btnBoton.UseVisualStyleBackColor = false;
				btnBoton.Tag = "?OrdenBarra=" + dts.Rows[i]["ordenTemporal"].ToString() + "?OrdenGlobal=" + Conversions.ToString(iOrdenGlobal) + "?Padre=Yo";
				Controls.Add(btnBoton);
				btnBoton.Click += Button_Click;
				
				//EL BOTON DE AGREGAR UNA OPCION
				btnBoton = new Button();
				btnBoton.Name = "btnAddOpc" + dts.Rows[i]["barra"].ToString();
				btnBoton.BackColor = Color.LightGreen;
				btnBoton.Font = new Font("Microsoft Sans Serif", 9, System.Drawing.FontStyle.Regular, GraphicsUnit.Point, ((byte) (0)));
				btnBoton.Width = 25;
				btnBoton.Height = 50;
				btnBoton.Visible = true;
				btnBoton.Location = new Point(checked(chkBoxBarra.Left + chkBoxBarra.Width + 61), chkBoxBarra.Top);

				btnBoton.Text = "A" + Environment.NewLine + "d" + Environment.NewLine + "d";
				btnBoton.UseVisualStyleBackColor = false;
				btnBoton.Tag = "?OrdenBarra=" + dts.Rows[i]["ordenTemporal"].ToString() + "?OrdenGlobal=" + Conversions.ToString(iOrdenGlobal) + "?Padre=Yo";
				Controls.Add(btnBoton);
				btnBoton.Click += Button_Click;
				
				//EL BOTON DE BORRAR LA BARRA
				btnBoton = new Button();
				btnBoton.Name = "btnDelBarra" + dts.Rows[i]["barra"].ToString();
				btnBoton.BackColor = Color.LightCoral;
				btnBoton.Font = new Font("Microsoft Sans Serif", 9, System.Drawing.FontStyle.Regular, GraphicsUnit.Point, ((byte) (0)));
				btnBoton.Width = 25;
				btnBoton.Height = 50;
				btnBoton.Visible = true;
				btnBoton.Location = new Point(checked(chkBoxBarra.Left + chkBoxBarra.Width + 89), chkBoxBarra.Top);
				btnBoton.Text = "D" + Environment.NewLine + "e" + Environment.NewLine + "l";
				btnBoton.UseVisualStyleBackColor = false;
				btnBoton.Tag = "?OrdenBarra=" + dts.Rows[i]["ordenTemporal"].ToString() + "?OrdenGlobal=" + Conversions.ToString(iOrdenGlobal) + "?Padre=Yo";
				Controls.Add(btnBoton);
				btnBoton.Click += Button_Click;
				
				// The next bar's row or this bar's first option comes after this row.
				intSaltoEn += 1;
				
				
				// LOS CONTROLES DE LAS OPCIONES
				// **********************************************************
				if (Conversion.Val(dts.Rows[i]["expand"].ToString()) != 0)
				{
					// Selecting by barraTemporal lists options moved into this bar and leaves out
					// options moved away, even though their saved barra has not changed.
					dts1 = gf.SQLTable("SELECT * FROM opcionesBarra WHERE usuario = '" + EscapaSQL(strUsuario) + "'" + " AND barraTemporal = '" + Strings.Trim(dts.Rows[i]["barra"].ToString()) + "' ORDER BY ordenTemporal", ConnectionString);
					
					if (! (dts1 == null))
					{
						for (I = 0; I <= dts1.Rows.Count - 1; I++)
						{
							// Options continue the global count right after their bar, as in the
							// other builder.
							iOrdenGlobal += 1;
							
							// LOS CHECKS
							// *****************
							chkBoxBarra = new CheckBox();
							chkBoxBarra.Name = "chkBoxOpcion" + dts1.Rows[I]["id"].ToString();
							chkBoxBarra.BackColor = Color.Khaki;
							chkBoxBarra.Width = 500;
							chkBoxBarra.Height = 50;
							chkBoxBarra.Font = new Font("Microsoft Sans Serif", 12, FontStyle.Bold | FontStyle.Italic, GraphicsUnit.Point, ((byte) (0)));
							chkBoxBarra.Text = dts1.Rows[I]["descripcion"].ToString();
							chkBoxBarra.Visible = true;
							chkBoxBarra.Location = NewLocation = new Point((Label1.Left + 50), Label1.Top + Label1.Height + 10 + ((chkBoxBarra.Top + chkBoxBarra.Height + 5) * intSaltoEn));
							if (Conversion.Val(dts1.Rows[I]["activa"].ToString()) != 0)
								chkBoxBarra.Checked = true;
							
							// OrdenOpcion is taken from the temporary ordenTemporal column, like
							// Padre from barraTemporal.
							chkBoxBarra.Tag = "?OrdenOpcion=" + dts1.Rows[I]["ordenTemporal"].ToString() + "?OrdenGlobal=" + Conversions.ToString(iOrdenGlobal) + "?Padre=" + dts1.Rows[I]["barraTemporal"].ToString();
							Controls.Add(chkBoxBarra);
							chkBoxBarra.CheckedChanged += Checked_Changed;
							
							
							// LOS PICTURES
							// ********************
							if (Strings.Trim(dts1.Rows[I]["imagen"].ToString()) != "")
							{
								pctImagen = new PictureBox();
								pctImagen.ImageLocation = AppPath + "\\interface\\imagenes\\" + Strings.Trim(dts1.Rows[I]["imagen"].ToString());
								pctImagen.Location = NewLocation = new Point(checked(chkBoxBarra.Left + chkBoxBarra.Width), chkBoxBarra.Top);
								pctImagen.Name = "PictureBox" + dts1.Rows[I]["id"].ToString();
								pctImagen.Size = NewSize = new Size(100, 50);
								pctImagen.SizeMode = PictureBoxSizeMode.StretchImage;
								pctImagen.TabStop = false;
								// Padre comes from barraTemporal on every option control, so tags
								// and temporary columns agree.
								pctImagen.Tag = "?Top=" + Conversions.ToString(pctImagen.Top) + "?OrdenGlobal=" + Conversions.ToString(iOrdenGlobal) + "?Padre=" + dts1.Rows[I]["barraTemporal"].ToString();
								Controls.Add(pctImagen);
							}
							
							// LOS BOTONES PARA SUBIR, BAJAR, EDITAR Y ELIMINAR LA BARRA
							// ***********************************************************
							// EL BOTON DE SUBIR
							btnBoton = new Button();
							btnBoton.Name = "btnSubirOpc" + dts1.Rows[I]["id"].ToString();
							btnBoton.BackColor = Color.White;
							btnBoton.Width = 25;
							btnBoton.Height = 23;
							btnBoton.Visible = true;
							btnBoton.Location = new Point(665, chkBoxBarra.Top);
							
							btnBoton.BackgroundImage = Image.FromFile(AppPath + "/interface/imagenes/arriba.png");
							
							btnBoton.BackgroundImageLayout = ImageLayout.Stretch;
							
							btnBoton.UseVisualStyleBackColor = false;
							
							// The option buttons take the same temporary Padre, so the swaps in
							// the move methods exchange consistent tags.
							btnBoton.Tag = "?Top=" + Conversions.ToString(btnBoton.Top) + "?OrdenGlobal=" + Conversions.ToString(iOrdenGlobal) + "?Padre=" + dts1.Rows[I]["barraTemporal"].ToString();
							Controls.Add(btnBoton);
							btnBoton.Click += Button_Click;
							
							// EL BOTON DE BAJAR
							btnBoton = new Button();
							btnBoton.Name = "btnBajarOpc" + dts1.Rows[I]["id"].ToString();
							btnBoton.BackColor = Color.White;
							btnBoton.Width = 25;
							btnBoton.Height = 23;
							btnBoton.Visible = true;
							btnBoton.Location = new Point(665, checked(chkBoxBarra.Top + 27));
							
							btnBoton.BackgroundImage = Image.FromFile(AppPath + "/interface/imagenes/abajo.png");
							
							btnBoton.BackgroundImageLayout = ImageLayout.Stretch;
							
							btnBoton.UseVisualStyleBackColor = false;
							
							btnBoton.Tag = "?Top=" + Conversions.ToString(btnBoton.Top) + "?OrdenGlobal=" + Conversions.ToString(iOrdenGlobal) + "?Padre=" + dts1.Rows[I]["barraTemporal"].ToString();
							Controls.Add(btnBoton);
							btnBoton.Click += Button_Click;
							
							// EL BOTON DE MODIFICAR ELEMENTO
							btnBoton = new Button();
							btnBoton.Name = "btnModOpc" + dts1.Rows[I]["id"].ToString();
							btnBoton.BackColor = Color.FromArgb(255, 255, 128);
							btnBoton.Font = new Font("Microsoft Sans Serif", 9, System.Drawing.FontStyle.Regular, GraphicsUnit.Point, ((byte) (0)));
							btnBoton.Width = 25;
							btnBoton.Height = 50;
							btnBoton.Visible = true;
							btnBoton.Location = new Point(checked(chkBoxBarra.Left + chkBoxBarra.Width + 133), chkBoxBarra.Top);

							btnBoton.Text = "M" + Environment.NewLine + "o" + Environment.NewLine + "d";
							btnBoton.UseVisualStyleBackColor = false;
							
							btnBoton.Tag = "?Top=" + Conversions.ToString(btnBoton.Top) + "?OrdenGlobal=" + Conversions.ToString(iOrdenGlobal) + "?Padre=" + dts1.Rows[I]["barraTemporal"].ToString();
							Controls.Add(btnBoton);
							btnBoton.Click += Button_Click;
							
							// EL BOTON PARA ELIMINAR EL ELEMENTO
							btnBoton = new Button();
							btnBoton.Name = "btnDelOpc" + dts1.Rows[I]["id"].ToString();
							btnBoton.BackColor = Color.LightCoral;
							btnBoton.Font = new Font("Microsoft Sans Serif", 9, System.Drawing.FontStyle.Regular, GraphicsUnit.Point, ((byte) (0)));
							btnBoton.Width = 25;
							btnBoton.Height = 50;
							btnBoton.Visible = true;
							btnBoton.Location = new Point(checked(chkBoxBarra.Left + chkBoxBarra.Width + 161), chkBoxBarra.Top);
							btnBoton.Text = "D" + Environment.NewLine + "e" + Environment.NewLine + "l";
							btnBoton.UseVisualStyleBackColor = false;
							
							btnBoton.Tag = "?Top=" + Conversions.ToString(btnBoton.Top) + "?OrdenGlobal=" + Conversions.ToString(iOrdenGlobal) + "?Padre=" + dts1.Rows[I]["barraTemporal"].ToString();
							Controls.Add(btnBoton);
							btnBoton.Click += Button_Click;
							
							// Each shown option takes one row.
							intSaltoEn += 1;
						}
					}
				}
			}
		}

	}
	//termina LlenaDatosDeBarraPorCambioDeOrden

	


	private void frmDerechosDeBarra_Scroll(System.Object sender, System.Windows.Forms.ScrollEventArgs e)
	{
		// With AutoScroll on, scrolling shifts every control, so the six visible action buttons
		// are set back to their InitializeComponent positions, which keeps them fixed in the
		// visible area while the rows and header scroll.
		btnCopiar.Location = new Point(830, 43);
		btnAgregarBarra.Location = new Point(830, 136);
		btnAgregarOpcion.Location = new Point(830, 224);
		btnGuardar.Location = new Point(830, 317);
		btnAceptar.Location = new Point(830, 405);
		btnSalir.Location = new Point(830, 493);
		// Refresh repaints the form after the buttons are put back.
		Refresh();
	}

	private void btnBuscar_Click(System.Object sender, System.EventArgs e)
	{

		// A fabricated Down key lets a button click use the same search path as the keyboard.
		KeyEventArgs oTecla = new KeyEventArgs(Keys.Down);
		txtUsuario_KeyDown(RuntimeHelpers.GetObjectValue(sender), oTecla);
	}

	private void btnCopiar_Click(System.Object sender, System.EventArgs e)
	{
		if (Strings.Trim(txtUsuario.Text) == "")
			return;
		
		// Runs the COPIARDERECHOS script and rebuilds from the saved columns whatever the script
		// returns.
		EjecutaNetScript("COPIARDERECHOS", "", sUsuario, sEstacion, true, "?Usuario=" + sUsuario + "?Estacion=" + sEstacion + "?UsuBarra=" + Strings.Trim(txtUsuario.Text), null);
		LlenaDatosDeBarra(txtUsuario.Text.Trim());
	}

	private void btnGuardar_Click(System.Object sender, System.EventArgs e)
	{
		if (Strings.Trim(txtUsuario.Text) == "")
			return;
		
		// Saving then rebuilding from the saved columns shows exactly what was stored.
		GuardaDatos();
		LlenaDatosDeBarra(txtUsuario.Text.Trim());
	}
	private void btnAceptar_Click(System.Object sender, System.EventArgs e)
	{
		// Saves only when a user is loaded, then closes in either case.
		if (Strings.Trim(txtUsuario.Text) != "")
			GuardaDatos();
		Close();

	}

	/// <summary>
	/// Writes the on-screen state back: each bar checkbox updates activa, orden, ordenTemporal,
	/// expand and the audit fields and then commits its options' temporary columns; each expand
	/// checkbox updates abierta; each option checkbox updates activa, barra and orden from its tag.
	/// Controls are processed in the order they were added, bar before its options.
	/// </summary>
	private void GuardaDatos()
	{
		System.Collections.Generic.List<CheckBox> oControles = GetTypeControls<CheckBox>(this, false);
		Control oControl;
		object oQuery = RuntimeHelpers.GetObjectValue(SQLBuilder);
		foreach(Control oControl_loopVariable in oControles)
		{
			oControl = oControl_loopVariable;
			// Reset runs for every control, before the name test, so fields added for one
			// statement never carry into the next.
			NewLateBinding.LateCall(oQuery, null, "Reset", new object[]{}, null, null, null, true);
			if (Strings.Mid(oControl.Name, 1, 11) == "chkBoxBarra")
			{
				// chkBoxBarra is 11 characters, so Mid from 12 yields the bar key for the WHERE
				// clause.
				NewLateBinding.LateCall(oQuery, null, "CreateUpdate", new object[]{"barras", "barra = '" + Strings.Trim(Strings.Mid(oControl.Name, 12)) + "' AND usuario = '" + EscapaSQL(Strings.Trim(txtUsuario.Text)) + "'"}, null, null, null, true);
				if (((CheckBox) oControl).Checked)
				{
					NewLateBinding.LateCall(oQuery, null, "AddField", new object[]{"activa", 1}, null, null, null, true);
				}
				else
				{
					NewLateBinding.LateCall(oQuery, null, "AddField", new object[]{"activa", 0}, null, null, null, true);
				}
				// Both orden and ordenTemporal receive the tag's OrdenBarra, so after saving the
				// saved and temporary bar orders match.
				NewLateBinding.LateCall(oQuery, null, "AddField", new object[]{"orden", ObtieneValor(Conversions.ToString(oControl.Tag), "OrdenBarra")}, null, null, null, true);
				NewLateBinding.LateCall(oQuery, null, "AddField", new object[]{"ordenTemporal", ObtieneValor(Conversions.ToString(oControl.Tag), "OrdenBarra")}, null, null, null, true);
				// The expand state comes from the same bar's expand button tag, not from a
				// checkbox.
				if (Conversion.Val(ObtieneValor(Conversions.ToString(this.Controls["btnExpand" + Strings.Trim(Strings.Mid(oControl.Name, 12))].Tag), "Expand")) != 0)
				{
					NewLateBinding.LateCall(oQuery, null, "AddField", new object[]{"expand", 1}, null, null, null, true);
				}
				else
				{
					NewLateBinding.LateCall(oQuery, null, "AddField", new object[]{"expand", 0}, null, null, null, true);
				}
				if (sUsuario != "")
				{
					NewLateBinding.LateCall(oQuery, null, "AddField", new object[]{"usuUsuario", sUsuario}, null, null, null, true);
				}
				// usuFecha is written as an eight-digit year, month and day, and usuHora as hours,
				// minutes and seconds in 24-hour form.
				NewLateBinding.LateCall(oQuery, null, "AddField", new object[]{"usuFecha", Strings.Format(DateAndTime.Now, "yyyyMMdd")}, null, null, null, true);
				NewLateBinding.LateCall(oQuery, null, "AddField", new object[]{"usuHora", Strings.Format(DateAndTime.Now, "HH:mm:ss")}, null, null, null, true);
				NewLateBinding.LateCall(oQuery, null, "CreateQuery", new object[]{}, null, null, null, true);
				gf.ExecSQL(Conversions.ToString(NewLateBinding.LateGet(oQuery, null, "SQL", new object[]{}, null, null, null)), ConnectionString);
				// Commits every option whose saved barra is this bar, including options of
				// collapsed bars, which have no controls; an option moved to another bar is
				// committed when its old bar is processed, because the match is on barra.
				gf.ExecSQL("UPDATE opcionesBarra SET orden = ordenTemporal, barra = barraTemporal WHERE barra = '" + Strings.Trim(Strings.Mid(oControl.Name, 12)) + "' AND usuario = '" + EscapaSQL(Strings.Trim(txtUsuario.Text)) + "'", ConnectionString);
			}
			else if (Strings.Mid(oControl.Name, 1, 11) == "chkBoxExpan")
			{
				// The expand checkbox carries the same bar key after an 11-character prefix and
				// sets only abierta.
				NewLateBinding.LateCall(oQuery, null, "CreateUpdate", new object[]{"barras", "barra = '" + Strings.Trim(Strings.Mid(oControl.Name, 12)) + "' AND usuario = '" + EscapaSQL(Strings.Trim(txtUsuario.Text)) + "'"}, null, null, null, true);
				if (((CheckBox) oControl).Checked)
				{
					NewLateBinding.LateCall(oQuery, null, "AddField", new object[]{"abierta", 1}, null, null, null, true);
				}
				else
				{
					NewLateBinding.LateCall(oQuery, null, "AddField", new object[]{"abierta", 0}, null, null, null, true);
				}
				NewLateBinding.LateCall(oQuery, null, "CreateQuery", new object[]{}, null, null, null, true);
				gf.ExecSQL(Conversions.ToString(NewLateBinding.LateGet(oQuery, null, "SQL", new object[]{}, null, null, null)), ConnectionString);
			}
			else if (Strings.Mid(oControl.Name, 1, 12) == "chkBoxOpcion")
			{
				// chkBoxOpcion is 12 characters, so Mid from 13 yields the id.
				NewLateBinding.LateCall(oQuery, null, "CreateUpdate", new object[]{"opcionesBarra", "id = " + Strings.Trim(Strings.Mid(oControl.Name, 13))}, null, null, null, true);
				if (((CheckBox) oControl).Checked)
				{
					NewLateBinding.LateCall(oQuery, null, "AddField", new object[]{"activa", 1}, null, null, null, true);
				}
				else
				{
					NewLateBinding.LateCall(oQuery, null, "AddField", new object[]{"activa", 0}, null, null, null, true);
				}
				// barra and orden come from the tag's Padre and OrdenOpcion, the values the move
				// methods also wrote to barraTemporal and ordenTemporal.
				NewLateBinding.LateCall(oQuery, null, "AddField", new object[]{"barra", ObtieneValor(Conversions.ToString(oControl.Tag), "Padre")}, null, null, null, true);
				NewLateBinding.LateCall(oQuery, null, "AddField", new object[]{"orden", ObtieneValor(Conversions.ToString(oControl.Tag), "OrdenOpcion")}, null, null, null, true);
				if (sUsuario != "")
				{
					NewLateBinding.LateCall(oQuery, null, "AddField", new object[]{"usuUsuario", sUsuario}, null, null, null, true);
				}
				NewLateBinding.LateCall(oQuery, null, "AddField", new object[]{"usuFecha", Strings.Format(DateAndTime.Now, "yyyyMMdd")}, null, null, null, true);
				NewLateBinding.LateCall(oQuery, null, "AddField", new object[]{"usuHora", Strings.Format(DateAndTime.Now, "HH:mm:ss")}, null, null, null, true);
				NewLateBinding.LateCall(oQuery, null, "CreateQuery", new object[]{}, null, null, null, true);
				gf.ExecSQL(Conversions.ToString(NewLateBinding.LateGet(oQuery, null, "SQL", new object[]{}, null, null, null)), ConnectionString);
			}
		}
	}
	
	
	private void btnAgregarBarra_Click(System.Object sender, System.EventArgs e)
	{
		if (Strings.Trim(txtUsuario.Text) == "")
			return;
		
		//Nueva barra
		//*********************************************
		if (EjecutaNetScript("CONFIGBARRA", "", sUsuario, sEstacion, true, "?Operacion=ALTA?Usuario=" + sUsuario + "?Estacion=" + sEstacion + "?UsuBarra=" + Strings.Trim(txtUsuario.Text), null) == "REFRESH")
			LlenaDatosDeBarra(Strings.Trim(txtUsuario.Text));
	}
	
	private void btnModificarBarra_Click(System.Object sender, System.EventArgs e)
	{
		if (Strings.Trim(txtUsuario.Text) == "")
			return;
		
		// This handler and btnModificarOpcion_Click belong to buttons created hidden, so they run
		// only if those buttons are shown.
		if (EjecutaNetScript("CONFIGBARRA", "", sUsuario, sEstacion, true, "?Operacion=MODIFICACION?Usuario=" + sUsuario + "?Estacion=" + sEstacion + "?UsuBarra=" + Strings.Trim(txtUsuario.Text), null) == "REFRESH")
			LlenaDatosDeBarra(Strings.Trim(txtUsuario.Text));
	}
	
	private void btnAgregarOpcion_Click(System.Object sender, System.EventArgs e)
	{
		if (Strings.Trim(txtUsuario.Text) == "")
			return;
		
		// The ALTA call here passes no Barra, unlike the per-bar add button.
		if (EjecutaNetScript("CONFIGOPCION", "", sUsuario, sEstacion, true, "?Operacion=ALTA?Usuario=" + sUsuario + "?Estacion=" + sEstacion + "?UsuBarra=" + Strings.Trim(txtUsuario.Text), null) == "REFRESH")
			LlenaDatosDeBarra(Strings.Trim(txtUsuario.Text));
	}
	
	private void btnModificarOpcion_Click(System.Object sender, System.EventArgs e)
	{
		if (Strings.Trim(txtUsuario.Text) == "")
			return;
		
		if (EjecutaNetScript("CONFIGOPCION", "", sUsuario, sEstacion, true, "?Operacion=MODIFICACION?Usuario=" + sUsuario + "?Estacion=" + sEstacion + "?UsuBarra=" + Strings.Trim(txtUsuario.Text), null) == "REFRESH")
			LlenaDatosDeBarra(Strings.Trim(txtUsuario.Text));
	}

	
	/// <summary>
	/// Leaves without saving: when a user was loaded and rows were built, ordenTemporal is copied
	/// back from orden for bars, and ordenTemporal and barraTemporal from orden and barra for
	/// options, so unsaved moves are dropped. Esc runs this too through CancelButton.
	/// </summary>
	private void btnSalir_Click(System.Object sender, System.EventArgs e)
	{
		//borra la posición temporal de las opciones y barras
		//***************************************************
		if (Strings.Trim(txtUsuario.Text) != "" && iOrdenGlobal > 0)
		{
			gf.ExecSQL("UPDATE barras SET ordenTemporal = orden WHERE usuario = '" + EscapaSQL(txtUsuario.Text.Trim()) + "'", ConnectionString);
			gf.ExecSQL("UPDATE opcionesBarra SET ordenTemporal = orden, barraTemporal = barra WHERE usuario = '" + EscapaSQL(txtUsuario.Text.Trim()) + "'", ConnectionString);
		}
		Close();
	}
	
	
	/// <summary>
	/// Shows the user's name, or "USUARIO NO LOCALIZADO" when the query returns no table or no row.
	/// </summary>
	private void LlenaDatosDelUsuario(string strUsuario)
	{
		System.Data.DataTable dts;
		dts = gf.SQLTable("SELECT nombre FROM usuarios WHERE usuario = '" + EscapaSQL(strUsuario) + "'", ConnectionString);
		
		if (dts == null  || dts.Rows.Count == 0)
			txtNombre.Text = "USUARIO NO LOCALIZADO";
		else
		{
			txtNombre.Text = dts.Rows[0]["nombre"].ToString();
			
		}
		dts = null;
	}
	//termina llenaDatos

	private void txtUsuario_KeyDown(System.Object sender, System.Windows.Forms.KeyEventArgs e)
	{
		// Only the Down arrow starts a search; every other key is ignored.
		Keys oTecla = e.KeyData;
		if (oTecla == Keys.Down)
		{
			// Spaces become % wildcards and the text is matched against both usuario and nombre:
			// "AB CD" gives LIKE '%AB%CD%'.
			strSQL = "SELECT Usuario, Nombre FROM usuarios WHERE usuario LIKE '%" + EscapaSQL(Strings.Replace(txtUsuario.Text.Trim(), " ", "%", 1, -1, CompareMethod.Binary)) + "%' OR nombre LIKE '%" + EscapaSQL(Strings.Replace(txtUsuario.Text.Trim(), " ", "%", 1, -1, CompareMethod.Binary)) + "%' ORDER BY nombre";
			// The whole query travels as the ConsultaSQL value inside the ?Name=Value parameter
			// string.
			sValue = EjecutaNetScript("BUSQUEDA", "", sUsuario, sEstacion, true, "?ConsultaSQL=" + strSQL + "?Titulo=Búsqueda de usuarios?Ancho=500", null);
			// EjecutaNetScript returns text beginning with "Error:" from its catch block, so a
			// failed search clears the box; an empty return leaves everything as it was.
			if (sValue.IndexOf("Error:") >= 0)
				txtUsuario.Text = "";
			else
			{
				if (Strings.Trim(sValue) != "")
				{
					// The returned user key replaces the typed text before the name and rows are
					// loaded.
					txtUsuario.Text = sValue;
					LlenaDatosDelUsuario(Strings.Trim(txtUsuario.Text));
					LlenaDatosDeBarra(Strings.Trim(txtUsuario.Text));
					txtUsuario.Focus();
				}
			}
		}
	}



	/// <summary>
	/// Finds the script named by Procedimiento in formatosdelta, runs it through RunAssembly with
	/// its code, date and references, and returns getReturnValue. It returns "" when no script row
	/// exists and "Error: " plus the message when anything throws, which callers treat as neither
	/// "REFRESH" nor "Si".
	/// </summary>
	public string EjecutaNetScript(string Procedimiento, string Referencias, string Uid, string Estacion, bool CompileOnMemory, string MyParameters, object NetObject = null)
	{
		//Ejecuta el Net Script listo para usarse en Servidor o modo pruebas
		//******************************************************************
		string EjecutaNetScript;
		try
		{
			System.Data.DataTable dts;
			SQLCloudV24.SQLCloudTools nst = new SQLCloudV24.SQLCloudTools();
			// The lookup uses scriptsConnectionString, not the connection used for the bar tables.
			dts = gf.SQLTable("SELECT codigo, usufecha, referencias FROM formatosdelta WHERE formato = '" + EscapaSQL(Procedimiento) + "'", scriptsConnectionString);
			if (dts == null  || dts.Rows.Count == 0)
			{
				// With no matching script the result is empty, so callers take no action.
				EjecutaNetScript = "";
			}
			else
			{
				// Caller references come first, then the row's list with {app} replaced by
				// AppPath, joined by ";": "{app}/x.dll" becomes AppPath + "/x.dll".
				if (Referencias != "")
					Referencias = Referencias + ";" + Strings.Replace(dts.Rows[0]["referencias"].ToString(), "{app}", AppPath, 1, -1, CompareMethod.Binary);
				else
				{
					Referencias = "" + Strings.Replace(dts.Rows[0]["referencias"].ToString(), "{app}", AppPath, 1, -1, CompareMethod.Binary);
				}
				// usufecha is parsed with Conversions.ToDate, so a value that is not a date throws
				// and ends in the catch; RunAssembly's own return is written to the console and
				// the method's result comes from getReturnValue.
				Console.WriteLine(nst.RunAssembly(dts.Rows[0]["codigo"].ToString(), Procedimiento, Conversions.ToDate(dts.Rows[0]["usufecha"].ToString()), Referencias, Uid, Estacion, AppPath, ConnectionString, CompileOnMemory, MyParameters, null, "", scriptsConnectionString));
				EjecutaNetScript = nst.getReturnValue();
			}
		}
		catch (Exception ex)
		{
			// Callers detect failure by the "Error:" prefix.
			EjecutaNetScript = "Error: " + ex.Message + "\r\n\r\nVerifique que cuenta con la versión correcta de SQLCloud";
		}
		
		return EjecutaNetScript;
	}
	//termina el EjecutaNetScript

	public string ObtieneParametro(string strParametro)
	{
		//Obtiene un parámetro de la variable MyParameters
		//************************************************
		bool Status;
		int Pos;
		int Pos1;
		string strParam;
		// Works on a copy that is trimmed pair by pair until the wanted name is found.
		string strReturn = MyParameters;
		
		Status = true;
		
		// An empty parameter string returns "" for every name.
		if (MyParameters == "")
			return "";
		else
		{
			// Each pass expects the text to begin with "?": it reads the name between "?" and the
			// first "=", and either cuts out the value or drops the pair and goes on.
			while (Status)
			{
				Pos = strReturn.IndexOf("?");
				Pos1 = strReturn.IndexOf("=");
				if (Pos >= 0 && Pos1 >= 0)
				{
					// Mid is 1-based: with "?" at index 0 and "=" at index 8 in
					// "?Usuario=ABC?...", Mid from 2 for 7 characters yields "Usuario".
					strParam = Strings.Mid(strReturn, checked(Pos + 2), checked(Pos1 - 1));
					// Names match regardless of case.
					if (Strings.UCase(strParam) == Strings.UCase(strParametro))
					{
						Status = false;
						//Desde aquí a partir de =
						Pos = checked(Pos1 + 2);
						// Pos1 + 2 is the 1-based position just after "=", so
						// "?Usuario=ABC?Estacion=E1" leaves "ABC?Estacion=E1".
						strReturn = Strings.Mid(strReturn, Pos);
						//Ahora hasta aquí, incluye los nuevos caracteres borrados
						Pos1 = strReturn.IndexOf("?");
						if (Pos1 >= 0)
							strReturn = Strings.Mid(strReturn, 1, Pos1);
					}
					else
					{
						// Drops the unmatched name and its "=", leaving its value and the rest.
						strReturn = Strings.Mid(strReturn, checked(Pos1 + 2));
						Pos = strReturn.IndexOf("?");
						Pos1 = strReturn.IndexOf("=");
						//Borra vacíos no válidos
						if (Pos >= 0 && Pos1 >= 0)
							strReturn = Strings.Mid(strReturn, checked(Pos + 1));
						else
						{
							// No further pair remains, so a missing name yields "".
							Status = false;
							strReturn = "";
						}
					}
				}
				else
				{
					Status = false;
					strReturn = "";
				}
			}
			return strReturn;
		}
		
	}



	/// <summary>
	/// Same parser as ObtieneParametro applied to any text, mostly control tags. For
	/// "?Expand=1?OrdenBarra=3?OrdenGlobal=5?Padre=Yo" and "OrdenGlobal" it skips Expand and
	/// OrdenBarra and returns "5"; a name that is not present returns "".
	/// </summary>
	public string ObtieneValor(string strTexto, string strParametro)
	{
		//Obtiene un parámetro del texto indicado
		//************************************************
		bool Status;
		int Pos;
		int Pos1;
		string strParam;
		string strReturn = strTexto;
		
		Status = true;
		
		// An empty tag gives "", which callers either test for or let Conversion.Val treat as 0.
		if (strTexto == "")
			return "";
		else
		{
			while (Status)
			{
				Pos = strReturn.IndexOf("?");
				Pos1 = strReturn.IndexOf("=");
				if (Pos >= 0 && Pos1 >= 0)
				{
					strParam = Strings.Mid(strReturn, checked(Pos + 2), checked(Pos1 - 1));
					if (Strings.UCase(strParam) == Strings.UCase(strParametro))
					{
						Status = false;
						//Desde aquí a partir de =
						Pos = checked(Pos1 + 2);
						strReturn = Strings.Mid(strReturn, Pos);
						//Ahora hasta aquí, incluye los nuevos caracteres borrados
						Pos1 = strReturn.IndexOf("?");
						if (Pos1 >= 0)
							strReturn = Strings.Mid(strReturn, 1, Pos1);
					}
					else
					{
						strReturn = Strings.Mid(strReturn, checked(Pos1 + 2));
						Pos = strReturn.IndexOf("?");
						Pos1 = strReturn.IndexOf("=");
						//Borra vacíos no válidos
						if (Pos >= 0 && Pos1 >= 0)
							strReturn = Strings.Mid(strReturn, checked(Pos + 1));
						else
						{
							Status = false;
							strReturn = "";
						}
					}
				}
				else
				{
					Status = false;
					strReturn = "";
				}
			}
			return strReturn;
		}
		
	}

	/// <summary>
	/// Doubles each single quote so a value can sit inside '...' in a query: A'B becomes A''B; null
	/// is returned unchanged.
	/// </summary>
	private static string EscapaSQL(string strValor)
	{
		//Duplica las comillas simples de un valor de texto para la consulta
		if (strValor == null)
			return strValor;
		return strValor.Replace("'", "''");
	}

	/// <summary>
	/// Returns the named PictureBox, or a detached stand-in when the option has no image.
	/// </summary>
	private Control ObtienePicture(string strNombre)
	{
		// The ControlCollection indexer returns null when no control has that name, and the
		// PictureBox created then is never added to the form, so changes made to it do not show.
		return Controls[strNombre] ?? new PictureBox();
	}

	
	/// <summary>
	/// Walks the control tree depth first and returns a new list of every descendant of type T;
	/// with includeInheritedControls false only the exact type matches. Children of every control
	/// are searched, matched or not.
	/// </summary>
	public System.Collections.Generic.List<T> GetTypeControls<T>(System.Windows.Forms.Control parentContainer, bool includeInheritedControls) where T:System.Windows.Forms.Control
	{
		// Null is returned only for a null container; the recursive calls always pass a real
		// control.
		if (parentContainer == null)
			return null;
		
		System.Collections.Generic.List<T> lstControls = new System.Collections.Generic.List<T>();
		Type typeToLookFor = typeof(T);
		foreach (Control ctl in parentContainer.Controls)
		{
			if (includeInheritedControls)
			{
				if ((ctl) is T)
					lstControls.Add((T) ctl);
			}
			else
			{
				// Exact type comparison, so subclasses of T are left out in this mode.
				if (ctl.GetType().Equals(typeToLookFor))
					lstControls.Add((T) ctl); // Matched;
			}
			// add any nested controls.
			lstControls.AddRange(GetTypeControls<T>(ctl, includeInheritedControls));
		}
		return lstControls;
	}

	/// <summary>
	/// Builds the static controls: the user box with its search button and read-only name box, six
	/// action buttons in a column at x 830 (matching the Scroll handler's positions), and two
	/// hidden modify buttons. Images are read with Image.FromFile from AppPath, so missing files
	/// throw here, and setting MinimumSize and MaximumSize to the same 1015 by 620 keeps the form
	/// from being resized.
	/// </summary>
	private void InitializeComponent()
	{
		Label1 = new System.Windows.Forms.Label();
		txtUsuario = new System.Windows.Forms.TextBox();
		btnBuscar = new System.Windows.Forms.Button();
		txtNombre = new System.Windows.Forms.TextBox();
		btnCopiar = new System.Windows.Forms.Button();
		btnAgregarBarra = new System.Windows.Forms.Button();
		btnAgregarOpcion = new System.Windows.Forms.Button();
		btnModificarBarra = new System.Windows.Forms.Button();
		btnModificarOpcion = new System.Windows.Forms.Button();
		btnGuardar = new System.Windows.Forms.Button();
		btnAceptar = new System.Windows.Forms.Button();
		btnSalir = new System.Windows.Forms.Button();
		SuspendLayout();
		//
		// Label1
		//
		Label1.AutoSize = true;
		Label1.Font = new Font("Microsoft Sans Serif", 12, FontStyle.Bold, GraphicsUnit.Point, ((byte) (0)));
		Label1.Location = new Point(12, 9);
		Label1.Name = "Label1";
		Label1.Size = new Size(91, 20);
		Label1.TabIndex = 0;
		Label1.Text = "Derechos del usuario:";
		//
		// txtUsuario
		//
		txtUsuario.CharacterCasing = CharacterCasing.Upper;
		txtUsuario.Font = new Font("Microsoft Sans Serif", 12, FontStyle.Bold, GraphicsUnit.Point, ((byte) (0)));
		txtUsuario.Location = new Point(200, 6);
		txtUsuario.Name = "txtUsuario";
		txtUsuario.Size = new Size(150, 26);
		txtUsuario.TabIndex = 1;
		txtUsuario.KeyDown += txtUsuario_KeyDown;
		//
		// btnBuscar
		//
		btnBuscar.BackColor = Color.Yellow;
		btnBuscar.BackgroundImage = Image.FromFile(AppPath + "/interface/imagenes/buscar.jpg");
		btnBuscar.BackgroundImageLayout = ImageLayout.Stretch;
		btnBuscar.Location = new Point(356, 6);
		btnBuscar.Name = "btnBuscar";
		btnBuscar.Size = new Size(26, 26);
		btnBuscar.TabIndex = 30;
		btnBuscar.UseVisualStyleBackColor = false;
		btnBuscar.Click += btnBuscar_Click;
		//
		// txtNombre
		//
		txtNombre.Font = new Font("Microsoft Sans Serif", 12, FontStyle.Bold, GraphicsUnit.Point, ((byte) (0)));
		txtNombre.Location = new Point(388, 6);
		txtNombre.Name = "txtNombre";
		txtNombre.ReadOnly = true;
		txtNombre.Size = new Size(334, 26);
		txtNombre.TabIndex = 31;
		//
		// btnCopiar
		//
		btnCopiar.BackColor = Color.White;
		btnCopiar.Font = new Font("Microsoft Sans Serif", 10, FontStyle.Bold, GraphicsUnit.Point, ((byte) (0)));
		btnCopiar.BackgroundImage = Image.FromFile(AppPath + "/interface/imagenes/salidas.jpg");
		btnCopiar.BackgroundImageLayout = ImageLayout.Zoom;
		btnCopiar.Location = new Point(830, 43);
		btnCopiar.Name = "btnCopiar";
		btnCopiar.Size = new Size(144, 83);
		btnCopiar.TabIndex = 1;
		btnCopiar.Text = "&Copiar derechos";
		btnCopiar.TextAlign = ContentAlignment.BottomCenter;
		btnCopiar.UseVisualStyleBackColor = false;
		btnCopiar.Click += btnCopiar_Click;
		//
		// btnAgregarBarra
		//
		btnAgregarBarra.BackColor = Color.White;
		btnAgregarBarra.Font = new Font("Microsoft Sans Serif", 10, FontStyle.Bold, GraphicsUnit.Point, ((byte) (0)));
		btnAgregarBarra.BackgroundImage = Image.FromFile(AppPath + "/interface/imagenes/mano.jpg");
		btnAgregarBarra.BackgroundImageLayout = ImageLayout.Zoom;
		btnAgregarBarra.Location = new Point(830, 136);
		btnAgregarBarra.Name = "btnAgregarBarra";
		btnAgregarBarra.Size = new Size(144, 83);
		btnAgregarBarra.TabIndex = 1;
		btnAgregarBarra.Text = "&Agregar            barra";
		btnAgregarBarra.TextAlign = ContentAlignment.BottomCenter;
		btnAgregarBarra.UseVisualStyleBackColor = false;
		btnAgregarBarra.Click += btnAgregarBarra_Click;
		//
		// btnAgregarOpcion
		//
		btnAgregarOpcion.BackColor = Color.White;
		btnAgregarOpcion.Font = new Font("Microsoft Sans Serif", 12, FontStyle.Bold, GraphicsUnit.Point, ((byte) (0)));
		btnAgregarOpcion.Image = Image.FromFile(AppPath + "/interface/imagenes/agregar.jpg");
		btnAgregarOpcion.ImageAlign = ContentAlignment.TopCenter;
		btnAgregarOpcion.Location = new Point(830, 224);
		btnAgregarOpcion.Name = "btnAgregarOpcion";
		btnAgregarOpcion.Size = new Size(144, 83);
		btnAgregarOpcion.TabIndex = 1;
		btnAgregarOpcion.Text = "A&gregar opción";
		btnAgregarOpcion.TextAlign = ContentAlignment.BottomCenter;
		btnAgregarOpcion.UseVisualStyleBackColor = false;
		btnAgregarOpcion.Click += btnAgregarOpcion_Click;
		//
		// btnModificarBarra
		//
		btnModificarBarra.BackColor = Color.White;
		btnModificarBarra.Font = new Font("Microsoft Sans Serif", 12, FontStyle.Bold, GraphicsUnit.Point, ((byte) (0)));
		btnModificarBarra.Image = Image.FromFile(AppPath + "/interface/imagenes/informe.jpg");
		btnModificarBarra.ImageAlign = ContentAlignment.TopCenter;
		btnModificarBarra.Location = new Point(830, 224);
		btnModificarBarra.Name = "btnModificarBarra";
		btnModificarBarra.Size = new Size(144, 83);
		btnModificarBarra.TabIndex = 1;
		btnModificarBarra.Text = "&Modificar barra";
		btnModificarBarra.TextAlign = ContentAlignment.BottomCenter;
		btnModificarBarra.UseVisualStyleBackColor = false;
		btnModificarBarra.Visible = false;
		btnModificarBarra.Click += btnModificarBarra_Click;
		//
		// btnModificarOpcion
		//
		btnModificarOpcion.BackColor = Color.White;
		btnModificarOpcion.Font = new Font("Microsoft Sans Serif", 12, FontStyle.Bold, GraphicsUnit.Point, ((byte) (0)));
		btnModificarOpcion.Image = Image.FromFile(AppPath + "/interface/imagenes/modificar.jpg");
		btnModificarOpcion.ImageAlign = ContentAlignment.TopCenter;
		btnModificarOpcion.Location = new Point(830, 312);
		btnModificarOpcion.Name = "btnModificarOpcion";
		btnModificarOpcion.Size = new Size(144, 83);
		btnModificarOpcion.TabIndex = 1;
		btnModificarOpcion.Text = "Modificar &opción";
		btnModificarOpcion.TextAlign = ContentAlignment.BottomCenter;
		btnModificarOpcion.UseVisualStyleBackColor = false;
		btnModificarOpcion.Visible = false;
		btnModificarOpcion.Click += btnModificarOpcion_Click;
		//
		// btnGuardar
		//
		btnGuardar.BackColor = Color.White;
		btnGuardar.Font = new Font("Microsoft Sans Serif", 12, FontStyle.Bold, GraphicsUnit.Point, ((byte) (0)));
		btnGuardar.Image = Image.FromFile(AppPath + "/interface/imagenes/modificar.jpg");
		btnGuardar.ImageAlign = ContentAlignment.TopCenter;
		btnGuardar.Location = new Point(830, 317);
		btnGuardar.Name = "btnGuardar";
		btnGuardar.Size = new Size(144, 83);
		btnGuardar.TabIndex = 1;
		btnGuardar.Text = "&Guardar";
		btnGuardar.TextAlign = ContentAlignment.BottomCenter;
		btnGuardar.UseVisualStyleBackColor = false;
		btnGuardar.Click += btnGuardar_Click;
		//
		// btnAceptar
		//
		btnAceptar.BackColor = Color.White;
		btnAceptar.Font = new Font("Microsoft Sans Serif", 12, FontStyle.Bold, GraphicsUnit.Point, ((byte) (0)));
		btnAceptar.Image = Image.FromFile(AppPath + "/interface/imagenes/aceptar.jpg");
		btnAceptar.ImageAlign = ContentAlignment.TopCenter;
		btnAceptar.Location = new Point(830, 405);
		btnAceptar.Name = "btnAceptar";
		btnAceptar.Size = new Size(144, 83);
		btnAceptar.TabIndex = 5;
		btnAceptar.Text = "Guardar &y salir";
		btnAceptar.TextAlign = ContentAlignment.BottomCenter;
		btnAceptar.UseVisualStyleBackColor = false;
		btnAceptar.Click += btnAceptar_Click;
		//
		// btnSalir
		//
		btnSalir.BackColor = Color.White;
		btnSalir.Font = new Font("Microsoft Sans Serif", 12, FontStyle.Bold, GraphicsUnit.Point, ((byte) (0)));
		btnSalir.Image = Image.FromFile(AppPath + "/interface/imagenes/cancelar.jpg");
		btnSalir.ImageAlign = ContentAlignment.TopCenter;
		btnSalir.Location = new Point(830, 493);
		btnSalir.Name = "btnSalir";
		btnSalir.Size = new Size(144, 83);
		btnSalir.TabIndex = 6;
		btnSalir.Text = "&Salir";
		btnSalir.TextAlign = ContentAlignment.BottomCenter;
		btnSalir.UseVisualStyleBackColor = false;
		btnSalir.Click += btnSalir_Click;
		//
		// frmDerechosDeBarra
		//
		AutoScaleDimensions = new SizeF(6F, 13F);
		AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
		ClientSize = new Size(1015, 620);
		MaximumSize = new Size(1015, 620);
		MinimumSize = new Size(1015, 620);
		MaximizeBox = false;
		MinimizeBox = false;
		ControlBox = false;
		BackColor = Color.White;
		Controls.Add(Label1);
		Controls.Add(txtUsuario);
		Controls.Add(btnBuscar);
		Controls.Add(txtNombre);
		Controls.Add(btnCopiar);
		Controls.Add(btnAgregarBarra);
		Controls.Add(btnAgregarOpcion);
		Controls.Add(btnModificarBarra);
		Controls.Add(btnModificarOpcion);
		Controls.Add(btnSalir);
		Controls.Add(btnAceptar);
		Controls.Add(btnGuardar);
		Name = "frmDerechosDeBarra";
		Text = "Derechos de la barra de tareas";
		StartPosition = FormStartPosition.CenterScreen;
		ResumeLayout(false);
		PerformLayout();
	}
}
