/*
 * Holds one customer record as a flat set of properties, each typed Object so it accepts any
 * value, from numbers to text or DBNull. No property has an initializer, so a new instance has
 * every property null until a caller sets it. The class neither converts nor validates values, so
 * readers must cast each property to the type they expect.
 */
using System;

namespace FreeCommerce.Models.Bean
{
    /// <summary>
    /// Property names keep their mixed casing, such as CLIENTE next to bloqueado; C# member names
    /// are case-sensitive, so code that sets them must use the exact casing shown.
    /// </summary>
    public class ClientesBean
    {
        public Object CLIENTE { get; set; }
        public Object NOMBRE { get; set; }
        public Object CALLE { get; set; }
        public Object NUMERO { get; set; }
        public Object COLONIA { get; set; }
        public Object POBLA { get; set; }
        public Object CIUDAD { get; set; }
        public Object ESTADO { get; set; }
        public Object PAIS { get; set; }
        public Object TELEFONO { get; set; }
        public Object DIAS { get; set; }
        public Object CREDITO { get; set; }
        public Object DESC1 { get; set; }
        public Object DESC2 { get; set; }
        public Object DESC3 { get; set; }
        public Object DESC4 { get; set; }
        public Object DESC5 { get; set; }
        public Object RFC { get; set; }
        public Object TIPO { get; set; }
        public Object CONTACTO { get; set; }
        public Object COBRADOR { get; set; }
        public Object VEND { get; set; }
        public Object PRECIO { get; set; }
        public Object CP { get; set; }
        public Object PROSPECT { get; set; }
        public Object REVISION { get; set; }
        public Object OBSERV { get; set; }
        public Object ZONA { get; set; }
        public Object CORREO { get; set; }
        public Object URL { get; set; }
        public Object SALDO { get; set; }
        public Object USUARIO { get; set; }
        public Object USUHORA { get; set; }
        public Object USUFECHA { get; set; }
        public Object PROVEEDOR { get; set; }
        public Object CURB { get; set; }
        public Object CORTE { get; set; }
        public Object COBRO { get; set; }
        public Object CONCEPTO { get; set; }
        public Object INGRESO { get; set; }
        public Object bloqueado { get; set; }
        public Object claveweb { get; set; }
        public Object emailcobranza { get; set; }
        public Object embarcar { get; set; }
        public Object foto { get; set; }
        public Object puntos { get; set; }
        public Object recomendado { get; set; }
        public Object comision { get; set; }
        public Object nuevo { get; set; }
        public Object SSMA_TimeStamp { get; set; }
        public Object localidad { get; set; }
        public Object numerointerior { get; set; }
        public Object numeroexterior { get; set; }
        public Object id { get; set; }
        /// <summary>
        /// This parameterless constructor sets nothing, so object-initializer syntax such as new
        /// ClientesBean { NOMBRE = ... } works and every property starts null.
        /// </summary>
        public ClientesBean() { }
    }
}
