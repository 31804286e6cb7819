/*
 * Runs a Windows Forms screen for editing a three-level menu of classifications,
 * subclassifications and dishes, stored in the r_clasificacion, r_subclasificacion and r_menu
 * tables. Main builds the controls and shows the form modally, and Form5_Load then wires the slot
 * buttons by name prefix and fills the classification slots. Clicking a slot loads the next level
 * into a DataTable field and repaints a fixed row of buttons, each level paged by its own offset
 * field, while disabled text boxes hold the current selection. The Nuevo buttons and on-screen
 * messages run scripts fetched from the formatosdelta table through EjecutaNetScript. Deletes run
 * directly against the database, and a printable menu is built from rows flagged incluirencarta.
 */
using System;
using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;
using System.Diagnostics;
using System.Drawing;
using System.Data;
using System.Drawing.Printing;
using System.Runtime.CompilerServices;
using System.Windows.Forms;
using SQLCloudV24;

public class MainClass : Form
{
    
    /// <summary>
    /// Connection string for the formatosdelta lookup in EjecutaNetScript, and the last argument to
    /// RunAssembly; it is kept apart from ConnectionString, which the menu queries and deletes use.
    /// </summary>
    public string scriptsConnectionString;
    /// <summary>
    /// Must be assigned before Main is called, because Form5_Load passes it to sql.SetConnection
    /// and the first classification query also takes it directly.
    /// </summary>
    public string ConnectionString = "";
    public SQLCloud sq = new SQLCloud();
    /// <summary>
    /// Every menu query, update and delete in this form goes through this instance; only the script
    /// lookup in EjecutaNetScript uses another object.
    /// </summary>
    public SQLServerTools sql = new SQLServerTools();
    public GlobalFunctions gf = new GlobalFunctions();

    /// <summary>
    /// Base folder for the button images, the report file, the daily log file and the {app}
    /// placeholder in script references; image paths are joined with '/', the report and log paths
    /// with '\'.
    /// </summary>
    public string AppPath = "";
    /// <summary>
    /// Uid and Estacion are forwarded to every script run; Estacion also selects the estaciones row
    /// whose ImpFact column names the printer used for the printed menu.
    /// </summary>
    public string Uid = "";
    public string Estacion = "";
    public string MyParameters = "";
    public Image Image;
    public Color Color;

    private Label _Label1;
    internal virtual Label Label1
    {
        get
        {
            return _Label1;
        }
        // Synchronized makes the setter hold a lock on the form instance while it runs; the plain
        // control setters only store the field.
        [MethodImpl(MethodImplOptions.Synchronized)]
        set
        {
            _Label1 = value;
        }
    }

    private Label _Label2;
    internal virtual Label Label2
    {
        get
        {
            return _Label2;
        }
        [MethodImpl(MethodImplOptions.Synchronized)]
        set
        {
            _Label2 = value;
        }
    }
    private Label _Label3;
    internal virtual Label Label3
    {
        get
        {
            return _Label3;
        }
        [MethodImpl(MethodImplOptions.Synchronized)]
        set
        {
            _Label3 = value;
        }
    }
    private TextBox _txtClasificacion;
    internal virtual TextBox txtClasificacion
    {
        get
        {
            return _txtClasificacion;
        }
        [MethodImpl(MethodImplOptions.Synchronized)]
        set
        {
            _txtClasificacion = value;
        }
    }

    private TextBox _txtSubClasificacion;
    internal virtual TextBox txtSubClasificacion
    {
        get
        {
            return _txtSubClasificacion;
        }
        [MethodImpl(MethodImplOptions.Synchronized)]
        set
        {
            _txtSubClasificacion = value;
        }
    }

    private TextBox _txtPlatillo;
    internal virtual TextBox txtPlatillo
    {
        get
        {
            return _txtPlatillo;
        }
        [MethodImpl(MethodImplOptions.Synchronized)]
        set
        {
            _txtPlatillo = value;
        }
    }
    private CheckBox _chkIncluirencarta;
    internal virtual CheckBox chkIncluirencarta
    {
        get
        {
            return _chkIncluirencarta;
        }
        [MethodImpl(MethodImplOptions.Synchronized)]
        set
        {
            _chkIncluirencarta = value;
        }
    }

    private Button _btnAplicar;
    internal virtual Button btnAplicar
    {
        get
        {
            return _btnAplicar;
        }
        [MethodImpl(MethodImplOptions.Synchronized)]
        set
        {
            // The setter moves the Click handler from the old button to the new one, so the
            // assignment in InitializeComponent is what wires btnAplicar_Click. A freshly created
            // delegate can still be removed, because delegates compare equal by target and method;
            // every other event-bearing property below follows the same pattern.
            EventHandler eventHandler = new EventHandler(btnAplicar_Click);
            if (_btnAplicar != null)
            {
                _btnAplicar.Click -= eventHandler;
            }

            _btnAplicar = value;
            if (_btnAplicar != null)
            {
                _btnAplicar.Click += eventHandler;
            }
        }
    }

    private Label _Label7;
    internal virtual Label Label7
    {
        get
        {
            return _Label7;
        }
        [MethodImpl(MethodImplOptions.Synchronized)]
        set
        {
            _Label7 = value;
        }
    }

    /// <summary>
    /// The six btnClasificacion buttons are slots whose Click is wired by name prefix in
    /// Form5_Load, not here; llenaBotones finds them through Controls by the names
    /// btnClasificacion1 to btnClasificacion6, so the Name set in InitializeComponent must match.
    /// </summary>
    private Button _btnClasificacion3;
    internal virtual Button btnClasificacion3
    {
        get
        {
            return _btnClasificacion3;
        }
        [MethodImpl(MethodImplOptions.Synchronized)]
        set
        {
            _btnClasificacion3 = value;
        }
    }

    private Button _btnClasificacion2;
    internal virtual Button btnClasificacion2
    {
        get
        {
            return _btnClasificacion2;
        }
        [MethodImpl(MethodImplOptions.Synchronized)]
        set
        {
            _btnClasificacion2 = value;
        }
    }

    private Button _btnClasificacion1;
    internal virtual Button btnClasificacion1
    {
        get
        {
            return _btnClasificacion1;
        }
        [MethodImpl(MethodImplOptions.Synchronized)]
        set
        {
            _btnClasificacion1 = value;
        }
    }

    private Button _btnClasificacion4;
    internal virtual Button btnClasificacion4
    {
        get
        {
            return _btnClasificacion4;
        }
        [MethodImpl(MethodImplOptions.Synchronized)]
        set
        {
            _btnClasificacion4 = value;
        }
    }

    private Button _btnClasificacion6;
    internal virtual Button btnClasificacion6
    {
        get
        {
            return _btnClasificacion6;
        }
        [MethodImpl(MethodImplOptions.Synchronized)]
        set
        {
            _btnClasificacion6 = value;
        }
    }

    private Button _btnClasificacion5;
    internal virtual Button btnClasificacion5
    {
        get
        {
            return _btnClasificacion5;
        }
        [MethodImpl(MethodImplOptions.Synchronized)]
        set
        {
            _btnClasificacion5 = value;
        }
    }

    private Button _btnArriba;
    internal virtual Button btnArriba
    {
        get
        {
            return _btnArriba;
        }
        [MethodImpl(MethodImplOptions.Synchronized)]
        set
        {
            EventHandler eventHandler = new EventHandler(btnArriba_Click);
            if (_btnArriba != null)
            {
                _btnArriba.Click -= eventHandler;
            }

            _btnArriba = value;
            if (_btnArriba != null)
            {
                _btnArriba.Click += eventHandler;
            }
        }
    }

    private Label _Label4;
    internal virtual Label Label4
    {
        get
        {
            return _Label4;
        }
        [MethodImpl(MethodImplOptions.Synchronized)]
        set
        {
            _Label4 = value;
        }
    }

    private Button _btnAbajo;
    internal virtual Button btnAbajo
    {
        get
        {
            return _btnAbajo;
        }
        [MethodImpl(MethodImplOptions.Synchronized)]
        set
        {
            EventHandler eventHandler = new EventHandler(btnAbajo_Click);
            if (_btnAbajo != null)
            {
                _btnAbajo.Click -= eventHandler;
            }

            _btnAbajo = value;
            if (_btnAbajo != null)
            {
                _btnAbajo.Click += eventHandler;
            }
        }
    }

    private Button _btnNuevo;
    internal virtual Button btnNuevo
    {
        get
        {
            return _btnNuevo;
        }
        [MethodImpl(MethodImplOptions.Synchronized)]
        set
        {
            EventHandler eventHandler = new EventHandler(btnNuevo_Click);
            if (_btnNuevo != null)
            {
                _btnNuevo.Click -= eventHandler;
            }

            _btnNuevo = value;
            if (_btnNuevo != null)
            {
                _btnNuevo.Click += eventHandler;
            }
        }
    }

    private Button _btnEliminar;
    internal virtual Button btnEliminar
    {
        get
        {
            return _btnEliminar;
        }
        [MethodImpl(MethodImplOptions.Synchronized)]
        set
        {
            EventHandler eventHandler = new EventHandler(btnEliminar_Click);
            if (_btnEliminar != null)
            {
                _btnEliminar.Click -= eventHandler;
            }

            _btnEliminar = value;
            if (_btnEliminar != null)
            {
                _btnEliminar.Click += eventHandler;
            }
        }
    }

    /// <summary>
    /// The ten btnPlatillo slots are found by name, btnPlatillo1 to btnPlatillo10, in the dish fill
    /// and hide loops; their Click is wired by prefix in Form5_Load.
    /// </summary>
    private Button _btnPlatillo1;
    internal virtual Button btnPlatillo1
    {
        get
        {
            return _btnPlatillo1;
        }
        [MethodImpl(MethodImplOptions.Synchronized)]
        set
        {
            _btnPlatillo1 = value;
        }
    }

    private Button _btnPlatillo2;
    internal virtual Button btnPlatillo2
    {
        get
        {
            return _btnPlatillo2;
        }
        [MethodImpl(MethodImplOptions.Synchronized)]
        set
        {
            _btnPlatillo2 = value;
        }
    }

    private Button _btnPlatillo10;
    internal virtual Button btnPlatillo10
    {
        get
        {
            return _btnPlatillo10;
        }
        [MethodImpl(MethodImplOptions.Synchronized)]
        set
        {
            _btnPlatillo10 = value;
        }
    }

    private Button _btnPlatillo9;
    internal virtual Button btnPlatillo9
    {
        get
        {
            return _btnPlatillo9;
        }
        [MethodImpl(MethodImplOptions.Synchronized)]
        set
        {
            _btnPlatillo9 = value;
        }
    }

    private Button _btnPlatillo8;
    internal virtual Button btnPlatillo8
    {
        get
        {
            return _btnPlatillo8;
        }
        [MethodImpl(MethodImplOptions.Synchronized)]
        set
        {
            _btnPlatillo8 = value;
        }
    }

    private Button _btnPlatillo7;
    internal virtual Button btnPlatillo7
    {
        get
        {
            return _btnPlatillo7;
        }
        [MethodImpl(MethodImplOptions.Synchronized)]
        set
        {
            _btnPlatillo7 = value;
        }
    }

    private Button _btnPlatillo6;
    internal virtual Button btnPlatillo6
    {
        get
        {
            return _btnPlatillo6;
        }
        [MethodImpl(MethodImplOptions.Synchronized)]
        set
        {
            _btnPlatillo6 = value;
        }
    }

    private Button _btnPlatillo5;
    internal virtual Button btnPlatillo5
    {
        get
        {
            return _btnPlatillo5;
        }
        [MethodImpl(MethodImplOptions.Synchronized)]
        set
        {
            _btnPlatillo5 = value;
        }
    }

    private Button _btnPlatillo4;
    internal virtual Button btnPlatillo4
    {
        get
        {
            return _btnPlatillo4;
        }
        [MethodImpl(MethodImplOptions.Synchronized)]
        set
        {
            _btnPlatillo4 = value;
        }
    }

    private Button _btnPlatillo3;
    internal virtual Button btnPlatillo3
    {
        get
        {
            return _btnPlatillo3;
        }
        [MethodImpl(MethodImplOptions.Synchronized)]
        set
        {
            _btnPlatillo3 = value;
        }
    }

    private Button _btnImprimeMenu;
    internal virtual Button btnImprimeMenu
    {
        get
        {
            return _btnImprimeMenu;
        }
        [MethodImpl(MethodImplOptions.Synchronized)]
        set
        {
            EventHandler eventHandler = new EventHandler(btnImprimeMenu_Click);
            if (_btnImprimeMenu != null)
            {
                _btnImprimeMenu.Click -= eventHandler;
            }

            _btnImprimeMenu = value;
            if (_btnImprimeMenu != null)
            {
                _btnImprimeMenu.Click += eventHandler;
            }
        }
    }

    private Button _btnArribaProd;
    internal virtual Button btnArribaProd
    {
        get
        {
            return _btnArribaProd;
        }
        [MethodImpl(MethodImplOptions.Synchronized)]
        set
        {
            EventHandler eventHandler = new EventHandler(btnArribaProd_Click);
            if (_btnArribaProd != null)
            {
                _btnArribaProd.Click -= eventHandler;
            }

            _btnArribaProd = value;
            if (_btnArribaProd != null)
            {
                _btnArribaProd.Click += eventHandler;
            }
        }
    }

    private Button _btnAbajoProd;
    internal virtual Button btnAbajoProd
    {
        get
        {
            return _btnAbajoProd;
        }
        [MethodImpl(MethodImplOptions.Synchronized)]
        set
        {
            EventHandler eventHandler = new EventHandler(btnAbajoProd_Click);
            if (_btnAbajoProd != null)
            {
                _btnAbajoProd.Click -= eventHandler;
            }

            _btnAbajoProd = value;
            if (_btnAbajoProd != null)
            {
                _btnAbajoProd.Click += eventHandler;
            }
        }
    }

    private Button _btnNuevoProd;
    internal virtual Button btnNuevoProd
    {
        get
        {
            return _btnNuevoProd;
        }
        [MethodImpl(MethodImplOptions.Synchronized)]
        set
        {
            EventHandler eventHandler = new EventHandler(btnNuevoProd_Click);
            if (_btnNuevoProd != null)
            {
                _btnNuevoProd.Click -= eventHandler;
            }

            _btnNuevoProd = value;
            if (_btnNuevoProd != null)
            {
                _btnNuevoProd.Click += eventHandler;
            }
        }
    }

    private Button _btnEliminarProd;
    internal virtual Button btnEliminarProd
    {
        get
        {
            return _btnEliminarProd;
        }
        [MethodImpl(MethodImplOptions.Synchronized)]
        set
        {
            EventHandler eventHandler = new EventHandler(btnEliminarProd_Click);
            if (_btnEliminarProd != null)
            {
                _btnEliminarProd.Click -= eventHandler;
            }

            _btnEliminarProd = value;
            if (_btnEliminarProd != null)
            {
                _btnEliminarProd.Click += eventHandler;
            }
        }
    }

    private Label _Label5;
    internal virtual Label Label5
    {
        get
        {
            return _Label5;
        }
        [MethodImpl(MethodImplOptions.Synchronized)]
        set
        {
            _Label5 = value;
        }
    }

    private Button _btnLeftSub;
    internal virtual Button btnLeftSub
    {
        get
        {
            return _btnLeftSub;
        }
        [MethodImpl(MethodImplOptions.Synchronized)]
        set
        {
            EventHandler eventHandler = new EventHandler(btnLeftSub_Click);
            if (_btnLeftSub != null)
            {
                _btnLeftSub.Click -= eventHandler;
            }

            _btnLeftSub = value;
            if (_btnLeftSub != null)
            {
                _btnLeftSub.Click += eventHandler;
            }
        }
    }

    private Button _btnRigthSub;
    internal virtual Button btnRigthSub
    {
        get
        {
            return _btnRigthSub;
        }
        [MethodImpl(MethodImplOptions.Synchronized)]
        set
        {
            EventHandler eventHandler = new EventHandler(btnRigthSub_Click);
            if (_btnRigthSub != null)
            {
                _btnRigthSub.Click -= eventHandler;
            }

            _btnRigthSub = value;
            if (_btnRigthSub != null)
            {
                _btnRigthSub.Click += eventHandler;
            }
        }
    }

    private Button _btnNuevoSub;
    internal virtual Button btnNuevoSub
    {
        get
        {
            return _btnNuevoSub;
        }
        [MethodImpl(MethodImplOptions.Synchronized)]
        set
        {
            EventHandler eventHandler = new EventHandler(btnNuevoSub_Click);
            if (_btnNuevoSub != null)
            {
                _btnNuevoSub.Click -= eventHandler;
            }

            _btnNuevoSub = value;
            if (_btnNuevoSub != null)
            {
                _btnNuevoSub.Click += eventHandler;
            }
        }
    }

    private Button _btnEliminarSub;
    internal virtual Button btnEliminarSub
    {
        get
        {
            return _btnEliminarSub;
        }
        [MethodImpl(MethodImplOptions.Synchronized)]
        set
        {
            EventHandler eventHandler = new EventHandler(btnEliminarSub_Click);
            if (_btnEliminarSub != null)
            {
                _btnEliminarSub.Click -= eventHandler;
            }

            _btnEliminarSub = value;
            if (_btnEliminarSub != null)
            {
                _btnEliminarSub.Click += eventHandler;
            }
        }
    }

    private Label _Label6;
    internal virtual Label Label6
    {
        get
        {
            return _Label6;
        }
        [MethodImpl(MethodImplOptions.Synchronized)]
        set
        {
            _Label6 = value;
        }
    }

    private Label _Label8;
    internal virtual Label Label8
    {
        get
        {
            return _Label8;
        }
        [MethodImpl(MethodImplOptions.Synchronized)]
        set
        {
            _Label8 = value;
        }
    }

    /// <summary>
    /// The six btnSubClasif slots are located by name, btnSubClasif1 to btnSubClasif6, in
    /// llenaBotonesSubClasif and the hide loops; their Click is wired by prefix in Form5_Load.
    /// </summary>
    private Button _btnSubClasif1;
    internal virtual Button btnSubClasif1
    {
        get
        {
            return _btnSubClasif1;
        }
        [MethodImpl(MethodImplOptions.Synchronized)]
        set
        {
            _btnSubClasif1 = value;
        }
    }

    private Button _btnSubClasif2;
    internal virtual Button btnSubClasif2
    {
        get
        {
            return _btnSubClasif2;
        }
        [MethodImpl(MethodImplOptions.Synchronized)]
        set
        {
            _btnSubClasif2 = value;
        }
    }

    private Button _btnSubClasif3;
    internal virtual Button btnSubClasif3
    {
        get
        {
            return _btnSubClasif3;
        }
        [MethodImpl(MethodImplOptions.Synchronized)]
        set
        {
            _btnSubClasif3 = value;
        }
    }

    private Button _btnSubClasif4;
    internal virtual Button btnSubClasif4
    {
        get
        {
            return _btnSubClasif4;
        }
        [MethodImpl(MethodImplOptions.Synchronized)]
        set
        {
            _btnSubClasif4 = value;
        }
    }

    private Button _btnSubClasif5;
    internal virtual Button btnSubClasif5
    {
        get
        {
            return _btnSubClasif5;
        }
        [MethodImpl(MethodImplOptions.Synchronized)]
        set
        {
            _btnSubClasif5 = value;
        }
    }

    private Button _btnSubClasif6;
    internal virtual Button btnSubClasif6
    {
        get
        {
            return _btnSubClasif6;
        }
        [MethodImpl(MethodImplOptions.Synchronized)]
        set
        {
            _btnSubClasif6 = value;
        }
    }

    private Label _Label9;
    internal virtual Label Label9
    {
        get
        {
            return _Label9;
        }
        [MethodImpl(MethodImplOptions.Synchronized)]
        set
        {
            _Label9 = value;
        }
    }

    private Label _Label10;
    internal virtual Label Label10
    {
        get
        {
            return _Label10;
        }
        [MethodImpl(MethodImplOptions.Synchronized)]
        set
        {
            _Label10 = value;
        }
    }

    /// <summary>
    /// Rows of each level: all classifications, the subclassifications of the chosen
    /// classification, and the dishes of the chosen pair. Each table is replaced by a fresh query
    /// after every change and read by its fill method.
    /// </summary>
    public DataTable dtClasificacion;
    public DataTable dtSubClasificacion;
    public DataTable dtPlatillos;
    /// <summary>
    /// Parts of the last clicked dish caption split on ':'; element 0 holds the zero-padded id,
    /// e.g. '000012 ' from '000012 : Sopa', and eliminarProd reads it to build the article code.
    /// </summary>
    public string[] idPlatillo;
    /// <summary>
    /// Colour alternation flag shared by all three fill methods and kept between calls: 0 paints
    /// the next visible slot nColor1 and flips to 1, 1 paints nColor2 and flips back. The first
    /// slot of a refill therefore gets whichever colour follows the last slot painted anywhere on
    /// the form.
    /// </summary>
    public int nCambio = 0;
    /// <summary>
    /// Paging offsets for the classification, subclassification and dish slots. Slot n shows row n
    /// minus the offset, so the value 1 set by a refill with an empty step puts row 0 in slot 1.
    /// </summary>
    public int @var = 0;
    public int varSub = 0;
    public int varPlat = 0;

    public Color nColor1;
    public Color nColor2;

    /// <summary>
    /// Format for dish ids: for an int, 12.ToString(fmt) gives '000012', since the optional
    /// decimals print nothing for a whole number. Slot captions and the 'P'-prefixed article code
    /// both use it.
    /// </summary>
    public string fmt = "000000.##";

    /// <summary>
    /// Only event wiring happens here; the child controls are created by InitializeComponent inside
    /// Main, which must run before ShowDialog raises Load, since Form5_Load dereferences them.
    /// </summary>
    public MainClass()
    {
        Load += Form5_Load;
        Resize += CATEGORIASMENU_Resize;
    }

    /// <summary>
    /// Builds the controls, then shows the form modally; ShowDialog returns only when the form
    /// closes.
    /// </summary>
    public void Main()
    {
        InitializeComponent();
        ShowDialog();
    }

    int H;
    /// <summary>
    /// Form size seen at the previous Resize event and the smallest size allowed; all stay 0 until
    /// the first Resize sets them.
    /// </summary>
    float OldHeight;
    float OldWidth;
    float MINHeight;
    float MINWidth;

    /// <summary>
    /// Keeps the form at or above 80% of the size it had at the first Resize, and rescales every
    /// direct child control by the percentage the form changed since the previous Resize.
    /// </summary>
    private void CATEGORIASMENU_Resize(object sender, EventArgs e)
    {
        // Si la anchura o la largura anteriores son cero, 
        //   se toma la anchura/largura actual como mínimo,
        //   y se carga su 80% como largura/anchura mínima.
        if (OldWidth == 0) { OldWidth = Width; MINWidth = (float)(Width * 0.8d); }  // Ancho anterior Inicializado. Ancho mínimo efectivo.
        // With a first Height of 726, OldHeight becomes 706 and MINHeight 580.8, so the first
        // AjustaControlesForm call sees a 20-pixel difference and stretches controls vertically by
        // about 2.83%.
        if (OldHeight == 0) { OldHeight = Height - 20; MINHeight = (float)(Height * 0.8d); }  // Largo anterior Inicializado (se quitan 20 de la Barra de Título). Alto mínimo efectivo.

        // Verifica que se tengan las dimensiones mínimas
        // y las aplica automáticamente si no.
        // De otra forma no se va a poder crear la suficiente
        // área para acomodar los controles al interior de la forma.
        if (Height < MINHeight) { Height = (int)Math.Round(MINHeight); }
        // Example: a first Width of 1000 gives MINWidth 800, so dragging the form to 700 sets
        // Width back to 800 before the controls are scaled.
        if (Width < MINWidth) { Width = (int)Math.Round(MINWidth); }

        if (WindowState != FormWindowState.Maximized)
        {
            // Dar un poco más de las dimensiones mínimas verdaderas para que en en la
            // forma quepan los controles:
            if (Height < MINHeight) { Height = (int)Math.Round((MINHeight - 100f)); }
            if (Width < MINWidth) { Width = (int)Math.Round((MINWidth - 100f)); }
        }

        // Must run before OldHeight and OldWidth are updated below, because it measures the change
        // against them; after the update every difference would be zero.
        AjustaControlesForm(this, OldHeight, OldWidth);

        // Ahora se prepara la información como el
        // ancho y largo actual, para poder averiguar
        // cuantos cambios tibieron lugar
        // en eventos sucesivos de redimensionado.
        OldHeight = Height;
        OldWidth = Width;
    }

    /// <summary>
    /// Scales Top, Left, Width and Height of each direct child by the form's percentage growth
    /// since AntHeight and AntWidth; controls nested inside other controls are not visited.
    /// </summary>
    public void AjustaControlesForm(Form Formulario, float AntHeight, float AntWidth)
    {
        // The non-short-circuit | evaluates both comparisons; a change in either dimension
        // rescales all four properties of every control.
        if (Formulario.Height != AntHeight | Formulario.Width != AntWidth)
        {
            // Calcular el porcentaje de aumento:
            double DifH = (Formulario.Height - AntHeight) * 100 / AntHeight;
            // Example: AntHeight 500 and a new Height 600 give DifH 20, so a control at Top 100
            // with Height 46 moves to 120 and grows to 55 after rounding.
            double DifW = (Formulario.Width - AntWidth) * 100 / AntWidth;

            // Poner en posición y dimensionar cada control del formulario.
            foreach (Control ctrl in Formulario.Controls)
            {
                // Each property is rounded to whole pixels on every call, so a long series of
                // small resizes accumulates rounding, and shrinking then growing back need not
                // restore exact positions.
                ctrl.Top = (int)Math.Round(ctrl.Top + DifH * ctrl.Top / 100);
                ctrl.Left = (int)Math.Round(ctrl.Left + DifW * ctrl.Left / 100);
                ctrl.Width = (int)Math.Round(ctrl.Width + DifW * ctrl.Width / 100);
                ctrl.Height = (int)Math.Round(ctrl.Height + DifH * ctrl.Height / 100);
            }
        }
    }

    /// <summary>
    /// Parses the trimmed text of dato with decimal.Parse under the current culture; a null dato or
    /// text that does not parse falls into the catch and yields 0. Example: ' 12.5 ' gives 12.5,
    /// 'abc' gives 0.
    /// </summary>
    public decimal Val2(object dato)
    {
        decimal function;
        try
        {
            function = decimal.Parse(dato.ToString().Trim());
        }
        catch (Exception ex)
        {
            function = decimal.Zero;
        }

        return function;
    }

    /// <summary>
    /// Click handlers attached in Form5_Load by name prefix; each passes the clicked slot's caption
    /// and its level keyword to llenartxtClasi, so a slot's Text is the key for the next query.
    /// </summary>
    void Boton_Click(object sender, EventArgs e)
    {
        var currentButton = (Button)sender;
        llenartxtClasi(currentButton.Text, "Clasi");
    }

    void Boton2_Click(object sender, EventArgs e)
    {
        var currentButton = (Button)sender;
        llenartxtClasi(currentButton.Text, "Sub");
    }

    void Boton3_Click(object sender, EventArgs e)
    {
        var currentButton = (Button)sender;
        llenartxtClasi(currentButton.Text, "Plat");
    }

    /// <summary>
    /// Handles a slot click for the level chosen by the case-sensitive keyword Type: 'Clasi', 'Sub'
    /// or 'Plat'. Choosing a level clears and hides everything below it, reloads the child rows and
    /// repaints the child slots from offset 1; any other keyword does nothing.
    /// </summary>
    public void llenartxtClasi(string controlCaption, string Type)
    {
        if (Operators.CompareString(Type, "Clasi", false) == 0)
        {
            // The classification row is fetched only to copy its incluirencarta flag into the
            // check box.
            var tmpTable = sql.SQLTable("SELECT * FROM r_clasificacion WHERE clasificacion = '" + sqlTexto(controlCaption) + "'", ConnectionString);
            txtClasificacion.Text = controlCaption;

            // When no row matches, the check box keeps the state it had for the previous
            // selection.
            if (tmpTable.Rows.Count != 0)
            {
                // Any value other than 0, compared under VB late-bound rules, counts as checked.
                if (Operators.ConditionalCompareObjectNotEqual(tmpTable.Rows[0]["incluirencarta"], 0, false))
                {
                    chkIncluirencarta.CheckState = CheckState.Checked;
                }
                else
                {
                    chkIncluirencarta.CheckState = CheckState.Unchecked;
                }
            }

            txtSubClasificacion.Text = "";
            // All six subclassification slots and all ten dish slots are hidden before the reload,
            // because llenaBotonesSubClasif returns early on an empty table without hiding
            // anything.
            int countI = 1;
            do
            {
                this.Controls["btnSubClasif" + Conversions.ToString(countI)].Visible = false;
                countI = Conversions.ToInteger(Operators.AddObject(countI, 1));
            }
            while (countI <= 6);
            int countI2 = 1;
            do
            {
                this.Controls["btnPlatillo" + Conversions.ToString(countI2)].Visible = false;
                countI2 = Conversions.ToInteger(Operators.AddObject(countI2, 1));
            }
            while (countI2 <= 10);
            txtPlatillo.Text = "";

            // The new subclassification rows replace the old table; llenaBotonesSubClasif("") then
            // resets varSub to 1, so the first row lands in slot 1.
            dtSubClasificacion = sql.SQLTable("SELECT * FROM r_subclasificacion WHERE clasificacion = '" + sqlTexto(controlCaption) + "' ORDER BY clasificacion", ConnectionString);
            llenaBotonesSubClasif("");

        }
        else if (Operators.CompareString(Type, "Sub", false) == 0)
        {
            // Picking a subclassification keeps the classification text and resets only the dish
            // level.
            txtSubClasificacion.Text = controlCaption;
            // Only the ten dish slots are hidden here; the subclassification slots keep their
            // captions and visibility.
            int countI = 1;
            do
            {
                this.Controls["btnPlatillo" + Conversions.ToString(countI)].Visible = false;
                countI = Conversions.ToInteger(Operators.AddObject(countI, 1));
            }
            while (countI <= 10);
            txtPlatillo.Text = "";

            // Dishes are filtered on both the classification and subclassification texts, so
            // txtClasificacion must already hold the parent chosen in the 'Clasi' branch.
            dtPlatillos = sql.SQLTable("SELECT * FROM r_menu WHERE clasificacion = '" + sqlTexto(txtClasificacion.Text) + "' AND subclasificacion = '" + sqlTexto(txtSubClasificacion.Text) + "' ORDER BY clasificacion", ConnectionString);
            llenaBotonesPlatillos("");
        }
        else if (Operators.CompareString(Type, "Plat", false) == 0)
        {
            txtPlatillo.Text = controlCaption;
            // The caption has the form '000012 : Sopa' built by llenaBotonesPlatillos, so element
            // 0 is '000012 ', and Conversion.Val turns it into 12, which is sent as R_PRODUCTO.
            idPlatillo = Strings.Split(controlCaption, ":", -1, CompareMethod.Binary);
            // Runs the dish script with the current classification, subclassification and id, then
            // reloads the dish list after it returns, so the slots reflect the table as it stands
            // afterwards.
            EjecutaNetScript("RES_ALTADEPLATILLO", "", Uid, Estacion, true, "?R_CLASIFICACION=" + txtClasificacion.Text + "?R_SUBCLASIFICACION=" + txtSubClasificacion.Text + "?R_PRODUCTO=" + Conversions.ToString(Conversion.Val(idPlatillo[0])));

            // Unlike the queries above, no connection string is passed here; Form5_Load has
            // already called sql.SetConnection.
            dtPlatillos = sql.SQLTable("SELECT * FROM r_menu WHERE clasificacion = '" + sqlTexto(txtClasificacion.Text) + "' AND subclasificacion = '" + sqlTexto(txtSubClasificacion.Text) + "' ORDER BY clasificacion");
            llenaBotonesPlatillos("");

        }
    }

    /// <summary>
    /// Up and down shift the dish window by one row; see llenaBotonesPlatillos for which way each
    /// moves.
    /// </summary>
    private void btnArribaProd_Click(object sender, EventArgs e)
    {
        llenaBotonesPlatillos("up");
    }

    private void btnAbajoProd_Click(object sender, EventArgs e)
    {
        llenaBotonesPlatillos("down");
    }

    /// <summary>
    /// Paints the ten dish slots from dtPlatillos using offset varPlat: an empty step resets it to
    /// 1, 'up' adds 1 and 'down' subtracts 1. Slot n then shows row n - varPlat if that index
    /// exists and is hidden otherwise; each shown slot gets white text, the next alternating colour
    /// and the caption 'id : descripcion1'.
    /// </summary>
    public void llenaBotonesPlatillos(string steps)
    {
        int idPlatillo;
        int varAcum;
        int countI;
        var exception = default(Exception);
        try
        {
            // With no dishes every dish button is hidden. Callers that switch
            // subclassification also hide the dish buttons themselves before calling this.
            if (dtPlatillos.Rows.Count == 0)
            {
                for (int countH = 1; countH <= 10; countH++)
                    this.Controls["btnPlatillo" + Conversions.ToString(countH)].Visible = false;
                return;
            }

            // Steps are compared case-sensitively; any other text leaves varPlat unchanged and
            // only repaints.
            if (StringType.StrCmp(steps, "", false) == 0)
                varPlat = 1;
            if (StringType.StrCmp(steps, "up", false) == 0)
                varPlat = Conversions.ToInteger(Operators.AddObject(varPlat, 1));
            if (StringType.StrCmp(steps, "down", false) == 0)
                varPlat = Conversions.ToInteger(Operators.SubtractObject(varPlat, 1));
            varAcum = 0;
            idPlatillo = 0;
            countI = 1;
            // Example with 12 rows: varPlat 1 maps slots 1..10 to rows 0..9; after 'down', varPlat
            // is 0 and the slots show rows 1..10; after 'up' from 1, varPlat is 2, slot 1 is
            // hidden and slot 2 shows row 0.
            do
            {
                varAcum = Conversions.ToInteger(Operators.SubtractObject(countI, varPlat));

                // Nothing limits varPlat, so with 3 rows and varPlat at -3 every index is 4 or
                // more and all ten slots are hidden; the non-short-circuit & evaluates both
                // bounds.
                if (varAcum < dtPlatillos.Rows.Count & varAcum >= 0)
                {
                    this.Controls["btnPlatillo" + Conversions.ToString(countI)].ForeColor = Color.FromArgb(255, 255, 255);

                    if (nCambio == 0)
                    {
                        this.Controls["btnPlatillo" + Conversions.ToString(countI)].BackColor = nColor1;
                        nCambio = 1;
                    }
                    else
                    {
                        this.Controls["btnPlatillo" + Conversions.ToString(countI)].BackColor = nColor2;
                        nCambio = 0;
                    }

                    // The local int idPlatillo hides the string[] field of the same name inside
                    // this method; an id that does not convert to int throws into the catch,
                    // ending the loop with the remaining slots unchanged.
                    idPlatillo = Conversions.ToInteger(dtPlatillos.Rows[Conversions.ToInteger(Operators.SubtractObject(countI, varPlat))]["id"]);

                    // Example: id 12 with descripcion1 'Sopa' gives '000012 : Sopa', the text the
                    // 'Plat' branch of llenartxtClasi later splits on ':'.
                    this.Controls["btnPlatillo" + Conversions.ToString(countI)].Text = Conversions.ToString(Operators.ConcatenateObject("" + idPlatillo.ToString(fmt) + " : ", dtPlatillos.Rows[Conversions.ToInteger(Operators.SubtractObject(countI, varPlat))]["descripcion1"]));
                    this.Controls["btnPlatillo" + Conversions.ToString(countI)].Visible = true;
                }
                else
                {
                    this.Controls["btnPlatillo" + Conversions.ToString(countI)].Visible = false;
                }

                countI = Conversions.ToInteger(Operators.AddObject(countI, 1));
            }
            while (countI <= 10);
        }
        catch (Exception ex)
        {
            // The exception is only stored in a local and the method returns; slots painted before
            // the failure keep their new state.
            exception = ex;
        }
    }
    /// <summary>
    /// Same windowing as llenaBotonesPlatillos over six subclassification slots with offset varSub,
    /// except that the steps are 'left' (adds 1) and 'rigth' (subtracts 1), and the slot text is
    /// the subclasificacion column.
    /// </summary>
    public void llenaBotonesSubClasif(string steps)
    {
        int varAcum;
        int countI;
        var exception = default(Exception);
        try
        {
            // An empty table returns without hiding any slot, so callers hide the six slots first;
            // a null table, as left by Form5_Load, throws here and the catch logs it.
            if (dtSubClasificacion.Rows.Count == 0)
            {
                return;
            }

            if (StringType.StrCmp(steps, "", false) == 0)
                varSub = 1;
            // Example with 8 rows: varSub 1 shows rows 0..5; 'left' makes it 2, hiding slot 1 and
            // showing rows 0..4 in slots 2..6; 'rigth' from 1 makes it 0, and the slots show rows
            // 1..6.
            if (StringType.StrCmp(steps, "left", false) == 0)
                varSub = Conversions.ToInteger(Operators.AddObject(varSub, 1));
            if (StringType.StrCmp(steps, "rigth", false) == 0)
                varSub = Conversions.ToInteger(Operators.SubtractObject(varSub, 1));
            countI = 1;
            do
            {
                varAcum = Conversions.ToInteger(Operators.SubtractObject(countI, varSub));

                if (varAcum < dtSubClasificacion.Rows.Count & varAcum >= 0)
                {
                    this.Controls["btnSubClasif" + Conversions.ToString(countI)].ForeColor = Color.FromArgb(255, 255, 255);

                    if (nCambio == 0)
                    {
                        this.Controls["btnSubClasif" + Conversions.ToString(countI)].BackColor = nColor1;
                        nCambio = 1;
                    }
                    else
                    {
                        this.Controls["btnSubClasif" + Conversions.ToString(countI)].BackColor = nColor2;
                        nCambio = 0;
                    }

                    // The caption is the subclassification name itself, which Boton2_Click passes
                    // back as the filter value for the dish query.
                    this.Controls["btnSubClasif" + Conversions.ToString(countI)].Text = Conversions.ToString(dtSubClasificacion.Rows[Conversions.ToInteger(Operators.SubtractObject(countI, varSub))]["subclasificacion"]);

                    this.Controls["btnSubClasif" + Conversions.ToString(countI)].Visible = true;
                }
                else
                {
                    this.Controls["btnSubClasif" + Conversions.ToString(countI)].Visible = false;
                }

                countI = Conversions.ToInteger(Operators.AddObject(countI, 1));
            }
            while (countI <= 6);
        }
        catch (Exception ex)
        {
            exception = ex;
            // Errors here go to the daily log file through logErrorFile, whereas the dish fill
            // only stores them.
            logErrorFile("Error: " + exception.ToString());
        }

    }

    /// <summary>
    /// Runs when ShowDialog first shows the form: sets the connection, the two slot colours, the
    /// click wiring and the icon buttons, then loads every classification and fills the first six
    /// slots.
    /// </summary>
    private void Form5_Load(object sender, EventArgs e)
    {
        // Must come before any SQLTable or SQLExec call that omits the connection argument.
        sql.SetConnection(ConnectionString);
        // Slot colours alternate between these two through nCambio; the arrow and action buttons
        // below reuse the first colour.
        nColor1 = Color.FromArgb(229, 152, 102);
        nColor2 = Color.FromArgb(166, 143, 124);

        // Slot handlers are wired by name prefix instead of through the property setters, so a
        // button renamed away from btnClasificacion, btnSubClasif or btnPlatillo stops responding.
        // Every button whose name starts with btn also gets the Popup flat style.
        foreach (var tmpObj in this.Controls)
        {
            if (tmpObj is Button)
            {
                var tmpBtn = (Button)tmpObj;
                if (tmpBtn.Name.StartsWith("btn"))
                    tmpBtn.FlatStyle = FlatStyle.Popup;
                if (tmpBtn.Name.StartsWith("btnClasificacion"))
                    tmpBtn.Click += Boton_Click;
                if (tmpBtn.Name.StartsWith("btnSubClasif"))
                    tmpBtn.Click += Boton2_Click;
                if (tmpBtn.Name.StartsWith("btnPlatillo"))
                    tmpBtn.Click += Boton3_Click;

            }
        }

        // Image.FromFile throws if a file is missing under AppPath/images/iconsRestaurant, and
        // this handler does not catch it; the arrow buttons show only the image because their Text
        // is cleared.
        btnArriba.Image = Image.FromFile(AppPath + "/images/iconsRestaurant/btnup2.png");
        btnArriba.Text = "";
        btnArriba.BackColor = Color.FromArgb(229, 152, 102);
        btnAbajo.Image = Image.FromFile(AppPath + "/images/iconsRestaurant/btndown2.png");
        btnAbajo.Text = "";
        btnAbajo.BackColor = Color.FromArgb(229, 152, 102);
        btnArribaProd.Image = Image.FromFile(AppPath + "/images/iconsRestaurant/btnup2.png");
        btnArribaProd.Text = "";
        btnArribaProd.BackColor = Color.FromArgb(229, 152, 102);
        btnAbajoProd.Image = Image.FromFile(AppPath + "/images/iconsRestaurant/btndown2.png");
        btnAbajoProd.Text = "";
        btnAbajoProd.BackColor = Color.FromArgb(229, 152, 102);
        btnLeftSub.Image = Image.FromFile(AppPath + "/images/iconsRestaurant/btnleft.png");
        btnLeftSub.Text = "";
        btnLeftSub.BackColor = Color.FromArgb(229, 152, 102);
        btnRigthSub.Image = Image.FromFile(AppPath + "/images/iconsRestaurant/btnright.png");
        btnRigthSub.Text = "";
        btnRigthSub.BackColor = Color.FromArgb(229, 152, 102);

        // These captions replace the designer texts of the two classification action buttons; the
        // other action buttons keep their designer captions and only get colours.
        btnNuevo.Text = "Nueva Clasificación";
        btnNuevo.ForeColor = Color.FromArgb(255, 255, 255);
        btnNuevo.BackColor = Color.FromArgb(229, 152, 102);
        btnEliminar.Text = "Eliminar Clasificación";
        btnEliminar.ForeColor = Color.FromArgb(255, 255, 255);
        btnEliminar.BackColor = Color.FromArgb(229, 152, 102);
        btnNuevoSub.BackColor = Color.FromArgb(229, 152, 102);
        btnNuevoSub.ForeColor = Color.FromArgb(255, 255, 255);
        btnEliminarSub.BackColor = Color.FromArgb(229, 152, 102);
        btnEliminarSub.ForeColor = Color.FromArgb(255, 255, 255);
        btnImprimeMenu.BackColor = Color.FromArgb(229, 152, 102);
        btnImprimeMenu.ForeColor = Color.FromArgb(255, 255, 255);
        btnNuevoProd.BackColor = Color.FromArgb(229, 152, 102);
        btnNuevoProd.ForeColor = Color.FromArgb(255, 255, 255);
        btnEliminarProd.BackColor = Color.FromArgb(229, 152, 102);
        btnEliminarProd.ForeColor = Color.FromArgb(255, 255, 255);
        btnAplicar.BackColor = Color.FromArgb(229, 152, 102);
        btnAplicar.ForeColor = Color.FromArgb(255, 255, 255);

        // dtSubClasificacion is reset to null, so no subclassification exists until a
        // classification slot is clicked; llenaBotones("") then shows the first six rows.
        dtClasificacion = sql.SQLTable("SELECT * FROM r_clasificacion ORDER BY clasificacion", ConnectionString);
        dtSubClasificacion = null;

        // The text boxes are filled only by slot clicks and cleared by the delete and reset paths,
        // never typed into.
        txtClasificacion.Enabled = false;
        txtPlatillo.Enabled = false;

        llenaBotones("");
    }

    /// <summary>
    /// 'up' and 'down' move the classification window by one row through llenaBotones.
    /// </summary>
    private void btnArriba_Click(object sender, EventArgs e)
    {
        llenaBotones("up");
    }
    private void btnAbajo_Click(object sender, EventArgs e)
    {
        llenaBotones("down");
    }
    /// <summary>
    /// Runs the RES_RCLASIFICACION script, then reloads and repaints the classifications through
    /// limpiar once the script returns.
    /// </summary>
    private void btnNuevo_Click(object sender, EventArgs e)
    {
        EjecutaNetScript("RES_RCLASIFICACION", "", Uid, Estacion, true, "?IMPRESORA=0");
        limpiar();
    }
    private void btnEliminar_Click(object sender, EventArgs e)
    {
        eliminaClasificacion();
    }

    /// <summary>
    /// After a Yes answer, deletes the selected classification together with its dishes and
    /// subclassifications, then resets the form through limpiar; an empty txtClasificacion only
    /// shows a message.
    /// </summary>
    public void eliminaClasificacion()
    {
        if (StringType.StrCmp(txtClasificacion.Text, "", false) == 0)
        {
            MyMessage("Es necesario que seleccione la subclasificación que desea eliminar");
        }
        else
        {
            if (MessageBox.Show("¿Eliminar la clasificación '" + txtClasificacion.Text.Trim() + "'?", "Pregunta", MessageBoxButtons.YesNo, MessageBoxIcon.Question) == System.Windows.Forms.DialogResult.Yes)
            {
                // Children are removed before the parent: r_menu rows first, then
                // r_subclasificacion, then r_clasificacion, all matched on the classification
                // name.
                sql.SQLExec("DELETE FROM r_menu WHERE clasificacion = '" + sqlTexto(txtClasificacion.Text) + "'");
                sql.SQLExec("DELETE FROM r_subclasificacion WHERE clasificacion = '" + sqlTexto(txtClasificacion.Text) + "'");
                sql.SQLExec("DELETE FROM r_clasificacion WHERE clasificacion = '" + sqlTexto(txtClasificacion.Text) + "'");
                limpiar();
            }
        }

    }

    /// <summary>
    /// Reloads all classifications, clears the classification text, repaints from offset 1 and
    /// hides every subclassification and dish slot; the subclassification and dish texts and tables
    /// are left as they are.
    /// </summary>
    void limpiar()
    {
        dtClasificacion = sql.SQLTable("SELECT * FROM r_clasificacion ORDER BY clasificacion", ConnectionString);
        txtClasificacion.Text = "";
        llenaBotones("");
        // Two passes over Controls hide the slots by name prefix, so they cover every slot
        // whatever their count.
        foreach (var tmpObj in this.Controls)
        {
            if (tmpObj is Button)
            {
                var tmpBtn = (Button)tmpObj;
                if (tmpBtn.Name.StartsWith("btnSubClasif"))
                    tmpBtn.Visible = false;
            }
        }
        foreach (var tmpObj in this.Controls)
        {
            if (tmpObj is Button)
            {
                var tmpBtn = (Button)tmpObj;
                if (tmpBtn.Name.StartsWith("btnPlatillo"))
                    tmpBtn.Visible = false;
            }
        }
    }

    /// <summary>
    /// Requires both a classification and a subclassification; it then runs RES_ALTADEPLATILLO with
    /// R_PRODUCTO=0, where the 'Plat' click sends the chosen id, and reloads the dish slots from
    /// offset 1.
    /// </summary>
    private void btnNuevoProd_Click(object sender, EventArgs e)
    {
        if (StringType.StrCmp(txtClasificacion.Text, "", false) == 0)
        {
            MyMessage("Es necesario que indique la clasificación del menú");
        }
        else
        {
            if (StringType.StrCmp(txtSubClasificacion.Text, "", false) == 0)
            {
                MyMessage("Es necesario que indique la subclasificación del menú");
            }
            else
            {
                // The parameter string starts with ?IMPRESORA=0 and carries the current
                // classification and subclassification texts untrimmed.
                EjecutaNetScript("RES_ALTADEPLATILLO", "", Uid, Estacion, true, "?IMPRESORA=0?R_CLASIFICACION=" + txtClasificacion.Text + "?R_SUBCLASIFICACION=" + txtSubClasificacion.Text + "?R_PRODUCTO=0");


                dtPlatillos = sql.SQLTable("SELECT * FROM r_menu WHERE clasificacion = '" + sqlTexto(txtClasificacion.Text) + "' AND subclasificacion = '" + sqlTexto(txtSubClasificacion.Text) + "' ORDER BY clasificacion");
                llenaBotonesPlatillos("");
            }
        }

    }

    private void btnEliminarProd_Click(object sender, EventArgs e)
    {
        eliminarProd();
    }

    /// <summary>
    /// Deletes the selected dish after a Yes answer. The id comes from the idPlatillo field filled
    /// by the last 'Plat' click, and a non-empty txtPlatillo is the only check made before reading
    /// it.
    /// </summary>
    void eliminarProd()
    {
        if (StringType.StrCmp(txtPlatillo.Text, "", false) == 0)
        {
            MyMessage("Primero debe seleccionar que producto desea eliminar");
        }
        else
        {
            // Example: a field value of '000012 ' converts to 12, and the article code built below
            // is then 'P000012'.
            int idPlatillo = Conversions.ToInteger(this.idPlatillo[0]);


            if (MessageBox.Show("¿Eliminar el producto '" + txtPlatillo.Text.Trim() + "'?", "Pregunta", MessageBoxButtons.YesNo, MessageBoxIcon.Question) == System.Windows.Forms.DialogResult.Yes)
            {
                // The dish row in r_menu and the product row in prods are matched on the same
                // article code; each SQLExec result is written to the console.
                Console.WriteLine("Eliminado r_menu.." + sql.SQLExec("DELETE FROM r_menu WHERE articulo = 'P" + idPlatillo.ToString(fmt) + "'"));
                Console.WriteLine("Eliminado prod.. " + sql.SQLExec("DELETE FROM prods WHERE articulo = 'P" + idPlatillo.ToString(fmt) + "'"));
                dtPlatillos = sql.SQLTable("SELECT * FROM r_menu WHERE clasificacion = '" + sqlTexto(txtClasificacion.Text) + "' AND subclasificacion = '" + sqlTexto(txtSubClasificacion.Text) + "' ORDER BY clasificacion");
                // The text is cleared after the reload, so another delete needs a new dish
                // selection.
                txtPlatillo.Text = "";
                llenaBotonesPlatillos("");
            }
        }
    }

    private void btnNuevoSub_Click(object sender, EventArgs e)
    {
        nuevaSubClasificacion();
    }

    /// <summary>
    /// Checks that the current classification exists in r_clasificacion, runs RES_SUBCLASIFICACION
    /// with it as a parameter, and reloads the subclassification slots from offset 1.
    /// </summary>
    public void nuevaSubClasificacion()
    {
        if (StringType.StrCmp(txtClasificacion.Text, "", false) == 0)
        {
            MyMessage("Es necesario que indique la clasificación del menú");
        }
        else
        {
            var dt = sql.SQLTable("SELECT * FROM r_clasificacion WHERE clasificacion = '" + sqlTexto(txtClasificacion.Text) + "'", ConnectionString);
            if (dt.Rows.Count == 0)
            {
                MyMessage("La clasificación indicada no existe");
            }
            else
            {
                // Here the classification is sent trimmed and under the key clasificacion.
                EjecutaNetScript("RES_SUBCLASIFICACION", "", Uid, Estacion, true, "?clasificacion=" + txtClasificacion.Text.Trim());

                dtSubClasificacion = sql.SQLTable("SELECT * FROM r_subclasificacion WHERE clasificacion = '" + sqlTexto(txtClasificacion.Text) + "' ORDER BY clasificacion", ConnectionString);
                llenaBotonesSubClasif("");
            }
        }
    }

    private void btnEliminarSub_Click(object sender, EventArgs e)
    {
        eliminaSubClasificacion();
    }

    /// <summary>
    /// Rows are matched on the subclassification name together with the classification.
    /// Dishes are removed first, then the subclassification. All slots are then hidden and the list
    /// is redrawn from the database.
    /// </summary>
    public void eliminaSubClasificacion()
    {
        if (StringType.StrCmp(txtSubClasificacion.Text, "", false) == 0)
        {
            MyMessage("Es necesario que seleccione la subclasificación que desea eliminar");
        }
        else
        {
            if (MessageBox.Show("¿Eliminar la subclasificación '" + txtSubClasificacion.Text.Trim() + "'?", "Pregunta", MessageBoxButtons.YesNo, MessageBoxIcon.Question) == System.Windows.Forms.DialogResult.Yes)
            {
                Console.WriteLine("Eliminado" + sql.SQLExec("DELETE FROM r_menu WHERE clasificacion = '" + sqlTexto(txtClasificacion.Text) + "' AND subclasificacion = '" + sqlTexto(txtSubClasificacion.Text) + "'"));
                sql.SQLExec("DELETE FROM r_subclasificacion WHERE clasificacion = '" + sqlTexto(txtClasificacion.Text) + "' AND subclasificacion = '" + sqlTexto(txtSubClasificacion.Text) + "'");

                // Every slot is hidden first because llenaBotonesSubClasif returns without hiding
                // anything once the last subclassification is gone.
                int countI = 1;
                do
                {
                    this.Controls["btnSubClasif" + Conversions.ToString(countI)].Visible = false;
                    countI = Conversions.ToInteger(Operators.AddObject(countI, 1));
                }
                while (countI <= 6);
                int countI2 = 1;
                do
                {
                    this.Controls["btnPlatillo" + Conversions.ToString(countI2)].Visible = false;
                    countI2 = Conversions.ToInteger(Operators.AddObject(countI2, 1));
                }
                while (countI2 <= 10);
                dtSubClasificacion = sql.SQLTable("SELECT * FROM r_subclasificacion WHERE clasificacion = '" + sqlTexto(txtClasificacion.Text) + "' ORDER BY clasificacion", ConnectionString);
                llenaBotonesSubClasif("");
                // Cleared after the repaint; the dish slots stay hidden until another
                // subclassification is clicked.
                txtSubClasificacion.Text = "";
            }
        }

    }

    /// <summary>
    /// The guard keeps paging from reading dtSubClasificacion before a classification is chosen;
    /// 'left' raises varSub, moving rows toward later slots.
    /// </summary>
    private void btnLeftSub_Click(object sender, EventArgs e)
    {
        if (StringType.StrCmp(txtClasificacion.Text, "", false) == 0)
        {
            MyMessage("Es necesario que indique la clasificación del menú");
        }
        else
        {
            llenaBotonesSubClasif("left");
        }

    }

    /// <summary>
    /// 'rigth' lowers varSub, bringing later rows into the six slots.
    /// </summary>
    private void btnRigthSub_Click(object sender, EventArgs e)
    {
        if (StringType.StrCmp(txtClasificacion.Text, "", false) == 0)
        {
            MyMessage("Es necesario que indique la clasificación del menú");
        }
        else
        {
            llenaBotonesSubClasif("rigth");
        }

    }
    public void llenaBotones(string steps)
    {
        int varAcum;
        int countI;
        var exception = default(Exception);
        try
        {
            // With no classifications nothing is repainted, and the slots keep their current
            // visibility and text.
            if (dtClasificacion.Rows.Count == 0)
            {
                return;
            }

            if (StringType.StrCmp(steps, "", false) == 0)
                @var = 1;
            if (StringType.StrCmp(steps, "up", false) == 0)
                @var = Conversions.ToInteger(Operators.AddObject(@var, 1));
            if (StringType.StrCmp(steps, "down", false) == 0)
                @var = Conversions.ToInteger(Operators.SubtractObject(@var, 1));
            countI = 1;
            do
            {
                // Example with 9 rows: @var 1 shows rows 0..5; two 'down' presses make it -1, and
                // the slots show rows 2..7; a third press shows rows 3..8.
                varAcum = Conversions.ToInteger(Operators.SubtractObject(countI, @var));

                if (varAcum < dtClasificacion.Rows.Count & varAcum >= 0)
                {
                    this.Controls["btnClasificacion" + Conversions.ToString(countI)].ForeColor = Color.FromArgb(255, 255, 255);

                    if (nCambio == 0)
                    {
                        this.Controls["btnClasificacion" + Conversions.ToString(countI)].BackColor = nColor1;
                        nCambio = 1;
                    }
                    else
                    {
                        this.Controls["btnClasificacion" + Conversions.ToString(countI)].BackColor = nColor2;
                        nCambio = 0;
                    }


                    this.Controls["btnClasificacion" + Conversions.ToString(countI)].Visible = true;
                    // The caption is the classification name, which Boton_Click later uses as the
                    // filter value.
                    this.Controls["btnClasificacion" + Conversions.ToString(countI)].Text = Conversions.ToString(dtClasificacion.Rows[Conversions.ToInteger(Operators.SubtractObject(countI, @var))]["clasificacion"]);
                }
                else
                {
                    this.Controls["btnClasificacion" + Conversions.ToString(countI)].Visible = false;
                }

                countI = Conversions.ToInteger(Operators.AddObject(countI, 1));
            }
            while (countI <= 6);
        }
        catch (Exception ex)
        {
            exception = ex;
            logErrorFile("Error: " + exception.ToString());
        }


    }

    private void btnAplicar_Click(object sender, EventArgs e)
    {
        actualizaMostrarEnCarta();
    }
    /// <summary>
    /// Writes the check box state to the incluirencarta column of the selected classification as 1
    /// or 0 and confirms through MyMessage; with no classification selected it does nothing.
    /// </summary>
    public void actualizaMostrarEnCarta()
    {
        if (StringType.StrCmp(txtClasificacion.Text, "", false) == 0)
        {

        }
        else
        {
            if (chkIncluirencarta.Checked == true)
            {
                Console.WriteLine("Valor en 1");
                Console.WriteLine(sql.SQLExec("UPDATE r_clasificacion SET incluirencarta = 1 WHERE clasificacion = '" + sqlTexto(txtClasificacion.Text.Trim()) + "'"));
            }
            else
            {
                Console.WriteLine("Valor en 0");
                Console.WriteLine(sql.SQLExec("UPDATE r_clasificacion SET incluirencarta = 0 WHERE clasificacion = '" + sqlTexto(txtClasificacion.Text.Trim()) + "'"));
            }
            MyMessage("Cambio en el estatus de la clasificiación aplicado");
        }
    }

    /// <summary>
    /// Builds the menu text from classifications and dishes flagged incluirencarta = 1, passes it
    /// as variable s to the report loaded from mrt\Comanda.mrt, and prints to the printer named in
    /// the station's ImpFact column.
    /// </summary>
    private void btnImprimeMenu_Click(object sender, EventArgs e)
    {
        // dynamic defers every member call on the report object to run time, so a misspelt member
        // name fails only when the button is clicked.
        dynamic bPrint = new ReportesCLOUD();

        DataTable tmpDT, dtCLAS, dtComandas;
        string S = "";

        bPrint.LoadReport(AppPath + @"\mrt\Comanda.mrt");
        bPrint.limpiaDatos();
        bPrint.AddVariable("Empresa", "EMPRESA");


        dtCLAS = sql.SQLTable("SELECT * FROM r_clasificacion WHERE incluirencarta = 1 ");

        foreach (DataRow rCLAS in dtCLAS.Rows)
        {
            // Dishes are matched on the trimmed classification name and on their own
            // incluirencarta flag, not on subclassification, so all flagged dishes of a
            // classification print in one group.
            dtComandas = sql.SQLTable("SELECT * FROM r_menu WHERE clasificacion = '" + sqlTexto(rCLAS["clasificacion"].ToString().Trim()) + "' AND incluirencarta = 1");
            // The heading with the upper-cased classification name is added only when it has at
            // least one flagged dish, so classifications without one add nothing to the text.
            if (dtComandas.Rows.Count != 0)
            {
                S = S + "\r\n\r\n";
                S = S + " *" + rCLAS["clasificacion"].ToString().ToUpper().Trim() + "* ";
                S = S + " _________________________________\r\n" + "\r\n";
            }

            foreach (DataRow rCom in dtComandas.Rows)
            {
                // Example: 'Sopa' with price 1234.5 gives 'Sopa', 64 spaces, ' :  $1,234.50 ' and
                // a line break; the group and decimal separators follow the current culture.
                S = S + PadR(Conversions.ToString(rCom["descripcion1"]), 68) + " :  $" + Strings.Format(rCom["precio"], "##,##0.00") + @" " + "\r\n";
            }
        }


        // s holds the whole menu as one block of text and is set before SincronizaDatos and
        // printing.
        bPrint.AddVariable("s", S);

        bPrint.SincronizaDatos();

        // The printer comes from the ImpFact column of this station's row; with no estaciones row
        // for Estacion, Rows[0] throws an IndexOutOfRangeException that this handler does not
        // catch.
        tmpDT = sql.SQLTable("SELECT * FROM estaciones WHERE estacion = '" + sqlTexto(Estacion) + "'");
        Console.WriteLine("Imprimiendo...");
        bPrint.PrintReport((tmpDT.Rows[0]["ImpFact"].ToString()).Trim(), false);
    }

    /// <summary>
    /// Returns, typed as object, the single string formed by joining the fixed chunks below in
    /// their written order.
    /// </summary>
    public object reportDesign()
    {
        string design = "";
        design = design + @"PD94bWwgdmVyc2lvbj0iMS4wIiBlbmNvZGluZz0idXRmLTgiIHN0YW5kYWxvbmU9InllcyI/Pg0KPFN0aVNlcmlhbGl6ZXIgdmVy";
        design = design + @"c2lvbj0iMS4wMiIgdHlwZT0iTmV0IiBhcHBsaWNhdGlvbj0iU3RpUmVwb3J0Ij4NCiAgPERpY3Rpb25hcnkgUmVmPSIxIiB0eXBl";
        design = design + @"PSJEaWN0aW9uYXJ5IiBpc0tleT0idHJ1ZSI+DQogICAgPEJ1c2luZXNzT2JqZWN0cyBpc0xpc3Q9InRydWUiIGNvdW50PSIwIiAv";
        design = design + @"Pg0KICAgIDxEYXRhYmFzZXMgaXNMaXN0PSJ0cnVlIiBjb3VudD0iMCIgLz4NCiAgICA8RGF0YVNvdXJjZXMgaXNMaXN0PSJ0cnVl";
        design = design + @"IiBjb3VudD0iMSI+DQogICAgICA8Q29tYW5kYXMgUmVmPSIyIiB0eXBlPSJEYXRhVGFibGVTb3VyY2UiIGlzS2V5PSJ0cnVlIj4N";
        design = design + @"CiAgICAgICAgPEFsaWFzPkNvbWFuZGFzPC9BbGlhcz4NCiAgICAgICAgPENvbHVtbnMgaXNMaXN0PSJ0cnVlIiBjb3VudD0iOCI+";
        design = design + @"DQogICAgICAgICAgPHZhbHVlPmlkLFN5c3RlbS5JbnQzMjwvdmFsdWU+DQogICAgICAgICAgPHZhbHVlPm1lc2EsU3lzdGVtLlN0";
        design = design + @"cmluZzwvdmFsdWU+DQogICAgICAgICAgPHZhbHVlPmFydGljdWxvLFN5c3RlbS5TdHJpbmc8L3ZhbHVlPg0KICAgICAgICAgIDx2";
        design = design + @"YWx1ZT5jb21lbnNhbCxTeXN0ZW0uSW50MzI8L3ZhbHVlPg0KICAgICAgICAgIDx2YWx1ZT5wcmVjaW8sU3lzdGVtLkRlY2ltYWw8";
        design = design + @"L3ZhbHVlPg0KICAgICAgICAgIDx2YWx1ZT5jb25maXJtYWRvLFN5c3RlbS5JbnQzMjwvdmFsdWU+DQogICAgICAgICAgPHZhbHVl";
        design = design + @"PmVuY2FqYSxTeXN0ZW0uSW50MzI8L3ZhbHVlPg0KICAgICAgICAgIDx2YWx1ZT5lbGltaW5hZG8sU3lzdGVtLkludDE2PC92YWx1";
        design = design + @"ZT4NCiAgICAgICAgPC9Db2x1bW5zPg0KICAgICAgICA8RGljdGlvbmFyeSBpc1JlZj0iMSIgLz4NCiAgICAgICAgPE5hbWU+Q29t";
        design = design + @"YW5kYXM8L05hbWU+DQogICAgICAgIDxOYW1lSW5Tb3VyY2U+RGF0b3NNeUJ1c2luZXNzLkNvbWFuZGFzPC9OYW1lSW5Tb3VyY2U+";
        design = design + @"DQogICAgICA8L0NvbWFuZGFzPg0KICAgIDwvRGF0YVNvdXJjZXM+DQogICAgPFJlbGF0aW9ucyBpc0xpc3Q9InRydWUiIGNvdW50";
        design = design + @"PSIwIiAvPg0KICAgIDxSZXBvcnQgaXNSZWY9IjAiIC8+DQogICAgPFZhcmlhYmxlcyBpc0xpc3Q9InRydWUiIGNvdW50PSIxMCI+";
        design = design + @"DQogICAgICA8dmFsdWU+TXlWYXJpYWJsZXMsVXN1YXJpbyxVc3VhcmlvLFN5c3RlbS5TdHJpbmcsU1VQLEZhbHNlLEZhbHNlPC92";
        design = design + @"YWx1ZT4NCiAgICAgIDx2YWx1ZT5NeVZhcmlhYmxlcyxQcm9waW5hLFByb3BpbmEsU3lzdGVtLlN0cmluZyxfeDAwMzBfLEZhbHNl";
        design = design + @"LEZhbHNlPC92YWx1ZT4NCiAgICAgIDx2YWx1ZT5NeVZhcmlhYmxlcyxFbXByZXNhLEVtcHJlc2EsU3lzdGVtLlN0cmluZyxFTVBS";
        design = design + @"RVNBLEZhbHNlLEZhbHNlPC92YWx1ZT4NCiAgICAgIDx2YWx1ZT5NeVZhcmlhYmxlcyxNZXNhLE1lc2EsU3lzdGVtLlN0cmluZyxf";
        design = design + @"eDAwMzBfLEZhbHNlLEZhbHNlPC92YWx1ZT4NCiAgICAgIDx2YWx1ZT5NeVZhcmlhYmxlcyxGZWNoYSxGZWNoYSxTeXN0ZW0uU3Ry";
        design = design + @"aW5nLF94MDAzMV8yX3gwMDJGXzAxX3gwMDJGXzIwMjMsRmFsc2UsRmFsc2U8L3ZhbHVlPg0KICAgICAgPHZhbHVlPk15VmFyaWFi";
        design = design + @"bGVzLE1lc2VybyxNZXNlcm8sU3lzdGVtLlN0cmluZyxKb3JnZSxGYWxzZSxGYWxzZTwvdmFsdWU+DQogICAgICA8dmFsdWU+TXlW";
        design = design + @"YXJpYWJsZXMscyxzLFN5c3RlbS5TdHJpbmcsQWRvYmFkYV94MDAyMF86X3gwMDIwX194MDAyNF8xMjAuMDBfeDAwMERfX3gwMDBB";
        design = design + @"X0FycmFjaGVyYV94MDAyMF86X3gwMDIwX194MDAyNF8yNTAuMDBfeDAwMERfX3gwMDBBX1F1ZXNvX3gwMDIwX2Z1bmRpZG9feDAw";
        design = design + @"MjBfOl94MDAyMF9feDAwMjRfNjAuMDBfeDAwMERfX3gwMDBBXyxGYWxzZSxGYWxzZTwvdmFsdWU+DQogICAgICA8dmFsdWU+TXlW";
        design = design + @"YXJpYWJsZXMsSW1wb3J0ZSxJbXBvcnRlLFN5c3RlbS5TdHJpbmcsX3gwMDI0XzQzMC4wMCxGYWxzZSxGYWxzZTwvdmFsdWU+DQog";
        design = design + @"ICAgICA8dmFsdWU+TXlWYXJpYWJsZXMsRGVzY3VlbnRvLERlc2N1ZW50byxTeXN0ZW0uU3RyaW5nLF94MDAyNF84Ni4wMCxGYWxz";
        design = design + @"ZSxGYWxzZTwvdmFsdWU+DQogICAgICA8dmFsdWU+TXlWYXJpYWJsZXMsVG90YWwsVG90YWwsU3lzdGVtLlN0cmluZyxfeDAwMjRf";
        design = design + @"MzQ0LjAwLEZhbHNlLEZhbHNlPC92YWx1ZT4NCiAgICA8L1ZhcmlhYmxlcz4NCiAgPC9EaWN0aW9uYXJ5Pg0KICA8RW5naW5lVmVy";
        design = design + @"c2lvbj5FbmdpbmVWMjwvRW5naW5lVmVyc2lvbj4NCiAgPEdsb2JhbGl6YXRpb25TdHJpbmdzIGlzTGlzdD0idHJ1ZSIgY291bnQ9";
        design = design + @"IjAiIC8+DQogIDxNZXRhVGFncyBpc0xpc3Q9InRydWUiIGNvdW50PSIwIiAvPg0KICA8UGFnZXMgaXNMaXN0PSJ0cnVlIiBjb3Vu";
        design = design + @"dD0iMSI+DQogICAgPFBhZ2UxIFJlZj0iMyIgdHlwZT0iUGFnZSIgaXNLZXk9InRydWUiPg0KICAgICAgPEJvcmRlcj5Ob25lO0Js";
        design = design + @"YWNrOzI7U29saWQ7RmFsc2U7NDtCbGFjazwvQm9yZGVyPg0KICAgICAgPEJydXNoPlRyYW5zcGFyZW50PC9CcnVzaD4NCiAgICAg";
        design = design + @"IDxDb21wb25lbnRzIGlzTGlzdD0idHJ1ZSIgY291bnQ9IjEiPg0KICAgICAgICA8UGFnZUhlYWRlckJhbmQzIFJlZj0iNCIgdHlw";
        design = design + @"ZT0iUGFnZUhlYWRlckJhbmQiIGlzS2V5PSJ0cnVlIj4NCiAgICAgICAgICA8QnJ1c2g+VHJhbnNwYXJlbnQ8L0JydXNoPg0KICAg";
        design = design + @"ICAgICAgIDxDbGllbnRSZWN0YW5nbGU+MCwwLjQsNy42LDIuODwvQ2xpZW50UmVjdGFuZ2xlPg0KICAgICAgICAgIDxDb21wb25l";
        design = design + @"bnRzIGlzTGlzdD0idHJ1ZSIgY291bnQ9IjMiPg0KICAgICAgICAgICAgPFRleHQ1MCBSZWY9IjUiIHR5cGU9IlRleHQiIGlzS2V5";
        design = design + @"PSJ0cnVlIj4NCiAgICAgICAgICAgICAgPEJvcmRlcj5Ub3A7QmxhY2s7MTtTb2xpZDtGYWxzZTs0O0JsYWNrPC9Cb3JkZXI+DQog";
        design = design + @"ICAgICAgICAgICAgIDxCcnVzaD5UcmFuc3BhcmVudDwvQnJ1c2g+DQogICAgICAgICAgICAgIDxDbGllbnRSZWN0YW5nbGU+MCww";
        design = design + @"LDcuNiwwLjg8L0NsaWVudFJlY3RhbmdsZT4NCiAgICAgICAgICAgICAgPENvbmRpdGlvbnMgaXNMaXN0PSJ0cnVlIiBjb3VudD0i";
        design = design + @"MCIgLz4NCiAgICAgICAgICAgICAgPEZvbnQ+QXJpYWwsMjAsQm9sZDwvRm9udD4NCiAgICAgICAgICAgICAgPEd1aWQ+OTVhNzQ1";
        design = design + @"ZmNlOTRmNGYyZGIyZjhjMzVhNDI0NDlhYTY8L0d1aWQ+DQogICAgICAgICAgICAgIDxIb3JBbGlnbm1lbnQ+Q2VudGVyPC9Ib3JB";
        design = design + @"bGlnbm1lbnQ+DQogICAgICAgICAgICAgIDxNYXJnaW5zPjAsMCwwLDA8L01hcmdpbnM+DQogICAgICAgICAgICAgIDxOYW1lPlRl";
        design = design + @"eHQ1MDwvTmFtZT4NCiAgICAgICAgICAgICAgPFBhZ2UgaXNSZWY9IjMiIC8+DQogICAgICAgICAgICAgIDxQYXJlbnQgaXNSZWY9";
        design = design + @"IjQiIC8+DQogICAgICAgICAgICAgIDxUZXh0PntFbXByZXNhfTwvVGV4dD4NCiAgICAgICAgICAgICAgPFRleHRCcnVzaD5CbGFj";
        design = design + @"azwvVGV4dEJydXNoPg0KICAgICAgICAgICAgPC9UZXh0NTA+DQogICAgICAgICAgICA8VGV4dDUxIFJlZj0iNiIgdHlwZT0iVGV4";
        design = design + @"dCIgaXNLZXk9InRydWUiPg0KICAgICAgICAgICAgICA8QnJ1c2g+VHJhbnNwYXJlbnQ8L0JydXNoPg0KICAgICAgICAgICAgICA8";
        design = design + @"Q2xpZW50UmVjdGFuZ2xlPjAsMC44LDcuNiwwLjY8L0NsaWVudFJlY3RhbmdsZT4NCiAgICAgICAgICAgICAgPENvbmRpdGlvbnMg";
        design = design + @"aXNMaXN0PSJ0cnVlIiBjb3VudD0iMCIgLz4NCiAgICAgICAgICAgICAgPEZvbnQ+QXJpYWwsOCxCb2xkPC9Gb250Pg0KICAgICAg";
        design = design + @"ICAgICAgICA8R3VpZD43M2IzZmE4Y2FjMTc0OTIxYjE2ZjBhYjg2MjgzYjRkNTwvR3VpZD4NCiAgICAgICAgICAgICAgPE1hcmdp";
        design = design + @"bnM+MCwwLDAsMDwvTWFyZ2lucz4NCiAgICAgICAgICAgICAgPE5hbWU+VGV4dDUxPC9OYW1lPg0KICAgICAgICAgICAgICA8UGFn";
        design = design + @"ZSBpc1JlZj0iMyIgLz4NCiAgICAgICAgICAgICAgPFBhcmVudCBpc1JlZj0iNCIgLz4NCiAgICAgICAgICAgICAgPFRleHQ+LS0t";
        design = design + @"LS0tLS0tLS0tLS0tLS0tLS0tLS0tLS0tLS0tLS0tLS0tLS0tLS0tLS0tLS0tLS0tLS0tLS0tLS0tLS0tLS0tLS0tLS0tLS0tLS0t";
        design = design + @"LS0tLTwvVGV4dD4NCiAgICAgICAgICAgICAgPFRleHRCcnVzaD5CbGFjazwvVGV4dEJydXNoPg0KICAgICAgICAgICAgICA8VHlw";
        design = design + @"ZT5FeHByZXNzaW9uPC9UeXBlPg0KICAgICAgICAgICAgICA8VmVydEFsaWdubWVudD5DZW50ZXI8L1ZlcnRBbGlnbm1lbnQ+DQog";
        design = design + @"ICAgICAgICAgICA8L1RleHQ1MT4NCiAgICAgICAgICAgIDxQYW5lbDEgUmVmPSI3IiB0eXBlPSJQYW5lbCIgaXNLZXk9InRydWUi";
        design = design + @"Pg0KICAgICAgICAgICAgICA8QnJ1c2g+VHJhbnNwYXJlbnQ8L0JydXNoPg0KICAgICAgICAgICAgICA8Q2FuQnJlYWs+VHJ1ZTwv";
        design = design + @"Q2FuQnJlYWs+DQogICAgICAgICAgICAgIDxDYW5Hcm93PlRydWU8L0Nhbkdyb3c+DQogICAgICAgICAgICAgIDxDYW5TaHJpbms+";
        design = design + @"VHJ1ZTwvQ2FuU2hyaW5rPg0KICAgICAgICAgICAgICA8Q2xpZW50UmVjdGFuZ2xlPjAsMS4yLDcuNiwxMzwvQ2xpZW50UmVjdGFu";
        design = design + @"Z2xlPg0KICAgICAgICAgICAgICA8Q29tcG9uZW50cyBpc0xpc3Q9InRydWUiIGNvdW50PSIxIj4NCiAgICAgICAgICAgICAgICA8";
        design = design + @"VGV4dDggUmVmPSI4IiB0eXBlPSJUZXh0IiBpc0tleT0idHJ1ZSI+DQogICAgICAgICAgICAgICAgICA8QXV0b1dpZHRoPlRydWU8";
        design = design + @"L0F1dG9XaWR0aD4NCiAgICAgICAgICAgICAgICAgIDxCcnVzaD5UcmFuc3BhcmVudDwvQnJ1c2g+DQogICAgICAgICAgICAgICAg";
        design = design + @"ICA8Q2FuQnJlYWs+VHJ1ZTwvQ2FuQnJlYWs+DQogICAgICAgICAgICAgICAgICA8Q2FuR3Jvdz5UcnVlPC9DYW5Hcm93Pg0KICAg";
        design = design + @"ICAgICAgICAgICAgICAgPENhblNocmluaz5UcnVlPC9DYW5TaHJpbms+DQogICAgICAgICAgICAgICAgICA8Q2xpZW50UmVjdGFu";
        design = design + @"Z2xlPjAsMC4yLDcuNiwxMi44PC9DbGllbnRSZWN0YW5nbGU+DQogICAgICAgICAgICAgICAgICA8Q29uZGl0aW9ucyBpc0xpc3Q9";
        design = design + @"InRydWUiIGNvdW50PSIwIiAvPg0KICAgICAgICAgICAgICAgICAgPEZvbnQ+QXJpYWwsOCxCb2xkPC9Gb250Pg0KICAgICAgICAg";
        design = design + @"ICAgICAgICAgPEd1aWQ+NWQ4NDAyYmY2MTdlNDVkZDk0MDZlYmYyNDNiNjg2YTU8L0d1aWQ+DQogICAgICAgICAgICAgICAgICA8";
        design = design + @"TWFyZ2lucz4wLDAsMCwwPC9NYXJnaW5zPg0KICAgICAgICAgICAgICAgICAgPE5hbWU+VGV4dDg8L05hbWU+DQogICAgICAgICAg";
        design = design + @"ICAgICAgICA8UGFnZSBpc1JlZj0iMyIgLz4NCiAgICAgICAgICAgICAgICAgIDxQYXJlbnQgaXNSZWY9IjciIC8+DQogICAgICAg";
        design = design + @"ICAgICAgICAgICA8VGV4dD57c308L1RleHQ+DQogICAgICAgICAgICAgICAgICA8VGV4dEJydXNoPkJsYWNrPC9UZXh0QnJ1c2g+";
        design = design + @"DQogICAgICAgICAgICAgICAgICA8VHlwZT5FeHByZXNzaW9uPC9UeXBlPg0KICAgICAgICAgICAgICAgIDwvVGV4dDg+DQogICAg";
        design = design + @"ICAgICAgICAgIDwvQ29tcG9uZW50cz4NCiAgICAgICAgICAgICAgPENvbmRpdGlvbnMgaXNMaXN0PSJ0cnVlIiBjb3VudD0iMCIg";
        design = design + @"Lz4NCiAgICAgICAgICAgICAgPE5hbWU+UGFuZWwxPC9OYW1lPg0KICAgICAgICAgICAgICA8UGFnZSBpc1JlZj0iMyIgLz4NCiAg";
        design = design + @"ICAgICAgICAgICAgPFBhcmVudCBpc1JlZj0iNCIgLz4NCiAgICAgICAgICAgIDwvUGFuZWwxPg0KICAgICAgICAgIDwvQ29tcG9u";
        design = design + @"ZW50cz4NCiAgICAgICAgICA8Q29uZGl0aW9ucyBpc0xpc3Q9InRydWUiIGNvdW50PSIwIiAvPg0KICAgICAgICAgIDxHdWlkPmZm";
        design = design + @"NDJiZDQ4YjgxMDQ2YjA4ZDljNjRkNzZkZTIxYWM2PC9HdWlkPg0KICAgICAgICAgIDxOYW1lPlBhZ2VIZWFkZXJCYW5kMzwvTmFt";
        design = design + @"ZT4NCiAgICAgICAgICA8UGFnZSBpc1JlZj0iMyIgLz4NCiAgICAgICAgICA8UGFyZW50IGlzUmVmPSIzIiAvPg0KICAgICAgICA8";
        design = design + @"L1BhZ2VIZWFkZXJCYW5kMz4NCiAgICAgIDwvQ29tcG9uZW50cz4NCiAgICAgIDxDb25kaXRpb25zIGlzTGlzdD0idHJ1ZSIgY291";
        design = design + @"bnQ9IjAiIC8+DQogICAgICA8R3VpZD41NTg0NjVmNmE1NGU0YzljYmNkNjUyMzk4NGE1NzI1ZjwvR3VpZD4NCiAgICAgIDxNYXJn";
        design = design + @"aW5zPjAuMiwwLjIsMC4yLDAuMjwvTWFyZ2lucz4NCiAgICAgIDxOYW1lPlBhZ2UxPC9OYW1lPg0KICAgICAgPFBhZ2VIZWlnaHQ+";
        design = design + @"MTU8L1BhZ2VIZWlnaHQ+DQogICAgICA8UGFnZVdpZHRoPjg8L1BhZ2VXaWR0aD4NCiAgICAgIDxSZXBvcnQgaXNSZWY9IjAiIC8+";
        design = design + @"DQogICAgICA8V2F0ZXJtYXJrIFJlZj0iOSIgdHlwZT0iU3RpbXVsc29mdC5SZXBvcnQuQ29tcG9uZW50cy5TdGlXYXRlcm1hcmsi";
        design = design + @"IGlzS2V5PSJ0cnVlIj4NCiAgICAgICAgPEZvbnQ+QXJpYWwsMTAwPC9Gb250Pg0KICAgICAgICA8VGV4dEJydXNoPls1MDowOjA6";
        design = design + @"MF08L1RleHRCcnVzaD4NCiAgICAgIDwvV2F0ZXJtYXJrPg0KICAgIDwvUGFnZTE+DQogIDwvUGFnZXM+DQogIDxQcmludGVyU2V0";
        design = design + @"dGluZ3MgUmVmPSIxMCIgdHlwZT0iU3RpbXVsc29mdC5SZXBvcnQuUHJpbnQuU3RpUHJpbnRlclNldHRpbmdzIiBpc0tleT0idHJ1";
        design = design + @"ZSIgLz4NCiAgPFJlZmVyZW5jZWRBc3NlbWJsaWVzIGlzTGlzdD0idHJ1ZSIgY291bnQ9IjgiPg0KICAgIDx2YWx1ZT5TeXN0ZW0u";
        design = design + @"RGxsPC92YWx1ZT4NCiAgICA8dmFsdWU+U3lzdGVtLkRyYXdpbmcuRGxsPC92YWx1ZT4NCiAgICA8dmFsdWU+U3lzdGVtLldpbmRv";
        design = design + @"d3MuRm9ybXMuRGxsPC92YWx1ZT4NCiAgICA8dmFsdWU+U3lzdGVtLkRhdGEuRGxsPC92YWx1ZT4NCiAgICA8dmFsdWU+U3lzdGVt";
        design = design + @"LlhtbC5EbGw8L3ZhbHVlPg0KICAgIDx2YWx1ZT5TdGltdWxzb2Z0LkNvbnRyb2xzLkRsbDwvdmFsdWU+DQogICAgPHZhbHVlPlN0";
        design = design + @"aW11bHNvZnQuQmFzZS5EbGw8L3ZhbHVlPg0KICAgIDx2YWx1ZT5TdGltdWxzb2Z0LlJlcG9ydC5EbGw8L3ZhbHVlPg0KICA8L1Jl";
        design = design + @"ZmVyZW5jZWRBc3NlbWJsaWVzPg0KICA8UmVwb3J0QWxpYXM+UmVwb3J0PC9SZXBvcnRBbGlhcz4NCiAgPFJlcG9ydENhY2hlTW9k";
        design = design + @"ZT5PbjwvUmVwb3J0Q2FjaGVNb2RlPg0KICA8UmVwb3J0Q2hhbmdlZD4xLzEzLzIwMjMgMToyNTowOSBQTTwvUmVwb3J0Q2hhbmdl";
        design = design + @"ZD4NCiAgPFJlcG9ydENyZWF0ZWQ+Ni8xNi8yMDExIDEyOjMxOjI0IEFNPC9SZXBvcnRDcmVhdGVkPg0KICA8UmVwb3J0RmlsZT5D";
        design = design + @"OlxVc2Vyc1xkZXNhclxEb3dubG9hZHNcQ29tYW5kYS5tcnQ8L1JlcG9ydEZpbGU+DQogIDxSZXBvcnRHdWlkPjk5NzM2MGEzZDhl";
        design = design + @"YzQyMWFiMTk2YzQxM2M4NDY1NDA4PC9SZXBvcnRHdWlkPg0KICA8UmVwb3J0TmFtZT5SZXBvcnQ8L1JlcG9ydE5hbWU+DQogIDxS";
        design = design + @"ZXBvcnRVbml0PkNlbnRpbWV0ZXJzPC9SZXBvcnRVbml0Pg0KICA8UmVwb3J0VmVyc2lvbj4yMDE1LjEuMDwvUmVwb3J0VmVyc2lv";
        design = design + @"bj4NCiAgPFNjcmlwdD5JbXBvcnRzIFN5c3RlbQ0KSW1wb3J0cyBTeXN0ZW0uRHJhd2luZw0KSW1wb3J0cyBTeXN0ZW0uV2luZG93";
        design = design + @"cy5Gb3Jtcw0KSW1wb3J0cyBTeXN0ZW0uRGF0YQ0KSW1wb3J0cyBTdGltdWxzb2Z0LkNvbnRyb2xzDQpJbXBvcnRzIFN0aW11bHNv";
        design = design + @"ZnQuQmFzZS5EcmF3aW5nDQpJbXBvcnRzIFN0aW11bHNvZnQuUmVwb3J0DQpJbXBvcnRzIFN0aW11bHNvZnQuUmVwb3J0LkRpYWxv";
        design = design + @"Z3MNCkltcG9ydHMgU3RpbXVsc29mdC5SZXBvcnQuQ29tcG9uZW50cw0KDQpOYW1lc3BhY2UgUmVwb3J0cw0KICAgIFB1YmxpYyBD";
        design = design + @"bGFzcyBSZXBvcnQNCiAgICAgICAgSW5oZXJpdHMgU3RpbXVsc29mdC5SZXBvcnQuU3RpUmVwb3J0DQoNCiAgICAgICAgUHVibGlj";
        design = design + @"IFN1YiBOZXcoKQ0KICAgICAgICAgICAgTXlCYXNlLk5ldw0KICAgICAgICAgICAgTWUuSW5pdGlhbGl6ZUNvbXBvbmVudA0KICAg";
        design = design + @"ICAgICBFbmQgU3ViDQoNCiAgICAgICAgI1JlZ2lvbiAiU3RpUmVwb3J0IERlc2lnbmVyIGdlbmVyYXRlZCBjb2RlIC0gZG8gbm90";
        design = design + @"IG1vZGlmeSINCgkJI0VuZCBSZWdpb24gJ1N0aVJlcG9ydCBEZXNpZ25lciBnZW5lcmF0ZWQgY29kZSAtIGRvIG5vdCBtb2RpZnkN";
        design = design + @"CiAgICBFbmQgQ2xhc3MNCkVuZCBOYW1lc3BhY2UNCjwvU2NyaXB0Pg0KICA8U2NyaXB0TGFuZ3VhZ2U+VkI8L1NjcmlwdExhbmd1";
        design = design + @"YWdlPg0KICA8U3R5bGVzIGlzTGlzdD0idHJ1ZSIgY291bnQ9IjAiIC8+DQo8L1N0aVNlcmlhbGl6ZXI+";
        return design;
    }


    /// <summary>
    /// Right-pads cadena with spaces to longitud characters; longer input is returned whole, not
    /// cut. Example: 'Sopa' with 68 gives 'Sopa' plus 64 spaces, and a null cadena has Strings.Len
    /// 0, yielding 68 spaces.
    /// </summary>
    public string PadR(string cadena, int longitud)
    {
        if (Strings.Len(cadena) >= longitud)
            return cadena;
        int resto = longitud - Strings.Len(cadena);
        return cadena + new string(' ', resto);
    }

    /// <summary>
    /// Returns the trimmed text; a null dato throws inside the try and yields ''.
    /// </summary>
    string cNull(string dato)
    {
        string function;
        try
        {
            function = dato.Trim();
        }
        catch (Exception ex)
        {
            function = "";
        }

        return function;
    }

    /// <summary>
    /// Doubles each single quote so the text can sit inside a quoted SQL literal, e.g. it's becomes
    /// it''s; null gives ''.
    /// </summary>
    string sqlTexto(string dato)
    {
        if (dato == null)
            return "";
        return dato.Replace("'", "''");
    }

    /// <summary>
    /// Shows text by running the MENSAJE script, passing the message, an image number and a title
    /// as '?'-separated parameters.
    /// </summary>
    void MyMessage(string mensaje)
    {
        EjecutaNetScript("MENSAJE", "", Uid, Estacion, true, "?Mensaje=" + mensaje + "?Imagen=1?Titulo=FenriBex POS");
    }

    /// <summary>
    /// Looks up the script named Procedimiento in formatosdelta through scriptsConnectionString,
    /// builds its reference list, runs it through SQLCloudTools.RunAssembly with the caller's
    /// parameters and returns getReturnValue. A missing script returns '', and any exception
    /// returns text starting with 'Error: '.
    /// </summary>
    public string EjecutaNetScript(string Procedimiento, string Referencias, string Uid, string Estacion, bool CompileOnMemory, string MyParameters, object NetObject = null)
    {
        string function;
        try
        {
            DataTable dtMyExec;
            SQLCloudTools sqlCloudTools = new SQLCloudTools();

            dtMyExec = gf.SQLTable("SELECT codigo, usufecha, referencias FROM formatosdelta WHERE formato = '" + sqlTexto(Procedimiento) + "'", scriptsConnectionString);

            // An unknown procedure name gives an empty string, not an error text.
            if (dtMyExec == null | dtMyExec.Rows.Count == 0)
            {
                function = "";
            }
            else
            {
                // The row's references have each {app} replaced by AppPath and are appended after
                // the caller's list with ';'. Example: caller 'a.dll' and row '{app}\b.dll' give
                // 'a.dll;' + AppPath + '\b.dll'; an empty caller list gives just the replaced row
                // value.
                if (StringType.StrCmp(Referencias, "", false) != 0)
                    Referencias = Referencias + ";" + Strings.Replace(dtMyExec.Rows[0]["referencias"].ToString(), "{app}", AppPath, 1, -1, CompareMethod.Binary);
                else
                {
                    Referencias = "" + Strings.Replace(dtMyExec.Rows[0]["referencias"].ToString(), "{app}", AppPath, 1, -1, CompareMethod.Binary);
                }

                // The row's codigo, its usufecha converted with Conversions.ToDate, and the merged
                // references go to RunAssembly together with ConnectionString and
                // scriptsConnectionString; its direct result is only printed, and the caller
                // receives getReturnValue instead.
                Console.WriteLine(sqlCloudTools.RunAssembly(dtMyExec.Rows[0]["codigo"].ToString(), Procedimiento, Conversions.ToDate(dtMyExec.Rows[0]["usufecha"].ToString()), Referencias, Uid, Estacion, AppPath, ConnectionString, CompileOnMemory, MyParameters, null, "", scriptsConnectionString));
                function = sqlCloudTools.getReturnValue();
            }
        }
        catch (Exception ex)
        {
            // Failures in the lookup, the date conversion or RunAssembly all become this text
            // instead of an exception, so callers always get a string back.
            function = "Error: " + ex.Message + "\r\n\r\nVerifique que cuenta con la versión correcta de SQLCloud";
        }

        return function;
    }

    /// <summary>
    /// Appends a timestamped line to a per-day log file under AppPath; a failed write is ignored,
    /// and the text is echoed to the console either way.
    /// </summary>
    public void logErrorFile(string sData)
    {
        // The line break is added first, so both the file line and the console copy end with it.
        sData += "\r\n"; ;

        // {0} is AppPath and {1:yyyyMMdd} the current date, so each day writes to a new file.
        var logFullPath = string.Format(@"{0}\Log CATEGORIASMENU{1:yyyyMMdd}.txt", AppPath, DateAndTime.Now);
        try
        {
            System.IO.File.AppendAllText(logFullPath, DateAndTime.Now.ToString() + " --- " + sData);
        }
        catch (Exception ex)
        {
        }

        Console.Write(sData);
    }

    #region Windows Form Designer generated code
    /// <summary>
    /// Disposes the designer component container when disposing is true, then calls the base
    /// Dispose through finally even if that throws.
    /// </summary>
    [DebuggerNonUserCode()]
    protected override void Dispose(bool disposing)
    {
        try
        {
            if (disposing && components != null)
                components.Dispose();
        }
        finally
        {
            base.Dispose(disposing);
        }
    }



    private System.ComponentModel.IContainer components = null;
    /// <summary>
    /// Creates every control, sets its layout and adds it to Controls; Main calls it before
    /// ShowDialog. The this.Controls[name] lookups elsewhere depend on the Name values set here,
    /// and a name that is not found returns null, so the property access that follows throws. Slot
    /// buttons start hidden and appear only when a fill method gives them a row.
    /// </summary>
    [DebuggerStepThrough()]
    void InitializeComponent()
    {
        this.Label1 = new System.Windows.Forms.Label();
        this.Label2 = new System.Windows.Forms.Label();
        this.Label3 = new System.Windows.Forms.Label();
        this.txtClasificacion = new System.Windows.Forms.TextBox();
        this.txtSubClasificacion = new System.Windows.Forms.TextBox();
        this.txtPlatillo = new System.Windows.Forms.TextBox();
        this.chkIncluirencarta = new System.Windows.Forms.CheckBox();
        this.btnAplicar = new System.Windows.Forms.Button();
        this.Label7 = new System.Windows.Forms.Label();
        this.btnClasificacion3 = new System.Windows.Forms.Button();
        this.btnClasificacion2 = new System.Windows.Forms.Button();
        this.btnClasificacion1 = new System.Windows.Forms.Button();
        this.btnClasificacion4 = new System.Windows.Forms.Button();
        this.btnClasificacion6 = new System.Windows.Forms.Button();
        this.btnClasificacion5 = new System.Windows.Forms.Button();
        this.btnArriba = new System.Windows.Forms.Button();
        this.Label4 = new System.Windows.Forms.Label();
        this.btnAbajo = new System.Windows.Forms.Button();
        this.btnNuevo = new System.Windows.Forms.Button();
        this.btnEliminar = new System.Windows.Forms.Button();
        this.btnPlatillo1 = new System.Windows.Forms.Button();
        this.btnPlatillo2 = new System.Windows.Forms.Button();
        this.btnPlatillo10 = new System.Windows.Forms.Button();
        this.btnPlatillo9 = new System.Windows.Forms.Button();
        this.btnPlatillo8 = new System.Windows.Forms.Button();
        this.btnPlatillo7 = new System.Windows.Forms.Button();
        this.btnPlatillo6 = new System.Windows.Forms.Button();
        this.btnPlatillo5 = new System.Windows.Forms.Button();
        this.btnPlatillo4 = new System.Windows.Forms.Button();
        this.btnPlatillo3 = new System.Windows.Forms.Button();
        this.btnImprimeMenu = new System.Windows.Forms.Button();
        this.btnArribaProd = new System.Windows.Forms.Button();
        this.btnAbajoProd = new System.Windows.Forms.Button();
        this.btnNuevoProd = new System.Windows.Forms.Button();
        this.btnEliminarProd = new System.Windows.Forms.Button();
        this.Label5 = new System.Windows.Forms.Label();
        this.btnLeftSub = new System.Windows.Forms.Button();
        this.btnRigthSub = new System.Windows.Forms.Button();
        this.btnNuevoSub = new System.Windows.Forms.Button();
        this.btnEliminarSub = new System.Windows.Forms.Button();
        this.Label6 = new System.Windows.Forms.Label();
        this.Label8 = new System.Windows.Forms.Label();
        this.btnSubClasif1 = new System.Windows.Forms.Button();
        this.btnSubClasif2 = new System.Windows.Forms.Button();
        this.btnSubClasif3 = new System.Windows.Forms.Button();
        this.btnSubClasif4 = new System.Windows.Forms.Button();
        this.btnSubClasif5 = new System.Windows.Forms.Button();
        this.btnSubClasif6 = new System.Windows.Forms.Button();
        this.Label9 = new System.Windows.Forms.Label();
        this.Label10 = new System.Windows.Forms.Label();
        this.SuspendLayout();
        //
        //Label1
        //
        this.Label1.AutoSize = true;
        this.Label1.Location = new System.Drawing.Point(146, 139);
        this.Label1.Name = "Label1";
        this.Label1.Size = new System.Drawing.Size(96, 16);
        this.Label1.TabIndex = 24;
        this.Label1.Text = "Clasificación";
        //
        //Label2
        //
        this.Label2.AutoSize = true;
        this.Label2.Location = new System.Drawing.Point(146, 172);
        this.Label2.Name = "Label2";
        this.Label2.Size = new System.Drawing.Size(127, 16);
        this.Label2.TabIndex = 25;
        this.Label2.Text = "Sub Clasificación";
        //
        //Label3
        //
        this.Label3.AutoSize = true;
        this.Label3.Location = new System.Drawing.Point(146, 206);
        this.Label3.Name = "Label3";
        this.Label3.Size = new System.Drawing.Size(55, 16);
        this.Label3.TabIndex = 26;
        this.Label3.Text = "Platillo";
        //
        //txtClasificacion
        //
        this.txtClasificacion.Enabled = false;
        this.txtClasificacion.Location = new System.Drawing.Point(278, 133);
        this.txtClasificacion.Name = "txtClasificacion";
        this.txtClasificacion.Size = new System.Drawing.Size(182, 22);
        this.txtClasificacion.TabIndex = 27;
        //
        //txtSubClasificacion
        //
        this.txtSubClasificacion.Enabled = false;
        this.txtSubClasificacion.Location = new System.Drawing.Point(278, 169);
        this.txtSubClasificacion.Name = "txtSubClasificacion";
        this.txtSubClasificacion.Size = new System.Drawing.Size(296, 22);
        this.txtSubClasificacion.TabIndex = 28;
        //
        //txtPlatillo
        //
        this.txtPlatillo.Enabled = false;
        this.txtPlatillo.Location = new System.Drawing.Point(278, 203);
        this.txtPlatillo.Name = "txtPlatillo";
        this.txtPlatillo.Size = new System.Drawing.Size(296, 22);
        this.txtPlatillo.TabIndex = 29;
        //
        //chkIncluirencarta
        //
        this.chkIncluirencarta.AutoSize = true;
        this.chkIncluirencarta.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25f, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point);
        this.chkIncluirencarta.Location = new System.Drawing.Point(467, 137);
        this.chkIncluirencarta.Name = "chkIncluirencarta";
        this.chkIncluirencarta.Size = new System.Drawing.Size(96, 17);
        this.chkIncluirencarta.TabIndex = 30;
        this.chkIncluirencarta.Text = "Inlcuir en carta";
        this.chkIncluirencarta.UseVisualStyleBackColor = true;
        //
        //btnAplicar
        //
        this.btnAplicar.Location = new System.Drawing.Point(582, 133);
        this.btnAplicar.Name = "btnAplicar";
        this.btnAplicar.Size = new System.Drawing.Size(87, 96);
        this.btnAplicar.TabIndex = 31;
        this.btnAplicar.Text = "Aplicar Cambios";
        this.btnAplicar.UseVisualStyleBackColor = true;
        //
        //Label7
        //
        this.Label7.BackColor = System.Drawing.Color.FromArgb(142, 155, 151);
        this.Label7.ForeColor = System.Drawing.Color.FromArgb(244, 235, 219);
        this.Label7.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
        this.Label7.Font = new System.Drawing.Font("Microsoft Sans Serif", 11.25f, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point);
        this.Label7.Location = new System.Drawing.Point(5, 50);
        this.Label7.Name = "Label7";
        this.Label7.Size = new System.Drawing.Size(125, 27);
        this.Label7.TabIndex = 59;
        this.Label7.Text = "Clasificaciones";
        //
        //btnClasificacion3
        //
        this.btnClasificacion3.Location = new System.Drawing.Point(5, 183);
        this.btnClasificacion3.Name = "btnClasificacion3";
        this.btnClasificacion3.Size = new System.Drawing.Size(125, 46);
        this.btnClasificacion3.TabIndex = 55;
        this.btnClasificacion3.Text = "Button3";
        this.btnClasificacion3.UseVisualStyleBackColor = true;
        this.btnClasificacion3.Visible = false;
        //
        //btnClasificacion2
        //
        this.btnClasificacion2.Location = new System.Drawing.Point(5, 131);
        this.btnClasificacion2.Name = "btnClasificacion2";
        this.btnClasificacion2.Size = new System.Drawing.Size(125, 46);
        this.btnClasificacion2.TabIndex = 54;
        this.btnClasificacion2.Text = "Button2";
        this.btnClasificacion2.UseVisualStyleBackColor = true;
        this.btnClasificacion2.Visible = false;
        //
        //btnClasificacion1
        //
        this.btnClasificacion1.Location = new System.Drawing.Point(5, 80);
        this.btnClasificacion1.Name = "btnClasificacion1";
        this.btnClasificacion1.Size = new System.Drawing.Size(125, 46);
        this.btnClasificacion1.TabIndex = 53;
        this.btnClasificacion1.Text = "Button1";
        this.btnClasificacion1.UseVisualStyleBackColor = true;
        this.btnClasificacion1.Visible = false;
        //
        //btnClasificacion4
        //
        this.btnClasificacion4.Location = new System.Drawing.Point(5, 235);
        this.btnClasificacion4.Name = "btnClasificacion4";
        this.btnClasificacion4.Size = new System.Drawing.Size(125, 46);
        this.btnClasificacion4.TabIndex = 56;
        this.btnClasificacion4.Text = "Button4";
        this.btnClasificacion4.UseVisualStyleBackColor = true;
        this.btnClasificacion4.Visible = false;
        //
        //btnClasificacion6
        //
        this.btnClasificacion6.Location = new System.Drawing.Point(5, 339);
        this.btnClasificacion6.Name = "btnClasificacion6";
        this.btnClasificacion6.Size = new System.Drawing.Size(125, 46);
        this.btnClasificacion6.TabIndex = 58;
        this.btnClasificacion6.Text = "Button6";
        this.btnClasificacion6.UseVisualStyleBackColor = true;
        this.btnClasificacion6.Visible = false;
        //
        //btnClasificacion5
        //
        this.btnClasificacion5.Location = new System.Drawing.Point(5, 287);
        this.btnClasificacion5.Name = "btnClasificacion5";
        this.btnClasificacion5.Size = new System.Drawing.Size(125, 46);
        this.btnClasificacion5.TabIndex = 57;
        this.btnClasificacion5.Text = "Button5";
        this.btnClasificacion5.UseVisualStyleBackColor = true;
        this.btnClasificacion5.Visible = false;
        //
        //btnArriba
        //
        this.btnArriba.Location = new System.Drawing.Point(5, 474);
        this.btnArriba.Name = "btnArriba";
        this.btnArriba.Size = new System.Drawing.Size(125, 46);
        this.btnArriba.TabIndex = 60;
        this.btnArriba.Text = "Arriba";
        this.btnArriba.UseVisualStyleBackColor = true;
        //
        //Label4
        //
        this.Label4.BackColor = System.Drawing.Color.FromArgb(142, 155, 151);
        this.Label4.ForeColor = System.Drawing.Color.FromArgb(244, 235, 219);
        this.Label4.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
        this.Label4.Font = new System.Drawing.Font("Microsoft Sans Serif", 11.25f, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point);
        this.Label4.Location = new System.Drawing.Point(5, 425);
        this.Label4.Name = "Label4";
        this.Label4.Size = new System.Drawing.Size(125, 46);
        this.Label4.TabIndex = 64;
        this.Label4.Text = "Opciones Clasificación";
        //
        //btnAbajo
        //
        this.btnAbajo.Location = new System.Drawing.Point(5, 526);
        this.btnAbajo.Name = "btnAbajo";
        this.btnAbajo.Size = new System.Drawing.Size(125, 46);
        this.btnAbajo.TabIndex = 61;
        this.btnAbajo.Text = "Abajo";
        this.btnAbajo.UseVisualStyleBackColor = true;
        //
        //btnNuevo
        //
        this.btnNuevo.Location = new System.Drawing.Point(5, 578);
        this.btnNuevo.Name = "btnNuevo";
        this.btnNuevo.Size = new System.Drawing.Size(125, 46);
        this.btnNuevo.TabIndex = 62;
        this.btnNuevo.Text = "Nuevo";
        this.btnNuevo.UseVisualStyleBackColor = true;
        //
        //btnEliminar
        //
        this.btnEliminar.Location = new System.Drawing.Point(5, 630);
        this.btnEliminar.Name = "btnEliminar";
        this.btnEliminar.Size = new System.Drawing.Size(125, 46);
        this.btnEliminar.TabIndex = 63;
        this.btnEliminar.Text = "Eliminar";
        this.btnEliminar.UseVisualStyleBackColor = true;
        //
        //btnPlatillo1
        //
        this.btnPlatillo1.Location = new System.Drawing.Point(145, 275);
        this.btnPlatillo1.Name = "btnPlatillo1";
        this.btnPlatillo1.Size = new System.Drawing.Size(524, 35);
        this.btnPlatillo1.TabIndex = 65;
        this.btnPlatillo1.Text = "Button26";
        this.btnPlatillo1.UseVisualStyleBackColor = true;
        this.btnPlatillo1.Visible = false;
        //
        //btnPlatillo2
        //
        this.btnPlatillo2.Location = new System.Drawing.Point(145, 316);
        this.btnPlatillo2.Name = "btnPlatillo2";
        this.btnPlatillo2.Size = new System.Drawing.Size(524, 35);
        this.btnPlatillo2.TabIndex = 66;
        this.btnPlatillo2.Text = "Button27";
        this.btnPlatillo2.UseVisualStyleBackColor = true;
        this.btnPlatillo2.Visible = false;
        //
        //btnPlatillo10
        //
        this.btnPlatillo10.Location = new System.Drawing.Point(145, 644);
        this.btnPlatillo10.Name = "btnPlatillo10";
        this.btnPlatillo10.Size = new System.Drawing.Size(524, 35);
        this.btnPlatillo10.TabIndex = 74;
        this.btnPlatillo10.Text = "Button35";
        this.btnPlatillo10.UseVisualStyleBackColor = true;
        this.btnPlatillo10.Visible = false;
        //
        //btnPlatillo9
        //
        this.btnPlatillo9.Location = new System.Drawing.Point(147, 603);
        this.btnPlatillo9.Name = "btnPlatillo9";
        this.btnPlatillo9.Size = new System.Drawing.Size(522, 35);
        this.btnPlatillo9.TabIndex = 73;
        this.btnPlatillo9.Text = "Button34";
        this.btnPlatillo9.UseVisualStyleBackColor = true;
        this.btnPlatillo9.Visible = false;
        //
        //btnPlatillo8
        //
        this.btnPlatillo8.Location = new System.Drawing.Point(147, 562);
        this.btnPlatillo8.Name = "btnPlatillo8";
        this.btnPlatillo8.Size = new System.Drawing.Size(522, 35);
        this.btnPlatillo8.TabIndex = 72;
        this.btnPlatillo8.Text = "Button33";
        this.btnPlatillo8.UseVisualStyleBackColor = true;
        this.btnPlatillo8.Visible = false;
        //
        //btnPlatillo7
        //
        this.btnPlatillo7.Location = new System.Drawing.Point(145, 521);
        this.btnPlatillo7.Name = "btnPlatillo7";
        this.btnPlatillo7.Size = new System.Drawing.Size(524, 35);
        this.btnPlatillo7.TabIndex = 71;
        this.btnPlatillo7.Text = "Button32";
        this.btnPlatillo7.UseVisualStyleBackColor = true;
        this.btnPlatillo7.Visible = false;
        //
        //btnPlatillo6
        //
        this.btnPlatillo6.Location = new System.Drawing.Point(147, 480);
        this.btnPlatillo6.Name = "btnPlatillo6";
        this.btnPlatillo6.Size = new System.Drawing.Size(522, 35);
        this.btnPlatillo6.TabIndex = 70;
        this.btnPlatillo6.Text = "Button31";
        this.btnPlatillo6.UseVisualStyleBackColor = true;
        this.btnPlatillo6.Visible = false;
        //
        //btnPlatillo5
        //
        this.btnPlatillo5.Location = new System.Drawing.Point(146, 439);
        this.btnPlatillo5.Name = "btnPlatillo5";
        this.btnPlatillo5.Size = new System.Drawing.Size(523, 35);
        this.btnPlatillo5.TabIndex = 69;
        this.btnPlatillo5.Text = "Button30";
        this.btnPlatillo5.UseVisualStyleBackColor = true;
        this.btnPlatillo5.Visible = false;
        //
        //btnPlatillo4
        //
        this.btnPlatillo4.Location = new System.Drawing.Point(145, 398);
        this.btnPlatillo4.Name = "btnPlatillo4";
        this.btnPlatillo4.Size = new System.Drawing.Size(524, 35);
        this.btnPlatillo4.TabIndex = 68;
        this.btnPlatillo4.Text = "Button29";
        this.btnPlatillo4.UseVisualStyleBackColor = true;
        this.btnPlatillo4.Visible = false;
        //
        //btnPlatillo3
        //
        this.btnPlatillo3.Location = new System.Drawing.Point(146, 357);
        this.btnPlatillo3.Name = "btnPlatillo3";
        this.btnPlatillo3.Size = new System.Drawing.Size(523, 35);
        this.btnPlatillo3.TabIndex = 67;
        this.btnPlatillo3.Text = "Button28";
        this.btnPlatillo3.UseVisualStyleBackColor = true;
        this.btnPlatillo3.Visible = false;
        //
        //btnImprimeMenu
        //
        this.btnImprimeMenu.Location = new System.Drawing.Point(680, 428);
        this.btnImprimeMenu.Name = "btnImprimeMenu";
        this.btnImprimeMenu.Size = new System.Drawing.Size(253, 46);
        this.btnImprimeMenu.TabIndex = 79;
        this.btnImprimeMenu.Text = "Imprimir Menú";
        this.btnImprimeMenu.UseVisualStyleBackColor = true;
        //
        //btnArribaProd
        //
        this.btnArribaProd.Location = new System.Drawing.Point(680, 477);
        this.btnArribaProd.Name = "btnArribaProd";
        this.btnArribaProd.Size = new System.Drawing.Size(253, 46);
        this.btnArribaProd.TabIndex = 75;
        this.btnArribaProd.Text = "ArribaProds";
        this.btnArribaProd.UseVisualStyleBackColor = true;
        //
        //btnAbajoProd
        //
        this.btnAbajoProd.Location = new System.Drawing.Point(680, 529);
        this.btnAbajoProd.Name = "btnAbajoProd";
        this.btnAbajoProd.Size = new System.Drawing.Size(253, 46);
        this.btnAbajoProd.TabIndex = 76;
        this.btnAbajoProd.Text = "AbajoProds";
        this.btnAbajoProd.UseVisualStyleBackColor = true;
        //
        //btnNuevoProd
        //
        this.btnNuevoProd.Location = new System.Drawing.Point(680, 581);
        this.btnNuevoProd.Name = "btnNuevoProd";
        this.btnNuevoProd.Size = new System.Drawing.Size(253, 46);
        this.btnNuevoProd.TabIndex = 77;
        this.btnNuevoProd.Text = "Nuevo";
        this.btnNuevoProd.UseVisualStyleBackColor = true;
        //
        //btnEliminarProd
        //
        this.btnEliminarProd.Location = new System.Drawing.Point(680, 633);
        this.btnEliminarProd.Name = "btnEliminarProd";
        this.btnEliminarProd.RightToLeft = System.Windows.Forms.RightToLeft.No;
        this.btnEliminarProd.Size = new System.Drawing.Size(253, 46);
        this.btnEliminarProd.TabIndex = 78;
        this.btnEliminarProd.Text = "Eliminar";
        this.btnEliminarProd.UseVisualStyleBackColor = true;
        //
        //Label5
        //
        this.Label5.BackColor = System.Drawing.Color.FromArgb(142, 155, 151);
        this.Label5.ForeColor = System.Drawing.Color.FromArgb(244, 235, 219);
        this.Label5.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
        this.Label5.Font = new System.Drawing.Font("Microsoft Sans Serif", 11.25f, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point);
        this.Label5.Location = new System.Drawing.Point(680, 394);
        this.Label5.Name = "Label5";
        this.Label5.Size = new System.Drawing.Size(253, 31);
        this.Label5.TabIndex = 80;
        this.Label5.Text = "Opciones Platillos";
        //
        //btnLeftSub
        //
        this.btnLeftSub.Location = new System.Drawing.Point(402, 48);
        this.btnLeftSub.Name = "btnLeftSub";
        this.btnLeftSub.Size = new System.Drawing.Size(122, 26);
        this.btnLeftSub.TabIndex = 81;
        this.btnLeftSub.Text = "LeftSub";
        this.btnLeftSub.UseVisualStyleBackColor = true;
        //
        //btnRigthSub
        //
        this.btnRigthSub.Location = new System.Drawing.Point(529, 48);
        this.btnRigthSub.Name = "btnRigthSub";
        this.btnRigthSub.Size = new System.Drawing.Size(122, 26);
        this.btnRigthSub.TabIndex = 82;
        this.btnRigthSub.Text = "RigthSub";
        this.btnRigthSub.UseVisualStyleBackColor = true;
        //
        //btnNuevoSub
        //
        this.btnNuevoSub.Location = new System.Drawing.Point(657, 48);
        this.btnNuevoSub.Name = "btnNuevoSub";
        this.btnNuevoSub.Size = new System.Drawing.Size(122, 26);
        this.btnNuevoSub.TabIndex = 83;
        this.btnNuevoSub.Text = "Nuevo";
        this.btnNuevoSub.UseVisualStyleBackColor = true;
        //
        //btnEliminarSub
        //
        this.btnEliminarSub.Location = new System.Drawing.Point(785, 48);
        this.btnEliminarSub.Name = "btnEliminarSub";
        this.btnEliminarSub.Size = new System.Drawing.Size(122, 26);
        this.btnEliminarSub.TabIndex = 84;
        this.btnEliminarSub.Text = "Eliminar";
        this.btnEliminarSub.UseVisualStyleBackColor = true;
        //
        //Label6
        //
        this.Label6.BackColor = System.Drawing.Color.FromArgb(142, 155, 151);
        this.Label6.ForeColor = System.Drawing.Color.FromArgb(244, 235, 219);
        this.Label6.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
        this.Label6.Font = new System.Drawing.Font("Microsoft Sans Serif", 11.25f, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point);
        this.Label6.Location = new System.Drawing.Point(402, 16);
        this.Label6.Name = "Label6";
        this.Label6.Size = new System.Drawing.Size(248, 27);
        this.Label6.TabIndex = 85;
        this.Label6.Text = "Opciones Sub Clasificación";
        //
        //Label8
        //
        this.Label8.BackColor = System.Drawing.Color.FromArgb(142, 155, 151);
        this.Label8.ForeColor = System.Drawing.Color.FromArgb(244, 235, 219);
        this.Label8.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
        this.Label8.Font = new System.Drawing.Font("Microsoft Sans Serif", 11.25f, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point);
        this.Label8.Location = new System.Drawing.Point(145, 50);
        this.Label8.Name = "Label8";
        this.Label8.Size = new System.Drawing.Size(163, 27);
        this.Label8.TabIndex = 92;
        this.Label8.Text = "Sub Clasificaciones";
        //
        //btnSubClasif1
        //
        this.btnSubClasif1.Location = new System.Drawing.Point(146, 80);
        this.btnSubClasif1.Name = "btnSubClasif1";
        this.btnSubClasif1.Size = new System.Drawing.Size(122, 46);
        this.btnSubClasif1.TabIndex = 86;
        this.btnSubClasif1.Text = "Button11";
        this.btnSubClasif1.UseVisualStyleBackColor = true;
        this.btnSubClasif1.Visible = false;
        //
        //btnSubClasif2
        //
        this.btnSubClasif2.Location = new System.Drawing.Point(274, 80);
        this.btnSubClasif2.Name = "btnSubClasif2";
        this.btnSubClasif2.Size = new System.Drawing.Size(122, 46);
        this.btnSubClasif2.TabIndex = 87;
        this.btnSubClasif2.Text = "Button12";
        this.btnSubClasif2.UseVisualStyleBackColor = true;
        this.btnSubClasif2.Visible = false;
        //
        //btnSubClasif3
        //
        this.btnSubClasif3.Location = new System.Drawing.Point(402, 80);
        this.btnSubClasif3.Name = "btnSubClasif3";
        this.btnSubClasif3.Size = new System.Drawing.Size(122, 46);
        this.btnSubClasif3.TabIndex = 88;
        this.btnSubClasif3.Text = "Button13";
        this.btnSubClasif3.UseVisualStyleBackColor = true;
        this.btnSubClasif3.Visible = false;
        //
        //btnSubClasif4
        //
        this.btnSubClasif4.Location = new System.Drawing.Point(529, 80);
        this.btnSubClasif4.Name = "btnSubClasif4";
        this.btnSubClasif4.Size = new System.Drawing.Size(122, 46);
        this.btnSubClasif4.TabIndex = 89;
        this.btnSubClasif4.Text = "Button14";
        this.btnSubClasif4.UseVisualStyleBackColor = true;
        this.btnSubClasif4.Visible = false;
        //
        //btnSubClasif5
        //
        this.btnSubClasif5.Location = new System.Drawing.Point(657, 80);
        this.btnSubClasif5.Name = "btnSubClasif5";
        this.btnSubClasif5.Size = new System.Drawing.Size(122, 46);
        this.btnSubClasif5.TabIndex = 90;
        this.btnSubClasif5.Text = "Button15";
        this.btnSubClasif5.UseVisualStyleBackColor = true;
        this.btnSubClasif5.Visible = false;
        //
        //btnSubClasif6
        //
        this.btnSubClasif6.Location = new System.Drawing.Point(785, 80);
        this.btnSubClasif6.Name = "btnSubClasif6";
        this.btnSubClasif6.Size = new System.Drawing.Size(122, 46);
        this.btnSubClasif6.TabIndex = 91;
        this.btnSubClasif6.Text = "Button16";
        this.btnSubClasif6.UseVisualStyleBackColor = true;
        this.btnSubClasif6.Visible = false;
        //
        //Label9
        //
        this.Label9.BackColor = System.Drawing.Color.FromArgb(142, 155, 151);
        this.Label9.ForeColor = System.Drawing.Color.FromArgb(244, 235, 219);
        this.Label9.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D;
        this.Label9.Font = new System.Drawing.Font("Microsoft Sans Serif", 14.25f, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point);
        this.Label9.Location = new System.Drawing.Point(5, 7);
        this.Label9.Name = "Label9";
        this.Label9.Size = new System.Drawing.Size(391, 36);
        this.Label9.TabIndex = 94;
        this.Label9.Text = "Alta de Menú";
        this.Label9.TextAlign = System.Drawing.ContentAlignment.TopCenter;
        //
        //Label10
        //
        this.Label10.BackColor = System.Drawing.Color.FromArgb(142, 155, 151);
        this.Label10.ForeColor = System.Drawing.Color.FromArgb(244, 235, 219);
        this.Label10.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
        this.Label10.Font = new System.Drawing.Font("Microsoft Sans Serif", 11.25f, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point);
        this.Label10.Location = new System.Drawing.Point(146, 246);
        this.Label10.Name = "Label10";
        this.Label10.Size = new System.Drawing.Size(523, 26);
        this.Label10.TabIndex = 95;
        this.Label10.Text = "Platillos";
        //
        //CATEGORIASMENU
        //
        this.AutoScaleDimensions = new System.Drawing.SizeF(9.0f, 16.0f);
        this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
        this.BackColor = System.Drawing.Color.White;
        this.ClientSize = new System.Drawing.Size(942, 686);
        this.Controls.Add(this.Label10);
        this.Controls.Add(this.Label9);
        this.Controls.Add(this.Label8);
        this.Controls.Add(this.btnSubClasif1);
        this.Controls.Add(this.btnSubClasif2);
        this.Controls.Add(this.btnSubClasif3);
        this.Controls.Add(this.btnSubClasif4);
        this.Controls.Add(this.btnSubClasif5);
        this.Controls.Add(this.btnSubClasif6);
        this.Controls.Add(this.btnLeftSub);
        this.Controls.Add(this.btnRigthSub);
        this.Controls.Add(this.btnNuevoSub);
        this.Controls.Add(this.btnEliminarSub);
        this.Controls.Add(this.Label6);
        this.Controls.Add(this.btnImprimeMenu);
        this.Controls.Add(this.btnArribaProd);
        this.Controls.Add(this.btnAbajoProd);
        this.Controls.Add(this.btnNuevoProd);
        this.Controls.Add(this.btnEliminarProd);
        this.Controls.Add(this.Label5);
        this.Controls.Add(this.btnPlatillo1);
        this.Controls.Add(this.btnPlatillo2);
        this.Controls.Add(this.btnPlatillo10);
        this.Controls.Add(this.btnPlatillo9);
        this.Controls.Add(this.btnPlatillo8);
        this.Controls.Add(this.btnPlatillo7);
        this.Controls.Add(this.btnPlatillo6);
        this.Controls.Add(this.btnPlatillo5);
        this.Controls.Add(this.btnPlatillo4);
        this.Controls.Add(this.btnPlatillo3);
        this.Controls.Add(this.btnArriba);
        this.Controls.Add(this.Label7);
        this.Controls.Add(this.btnAbajo);
        this.Controls.Add(this.Label4);
        this.Controls.Add(this.btnEliminar);
        this.Controls.Add(this.btnClasificacion3);
        this.Controls.Add(this.btnNuevo);
        this.Controls.Add(this.btnClasificacion2);
        this.Controls.Add(this.btnClasificacion1);
        this.Controls.Add(this.btnClasificacion4);
        this.Controls.Add(this.btnClasificacion6);
        this.Controls.Add(this.btnClasificacion5);
        this.Controls.Add(this.btnAplicar);
        this.Controls.Add(this.chkIncluirencarta);
        this.Controls.Add(this.txtPlatillo);
        this.Controls.Add(this.txtSubClasificacion);
        this.Controls.Add(this.txtClasificacion);
        this.Controls.Add(this.Label3);
        this.Controls.Add(this.Label2);
        this.Controls.Add(this.Label1);
        this.Font = new System.Drawing.Font("Microsoft Sans Serif", 9.75f, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point);
        this.Margin = new System.Windows.Forms.Padding(4);
        this.MaximizeBox = true;
        this.Name = "CATEGORIASMENU";
        this.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen;
        this.Text = "Definición del menú";
        this.ResumeLayout(false);
        this.PerformLayout();
    }

    #endregion
}
