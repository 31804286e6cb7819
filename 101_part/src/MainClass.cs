/*
 * Shows a modal lookup grid filled by a SQL query and hands back one cell of the row the user
 * picks. A caller fills MyParameters, ConnectionString, scriptsConnectionString and AppPath, then
 * calls Main, which builds the controls and blocks in ShowDialog. The Load handler reads its
 * settings out of MyParameters through ObtieneParametro, runs the query through either
 * GlobalFunctions or the SQLCloud object, and binds the result. Accept, Enter and cell clicks all
 * end in returnControl, which stores the chosen value in ReturnValue before closing, while cancel
 * leaves it empty.
 */
using System;
using System.Drawing;
using System.Windows.Forms;
using System.Data.SqlClient;
using SQLCloudV24;
using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;
using System.Runtime.CompilerServices;


using System.ComponentModel;

    /// <summary>
    /// The control properties below attach the grid and button event handlers whenever a control is
    /// assigned, so the handlers exist only after inicializaComponentes has run.
    /// </summary>
    public class MainClass : System.Windows.Forms.Form
    {
        public GlobalFunctions gf = new GlobalFunctions();

        /// <summary>
        /// Both query paths use this value. When the Conexion parameter is SCRIPT, the Load handler
        /// replaces it with scriptsConnectionString before any query runs.
        /// </summary>
        public string ConnectionString;
        public string scriptsConnectionString;
        public dynamic SQLBuilder;
        /// <summary>
        /// Prefix for the button image paths. It must be set before Main, because
        /// inicializaComponentes loads the images from it.
        /// </summary>
        public string AppPath = "";

        /// <summary>
        /// The caller reads this after Main returns. It is empty when the dialog was cancelled or
        /// no row was selected.
        /// </summary>
        public string ReturnValue = "";
        /// <summary>
        /// Query-string-like text such as "?ConsultaSQL=SELECT ...?ColumnaADevolver=1", which
        /// ObtieneParametro parses on demand.
        /// </summary>
        public string MyParameters = "";
        public string strSQL = "";
        /// <summary>
        /// Zero keeps the size set in inicializaComponentes. Only positive values from Ancho or
        /// Alto resize the form.
        /// </summary>
        public int iAncho = 0;
        public int iAlto = 0;

        public dynamic SQLCloudNew = new SQLCloud();
        /// <summary>
        /// Only the exact text "Si" selects the SQLCloud path. Any other value, including this
        /// default, uses GlobalFunctions.
        /// </summary>
        public string strBusquedaSQLite = "No";
        /// <summary>
        /// Zero-based index of the cell in the selected row whose value becomes ReturnValue.
        /// </summary>
        public int iColumnaADevolver = 0;

        [AccessedThroughProperty("DataGridView1")]
        private System.Windows.Forms.DataGridView _DataGridView1;
        [AccessedThroughProperty("btnAceptar")]
        private System.Windows.Forms.Button _btnAceptar;
        [AccessedThroughProperty("btnCancelar")]
        private System.Windows.Forms.Button _btnCancelar;

        public MainClass()
        {
            this.Load += new System.EventHandler(this.Form1_Load);
        }

        /// <summary>
        /// Builds the controls first so that the Load event, raised inside ShowDialog, finds the
        /// grid and buttons. Returns only after the dialog closes.
        /// </summary>
        public void Main()
        {
            inicializaComponentes();
            this.ShowDialog();
        }

        private void Form1_Load(System.Object sender, System.EventArgs e)
        {
            strSQL = ObtieneParametro("ConsultaSQL");
            // Val yields 0 for missing or non-numeric text, so without ColumnaADevolver the first
            // column is returned.
            iColumnaADevolver = System.Convert.ToInt32(Conversion.Val(ObtieneParametro("ColumnaADevolver")));
            // ES PARA ASIGNAR SI ES BUSQUEDA DE SQLITE O NO
            strBusquedaSQLite = ObtieneParametro("BusquedaSQLite");

            // Unlike Val, Convert.ToInt32 throws on text that is not an integer, so Ancho and Alto
            // must be plain numbers when present.
            if (ObtieneParametro("Ancho") != "")
                iAncho = (System.Convert.ToInt32(ObtieneParametro("Ancho")));
            if (ObtieneParametro("Alto") != "")
                iAlto = (System.Convert.ToInt32(ObtieneParametro("Alto")));
            if (iAncho > 0)
                this.Width = iAncho;
            if (iAlto > 0)
                this.Height = iAlto;
            if (ObtieneParametro("Titulo") != "")
                this.Text = ObtieneParametro("Titulo");

            // The comparison ignores case, so "script" or "Script" also switches the connection.
            if (Strings.UCase(ObtieneParametro("Conexion")) == "SCRIPT")
                ConnectionString = scriptsConnectionString;

            // Enter and Escape on the form then trigger the accept and cancel handlers.
            AcceptButton = btnAceptar;
            CancelButton = btnCancelar;

            /*SE AGREGA PARA TODO LO QUE SEA SQLITE Y ESTARÁ UTILIZANDO SQLCLOUD PARA ESTO*/
            if(strBusquedaSQLite == "Si")
            {
#region SQLITE
                /*OBTENEMOS LOS DATOS DE CONEXIÓN A SQLCLOUD*/
                dynamic dtCFD = gf.SQLTable("SELECT * FROM cfd_datos", ConnectionString);
                // With no SQLCloud credentials row, loading stops here and the grid stays unbound,
                // so the dialog opens empty.
                if(dtCFD.Rows.Count == 0)
                {
                    return;
                }

                /*STARTSQLCLOUD PARA INICIAR SQL CLOUD*/
                SQLCloudNew.StartSQLCloud(dtCFD.Rows[0]["usuarioAzure"].ToString().Trim(),dtCFD.Rows[0]["passwordazure"].ToString());
                // SQLCloud reports failures through errorMensaje rather than an exception, so a
                // non-empty message is shown and loading is abandoned.
                if (!String.IsNullOrEmpty(Conversions.ToString(SQLCloudNew.errorMensaje())))
                {
                    Interaction.MsgBox("Error: " + SQLCloudNew.errorMensaje(), MsgBoxStyle.OkOnly);
                    return;
                }

                /*EN ESTA LINEA EJECUTAMOS LA SENTENCIA SQL QUE SE PASO POR PARAMETRO*/
                DataGridView1.DataSource = SQLCloudNew.SQLSelectAsDataTable(strSQL);
#endregion
            } else
            {
            /*EN ESTA LINEA EJECUTAMOS LA SENTENCIA SQL QUE SE PASO POR PARAMETRO*/
            DataGridView1.DataSource = gf.SQLTable(strSQL, ConnectionString);
            }

            // Full-row selection keeps SelectedRows populated, which returnControl and the Enter
            // handler rely on.
            DataGridView1.SelectionMode = DataGridViewSelectionMode.FullRowSelect;
            // Preselects the first row so an immediate accept returns its value. With an empty
            // result nothing is selected, and accept returns "".
            if (DataGridView1.Rows.Count > 0)
            {
                DataGridView1.Rows[0].Selected = true;
                DataGridView1.AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.AllCells;
            }

        }

        private void btnAceptar_Click(System.Object sender, System.EventArgs e)
        {
            returnControl();
        }
        private void btnCancelar_Click(System.Object sender, System.EventArgs e)
        {
            // Cleared explicitly so that a cancel always reports an empty value, even if one was
            // set earlier.
            ReturnValue = "";
            this.Close();
        }

        /// <summary>
        /// A single click on any cell accepts and closes. returnControl reads the selected row, not
        /// the clicked cell's coordinates.
        /// </summary>
        private void DataGridView1_CellClick(System.Object sender, System.Windows.Forms.DataGridViewCellEventArgs e)
        {
            returnControl();
        }

        private void DataGridView1_KeyDown(System.Object sender, System.Windows.Forms.KeyEventArgs e)
        {
            // Returns nothing and stays open when no row is selected.
            if (e.KeyCode == Keys.Enter)
            {
                if (DataGridView1.SelectedRows.Count == 0)
                {
                    return;
                }

                ReturnValue = Conversions.ToString(DataGridView1.Rows[DataGridView1.SelectedRows[0].Index].Cells[iColumnaADevolver].Value);
                returnControl();
            }
        }
        /// <summary>
        /// Reads the cell at iColumnaADevolver from the first selected row. An index past the last
        /// column makes the Cells indexer throw ArgumentOutOfRangeException.
        /// </summary>
        private void returnControl()
        {
            if (DataGridView1.SelectedRows.Count > 0)
                ReturnValue = Conversions.ToString(DataGridView1.Rows[DataGridView1.SelectedRows[0].Index].Cells[iColumnaADevolver].Value);
            else
            {
                ReturnValue = "";
            }

            this.Close();
        }
        /// <summary>
        /// Adds a button column bound through DataPropertyName to the data column sColumn. align
        /// acts only when it is exactly "Right" or "Left", and any other value keeps the default
        /// alignment. An empty sFormat keeps the default format.
        /// </summary>
        public void setButtonColumn(string sColumn, int intWidth, string sCaption, string align, string sFormat)
        {
            dynamic info = new DataGridViewButtonColumn();
            info.Width = intWidth;
            info.HeaderText = sCaption;
            if (align == "Right")
                info.DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight;
            if (align == "Left")
                info.DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleLeft;
            if (!String.IsNullOrEmpty(sFormat))
                info.DefaultCellStyle.Format = sFormat;
            info.DataPropertyName = sColumn;
            info.Name = sColumn;
            DataGridView1.Columns.Add((DataGridViewColumn)info);
        }
        /// <summary>
        /// Looks up a name in MyParameters, ignoring case, and returns its value, or "" when the
        /// name is absent or MyParameters is empty. Each name sits after a "?" and before "=", and
        /// each value runs to the next "?", so a value cannot contain "?". MyParameters must start
        /// with "?" for the first name to be read correctly.
        /// </summary>
        public string ObtieneParametro(string strParametro)
        {

            bool Encontrado;
            int PosicionAdmiracion;
            int PosicionIgual;
            string Parametro;
            string Paramandstr;

            Parametro = MyParameters;
            Encontrado = true;


            if (String.IsNullOrEmpty(MyParameters))
                return "";
            else
            {
                // Each pass tests the first name left in Parametro. On a miss the string is cut to
                // start at the next "?" and the loop repeats; when no further pair exists, the
                // result is "".
                while (Encontrado)
                {
                    PosicionAdmiracion = Parametro.IndexOf("?");
                    PosicionIgual = Parametro.IndexOf("=");
                    if (PosicionAdmiracion >= 0 & PosicionIgual >= 0)
                    {
                        // Mid is one-based, so with "?" at index 0 this reads from the next
                        // character for PosicionIgual-1 characters. For "?Ancho=500" that is start
                        // 2, length 5, giving "Ancho". The length holds only while "?" is the
                        // first character, which the trimming below preserves on later passes.
                        Paramandstr = Microsoft.VisualBasic.Strings.Mid(Parametro, PosicionAdmiracion + 2, PosicionIgual - 1);
                        if (Strings.UCase(Paramandstr) == Strings.UCase(strParametro))
                        {
                            Encontrado = false;
                            // Mid from PosicionIgual+2 (one-based) starts just after "=". So
                            // "?Ancho=500?Alto=300" becomes "500?Alto=300", and the next "?" then
                            // cuts it to "500".
                            PosicionAdmiracion = PosicionIgual + 2;
                            Parametro = Microsoft.VisualBasic.Strings.Mid(Parametro, PosicionAdmiracion);
                            PosicionIgual = Parametro.IndexOf("?");
                            if (PosicionIgual >= 0)
                                Parametro = Microsoft.VisualBasic.Strings.Mid(Parametro, 1, PosicionIgual);
                        }
                        else
                        {
                            // On a miss, this skips past "=" and then to the next "?". For
                            // example, "?Titulo=Hola?Ancho=500" becomes "Hola?Ancho=500" and then
                            // "?Ancho=500".
                            Parametro = Microsoft.VisualBasic.Strings.Mid(Parametro, PosicionIgual + 2);
                            PosicionAdmiracion = Parametro.IndexOf("?");
                            PosicionIgual = Parametro.IndexOf("=");
                            if (PosicionAdmiracion >= 0 & PosicionIgual >= 0)
                                Parametro = Microsoft.VisualBasic.Strings.Mid(Parametro, PosicionAdmiracion + 1);
                            else
                            {
                                Encontrado = false;
                                Parametro = "";
                            }
                        }
                    }
                    else
                    {
                        Encontrado = false;
                        Parametro = "";
                    }
                }
                return Parametro;
            }
        }

        /// <summary>
        /// The setter moves the KeyDown and CellClick handlers from the old grid to the new one.
        /// Replacing the grid therefore never leaves handlers on a discarded control or attaches
        /// them twice.
        /// </summary>
        internal virtual System.Windows.Forms.DataGridView DataGridView1
        {
            [System.Diagnostics.DebuggerNonUserCode]
            get
            {
                return _DataGridView1;
            }

            [MethodImpl(MethodImplOptions.Synchronized)]
            [System.Diagnostics.DebuggerNonUserCode]
            set
            {
                System.Windows.Forms.KeyEventHandler handler = this.DataGridView1_KeyDown;
                System.Windows.Forms.DataGridViewCellEventHandler handler2 = this.DataGridView1_CellClick;
                if (_DataGridView1 != null)
                {
                    _DataGridView1.KeyDown -= handler;
                    _DataGridView1.CellClick -= handler2;
                }

                _DataGridView1 = value;
                if (_DataGridView1 != null)
                {
                    _DataGridView1.KeyDown += handler;
                    _DataGridView1.CellClick += handler2;
                }
            }
        }

        /// <summary>
        /// Same rewiring for the accept button's Click handler.
        /// </summary>
        internal virtual System.Windows.Forms.Button btnAceptar
        {
            [System.Diagnostics.DebuggerNonUserCode]
            get
            {
                return _btnAceptar;
            }

            [MethodImpl(MethodImplOptions.Synchronized)]
            [System.Diagnostics.DebuggerNonUserCode]
            set
            {
                System.EventHandler handler = this.btnAceptar_Click;
                if (_btnAceptar != null)
                {
                    _btnAceptar.Click -= handler;
                }

                _btnAceptar = value;
                if (_btnAceptar != null)
                {
                    _btnAceptar.Click += handler;
                }
            }
        }

        /// <summary>
        /// Same rewiring for the cancel button's Click handler.
        /// </summary>
        internal virtual System.Windows.Forms.Button btnCancelar
        {
            [System.Diagnostics.DebuggerNonUserCode]
            get
            {
                return _btnCancelar;
            }

            [MethodImpl(MethodImplOptions.Synchronized)]
            [System.Diagnostics.DebuggerNonUserCode]
            set
            {
                System.EventHandler handler = this.btnCancelar_Click;
                if (_btnCancelar != null)
                {
                    _btnCancelar.Click -= handler;
                }

                _btnCancelar = value;
                if (_btnCancelar != null)
                {
                    _btnCancelar.Click += handler;
                }
            }
        }

        /// <summary>
        /// Must run before the form is shown. Image.FromFile throws if either image is missing
        /// under AppPath, which stops the dialog from opening.
        /// </summary>
        public void inicializaComponentes()
        {
            DataGridView1 = new System.Windows.Forms.DataGridView();
            ((System.ComponentModel.ISupportInitialize)(this.DataGridView1)).BeginInit();
            var _with1 = DataGridView1;
            _with1.AlternatingRowsDefaultCellStyle = new System.Windows.Forms.DataGridViewCellStyle();
            _with1.AlternatingRowsDefaultCellStyle.BackColor = System.Drawing.SystemColors.ButtonFace;
            _with1.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize;
            _with1.Location = new System.Drawing.Point(33, 32);
            _with1.Name = "DataGridView1";
            // Rows are a fixed 60 pixels tall, and the AutoSizeColumnsMode set during Load adjusts
            // only column widths.
            _with1.RowTemplate.Height = 60;
            _with1.Size = new System.Drawing.Size(797, 457);
            _with1.TabIndex = 0;

            _with1.Dock = DockStyle.Top;
            // Users cannot edit cells, so clicks only select. With adding and deleting rows also
            // disabled, the grid lists exactly the query result.
            _with1.EditMode = DataGridViewEditMode.EditProgrammatically;
            _with1.AllowUserToAddRows = false;
            _with1.AllowUserToDeleteRows = false;

            Controls.Add(DataGridView1);

            btnAceptar = new System.Windows.Forms.Button();
            var _with2 = btnAceptar;
            _with2.Location = new System.Drawing.Point(15, 465);
            _with2.Name = "btnBuscar";
            _with2.Size = new System.Drawing.Size(250, 96);
            _with2.TabIndex = 7;
            _with2.Text = "";
            _with2.UseVisualStyleBackColor = true;
            _with2.Image = Image.FromFile(AppPath + "/interface/imagenes/oksmall.jpg");
            Controls.Add(btnAceptar);

            btnCancelar = new System.Windows.Forms.Button();
            var _with3 = btnCancelar;
            _with3.Location = new System.Drawing.Point(280, 465);
            _with3.Name = "btnBuscar";
            _with3.Size = new System.Drawing.Size(250, 96);
            _with3.TabIndex = 8;
            _with3.Text = "";
            _with3.UseVisualStyleBackColor = true;
            _with3.Image = Image.FromFile(AppPath + "/interface/imagenes/salir.jpg");
            Controls.Add(btnCancelar);


            // The size set here is a default that Ancho and Alto from MyParameters may override
            // during Load.
            AutoScaleDimensions = new System.Drawing.SizeF(11.0f, 21.0f);
            AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            BackColor = System.Drawing.Color.White;
            ClientSize = new System.Drawing.Size(600, 355);
            Font = new System.Drawing.Font("Arial", 10.8f, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
            Margin = new System.Windows.Forms.Padding(4);
            MaximizeBox = false;
            MinimizeBox = false;
            Name = "frmLogin";
            ShowIcon = false;
            StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen;
            Text = "Búsquedas";
            ((System.ComponentModel.ISupportInitialize)(this.DataGridView1)).EndInit();
            ResumeLayout(false);
        }
    }
