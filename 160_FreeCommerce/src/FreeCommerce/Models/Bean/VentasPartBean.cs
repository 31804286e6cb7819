/*
 * Holds one record as 42 public auto-properties in VentasPartBean, all typed object, all null on a
 * new instance, and with no behavior of its own. Several names also appear in VentasBean, such as
 * VENTA, TIPO_DOC, serieDocumento, NO_REFEREN, ALMACEN and SSMA_TimeStamp, but nothing in either
 * class links one object to another.
 */
namespace FreeCommerce.Models.Bean
{
    public class VentasPartBean
    {
        public object VENTA { get; set; }
        public object TIPO_DOC { get; set; }
        public object serieDocumento { get; set; }
        public object NO_REFEREN { get; set; }
        public object ARTICULO { get; set; }
        public object CANTIDAD { get; set; }
        public object PRECIO { get; set; }
        public object COSTO { get; set; }
        public object DESCUENTO { get; set; }
        public object IMPUESTO { get; set; }
        public object OBSERV { get; set; }
        public object PARTIDA { get; set; }
        public object ID_SALIDA { get; set; }
        public object Usuario { get; set; }
        public object UsuFecha { get; set; }
        public object UsuHora { get; set; }
        public object ALMACEN { get; set; }
        public object LISTA { get; set; }
        public object Clave { get; set; }
        public object PRCANTIDAD { get; set; }
        public object PRDESCRIP { get; set; }
        /// <summary>
        /// estado, importe and Usuario here differ only in case from ESTADO, IMPORTE and USUARIO in
        /// VentasBean. C# names are case-sensitive, so code that maps between the two classes by
        /// name must allow for that.
        /// </summary>
        public object estado { get; set; }
        public object PrecioBase { get; set; }
        public object Autorizado { get; set; }
        public object Caja { get; set; }
        public object Devolucion { get; set; }
        public object DevConf { get; set; }
        public object ID_entrada { get; set; }
        public object Invent { get; set; }
        public object importe { get; set; }
        public object kit { get; set; }
        public object costo_u { get; set; }
        public object iespecial { get; set; }
        public object puntadas { get; set; }
        public object colores { get; set; }
        public object verificado { get; set; }
        public object donativo { get; set; }
        public object A01 { get; set; }
        public object peso { get; set; }
        public object lote { get; set; }
        public object SSMA_TimeStamp { get; set; }
        public object iepslitro { get; set; }

    }
}
