/*
 * Holds one product variation row read by ProductosDao.get_Variacion. Every property is Object and
 * starts null, and guid is the key that UpdateDataVariation uses to mark the row.
 */
using System;

namespace FreeCommerce.Models.Bean
{
    public class ProdsVariation
    {
        public Object articulo { get; set; }
        public Object titulo { get; set; }
        public Object opcion { get; set; }
        public Object precio { get; set; }
        public Object peso { get; set; }
        public Object altura { get; set; }
        public Object anchura { get; set; }
        public Object longitud { get; set; }
        public Object observ { get; set; }
        public Object guid { get; set; }
    }
}
