using System;

namespace FreeCommerce
{
    /// <summary>
    /// The conversions the DAOs use on values read from the database: text, numbers and flags, where a value
    /// that is missing or does not convert gives "", 0 or false.
    /// </summary>
    public class MyFunctions
    {
        public string cNull(object dato)
        {
            return dato == null || dato is DBNull ? "" : dato.ToString().Trim();
        }

        public double val2(object dato)
        {
            return double.TryParse(cNull(dato), out double n) ? n : 0;
        }

        public int val3(object dato)
        {
            return (int)Math.Round(val2(dato));
        }

        public bool val_TF(object dato)
        {
            string s = cNull(dato);
            return bool.TryParse(s, out bool b) ? b : val2(s) != 0;
        }
    }
}
