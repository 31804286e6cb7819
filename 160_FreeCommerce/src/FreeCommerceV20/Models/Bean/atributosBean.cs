/*
 * Holds a single product attribute value as one string property.
 */
using System;

namespace FreeCommerceV20.Models.Bean
{
    public class atributosBean
    {

        public String atributo { get; set; }

    }
}
