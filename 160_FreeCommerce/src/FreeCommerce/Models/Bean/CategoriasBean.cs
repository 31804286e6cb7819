/*
 * Category record; ProductosDao.get_all_lines_for_Product sets only linea and descripcion, so the
 * other properties stay null.
 */
using System;

namespace FreeCommerce.Models.Bean
{
    public class CategoriasBean
    {
        public Object linea { get; set; }
        public Object descripcion { get; set; }
        public Object imagen { get; set; }
        public Object lineaM { get; set; }
        public Object Tipo { get; set; }

    }
}
