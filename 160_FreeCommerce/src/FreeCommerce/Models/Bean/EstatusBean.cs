/*
 * Carries Orden, Estatus and venta as Object properties, each null until set.
 */
using System;

namespace FreeCommerce.Models.Bean
{
    public class EstatusBean
    {
        public Object Orden { get; set; }
        public Object Estatus { get; set; }
        public Object venta { get; set; }
    }
}
