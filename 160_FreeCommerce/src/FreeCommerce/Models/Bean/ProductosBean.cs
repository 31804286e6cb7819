/*
 * Product record whose properties are all Object, so each holds whatever ProductosDao put there.
 * Different ProductosDao methods fill different subsets: the listing methods set fourteen
 * properties, get_by_id sets seven and get_existencias sets five. Properties a method does not set
 * stay null.
 */
using System;

namespace FreeCommerce.Models.Bean
{
    public class ProductosBean
    {
        public Object articulo { get; set; } // clave
        public Object descripcion { get; set; } // titulo
        public Object precio1 { get; set; }
        public Object marca { get; set; }
        public Object existencia { get; set; }
        public Object costo_u { get; set; }
        public Object impuesto { get; set; }
        public Object promo { get; set; } // precio oferta
        public Object TipoP { get; set; }
        public Object status { get; set; } // visibilidad
        public Object destacado { get; set; } // nuevo
        public Object invent { get; set; }
        public Object peso { get; set; }
        public Object observ { get; set; }
        public Object cVisibilidad { get; set; }
        public Object descrip2 { get; set; }

        public Object descripC { get; set; }
    }
}
