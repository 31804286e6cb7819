/*
 * Pairs a consec value with a dato value, both untyped Object properties.
 */
using System;

namespace FreeCommerce.Models.Bean
{
    public class ConsecBean
    {  
        public Object consec { get; set; }
        public Object dato { get; set; }
    }
}
