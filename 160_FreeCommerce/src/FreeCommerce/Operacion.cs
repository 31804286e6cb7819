using System;
using System.Data;
using System.Data.SqlClient;
using System.IO;
using System.Windows.Forms;


namespace FreeCommerce
{
    /// <summary>
    /// The set-up of the online-shop sync. ConfigTiempo shows the intervals of its four jobs (products,
    /// stock, notes, sales) as the sync service reads them from fc_Tiempos: "5 M", "2 H", "1 D", anything
    /// else is off. Aceptar saves them with Actualizacion = 0, so the service applies them on its next poll.
    /// </summary>
    public class Operacion
    {
        private static readonly string[] columnas = { "prods", "existencias", "notas", "ventas" };
        private static readonly string[] etiquetas = { "Productos", "Existencias", "Notas", "Ventas" };
        private static readonly string[] tiempos = { "No", "5 M", "15 M", "30 M", "1 H", "2 H", "6 H", "12 H", "1 D" };

        public void ConfigTiempo(String ConnectionString, String AppPath, String Uid)
        {
            sqlServerTools sql = new sqlServerTools();
            MyFunctions gf = new MyFunctions();
            sql.SetConnection(ConnectionString);

            // The table holds one row; the service marks it read (Actualizacion = 1).
            DataTable dt = sql.SQLTable("SELECT TOP 1 prods, existencias, notas, ventas FROM fc_Tiempos");

            using (Form frm = new Form())
            {
                frm.Name = "frmTiempos";
                frm.Text = "Tiempos de sincronización FreeCommerce";
                frm.FormBorderStyle = FormBorderStyle.FixedDialog;
                frm.StartPosition = FormStartPosition.CenterScreen;
                frm.MaximizeBox = false;
                frm.MinimizeBox = false;
                frm.ClientSize = new System.Drawing.Size(260, 190);

                ComboBox[] cmb = new ComboBox[columnas.Length];
                for (int i = 0; i < columnas.Length; i++)
                {
                    frm.Controls.Add(new Label { Text = etiquetas[i], Left = 12, Top = 15 + i * 32, Width = 100 });
                    cmb[i] = new ComboBox { Name = "cmb" + columnas[i], Left = 120, Top = 12 + i * 32, Width = 125 };
                    cmb[i].Items.AddRange(tiempos);
                    cmb[i].Text = dt.Rows.Count > 0 ? gf.cNull(dt.Rows[0][columnas[i]]) : "No";
                    frm.Controls.Add(cmb[i]);
                }
                dt.Dispose();

                Button btnAceptar = new Button { Name = "btnAceptar", Text = "Aceptar", Left = 50, Top = 150, DialogResult = DialogResult.OK };
                Button btnCancelar = new Button { Name = "btnCancelar", Text = "Cancelar", Left = 140, Top = 150, DialogResult = DialogResult.Cancel };
                frm.Controls.Add(btnAceptar);
                frm.Controls.Add(btnCancelar);
                frm.AcceptButton = btnAceptar;
                frm.CancelButton = btnCancelar;

                if (frm.ShowDialog() != DialogResult.OK) { return; }

                using (SqlConnection cn = new SqlConnection(ConnectionString))
                using (SqlCommand cmd = new SqlCommand("UPDATE fc_Tiempos SET prods = @prods, existencias = @existencias, notas = @notas, ventas = @ventas, Actualizacion = 0", cn))
                {
                    for (int i = 0; i < columnas.Length; i++)
                    {
                        cmd.Parameters.AddWithValue("@" + columnas[i], cmb[i].Text.Trim());
                    }
                    cn.Open();
                    if (cmd.ExecuteNonQuery() == 0)
                    {
                        cmd.CommandText = "INSERT INTO fc_Tiempos (Actualizacion, prods, existencias, notas, ventas) VALUES (0, @prods, @existencias, @notas, @ventas)";
                        cmd.ExecuteNonQuery();
                    }
                }
            }
        }
    }
}
