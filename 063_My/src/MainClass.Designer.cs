using System;
using System.Diagnostics;
using System.Drawing;
using System.Runtime.CompilerServices;
using System.Windows.Forms;

public partial class MainClass
{
	
	//Form overrides dispose to clean up the component list.
	[DebuggerNonUserCode()]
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
	
	//Required by the Windows Form Designer
	private System.ComponentModel.IContainer components;


	//NOTE: The following procedure is required by the Windows Form Designer
	//It can be modified using the Windows Form Designer.  
	//Do not modify it using the code editor.
	[DebuggerStepThrough()]
	private void InitializeComponent()
	{
        Label1 = new System.Windows.Forms.Label();
        txtMensaje = new System.Windows.Forms.TextBox();
        btnAceptar = new System.Windows.Forms.Button();
        btnCancelar = new System.Windows.Forms.Button();
        SuspendLayout();
        // 
        // Label1
        // 
        Label1.AutoSize = true;
        Label1.Location = new System.Drawing.Point(12, 15);
        Label1.Name = "Label1";
        Label1.Size = new System.Drawing.Size(76, 20);
        Label1.TabIndex = 0;
        Label1.Text = "Mensaje";
        // 
        // txtMensaje
        // 
        txtMensaje.Location = new System.Drawing.Point(12, 38);
        txtMensaje.Name = "txtMensaje";
        txtMensaje.Size = new System.Drawing.Size(381, 26);
        txtMensaje.TabIndex = 1;
        // 
        // btnAceptar
        // 
        btnAceptar.Location = new System.Drawing.Point(11, 74);
        btnAceptar.Name = "btnAceptar";
        btnAceptar.Size = new System.Drawing.Size(140, 49);
        btnAceptar.TabIndex = 3;
        btnAceptar.Text = "Aceptar";
        btnAceptar.UseVisualStyleBackColor = true;
        // 
        // btnCancelar
        // 
        btnCancelar.Location = new System.Drawing.Point(253, 74);
        btnCancelar.Name = "btnCancelar";
        btnCancelar.Size = new System.Drawing.Size(140, 49);
        btnCancelar.TabIndex = 4;
        btnCancelar.Text = "Cancelar";
        btnCancelar.UseVisualStyleBackColor = true;
        // 
        // MainClass
        // 
        AutoScaleDimensions = new System.Drawing.SizeF(10F, 20F);
        AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
        BackColor = Color.White;
        ClientSize = new System.Drawing.Size(399, 135);
        MinimumSize = new System.Drawing.Size(400, 145);
        Controls.Add(btnCancelar);
        Controls.Add(btnAceptar);
        Controls.Add(txtMensaje);
        Controls.Add(Label1);
        Font = new System.Drawing.Font("Microsoft Sans Serif", 12F, System.Drawing.FontStyle.Bold);
        Margin = new System.Windows.Forms.Padding(4);
        MaximizeBox = false;
        MinimizeBox = false;
        Name = "frmInputBox";
        StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen;
        Text = "Titulo";
        ResumeLayout(false);
        PerformLayout();
    }

    internal virtual Label Label1
    {
        [DebuggerNonUserCode()]
        get
        {
            return _Label1;
        }
        [MethodImpl(MethodImplOptions.Synchronized), DebuggerNonUserCode()]
        set
        {
            _Label1 = value;
        }
    }
    private Label _Label1;

    internal virtual TextBox txtMensaje
    {
        [DebuggerNonUserCode()]
        get
        {
            return _txtMensaje;
        }
        [MethodImpl(MethodImplOptions.Synchronized), DebuggerNonUserCode()]
        set
        {
            KeyEventHandler eventHandler = txtMensaje_KeyDown;
            if (_txtMensaje != null)
            {
                _txtMensaje.KeyDown -= eventHandler;
            }
            _txtMensaje = value;
            if (_txtMensaje != null)
            {
                _txtMensaje.KeyDown += eventHandler;
            }
        }
    }
    private TextBox _txtMensaje;

    internal virtual Button btnAceptar
    {
        [DebuggerNonUserCode()]
        get
        {
            return _btnAceptar;
        }
        [MethodImpl(MethodImplOptions.Synchronized), DebuggerNonUserCode()]
        set
        {
            EventHandler eventHandler = btnAceptar_Click;
            if (_btnAceptar != null)
            {
                _btnAceptar.Click -= eventHandler;
            }
            _btnAceptar = value;
            if (_btnAceptar != null)
            {
                _btnAceptar.Click += eventHandler;
            }
        }
    }
    private Button _btnAceptar;

    internal virtual Button btnCancelar
    {
        [DebuggerNonUserCode()]
        get
        {
            return _btnCancelar;
        }
        [MethodImpl(MethodImplOptions.Synchronized), DebuggerNonUserCode()]
        set
        {
            EventHandler eventHandler = btnCancelar_Click;
            if (_btnCancelar != null)
            {
                _btnCancelar.Click -= eventHandler;
            }
            _btnCancelar = value;
            if (_btnCancelar != null)
            {
                _btnCancelar.Click += eventHandler;
            }
        }
    }
    private Button _btnCancelar;
}
