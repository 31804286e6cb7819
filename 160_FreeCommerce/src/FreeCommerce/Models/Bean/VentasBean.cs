/*
 * Holds one record as a flat set of 125 public auto-properties in VentasBean, each typed object,
 * with no logic, validation or constructor of its own. Because every property is object, a new
 * instance has all of them null. Any value stored keeps its runtime type, with value types boxed,
 * so a reader must know or test that type before using it. Nothing in the class ties properties
 * together, so any agreement between fields such as PRECIO, COSTO, IMPORTE and DESCUENTO is up to
 * the code that fills and reads the object.
 */
namespace FreeCommerce.Models.Bean
{
    public class VentasBean
    {
        /// <summary>
        /// Reading a value back as a number needs a conversion. If VENTA holds a boxed int 42,
        /// (long)VENTA throws InvalidCastException because unboxing needs the exact type, while
        /// Convert.ToInt64(VENTA) gives 42. If VENTA is still null, the cast throws
        /// NullReferenceException and Convert.ToInt64 gives 0.
        /// </summary>
        public object VENTA { get; set; }
        public object OCUPADO { get; set; }
        public object TIPO_DOC { get; set; }
        public object serieDocumento { get; set; }
        public object NO_REFEREN { get; set; }
        public object F_EMISION { get; set; }
        public object F_VENC { get; set; }
        public object CLIENTE { get; set; }
        public object VEND { get; set; }
        /// <summary>
        /// Using == on these object properties compares references, not values. If two records each
        /// hold a separately boxed 10.5m in IMPORTE, a.IMPORTE == b.IMPORTE is false, while
        /// object.Equals(a.IMPORTE, b.IMPORTE) is true.
        /// </summary>
        public object IMPORTE { get; set; }
        public object DESCUENTO { get; set; }
        public object IMPUESTO { get; set; }
        public object PRECIO { get; set; }
        public object COSTO { get; set; }
        public object ALMACEN { get; set; }
        public object ESTADO { get; set; }
        public object OBSERV { get; set; }
        public object TIPO_CAM { get; set; }
        public object MONEDA { get; set; }
        /// <summary>
        /// DESC1 to DESC5 are five separate properties rather than an array, so code that totals or
        /// loops over them has to name each one.
        /// </summary>
        public object DESC1 { get; set; }
        public object DESC2 { get; set; }
        public object DESC3 { get; set; }
        public object DESC4 { get; set; }
        public object DESC5 { get; set; }
        public object DATOS { get; set; }
        public object ENFAC { get; set; }
        public object VENTAREF { get; set; }
        public object CIERRE { get; set; }
        public object cierretienda { get; set; }
        public object DESGLOSE { get; set; }
        public object COBRANZA { get; set; }
        public object USUARIO { get; set; }
        public object USUFECHA { get; set; }
        public object USUHORA { get; set; }
        public object AUTO { get; set; }
        public object Relacion { get; set; }
        public object PEDCLI { get; set; }
        public object PEMB { get; set; }
        public object DATEMB { get; set; }
        public object AplicarDes { get; set; }
        public object TipoVenta { get; set; }
        public object Exportado { get; set; }
        public object SUCURSAL { get; set; }
        public object VentaSuc { get; set; }
        /// <summary>
        /// Pago1 to Pago3 and Concepto1 to Concepto3 start with a capital, while pago4 and
        /// concepto4 further down start lowercase. C# names are case-sensitive, so code that looks
        /// these properties up by name must match each spelling exactly.
        /// </summary>
        public object Pago1 { get; set; }
        public object Pago2 { get; set; }
        public object Concepto1 { get; set; }
        public object Concepto2 { get; set; }
        public object Pago3 { get; set; }
        public object Concepto3 { get; set; }
        public object Comision { get; set; }
        public object VentaOrigen { get; set; }
        public object Diario { get; set; }
        public object Caja { get; set; }
        public object OrigenDev { get; set; }
        public object Corte { get; set; }
        public object Impreso { get; set; }
        public object BANCO { get; set; }
        public object NumeroCheque { get; set; }
        public object estacion { get; set; }
        public object interes { get; set; }
        public object redondeo { get; set; }
        public object Ticket { get; set; }
        public object importar { get; set; }
        public object sucremota { get; set; }
        public object ventaremota { get; set; }
        public object comodin { get; set; }
        public object iespecial { get; set; }
        public object nodesglosedetalle { get; set; }
        public object Transporte { get; set; }
        public object Repartidor { get; set; }
        public object horasalida { get; set; }
        public object horaregreso { get; set; }
        public object comisiontel { get; set; }
        public object verificado { get; set; }
        public object donativo { get; set; }
        public object pagado { get; set; }
        public object comisionvendedor { get; set; }
        /// <summary>
        /// comodin1 to comodin4 are independent of each other and of the unnumbered comodin above;
        /// setting one leaves the others unchanged.
        /// </summary>
        public object comodin1 { get; set; }
        public object comodin2 { get; set; }
        public object comodin3 { get; set; }
        public object comodin4 { get; set; }
        public object pago4 { get; set; }
        public object concepto4 { get; set; }
        public object pregunta1 { get; set; }
        public object pregunta2 { get; set; }
        public object pregunta3 { get; set; }
        public object pregunta4 { get; set; }
        public object pregunta5 { get; set; }
        public object fechacierre { get; set; }
        public object businessintelligence { get; set; }
        public object SSMA_TimeStamp { get; set; }
        public object pedido { get; set; }
        public object cambioDeEstado { get; set; }
        public object placas { get; set; }
        public object kilometraje { get; set; }
        public object color { get; set; }
        public object serie { get; set; }
        public object motor { get; set; }
        public object tipo { get; set; }
        public object marca { get; set; }
        public object modelo { get; set; }
        public object horaentrega { get; set; }
        public object propina { get; set; }
        public object paraconcentrador { get; set; }
        public object FE_Emitir { get; set; }
        public object FE_Fecha { get; set; }
        public object FE_Serie { get; set; }
        public object FE_Folio { get; set; }
        public object FE_Status { get; set; }
        public object facturaelectronica { get; set; }
        public object facturado { get; set; }
        public object seriefactura { get; set; }
        public object foliofactura { get; set; }
        public object archivoFE { get; set; }
        public object tocken { get; set; }
        public object noAprobacion { get; set; }
        public object importeletra { get; set; }
        public object foliocaducidad { get; set; }
        public object pedimentos { get; set; }
        /// <summary>
        /// UUID and ComprobanteXML are plain object properties too, so nothing here checks the
        /// format, type or length of what is stored in them.
        /// </summary>
        public object UUID { get; set; }
        public object ComprobanteXML { get; set; }
        public object online { get; set; }
        public object orden { get; set; }
        public object estatusWc { get; set; }
    }
}
