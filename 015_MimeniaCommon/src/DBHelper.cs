using System;
using System.Xml;

namespace Mimenia.Common
{
    /// <summary>
    /// Helper para tratamento de dados para o banco de dados
    /// </summary>
    public static class DBHelper
    {
        /// <summary>
        /// Retornando datas bloqueando nulos
        /// </summary>
        /// <param name="data">Parametro de entrada</param>
        /// <returns>Data ou null</returns>
        public static Object Null(DateTime data)
        {
            // DateTime.MinValue stands for "no date", which is the value ToDateTime returns for
            // DBNull.
            if (data.Equals(DateTime.MinValue))
                return null;
            else
                return data;
        }

        /// <summary>
        /// Retornando numeros bloqueando nulos
        /// </summary>
        /// <param name="numero">Parametro de entrada</param>
        /// <returns>Numero ou null</returns>
        public static Object Null(int numero)
        {
            // Zero is treated as "not informed", so a real 0 can never be sent through this
            // overload.
            if (numero.Equals(0))
                return null;
            else
                return numero;
        }

        /// <summary>
        /// Retornando numeros bloqueando nulos
        /// </summary>
        /// <param name="numero">Parametro de entrada</param>
        /// <returns>Numero ou null</returns>
        public static Object Null(double numero)
        {
            // Resolves to Equals(double), so 0.0 and -0.0 both give null.
            if (numero.Equals(0))
                return null;
            else
                return numero;
        }

        /// <summary>
        /// Retornando numeros bloqueando nulos
        /// </summary>
        /// <param name="numero">Parametro de entrada</param>
        /// <returns>Numero ou null</returns>
        public static Object Null(decimal numero)
        {
            if (numero.Equals(0))
                return null;
            else
                return numero;
        }

        /// <summary>
        /// Retornando string bloqueando nulos
        /// </summary>
        /// <param name="texto">Parametro de entrada</param>
        /// <returns>Texto ou null</returns>
        public static Object Null(String texto)
        {
            // Both null and "" become null; whitespace-only text is kept.
            if (texto == null)
                return null;
            else if (texto.Equals(""))
                return null;
            else
                return texto;
        }

        /// <summary>
        /// Retornando XML bloqueando nulos
        /// </summary>
        /// <param name="xml">Parametro de entrada</param>
        /// <returns>XML ou null</returns>
        public static Object Null(XmlNode xml)
        {
            if (xml == null)
                return null;
            else
                return xml;
        }

        /// <summary>
        /// Converte o objeto DBNull para 0, caso seja diferente de DBNull faz o cast para short
        /// </summary>
        /// <param name="obj">Objeto a ser convertido</param>
        /// <returns>Retorna um short</returns>
        public static short ToInt16(object obj)
        {
            // Non-null values go through Convert, which throws on text that is not a number and on
            // values outside the short range (-32768 to 32767).
            if (obj != DBNull.Value)
                return Convert.ToInt16(obj);
            else
                return 0;
        }

        /// <summary>
        /// Converte o objeto DBNull para 0, caso seja diferente de DBNull faz o cast para int
        /// </summary>
        /// <param name="obj">Objeto a ser convertido</param>
        /// <returns>Retorna um int</returns>
        public static int ToInt32(object obj)
        {
            if (obj != DBNull.Value)
                return Convert.ToInt32(obj);
            else
                return 0;
        }

        /// <summary>
        /// Converte o objeto DBNull para 0, caso seja diferente de DBNull faz o cast para long
        /// </summary>
        /// <param name="obj">Objeto a ser convertido</param>
        /// <returns>Retorna um long</returns>
        public static long ToInt64(object obj)
        {
            if (obj != DBNull.Value)
                return Convert.ToInt64(obj);
            else
                return 0;
        }

        /// <summary>
        /// Converte o objeto DBNull para 0, caso seja diferente de DBNull faz o cast para Double
        /// </summary>
        /// <param name="obj">Objeto a ser convertido</param>
        /// <returns>Retorna um Double</returns>
        public static double ToDouble(object obj)
        {
            if (obj != DBNull.Value)
                return Convert.ToDouble(obj);
            else
                return 0;
        }

        /// <summary>
        /// Converte o objeto DBNull para 0, caso seja diferente de DBNull faz o cast para Decimal
        /// </summary>
        /// <param name="obj">Objeto a ser convertido</param>
        /// <returns>Retorna um Decimal</returns>
        public static decimal ToDecimal(object obj)
        {
            if (obj != DBNull.Value)
                return Convert.ToDecimal(obj);
            else
                return 0M;
        }
        /// <summary>
        /// Converte o objeto DBNull para empty, caso seja diferente de DBNull faz o cast para String
        /// </summary>
        /// <param name="obj">Objeto a ser convertido</param>
        /// <returns>Retorna uma String</returns>
        public static string ToString(object obj)
        {
            if (obj != DBNull.Value)
                return Convert.ToString(obj);
            else
                return String.Empty;
        }

        /// <summary>
        /// Converte o objeto DBNull para Datetime.MinValue, caso seja diferente de DBNull faz o cast para Datetime
        /// </summary>
        /// <param name="obj">Objeto a ser convertido</param>
        /// <returns>Retorna um Datetime</returns>
        public static DateTime ToDateTime(object obj)
        {
            if (obj != DBNull.Value)
                return Convert.ToDateTime(obj);
            else
                return DateTime.MinValue;
        }

        /// <summary>
        /// Returns null for DBNull, empty text or malformed XML instead of throwing.
        /// </summary>
        public static XmlDocument ToXmlDocument(object obj)
        {
            XmlDocument doc = new XmlDocument();
            // With no resolver, external entities and DTDs are not fetched while loading.
            doc.XmlResolver = null;
            try
            {
                doc.LoadXml(DBHelper.ToString(obj));
            }
            catch
            {
                doc = null;
            }

            return doc;
        }
    }

    /// <summary>
    /// Helper genérico para tratamento de dados para o banco de dados
    /// </summary>
    public static class DBHelper<T>
    {
        /// <summary>
        /// Default for DBNull by T: "" for string, a zero of type T for char and the listed
        /// numerics, DateTime.MinValue for DateTime, otherwise null (default(T) in Null).
        /// </summary>
        private static Object defaultValue(Object obj)
        {
            Object _return = null;

            if (typeof(T).Equals(typeof(String)))
            {
                _return = String.Empty;
            }
            else if (typeof(T).Equals(typeof(char)) || 
                     typeof(T).Equals(typeof(Int32)) ||
                     typeof(T).Equals(typeof(Int16)) ||
                     typeof(T).Equals(typeof(Int32)) ||
                     typeof(T).Equals(typeof(Int64)) ||
                     typeof(T).Equals(typeof(Decimal)) ||
                     typeof(T).Equals(typeof(Double)) ||
                     typeof(T).Equals(typeof(Single)))
            {
                // ChangeType turns the int 0 into T's own zero, for example 0M for Decimal, so the
                // unboxing cast in Null succeeds.
                _return = Convert.ChangeType(0, typeof(T));
            }
            else if (typeof(T).Equals(typeof(DateTime)))
            {
                _return = DateTime.MinValue;
            }
 
            return _return;
        }

        /// <summary>
        /// Converte o objeto DBNull para 0, caso seja diferente de DBNull faz o cast para T
        /// </summary>
        /// <param name="obj">Objeto a ser convertido</param>
        /// <returns>Retorna um tipo generico</returns>
        public static T Null(Object obj)
        {
            // This is an unboxing cast, not a conversion: the column type must match T exactly. An
            // Int32 value read as long throws InvalidCastException.
            if (obj != DBNull.Value)
                return (T)obj;
            else
                return (T)(defaultValue(obj) ?? default(T));
        }
    }
}
