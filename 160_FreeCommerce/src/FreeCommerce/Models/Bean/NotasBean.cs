/*
 * Holds Orden, Nota, ParaCliente and guid as Object properties, all null until a caller sets them.
 */
using System;

namespace FreeCommerce.Models.Bean
{
    public  class NotasBean
    {
        public Object Orden { get; set; }
        public Object Nota { get; set; }
        public Object ParaCliente { get; set; }
        public Object guid { get; set; }

    }
}
