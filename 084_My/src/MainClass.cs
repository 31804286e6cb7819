/*
 * Runs a modal check-in window in which a person is identified either by a fingerprint read in the
 * DPFP verification control or by typing a user and password into txtName and pressing Enter. Main
 * sets the connection on the shared sql helper, lays out the controls, fills the grid with users
 * and shows the dialog. Both paths end in OnFingerRead, which adds an empleados row if none
 * exists, writes a numbered asistencia row through TraeSiguiente and shows the person's name with
 * the time. ConnectionString must be set before Main, since every query passes it.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Data;
using System.Diagnostics;
using System.Drawing;
using System.Runtime.CompilerServices;
using System.Windows.Forms;
using DPFP;
using DPFP.Gui;
using DPFP.Gui.Verification;
using DPFP.Verification;
using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;
using SQLCloudV24;

/// <summary>
/// A form with no designer file; its controls are created in the constructor and positioned only
/// when inicialiceComponents runs.
/// </summary>
public class MainClass : Form
{
    private DPFP.Gui.Verification.VerificationControl _VerificationControl;

    private Label _lblName;

    private TextBox _txtName;

    private TextBox _txtMensajes;

    private Button _btnAceptar;

    private DataGridView _DataGridView1;

    /// <summary>
    /// Passed to SetConnection and to every SQLTable call; it starts empty, so the caller assigns
    /// it before calling Main.
    /// </summary>
    public string ConnectionString;

    /// <summary>
    /// Shared helper that holds the insert being built between CreateInsert and Exec; OnFingerRead
    /// and TraeSiguiente both use it in turn.
    /// </summary>
    public SQLCloudV24.SQLServerTools sql;

    /// <summary>
    /// Written to the usuario column of each empleados row that OnFingerRead creates; it stays
    /// empty unless the caller sets it.
    /// </summary>
    public string Uid;

    internal virtual DPFP.Gui.Verification.VerificationControl VerificationControl
    {
        [DebuggerNonUserCode]
        get
        {
            return _VerificationControl;
        }
        // Removes OnComplete from the old control before adding it to the new one, so replacing
        // the control leaves exactly one subscription and no handler on a discarded control.
        [MethodImpl(MethodImplOptions.Synchronized), DebuggerNonUserCode]
        set
        {
            DPFP.Gui.Verification.VerificationControl._OnComplete value2 = OnComplete;
            if (_VerificationControl != null)
            {
                _VerificationControl.OnComplete -= value2;
            }
            _VerificationControl = value;
            if (_VerificationControl != null)
            {
                _VerificationControl.OnComplete += value2;
            }
        }
    }

    internal virtual Label lblName
    {
        [DebuggerNonUserCode]
        get
        {
            return _lblName;
        }
        [MethodImpl(MethodImplOptions.Synchronized), DebuggerNonUserCode]
        set
        {
            _lblName = value;
        }
    }

    internal virtual TextBox txtName
    {
        [DebuggerNonUserCode]
        get
        {
            return _txtName;
        }
        // Moves the KeyUp handler from the old text box to the new one in the same way as the
        // VerificationControl setter.
        [MethodImpl(MethodImplOptions.Synchronized), DebuggerNonUserCode]
        set
        {
            KeyEventHandler value2 = txtName_KeyUp;
            if (_txtName != null)
            {
                _txtName.KeyUp -= value2;
            }
            _txtName = value;
            if (_txtName != null)
            {
                _txtName.KeyUp += value2;
            }
        }
    }

    internal virtual TextBox txtMensajes
    {
        [DebuggerNonUserCode]
        get
        {
            return _txtMensajes;
        }
        [MethodImpl(MethodImplOptions.Synchronized), DebuggerNonUserCode]
        set
        {
            _txtMensajes = value;
        }
    }

    internal virtual Button btnAceptar
    {
        [DebuggerNonUserCode]
        get
        {
            return _btnAceptar;
        }
        // Moves the Click handler so only the current button closes the form.
        [MethodImpl(MethodImplOptions.Synchronized), DebuggerNonUserCode]
        set
        {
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

    internal virtual DataGridView DataGridView1
    {
        [DebuggerNonUserCode]
        get
        {
            return _DataGridView1;
        }
        [MethodImpl(MethodImplOptions.Synchronized), DebuggerNonUserCode]
        set
        {
            _DataGridView1 = value;
        }
    }

    /// <summary>
    /// Only creates the controls and the helper; none are sized, placed or added to the form until
    /// inicialiceComponents runs.
    /// </summary>
    public MainClass()
    {
        VerificationControl = new DPFP.Gui.Verification.VerificationControl();
        lblName = new System.Windows.Forms.Label();
        txtName = new System.Windows.Forms.TextBox();
        txtMensajes = new System.Windows.Forms.TextBox();
        btnAceptar = new System.Windows.Forms.Button();
        DataGridView1 = new System.Windows.Forms.DataGridView();
        ConnectionString = "";
        sql = new SQLCloudV24.SQLServerTools();
        Uid = "";
    }

    public void inicialiceComponents()
    {
        int num = 0;
        // A vertical offset of -60 that is added to the y position of three controls below.
        int num2 = checked(5 + -65);
        VerificationControl.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink;
        checked
        {
            // Places the fingerprint control at (600, 440) with a size of 48 by 47, near the
            // bottom right of the 800 by 505 client area.
            VerificationControl.Location = new System.Drawing.Point(5 + 595, 5 + 435);
            VerificationControl.Name = "VerificationControl";
            VerificationControl.ReaderSerialNumber = "00000000-0000-0000-0000-000000000000";
            VerificationControl.Size = new System.Drawing.Size(41 + 7, 46 + 1);
            VerificationControl.TabIndex = 6;
            lblName.AutoSize = true;
            lblName.Font = new System.Drawing.Font("Arial Black", 10.8f, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, 0);
            lblName.Location = new System.Drawing.Point(5 + 15, 20 + -10);
            lblName.Name = "lblName";
            lblName.Size = new System.Drawing.Size(-58 + 570, 15 + 12);
            lblName.TabIndex = 0;
            lblName.Text = "Usuario";
            txtMensajes.AutoCompleteMode = System.Windows.Forms.AutoCompleteMode.Suggest;
            txtMensajes.AutoCompleteSource = System.Windows.Forms.AutoCompleteSource.HistoryList;
            txtMensajes.Font = new System.Drawing.Font("Arial Black", 10.8f, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, 0);
            // With num 0 and num2 -60 this resolves to (20, 385), just below the grid, which ends
            // at y 382.
            txtMensajes.Location = new System.Drawing.Point(20 + num, 445 + num2);
            txtMensajes.Name = "txtMensajes";
            txtMensajes.Size = new System.Drawing.Size(747 + 3, 41 + 9);
            txtMensajes.TabIndex = 1;
            txtName.AutoCompleteMode = System.Windows.Forms.AutoCompleteMode.Suggest;
            txtName.AutoCompleteSource = System.Windows.Forms.AutoCompleteSource.HistoryList;
            txtName.Font = new System.Drawing.Font("Arial Black", 10.8f, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, 0);
            // Resolves to (120, 5), on the same row as lblName at (20, 10).
            txtName.Location = new System.Drawing.Point(120 + num, 65 + num2);
            txtName.Name = "txtName";
            // Masks the whole entry, including the user part typed before the space.
            txtName.PasswordChar = '*';
            txtName.Size = new System.Drawing.Size(32 + 418, 35 + 15);
            txtName.TabIndex = 0;
            btnAceptar.BackColor = System.Drawing.Color.WhiteSmoke;
            btnAceptar.Font = new System.Drawing.Font("Arial Black", 10.8f, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, 0);
            // Resolves to (20, 440), beside the fingerprint control.
            btnAceptar.Location = new System.Drawing.Point(20 + num, 500 + num2);
            btnAceptar.Name = "btnAceptar";
            btnAceptar.Size = new System.Drawing.Size(53 + 505, 56 + 2);
            btnAceptar.TabIndex = 5;
            btnAceptar.Text = "&Salir";
            btnAceptar.UseVisualStyleBackColor = false;
            DataGridView1.AllowUserToAddRows = false;
            DataGridView1.AllowUserToDeleteRows = false;
            DataGridView1.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize;
            // Cells change only through code, so the user grid is read-only on screen.
            DataGridView1.EditMode = System.Windows.Forms.DataGridViewEditMode.EditProgrammatically;
            DataGridView1.Location = new System.Drawing.Point(20, 68);
            DataGridView1.Name = "DataGridView1";
            DataGridView1.Size = new System.Drawing.Size(673 + 76, 260 + 54);
            DataGridView1.TabIndex = 14;
            DataGridView1.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.DisplayedCells;
            base.AutoScaleDimensions = new System.Drawing.SizeF(9f, 13f);
            base.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            base.ClientSize = new System.Drawing.Size(707 + 93, 440 + 65);
            base.Controls.Add(VerificationControl);
            base.Controls.Add(txtName);
            base.Controls.Add(txtMensajes);
            base.Controls.Add(lblName);
            base.Controls.Add(btnAceptar);
            base.Controls.Add(DataGridView1);
            base.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
            base.MaximizeBox = false;
            base.MinimizeBox = false;
            base.Name = "VerificationForm";
            base.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen;
            base.Text = "Verify Your Identity";
            base.BackColor = System.Drawing.Color.White;
            // Keeps the check-in window above other windows while it is open.
            base.TopMost = true;
        }
    }

    /// <summary>
    /// Must be called after ConnectionString is set; it blocks in ShowDialog until the form is
    /// closed.
    /// </summary>
    public void Main()
    {
        sql.SetConnection(ConnectionString);
        inicialiceComponents();
        DataGridView1.DataSource = sql.SQLTable("SELECT usuario, nombre FROM usuarios ORDER BY usuario", ConnectionString);
        checked
        {
            // Makes Esc trigger btnAceptar, whose click handler closes the form, the same as
            // pressing the button.
            base.CancelButton = btnAceptar;
            ShowDialog();
        }
    }

    private void btnAceptar_Click(object sender, EventArgs e)
    {
        Close();
    }

    /// <summary>
    /// Compares the captured features with each stored template in query order, and the first match
    /// identifies the user; if nothing matches, nothing is shown.
    /// </summary>
    public void OnComplete(object Control, FeatureSet FeatureSet, ref EventHandlerStatus EventHandlerStatus)
    {
        IEnumerator enumerator = null;
        try
        {
            SQLCloudV24.SQLServerTools sQLServerTools = new SQLCloudV24.SQLServerTools();
            DPFP.Verification.Verification verification = new DPFP.Verification.Verification();
            DPFP.Verification.Verification.Result result = new DPFP.Verification.Verification.Result();
            // Uses its own helper rather than the shared sql, so a pending insert on sql is not
            // touched by this query.
            object obj = sQLServerTools.SQLTable("SELECT * FROM usuarioshuella WHERE huella IS NOT NULL", ConnectionString);
            try
            {
                // Rows is read by late binding because SQLTable returns object; each item is then
                // cast to DataRow.
                enumerator = ((IEnumerable)NewLateBinding.LateGet(obj, null, "Rows", new object[0], null, null, null)).GetEnumerator();
                while (enumerator.MoveNext())
                {
                    DataRow dataRow = (DataRow)enumerator.Current;
                    DPFP.Template template = new DPFP.Template();
                    object[] argumentos = new object[] { RuntimeHelpers.GetObjectValue(dataRow["huella"]) };
                    // DeSerialize is called late-bound with its argument treated as by-reference;
                    // if the call changes that argument, the new value is copied back into the
                    // row's huella cell.
                    bool[] copiarDeVuelta = new bool[] { true };
                    NewLateBinding.LateCall(template, null, "DeSerialize", argumentos, null, null, copiarDeVuelta, true);
                    if (copiarDeVuelta[0])
                    {
                        dataRow["huella"] = RuntimeHelpers.GetObjectValue(argumentos[0]);
                    }
                    verification.Verify(FeatureSet, template, ref result);
                    // On the first match, the usuario column is handed to OnFingerRead and the
                    // remaining rows are not checked.
                    if (result.Verified)
                    {
                        OnFingerRead(Conversions.ToString(dataRow["usuario"]));
                        return;
                    }
                }
            }
            finally
            {
                // Disposes the enumerator on both the return after a match and the end of the
                // loop.
                if (enumerator is IDisposable)
                {
                    (enumerator as IDisposable).Dispose();
                }
            }
        }
        catch (Exception ex)
        {
            // Any failure in loading, deserializing or verifying is written to the console only;
            // the form shows nothing.
            ProjectData.SetProjectError(ex);
            Console.WriteLine(ex.ToString());
            ProjectData.ClearProjectError();
        }
    }

    /// <summary>
    /// Acts only on Enter; the text must be "user password" with a space between the two parts.
    /// </summary>
    private void txtName_KeyUp(object sender, KeyEventArgs e)
    {
        checked
        {
            if (e.KeyCode == Keys.Return)
            {
                if (Information.IsNothing(txtName.Text) || string.IsNullOrEmpty(txtName.Text))
                {
                    MessageBox.Show("Es necesario que escriba su usuario y password separados por un espacio en blanco");
                    return;
                }
                // For "juan abc", the first space is at index 4, so usuario is "juan" and text is
                // "abc"; everything after the first space, including any further spaces, counts as
                // the password.
                int num = txtName.Text.Trim().IndexOf(" ");
                if (num < 0)
                {
                    MessageBox.Show("Es necesario que escriba su usuario y password separados por un espacio en blanco");
                    return;
                }
                string usuario = txtName.Text.Substring(0, num);
                string text = txtName.Text.Substring(num + 1);
                // SqlTexto doubles any quotes in the user name before it is placed inside the
                // quoted literal.
                object obj = new SQLCloudV24.SQLServerTools().SQLTable("SELECT * FROM usuarios WHERE usuario = '" + SqlTexto(usuario) + "'", ConnectionString);
                if (Operators.ConditionalCompareObjectEqual(NewLateBinding.LateGet(NewLateBinding.LateGet(obj, null, "Rows", new object[0], null, null, null), null, "Count", new object[0], null, null, null), 0, false))
                {
                    MessageBox.Show("El usuario indicado no existe");
                    return;
                }
                object fila = NewLateBinding.LateGet(obj, null, "Rows", new object[] { 0 }, null, null, null);
                // Decodes the stored clave of the first matching row with key 777 and compares it
                // to the typed password, ignoring case.
                if (!Decrypta(NewLateBinding.LateIndexGet(fila, new object[] { "clave" }, null).ToString(), 777).ToUpper().Equals(text.ToUpper()))
                {
                    MessageBox.Show("Password incorrecto");
                    return;
                }
                OnFingerRead(usuario);
            }
        }
    }

    /// <summary>
    /// Records attendance for a user, and the usuarios query must return a row, because its first
    /// row supplies the name here and in the message.
    /// </summary>
    public void OnFingerRead(string UsuarioHuellaDigital)
    {
        object obj = sql.SQLTable("SELECT * FROM usuarios WHERE usuario = '" + SqlTexto(UsuarioHuellaDigital) + "'", ConnectionString);
        object obj2 = sql.SQLTable("SELECT * FROM empleados WHERE empleado = '" + SqlTexto(UsuarioHuellaDigital) + "'", ConnectionString);
        // An empleados row is created only the first time a user checks in; later check-ins skip
        // straight to the attendance insert.
        if (Operators.ConditionalCompareObjectEqual(NewLateBinding.LateGet(NewLateBinding.LateGet(obj2, null, "Rows", new object[0], null, null, null), null, "Count", new object[0], null, null, null), 0, false))
        {
            sql.CreateInsert("empleados");
            sql.AddField("empleado", UsuarioHuellaDigital);
            object filaUsuario = NewLateBinding.LateGet(obj, null, "Rows", new object[] { 0 }, null, null, null);
            object[] argumentos = new object[]
            {
                "nombre",
                RuntimeHelpers.GetObjectValue(NewLateBinding.LateIndexGet(filaUsuario, new object[] { "nombre" }, null))
            };
            // Marks only the second argument, the name value, as by-reference; if AddField changes
            // it, the new value is written back to the usuarios row.
            bool[] copiarDeVuelta = new bool[] { false, true };
            NewLateBinding.LateCall(sql, null, "AddField", argumentos, null, null, copiarDeVuelta, true);
            if (copiarDeVuelta[1])
            {
                object fila = NewLateBinding.LateGet(obj, null, "Rows", new object[] { 0 }, null, null, null);
                NewLateBinding.LateIndexSetComplex(fila, new object[]
                {
                    "nombre",
                    RuntimeHelpers.GetObjectValue(argumentos[1])
                }, null, true, true);
            }
            // The usuario column is taken from Uid, not from the user who checked in.
            sql.AddField("usuario", Uid);
            sql.AddField("usufecha", DateAndTime.Now);
            sql.AddField("usuhora", DateAndTime.Now.ToString("HH:mm:ss"));
            sql.AddField("horaentrada", "");
            sql.AddField("horasalida", "");
            sql.AddField("imagen", "");
            sql.Exec();
        }
        // Called before the next CreateInsert on every path, whether or not an empleados insert
        // was just executed.
        sql.Reset();
        sql.CreateInsert("asistencia");
        // TraeSiguiente runs its own SQLTable and SQLExec calls on the same sql helper while this
        // insert is being built, and this is where it gets the next id.
        sql.AddField("id", TraeSiguiente("asistencia"));
        // Stores the date and time as one text value in the form dd-MM-yyyy:HH:mm:ss, while fecha
        // receives the DateTime itself.
        sql.AddField("fechahora", DateAndTime.Now.ToString("dd-MM-yyyy") + ":" + DateAndTime.Now.ToString("HH:mm:ss"));
        sql.AddField("retardo", "");
        sql.AddField("empleado", UsuarioHuellaDigital);
        sql.AddField("fecha", DateAndTime.Now);
        sql.Exec();
        object filaNombre = NewLateBinding.LateGet(obj, null, "Rows", new object[] { 0 }, null, null, null);
        object nombre = NewLateBinding.LateIndexGet(filaNombre, new object[] { "nombre" }, null);
        // Shows the name, a space and then the same dd-MM-yyyy:HH:mm:ss stamp, and the next line
        // clears the typed user and password.
        txtMensajes.Text = Conversions.ToString(Operators.ConcatenateObject(Operators.ConcatenateObject(Operators.ConcatenateObject(Operators.ConcatenateObject(nombre, " "), DateAndTime.Now.ToString("dd-MM-yyyy")), ":"), DateAndTime.Now.ToString("HH:mm:ss")));
        txtName.Text = "";
    }

    /// <summary>
    /// Returns the next number in the consec counter named by Campo and saves it in the table,
    /// creating the counter at 1 the first time.
    /// </summary>
    public long TraeSiguiente(string Campo)
    {
        object obj = sql.SQLTable("SELECT dato,consec FROM consec WHERE dato = '" + SqlTexto(Campo) + "'", ConnectionString);
        if (Operators.ConditionalCompareObjectEqual(NewLateBinding.LateGet(NewLateBinding.LateGet(obj, null, "Rows", new object[0], null, null, null), null, "Count", new object[0], null, null, null), 0, false))
        {
            // SQLExec's result is compared with the text "Ok."; any other value is treated as a
            // failure and raised as an exception.
            object obj2 = sql.SQLExec("INSERT INTO  consec  ( consec, dato) VALUES (1, '" + SqlTexto(Campo) + "')");
            Console.WriteLine(RuntimeHelpers.GetObjectValue(obj2));
            if (Operators.ConditionalCompareObjectNotEqual(obj2, "Ok.", false))
            {
                throw new Exception(Conversions.ToString(Operators.ConcatenateObject("Ocurrio un error al actualizar los consecutivos: ", obj2)));
            }
            // A new counter starts at 1 and that value is returned directly.
            return 1L;
        }
        else
        {
            object fila = NewLateBinding.LateGet(obj, null, "Rows", new object[] { 0 }, null, null, null);
            // Stores Consec + 1; for Consec 41 the row becomes 42.
            object obj2 = sql.SQLExec(Conversions.ToString(Operators.ConcatenateObject(Operators.ConcatenateObject(Operators.ConcatenateObject(Operators.ConcatenateObject("UPDATE consec SET consec = ", Operators.AddObject(NewLateBinding.LateIndexGet(fila, new object[] { "Consec" }, null), 1)), " WHERE dato = '"), SqlTexto(Campo)), "'")));
            if (Operators.ConditionalCompareObjectNotEqual(obj2, "Ok.", false))
            {
                throw new Exception("Ocurrio un error al actualizar los consecutivos.");
            }
            object filaActual = NewLateBinding.LateGet(obj, null, "Rows", new object[] { 0 }, null, null, null);
            // Adds 1 to the value read before the update, so with Consec 41 it returns 42, the
            // same value that was just stored.
            return Conversions.ToLong(Operators.AddObject(NewLateBinding.LateIndexGet(filaActual, new object[] { "Consec" }, null), 1));
        }
    }

    /// <summary>
    /// Shifts each character code down by a key-derived amount, reading one character at a time
    /// with Mid from position 1 up to the trimmed length.
    /// </summary>
    public string Decrypta(string cTexto, int nLlave)
    {
        long longitud = cTexto.Trim().Length;
        string resultado = "";
        // For key 777, 777 / 256 × 4 is about 12.14, which rounds to a shift of 12.
        long desplazamiento = checked((long)Math.Round(nLlave / 256d * 4d));
        for (long posicion = 1L; posicion <= longitud; posicion = checked(posicion + 1L))
        {
            // With a shift of 12, character code 77 becomes 65, so "M" decodes to "A".
            string caracter = Conversions.ToString(Strings.Chr(checked((int)(Strings.Asc(Strings.Mid(cTexto, (int)posicion, 1)) - desplazamiento))));
            resultado += caracter;
        }
        return resultado;
    }

    /// <summary>
    /// Doubles single quotes so the value can sit inside a quoted SQL literal, turning O'Neil into
    /// O''Neil; null is returned unchanged.
    /// </summary>
    private static string SqlTexto(string valor)
    {
        return valor == null ? valor : valor.Replace("'", "''");
    }
}
