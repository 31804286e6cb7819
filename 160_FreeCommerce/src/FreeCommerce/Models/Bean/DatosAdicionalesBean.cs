/*
 * Groups a cliente key with name, company, address fields and an orden value; every property is
 * Object, so any type fits and each starts null.
 */
using System;

namespace FreeCommerce.Models.Bean
{
    public class DatosAdicionalesBean
    {
        public Object cliente { get; set; }
        public Object nombre { get; set; }
        public Object compania { get; set; }
        public Object direccion { get; set; }
        public Object ciudad { get; set; }
        public Object estado { get; set; }
        public Object cp { get; set; }
        public Object orden { get; set; }
    }
}
