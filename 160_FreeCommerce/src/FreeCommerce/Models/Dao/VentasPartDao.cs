/*
 * Inserts one sale line into partvta from the VentasPartBean given at construction, concatenating
 * the bean's escaped values into a single INSERT statement.
 */
using System;
using FreeCommerce.Models.Bean;


namespace FreeCommerce.Models.Dao
{
    public class VentasPartDao
    {
        /// <summary>
        /// Public, so callers can edit or replace the line between InsertData calls; each call
        /// inserts whatever the field holds at that moment.
        /// </summary>
        public VentasPartBean partidasBean;

        private sqlServerTools sql;
        private MyFunctions gf = new MyFunctions();
        private string name_table = "";

        public VentasPartDao(sqlServerTools sql , VentasPartBean partidasBean)
        {
            this.sql = sql;
            name_table = "partvta";
            this.partidasBean = partidasBean;

           

        }

        private static string Esc(object value)
        {
            return value?.ToString().Replace("'", "''");
        }
        

        /// <summary>
        /// Every value except UsuFecha passes through Esc and is single-quoted, including
        /// numeric-looking ones such as CANTIDAD and PRECIO. UsuFecha goes in through ToString()
        /// alone. A null property becomes '', and the column and value lists must keep the same
        /// order.
        /// </summary>
        public void InsertData()
        {
            sql.SQLExec(
                "INSERT INTO " + name_table+ " (venta, tipo_doc, serieDocumento, no_referen, " +
                "articulo,  cantidad, precio, costo, descuento, impuesto,  observ, partida, " +
                " usuario, usufecha,  usuhora, almacen, lista, prcantidad, estado, " +
                " precioBase, caja, invent, costo_u" +
                ") VALUES ('" + 
                Esc(partidasBean.VENTA) + "', '" + Esc(partidasBean.TIPO_DOC) + "', '" +
                Esc(partidasBean.serieDocumento) + "', '" + Esc(partidasBean.NO_REFEREN) + "', '" +
                Esc(partidasBean.ARTICULO) + "', " +

                "'" + Esc(partidasBean.CANTIDAD) + "', '" + Esc(partidasBean.PRECIO) + "', '" +
                Esc(partidasBean.COSTO) + "', '" + Esc(partidasBean.DESCUENTO) + "', '" +
                Esc(partidasBean.IMPUESTO) + "', '" + Esc(partidasBean.OBSERV) + "', '" +
                Esc(partidasBean.PARTIDA) + "', '" + Esc(partidasBean.Usuario) + "', '" +
                partidasBean.UsuFecha.ToString() + "',  " +

                "'" + Esc(partidasBean.UsuHora) + "', '" + Esc(partidasBean.ALMACEN) + "', '" +
                Esc(partidasBean.LISTA) + "', '" + Esc(partidasBean.PRCANTIDAD) + "', '" +
                Esc(partidasBean.estado) + "', '" + Esc(partidasBean.PrecioBase) + "', '" +
                Esc(partidasBean.Caja) + "', '" + Esc(partidasBean.Invent) + "', '" +
                Esc(partidasBean.costo_u) + "')");
        }
    }
}
