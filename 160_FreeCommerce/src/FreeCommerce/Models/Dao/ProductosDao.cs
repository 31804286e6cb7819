/*
 * Reads product catalog data from SQL Server through sqlServerTools and flags rows with sincwc =
 * 1. Most read methods first fetch SQL text stored in the query table under a fixed name, replace
 * the quoted placeholder 'Key' with the escaped argument, run it, and map result columns by
 * position into beans. A missing stored query makes list methods return an empty list and
 * single-record methods return null. get_all_characterizes_for_Product fills the instance list
 * lsVal, which get_all_At_for_Product then returns, so the two must be called in that order on the
 * same instance.
 */
using System;
using System.Collections.Generic;
using System.Data;
using FreeCommerce.Models.Bean;


namespace FreeCommerce.Models.Dao
{
    public class ProductosDao
    {
        

        
        /// <summary>
        /// Connection helper supplied by the caller; every read and update in this class goes
        /// through it.
        /// </summary>
        private sqlServerTools sql;
        private MyFunctions gf = new MyFunctions();
        /// <summary>
        /// Set to "prods" by the constructor and read only by UpdateData.
        /// </summary>
        private string name_table = "";
        /// <summary>
        /// Collects every option row seen by the latest get_all_characterizes_for_Product call,
        /// whether or not that option was flagged. It is cleared at the start of each such call, so
        /// data from earlier calls does not survive.
        /// </summary>
        private List<ProductosCaracteristicas> lsVal = new List<ProductosCaracteristicas>();

        public ProductosDao(sqlServerTools sql)
        {
            this.sql = sql;
            name_table = "prods";
            
        }

        /// <summary>
        /// Doubles every single quote so the value can sit inside a '...' literal in concatenated
        /// SQL; for example O'Neil becomes O''Neil. A null input returns null, and string
        /// concatenation writes null as nothing, so the literal ends up as ''.
        /// </summary>
        private static string Esc(object value)
        {
            return value?.ToString().Replace("'", "''");
        }


        /// <summary>
        /// Sets sincwc = 1 on every prods row whose articulo equals key. Nothing here checks how
        /// many rows changed, so an unknown key passes silently.
        /// </summary>
        public void UpdateData(String key)
        {
            sql.SQLExec(
                "UPDATE " + name_table + " SET " +
                 "sincwc = 1" +                 
                " WHERE articulo ='" + Esc(key) + "' "
                );
        }

        /// <summary>
        /// Marks tag rows in wcProdEtiquetas by guid, the same value that the get_all_Tags methods
        /// put into EtiquetasBean.guid.
        /// </summary>
        public void UpdateDataT(String key)
        {
            sql.SQLExec(
                "UPDATE wcProdEtiquetas SET " +
                    "sincwc = 1" +
                " WHERE guid ='" + Esc(key) + "' "
                );
        }

        /// <summary>
        /// Marks prodsvariacion rows by guid, the value get_Variacion reads from column 9.
        /// </summary>
        public void UpdateDataVariation(String key)
        {
            sql.SQLExec(
                "UPDATE prodsvariacion SET " +
                    "sincwc = 1" +
                " WHERE guid ='" + Esc(key) + "' "
                );
        }

        /// <summary>
        /// Obtiene todos los productos y se pasan a un Bean
        /// </summary>
        /// <returns>List<ProductosBean></returns>
        public List<ProductosBean> get_all_products()
        {
            // The SQL comes from the sqlcol column of the query row named 'WcProdsAll' rather than
            // from code, and only the first matching row is used. The stored text runs as-is, with
            // no placeholder substitution.
            List<ProductosBean> obj = new List<ProductosBean>();


            DataTable dt = sql.SQLTable("SELECT sqlcol FROM query WHERE query = 'WcProdsAll'");

            String qry = "";
            if (dt.Rows.Count > 0) { qry = dt.Rows[0]["sqlcol"].ToString(); }

            dt.Dispose();


            if (gf.cNull(qry) == "") { return obj; }


          
             

            dt = sql.SQLTable(qry);

            foreach (DataRow row in dt.Rows)
            {

                // Columns are read by position, so the stored SELECT must return at least 14
                // columns in this order, 0 articulo through 13 descrip2. Reordering the stored
                // SELECT shifts values into the wrong properties, and fewer columns make the
                // DataRow indexer throw IndexOutOfRangeException.
                ProductosBean cl = new ProductosBean
                {
                    articulo = gf.cNull(row[0]),
                    descripcion = gf.cNull(row[1]),
                    precio1 = gf.val2(row[2]),
                    existencia = gf.val2(row[3]),
                    promo = gf.val2(row[4]),
                    impuesto = gf.cNull(row[5]),
                    TipoP = gf.cNull(row[6]),
                    status = gf.val3(row[7]),
                    destacado = gf.val3(row[8]),
                    invent = gf.val3(row[9]),
                    peso = gf.val2(row[10]),
                    observ = gf.cNull(row[11]),
                    cVisibilidad = gf.cNull(row[12]),
                    descrip2 = gf.cNull(row[13])
                };
               
                  
                obj.Add(cl);
            }

            dt.Clear();
            dt.Dispose();


            return obj;
        }

        
        /// <summary>
        /// Obtiene el valor de un impuesto
        /// </summary>
        /// <param name="key"></param>
        /// <returns></returns>
        public double valorImpuesto(String key)
        {

            // Returns the valor of the last matching impuestos row, or 0 when none match. For
            // example, a key T1 matching one row with valor 16 returns 16.
            DataTable dt = sql.SQLTable("SELECT valor FROM impuestos WHERE impuesto = '" + Esc(key) + "'");
            double valor = 0;
            foreach (DataRow row in dt.Rows)
            {
                valor = gf.val2(row[0]);
            }

            dt.Dispose();

            return valor;
        }


        /// <summary>
        /// Obtiene  la linea
        /// </summary>
        /// <param name="key"></param>
        /// <returns></returns>
        public List<CategoriasBean> get_all_lines_for_Product(String key)
        {
            // Lists the lines (categories) of one product through the stored query
            // 'WcProdsLineaById'.
            List<CategoriasBean> obj = new List<CategoriasBean>();


            DataTable dt = sql.SQLTable("SELECT sqlcol FROM query WHERE query = 'WcProdsLineaById'");

            String qry = "";
            if (dt.Rows.Count > 0) { qry = dt.Rows[0]["sqlcol"].ToString(); }

            dt.Dispose();


            if (gf.cNull(qry) == "") { return obj; }

            // Only the exact text 'Key', quotes included, is replaced, and every occurrence is
            // replaced. For example, a stored WHERE articulo = 'Key' with key A'1 becomes WHERE
            // articulo = 'A''1'.
            qry = qry.Replace("'Key'", "'" + Esc(key) + "'");

            dt = sql.SQLTable(qry);
            // Writes the row count and each linea to the console as the rows are read.
            Console.WriteLine("Lineas: " + dt.Rows.Count.ToString());
            foreach (DataRow row in dt.Rows)
            {

                Console.WriteLine("Lineas: " + gf.cNull(row[0]) + "-");
                // Only columns 0 and 1 are read, so the remaining CategoriasBean properties stay
                // null.
                CategoriasBean cl = new CategoriasBean
                {
                    linea = gf.cNull(row[0]),
                    descripcion = gf.cNull(row[1])

                };

                obj.Add(cl);
            }

            dt.Dispose();


            return obj;
        }
       

        /// <summary>
        /// Obtiene  las Imagenes
        /// </summary>
        /// <param name="key"></param>
        /// <returns></returns>
        public List<ImagenesBean> get_all_Images_for_Product(String key)
        {
            // Lists a product's images through the stored query 'wcProdsImagen'.
            List<ImagenesBean> obj = new List<ImagenesBean>();


            DataTable dt = sql.SQLTable("SELECT sqlcol FROM query WHERE query = 'wcProdsImagen'");

            String qry = "";
            if (dt.Rows.Count > 0) { qry = dt.Rows[0]["sqlcol"].ToString(); }

            dt.Dispose();


            if (gf.cNull(qry) == "") { return obj; }

            qry = qry.Replace("'Key'", "'" + Esc(key) + "'");

            dt = sql.SQLTable(qry);

            foreach (DataRow row in dt.Rows)
            {

                // Column 1 goes through DateTime.Parse with the current culture. A DBNull date
                // turns into an empty string, which throws FormatException and abandons the whole
                // list.
                ImagenesBean cl = new ImagenesBean
                {
                    idImagen = gf.val3(row[0]),
                    fecha = DateTime.Parse(row[1].ToString()),
                    ruta = gf.cNull(row[2]),
                    nombre = gf.cNull(row[3])

                };

                obj.Add(cl);
            }

            dt.Dispose();


            return obj;
        }

        /// <summary>
        /// Returns the live lsVal list, not a copy, so the next get_all_characterizes_for_Product
        /// call also empties any reference a caller kept.
        /// </summary>
        public List<ProductosCaracteristicas> get_all_At_for_Product()
        {
            return this.lsVal;
        }

        /// <summary>
        /// Obtiene las Caracteristicas(Variantes) de un articulo
        /// </summary>
        /// <param name="key"></param>
        /// <returns></returns>
        public List<ProductosCaracteristicas> get_all_characterizes_for_Product(String key)
        {
            // Builds a product's characteristics from two stored queries: 'wcProdsCaracteristicas'
            // lists the characteristics, and 'wcProdsCaracteristicas2' lists the options of one
            // characteristic.
            List <string> ls = new List<string>();
            // Cleared before any early return, so a run that stops early leaves
            // get_all_At_for_Product with an empty list.
            this.lsVal.Clear();

            List<ProductosCaracteristicas> obj = new List<ProductosCaracteristicas>();


            DataTable dt = sql.SQLTable("SELECT sqlcol FROM query WHERE query = 'wcProdsCaracteristicas'");



            String qry = "";
            String qry1 = "";
            String qry2 = "";
            if (dt.Rows.Count > 0) { qry = dt.Rows[0]["sqlcol"].ToString(); }

            dt.Dispose();


            if (gf.cNull(qry) == "") { return obj; }




            qry = qry.Replace("'Key'", "'" + Esc(key) + "'");


           

            dt = sql.SQLTable(qry);

            // The option query text is fetched only after the characteristic query has already
            // run.
            DataTable dt2 = sql.SQLTable("SELECT sqlcol FROM query WHERE query = 'wcProdsCaracteristicas2'");
            
            if (dt2.Rows.Count > 0) { qry1 = dt2.Rows[0]["sqlcol"].ToString(); }

            dt2.Dispose();


            // Without option SQL, the method returns an empty list even if characteristics were
            // found.
            if (gf.cNull(qry1) == "") { return obj; }

            // 'Key' is substituted once here; qry1 keeps its 'Key1' placeholder as a template for
            // the loop.
            qry1 = qry1.Replace("'Key'", "'" + Esc(key) + "'");


            foreach (DataRow row in dt.Rows)
            {
                

                // obtenemos los datos de cada caracteristica si la desea el usuario
                //-----------------------------------------------------------------
                qry2 = qry1.Replace("'Key1'", "'" + Esc(gf.cNull(row[0])) + "'");
                
                // Each characteristic row gets its own copy, qry2, with 'Key1' set to that
                // characteristic's name from column 0, so qry1 stays reusable. This issues one
                // query per characteristic.
                DataTable dt1 = sql.SQLTable(qry2);

              

                // A new list for each characteristic, so every grouped entry owns its options and
                // does not share them with the next one.
                ls = new List<string>();
             
                
                foreach (DataRow row1 in dt1.Rows)
                {

                    // Only options whose column 1 equals 1 go into the grouped entry, while every
                    // option, flagged or not, is added to lsVal below.
                    if (gf.val3(row1[1]) == 1)
                    {
                        ls.Add(gf.cNull(row1[0]));
                    }

                    this.lsVal.Add(new ProductosCaracteristicas
                    {
                        caracteristica = gf.cNull(row[0]),
                        opcion = gf.cNull(row1[0]),
                        general = gf.val3(row1[2]) // 0- variante , 1 especificacion
                    });

                }


                // A characteristic with no flagged option is left out of the returned list, but
                // its options stay in lsVal. For example, Color with Red flagged 1 and Blue
                // flagged 0 returns opciones [Red], while lsVal gets both Red and Blue.
                if (ls.Count > 0)
                {
                    // Grouped entries are always visible = true with general = 0. posision comes
                    // from column 1 and variacion from column 2.
                    ProductosCaracteristicas cl = new ProductosCaracteristicas
                    {
                        caracteristica = gf.cNull(row[0]),
                        opciones = ls,
                        posision = gf.val3(row[1]),
                        visible = true,
                        variacion = gf.val_TF(row[2]),
                        general = 0
                    };
                    obj.Add(cl);
                }


                dt1.Dispose();

            }

            dt.Dispose();


            return obj;
        }

        /// <summary>
        /// Uses the same 14-column positional mapping as get_all_products, but reads the stored
        /// query 'WcProdsRealTime'.
        /// </summary>
        public List<ProductosBean> get_all_products_sincwe_real_time()
        {
            List<ProductosBean> obj = new List<ProductosBean>();


            DataTable dt = sql.SQLTable("SELECT sqlcol FROM query WHERE query = 'WcProdsRealTime'");

            String qry = "";
            if (dt.Rows.Count > 0) { qry = dt.Rows[0]["sqlcol"].ToString(); }

            dt.Dispose();


            if (gf.cNull(qry) == "") { return obj; }





            dt = sql.SQLTable(qry);

            foreach (DataRow row in dt.Rows)
            {

                ProductosBean cl = new ProductosBean
                {
                    articulo = gf.cNull(row[0]),
                    descripcion = gf.cNull(row[1]),
                    precio1 = gf.val2(row[2]),
                    existencia = gf.val2(row[3]),
                    promo = gf.val2(row[4]),
                    impuesto = gf.cNull(row[5]),
                    TipoP = gf.cNull(row[6]),
                    status = gf.val3(row[7]),
                    destacado = gf.val3(row[8]),
                    invent = gf.val3(row[9]),
                    peso = gf.val2(row[10]),
                    observ = gf.cNull(row[11]),
                    cVisibilidad = gf.cNull(row[12]),
                    descrip2 = gf.cNull(row[13])
                };

                obj.Add(cl);
            }

            dt.Dispose();

            return obj;
        }



        /// <summary>
        /// Obtiene las etiquetas de un articulo y se pasan a un Bean
        /// </summary>
        /// <returns>List<EtiquetasBean></returns>
        public List<EtiquetasBean> get_all_Tags_for_Product(String key)
        {
            // Lists a product's tags through the stored query 'WcProdEtiquetas'.
            List<EtiquetasBean> obj = new List<EtiquetasBean>();


            DataTable dt = sql.SQLTable("SELECT sqlcol FROM query WHERE query = 'WcProdEtiquetas'");

            String qry = "";
            if (dt.Rows.Count > 0) { qry = dt.Rows[0]["sqlcol"].ToString(); }

            dt.Dispose();


            if (gf.cNull(qry) == "") { return obj; }



            qry = qry.Replace("'Key'", "'" + Esc(key) + "'");

            dt = sql.SQLTable(qry);


            foreach (DataRow row in dt.Rows)
            {

                // This stored query puts guid first (column 0), then nombre and descrip.
                // get_all_Tags expects guid last.
                EtiquetasBean cl = new EtiquetasBean
                {
                    nombre = gf.cNull(row[1]),
                    descrip = gf.cNull(row[2]),
                    guid = gf.cNull(row[0])
                };

                obj.Add(cl);
            }

            dt.Dispose();


            return obj;
        }

        /// <summary>
        /// Obtiene todas las etiquetas y se pasan a un Bean
        /// </summary>
        /// <returns>List<EtiquetasBean></returns>
        public List<EtiquetasBean> get_all_Tags()
        {
            // Lists all tags through 'wcProdEtiquetasAll' with no key substitution.
            List<EtiquetasBean> obj = new List<EtiquetasBean>();


            DataTable dt = sql.SQLTable("SELECT sqlcol FROM query WHERE query = 'wcProdEtiquetasAll'");

            String qry = "";
            if (dt.Rows.Count > 0) { qry = dt.Rows[0]["sqlcol"].ToString(); }

            dt.Dispose();


            if (gf.cNull(qry) == "") { return obj; }

          
            dt = sql.SQLTable(qry);

            foreach (DataRow row in dt.Rows)
            {

                // Here the order is nombre, descrip, guid, unlike get_all_Tags_for_Product.
                EtiquetasBean cl = new EtiquetasBean
                {
                    nombre = gf.cNull(row[0]),
                    descrip = gf.cNull(row[1]),
                    guid = gf.cNull(row[2])
                };

                obj.Add(cl);
            }

            dt.Dispose();


            return obj;
        }

        /// <summary>
        /// Este script obtiene los datos del articulo por ID (articulo o codigo)
        /// </summary>
        /// <param name="key"></param>
        /// <returns></returns>
        public ProductosBean get_by_id(String key)
        {
            // Returns null, not an empty bean, when the stored query 'WcProdsById' is missing or
            // finds no row, so callers must check for null.
            ProductosBean empty = new ProductosBean();


            DataTable dt = sql.SQLTable("SELECT sqlcol FROM query WHERE query = 'WcProdsById'");

            String qry = "";
            if (dt.Rows.Count > 0) { qry = dt.Rows[0]["sqlcol"].ToString(); }

            dt.Dispose();


            if (gf.cNull(qry) == "") { return null; }

            qry = qry.Replace("'Key'", "'" + Esc(key) + "'");

            dt = sql.SQLTable(qry);

            if (dt.Rows.Count == 0) { return null; }


            foreach (DataRow row in dt.Rows)
            {

                // Each row overwrites the previous bean, so when several rows match, only the last
                // one's values are returned. Columns are read as 0 articulo, 1 descripcion, 2
                // precio1, 3 existencia, 4 impuesto, 5 costo_u, 6 status.
                empty = new ProductosBean
                {
                    articulo = gf.cNull(row[0]),
                    descripcion = gf.cNull(row[1]),
                    precio1 = gf.val2(row[2]),
                    existencia = gf.val2(row[3]),
                    impuesto = gf.cNull(row[4]),
                    costo_u = gf.val2(row[5]),
                    status = gf.val3(row[6]),
                };

            }
            dt.Dispose();


            return empty;

        }


        /// <summary>
        /// Sets sincwc = 1 on every movsinv row for the given articulo.
        /// </summary>
        public void updateTimeReal(String key)
        {
            sql.SQLExec(
             "UPDATE movsinv SET " +
                 "sincwc = 1" +
             " WHERE articulo ='" + Esc(key) + "' "
             );
        }



        /// <summary>
        /// Este script obtiene los datos del articulo por ID (articulo o codigo)
        /// </summary>
        /// <param name="key"></param>
        /// <returns></returns>
        public ProductosBean get_existencias(String key)
        {
            // Reads stock for one product through 'WcProdsExistencia' and returns null when there
            // is no stored query or no row.
            ProductosBean empty = new ProductosBean();


            DataTable dt = sql.SQLTable("SELECT sqlcol FROM query WHERE query = 'WcProdsExistencia'");

            String qry = "";
            if (dt.Rows.Count > 0) { qry = dt.Rows[0]["sqlcol"].ToString(); }

            dt.Dispose();


            if (gf.cNull(qry) == "") { return null; }

            qry = qry.Replace("'Key'", "'" + Esc(key) + "'");

            dt = sql.SQLTable(qry);

            dt = sql.SQLTable(qry);

            if (dt.Rows.Count == 0) { return null; }


            foreach (DataRow row in dt.Rows)
            {

                // The column order differs from get_by_id: 0 articulo, 1 existencia, 2 precio1, 3
                // descripcion, 4 status. When several rows match, the last one wins.
                empty = new ProductosBean
                {
                    articulo = gf.cNull(row[0]),
                    existencia = gf.val2(row[1]),
                    precio1 = gf.val2(row[2]),
                    descripcion = gf.cNull(row[3]),
                    status = gf.val3(row[4]),
                    
                };

            }
            dt.Dispose();


            return empty;

        }

        /// <summary>
        /// Obtiene las Variaciones de un articulo
        /// </summary>
        /// <param name="key"></param>
        /// <returns></returns>
        public List<ProdsVariation> get_Variacion(String key)
        {
            // Lists a product's variations through the stored query 'WcProdsVariacion', returning
            // an empty list when that query is missing.
            List<ProdsVariation> obj = new List<ProdsVariation>();


            DataTable dt = sql.SQLTable("SELECT sqlcol FROM query WHERE query = 'WcProdsVariacion'");


            String qry = "";
            if (dt.Rows.Count > 0) { qry = dt.Rows[0]["sqlcol"].ToString(); }

            dt.Dispose();


            if (gf.cNull(qry) == "") { return obj; }

            qry = qry.Replace("'Key'", "'" + Esc(key) + "'");



            dt = sql.SQLTable(qry);

           

            foreach (DataRow row in dt.Rows)
            {
                // longitud is read from column 6 and anchura from column 7, which is not the order
                // the properties are declared in. Column 9 supplies the guid that
                // UpdateDataVariation matches.
                ProdsVariation cl = new ProdsVariation
                {
                    articulo = gf.cNull(row[0]),
                    titulo = gf.cNull(row[1]),
                    opcion = gf.cNull(row[2]),
                    precio = gf.val2(row[3]),
                    peso = gf.cNull(row[4]),
                    altura = gf.cNull(row[5]),
                    longitud = gf.cNull(row[6]),
                    anchura = gf.cNull(row[7]),
                    observ = gf.cNull(row[8]),
                    guid = gf.cNull(row[9])
                };
                obj.Add(cl);
            }



            dt.Dispose();

            return obj;
        }
    }
}
