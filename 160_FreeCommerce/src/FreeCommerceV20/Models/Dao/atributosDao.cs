/*
 * Reads and flags product attribute rows through a shared sqlServerTools connection, with
 * fc_prods_atributos as the table name. get_all_At looks up its SELECT text by name in a query
 * table, runs that text, and wraps the first column of each row in an atributosBean. UpdateData
 * sets azure to 1 on the row matching one attribute.
 */
using FreeCommerce;
using FreeCommerceV20.Models.Bean;
using System;
using System.Collections.Generic;
using System.Data;

namespace FreeCommerceV20.Models.Dao
{
    class atributosDao
    {
        private atributosBean atributos = null;
        private sqlServerTools sql = null;
        private MyFunctions gf = new MyFunctions();
        private string name_table = "";
        public atributosDao(sqlServerTools sql, atributosBean atributos)
        {
            this.sql = sql;
            this.atributos = atributos;
            name_table = "fc_prods_atributos";
        }

        public atributosDao(sqlServerTools sql)
        {
            this.sql = sql;
            this.name_table = "fc_prods_atributos";
        }
        public void UpdateData(String key)
        {
            // Doubling single quotes turns a key like a'b into a''b so it stays inside one SQL
            // string literal; a null key becomes an empty string.
            String safeKey = (key ?? "").Replace("'", "''");
            sql.SQLExec("UPDATE " + name_table + " SET azure = 1 WHERE atributo ='"+safeKey+"' ");
        }

        public List<atributosBean> get_all_At()
        {
            List<atributosBean> P_All = new List<atributosBean>();

            String querys = "";
            DataTable d2 = sql.SQLTable("SELECT sqlcol FROM query WHERE query = 'WcProdsAtAll'");
            if (d2.Rows.Count > 0)
            {
                querys = d2.Rows[0]["sqlcol"].ToString();
            }
            d2.Dispose();
            // If no row is named WcProdsAtAll, or its sqlcol is empty, an empty list comes back
            // without a second query.
            if (gf.cNull(querys) == "")
            {
                return P_All;
            }

            d2 = sql.SQLTable(querys);
            foreach (DataRow d in d2.Rows)
            {
                // Only column 0 of each result row is read, so the stored query must return the
                // attribute first.
                atributosBean p = new atributosBean()
                {
                    atributo = gf.cNull(d[0])
                };

                P_All.Add(p);
            }
            d2.Dispose();

            return P_All;
        }
    }
}
