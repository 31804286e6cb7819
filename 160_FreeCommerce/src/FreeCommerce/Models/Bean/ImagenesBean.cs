/*
 * Typed image record filled by ProductosDao.get_all_Images_for_Product, with fecha produced by
 * DateTime.Parse.
 */
using System;

namespace FreeCommerce.Models.Bean
{
    public class ImagenesBean
    {
        public String ruta { get; set; }
        public String nombre { get; set; }
        public int idImagen { get; set; }
        public DateTime fecha { get; set; }
    }
}
