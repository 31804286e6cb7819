/*
 * Tag record; ProductosDao fills nombre, descrip and guid from query columns.
 */
using System;

namespace FreeCommerce.Models.Bean
{
    public class EtiquetasBean
    {
        public Object nombre { get; set; }
        public Object descrip { get; set; }
        public Object guid { get; set; }


    }
}
