/*
 * Writes and checks sales headers in the ventas table for one VentasBean supplied at construction.
 * InsertData and UpdateData build SQL by concatenating the bean's values, each escaped by Esc and
 * wrapped in quotes. record_exist uses a stored query to tell whether the bean's orden is already
 * recorded. ventaActual reports the highest venta number and Obtienealmacen reads a warehouse
 * number from the query table. Every method that reads the bean reads the same instance, so
 * changing its properties between calls changes what the next statement writes.
 */
using System;
using System.Data;
using FreeCommerce.Models.Bean;

namespace FreeCommerce.Models.Dao
{
    public class VentasDao
    {
        /// <summary>
        /// The single sale that InsertData, record_exist and UpdateData read; it is only assigned
        /// in the constructor.
        /// </summary>
        private VentasBean ventasBean;
 

        private sqlServerTools sql;
        private MyFunctions gf = new MyFunctions();
        private string name_table = "";

        public VentasDao(sqlServerTools sql,VentasBean ventasBean)
        {
            this.sql = sql;
            name_table = "ventas";
            this.ventasBean = ventasBean;

            
        }

        /// <summary>
        /// Doubles single quotes for use inside '...' literals. A null property yields null, which
        /// concatenation writes as nothing, so it is stored as ''.
        /// </summary>
        private static string Esc(object value)
        {
            return value?.ToString().Replace("'", "''");
        }

        /// <summary>
        /// The column list and the VALUES list must stay in the same order, since values are
        /// matched by position. F_EMISION, F_VENC, USUFECHA and fechacierre go in through
        /// ToString() without Esc, and sincwc is written as an unquoted literal 1. venta is not in
        /// the column list.
        /// </summary>
        public void InsertData()
        {
            sql.SQLExec(
                "INSERT INTO " + name_table +

                " ( ocupado, tipo_doc, serieDocumento, no_referen, f_emision, " +
                "f_venc, cliente, vend, importe, descuento, impuesto, precio, " +
                "costo, almacen, estado, tipo_cam, moneda, desc1, desc2, " +
                "desc3, desc4, desc5, datos, enfac, cierre, cierretienda, usuario, usufecha, " +
                "usuhora, relacion,  aplicardes, exportado, pago1, pago2, concepto1, " +
                "concepto2, pago3, comision, caja, corte, estacion, interes, " +
                "redondeo, ticket, sucremota, iespecial, pago4, fechacierre, " +
                "businessintelligence, cambioDeEstado , online, orden, donativo, estatusWC,sincwc,observ1 ) " +

                "VALUES ('" +
                    Esc(ventasBean.OCUPADO) + "', '" + Esc(ventasBean.TIPO_DOC) + "', '" + Esc(ventasBean.serieDocumento) + "', '" +
                    Esc(ventasBean.NO_REFEREN) + "', '" + ventasBean.F_EMISION.ToString() + "', '" +
                    ventasBean.F_VENC.ToString() + "', '" + Esc(ventasBean.CLIENTE) + "', '" + Esc(ventasBean.VEND) + "', '" +
                    Esc(ventasBean.IMPORTE) + "', '" + Esc(ventasBean.DESCUENTO) + "', '" + Esc(ventasBean.IMPUESTO) + "', '" +
                    Esc(ventasBean.PRECIO) + "', '" + Esc(ventasBean.COSTO) + "', '" + Esc(ventasBean.ALMACEN) + "', '" +
                    Esc(ventasBean.ESTADO) + "', '" + Esc(ventasBean.TIPO_CAM) + "', '" + Esc(ventasBean.MONEDA) + "', '" +
                    Esc(ventasBean.DESC1) + "', '" + Esc(ventasBean.DESC2) + "', '" + Esc(ventasBean.DESC3) + "', '" +
                    Esc(ventasBean.DESC4) + "', '" + Esc(ventasBean.DESC5) + "', '" + Esc(ventasBean.DATOS) + "', '" +
                    Esc(ventasBean.ENFAC) + "', '" + Esc(ventasBean.CIERRE) + "', '" + Esc(ventasBean.cierretienda) + "', '" +
                    Esc(ventasBean.USUARIO) + "', '" + ventasBean.USUFECHA.ToString() + "', '" + Esc(ventasBean.USUHORA) + "', '" +
                    Esc(ventasBean.Relacion) + "', '" + Esc(ventasBean.AplicarDes) + "', '" + Esc(ventasBean.Exportado) + "', '" +
                    Esc(ventasBean.Pago1) + "', '" + Esc(ventasBean.Pago2) + "', '" + Esc(ventasBean.Concepto1) + "', '" +
                    Esc(ventasBean.Concepto2) + "', '" + Esc(ventasBean.Pago3) + "', '" + Esc(ventasBean.Comision) + "', '" +
                    Esc(ventasBean.Caja) + "', '" + Esc(ventasBean.Corte) + "', '" + Esc(ventasBean.estacion) + "', '" +
                    Esc(ventasBean.interes) + "', '" + Esc(ventasBean.redondeo) + "', '" + Esc(ventasBean.Ticket) + "', '" +
                    Esc(ventasBean.sucremota) + "', '" + Esc(ventasBean.iespecial) + "', '" + Esc(ventasBean.pago4) + "', '" +
                    ventasBean.fechacierre.ToString() + "', '" + Esc(ventasBean.businessintelligence) + "', '" + Esc(ventasBean.cambioDeEstado) + "', '" +
                    Esc(ventasBean.online) + "', '" + Esc(ventasBean.orden) + "', '" + Esc(ventasBean.donativo) + "','" + Esc(ventasBean.estatusWc)+ "',1,'" + 
                    Esc(ventasBean.OBSERV)+"')");
        }


        /// <summary>
        /// The stored 'WcVentasOrden' text must contain 'orden' in quotes, which is replaced by the
        /// escaped ventasBean.orden. The method returns true when the query yields any row, and
        /// false when it yields none or the stored query is missing.
        /// </summary>
        public bool record_exist()
        {

            DataTable dt = sql.SQLTable("SELECT sqlcol FROM query WHERE query = 'WcVentasOrden'");

            String qry = "";
            if (dt.Rows.Count > 0) { qry = dt.Rows[0]["sqlcol"].ToString(); }

            dt.Dispose();


            if (gf.cNull(qry) == "") { return false; }

            qry = qry.Replace("'orden'", "'" + Esc(ventasBean.orden)+ "'");



          
            dt = sql.SQLTable(qry);

            dt = sql.SQLTable(qry);

            if (dt.Rows.Count == 0) { return false; }

            dt.Dispose();

            return true;

        }


        /// <summary>
        /// key is the venta number of the row to change. OBSERV must not be null, because
        /// OBSERV.ToString() on null throws NullReferenceException. A blank OBSERV leaves observ1
        /// untouched; otherwise its trimmed text is written, so "  nota " is stored as 'nota'.
        /// </summary>
        public void UpdateData(String key)
        {
            if (ventasBean.OBSERV.ToString().Trim() == "")
            {

                sql.SQLExec(
                                "UPDATE " + name_table + " SET " +
                                 "importe ='" + Esc(ventasBean.IMPORTE) + "',  " +
                                 "impuesto ='" + Esc(ventasBean.IMPUESTO) + "' " +
                                " WHERE venta ='" + Esc(key) + "' "
                                );


            } else
            {
                sql.SQLExec(
                                "UPDATE " + name_table + " SET " +
                                 "importe ='" + Esc(ventasBean.IMPORTE) + "', " +
                                 "observ1 = '" + Esc(ventasBean.OBSERV.ToString().Trim()) + "', " +
                                 "impuesto ='" + Esc(ventasBean.IMPUESTO) + "' " +
                                " WHERE venta ='" + Esc(key) + "' "
                                );
            }

           
        }

        /// <summary>
        /// IsNull(Max(venta),0) gives 0 for an empty table; for example, ventas numbered 1 through
        /// 41 yields 41. The number is only read here, and nothing reserves it.
        /// </summary>
        public int ventaActual()
        {
            int ventA = 0;

            DataTable dt = sql.SQLTable(
               "SELECT IsNull(Max(venta),0) FROM " + name_table);



            if (dt.Rows.Count > 0) { ventA = gf.val3(dt.Rows[0][0].ToString()); }

            dt.Dispose();


            return ventA;

        }


        /// <summary>
        /// Unlike the other lookups, the sqlcol text of 'wcAlmacen' is itself converted to the
        /// warehouse number instead of being run as a query. The result stays 1 when that row is
        /// absent.
        /// </summary>
        public int Obtienealmacen()
        {
            int alm = 1;

            DataTable dt = sql.SQLTable(
               "SELECT sqlcol FROM query WHERE Query = 'wcAlmacen'");



            if (dt.Rows.Count > 0) { alm = gf.val3(dt.Rows[0][0].ToString()); }

            dt.Dispose();


            return alm;
        }
    }
}
