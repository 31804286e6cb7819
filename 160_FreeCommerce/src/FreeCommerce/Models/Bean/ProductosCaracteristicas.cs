/*
 * Describes a product characteristic in two shapes built by ProductosDao: single-option entries
 * that use opcion and general, and grouped entries that use opciones, posision, visible and
 * variacion.
 */
using System.Collections.Generic;

namespace FreeCommerce.Models.Bean
{
    public class ProductosCaracteristicas
    {
        public string caracteristica { get; set; }
        public string opcion { get; set; }
        public int general { get; set; }
        public List<string> opciones { get; set; }
        public int posision { get; set; }
        public bool visible { get; set; }
        public bool variacion { get; set; }

    }
}
