using System;
using System.Collections.Generic;
using System.Data;
using System.Collections;
using System.Reflection;

namespace Mimenia.Common
{
    /// <summary>
    /// Only properties of int, long, string, DateTime, short, bool, double, byte, decimal or an
    /// enum type become columns. Every other property, including nullable types, is skipped.
    /// </summary>
    public static class ObjectToDataSetHelper
    {
        /// <summary>
        /// Converte a coleção informada para um dataset.
        /// </summary>
        /// <param name="collection">Coleção de objetos a ser convertidos para DataSet.</param>
        /// <param name="tipo">Tipo dos objetos que estão na coleção a ser convertida.</param>
        /// <returns>DataSet com todas as propriedades da coleção.</returns>
        public static DataSet Convert(IList collection, Type tipo)
        {
            DataTable dt = new DataTable();
            int totalPropriedades = 0;
            // A null type gives a null result rather than an empty DataSet.
            if (tipo != null)
            {
                PropertyInfo[] propriedades = tipo.GetProperties();

                foreach (PropertyInfo pi in propriedades)
                {

                    // This filter must match the one used when filling rows, or row values would
                    // land in the wrong columns.
                    if (pi.PropertyType == typeof(int)
                        || pi.PropertyType == typeof(long)
                        || pi.PropertyType == typeof(string)
                        || pi.PropertyType == typeof(DateTime)
                        || pi.PropertyType == typeof(short)
                        || pi.PropertyType == typeof(bool)
                        || pi.PropertyType == typeof(double)
                        || pi.PropertyType == typeof(byte)
                        || pi.PropertyType == typeof(decimal)
                        || pi.PropertyType.BaseType == typeof(Enum))
                    {
                        dt.Columns.Add(new DataColumn(pi.Name, pi.PropertyType));
                        totalPropriedades++;
                    }

                }
                object[] rows;
                object valor;
                int i;

                // A null collection gives null, while an empty list gives a DataSet holding one
                // table with columns and no rows.
                if (collection != null)
                {
                    foreach (object objetoBE in collection)
                    {
                        // Values are written in the same property order used to build the columns,
                        // so position i matches the column index.
                        rows = new object[totalPropriedades];
                        i = 0;

                        foreach (PropertyInfo pi in propriedades)
                        {
                            if (pi.PropertyType == typeof(int)
                                || pi.PropertyType == typeof(long)
                                || pi.PropertyType == typeof(string)
                                || pi.PropertyType == typeof(DateTime)
                                || pi.PropertyType == typeof(short)
                                || pi.PropertyType == typeof(bool)
                                || pi.PropertyType == typeof(double)
                                || pi.PropertyType == typeof(byte)
                                || pi.PropertyType == typeof(decimal)
                                || pi.PropertyType.BaseType == typeof(Enum))
                            {
                                valor = pi.GetValue(objetoBE, null);
                                // A DateTime equal to DateTime.MinValue is stored as DBNull, so an
                                // unset date shows as an empty cell.
                                if (pi.PropertyType == typeof(DateTime) && (DateTime)valor == DateTime.MinValue)
                                {
                                    valor = System.DBNull.Value;
                                }

                                rows[i++] = valor;
                            }

                        }

                        dt.Rows.Add(rows);
                    }
                    DataSet ds = new DataSet();
                    ds.Tables.Add(dt);
                    return ds;
                }
                else
                { return null; }
            }
            else
                return null;
        }

        /// <summary>
        /// Converte a coleção informada para um dataset, com base na lista de tipos definida nos parâmetros.
        /// </summary>
        /// <param name="collection">Coleção de objetos a ser convertidos para DataSet.</param>
        /// <param name="tipos">Lista de tipos, devendo ser adicionados somente na ordem em que os objetos estão relacionados.</param>
        /// <returns>Retorna um DataSet com todas as propriedades da coleção.</returns>
        public static DataSet Convert(IList collection, ArrayList tipos)
        {
            DataTable dt = new DataTable();
            int totalPropriedades = 0;
            if (tipos != null)
            {
                foreach (Type tipo in tipos)
                {
                    PropertyInfo[] propriedades = tipo.GetProperties();

                    foreach (PropertyInfo pi in propriedades)
                    {

                        if (pi.PropertyType == typeof(int)
                            || pi.PropertyType == typeof(long)
                            || pi.PropertyType == typeof(string)
                            || pi.PropertyType == typeof(DateTime)
                            || pi.PropertyType == typeof(short)
                            || pi.PropertyType == typeof(bool)
                            || pi.PropertyType == typeof(double)
                            || pi.PropertyType == typeof(byte)
                            || pi.PropertyType == typeof(decimal)
                            || pi.PropertyType.BaseType == typeof(Enum))
                        {
                            // The column name is the property name followed by the type name, so
                            // same-named properties on different types do not clash. For example,
                            // Id on Pedido becomes IdPedido.
                            dt.Columns.Add(new DataColumn(pi.Name + tipo.Name, pi.PropertyType));
                            totalPropriedades++;
                        }
                    }
                }

                object[] rows;
                // Rows are read starting from the first type in the list, so tipos[0] must be the
                // type of the items in the collection.
                Type tipoItem = (Type)tipos[0];
                PropertyInfo[] propriedadesItem = tipoItem.GetProperties();


                if (collection != null)
                {
                    foreach (object objetoBE in collection)
                    {
                        // Each row array is sized from the columns of every listed type, so nested
                        // objects found while filling must come from those same types.
                        rows = new object[totalPropriedades];
                        PreencherLinhas(objetoBE, rows, propriedadesItem, tipos, dt, tipoItem);
                        dt.Rows.Add(rows);
                    }
                }
                else
                { return null; }


                DataSet ds = new DataSet();
                ds.Tables.Add(dt);
                return ds;

            }
            else
                return null;
        }

        /// <summary>
        /// Função que irá prencher os registros da linha passada por parâmetro com os valores de cada atributo dos objetos existentes na lista de type passado também por parâmetro.
        /// </summary>
        /// <param name="objetoBE">Objeto que terá seus atributos copiados para o datarow (parâmetro rows).</param>
        /// <param name="rows">Datarow com a relação de atributos necessários para receber os valores.</param>
        /// <param name="piColl">Lista de coleção informada para transformar em DataSet.</param>
        /// <param name="tipos">Tipo do objeto que está na coleção no qual será trabalhado.</param>
        /// <param name="dt">Tabela cujas colunas (nome do atributo seguido do nome do tipo) recebem os valores.</param>
        /// <param name="tipo">Tipo da lista que corresponde ao objeto e dá nome às colunas.</param>
        private static void PreencherLinhas(object objetoBE, object[] rows, PropertyInfo[] piColl, ArrayList tipos, DataTable dt, Type tipo)
        {
            object valor;
            object objetoAux;
            foreach (PropertyInfo pi in piColl)
            {
                if (pi.PropertyType == typeof(int)
                    || pi.PropertyType == typeof(long)
                    || pi.PropertyType == typeof(string)
                    || pi.PropertyType == typeof(DateTime)
                    || pi.PropertyType == typeof(short)
                    || pi.PropertyType == typeof(bool)
                    || pi.PropertyType == typeof(double)
                    || pi.PropertyType == typeof(byte)
                    || pi.PropertyType == typeof(decimal)
                    || pi.PropertyType.BaseType == typeof(Enum))
                {
                    valor = objetoBE == null ? System.DBNull.Value : pi.GetValue(objetoBE, null);
                    if (pi.PropertyType == typeof(DateTime) && valor.Equals(DateTime.MinValue))
                    {
                        valor = System.DBNull.Value;
                    }
                    // Each value goes to the column named after the property and its type, so the
                    // values that follow a nested object keep their own columns.
                    rows[dt.Columns.IndexOf(pi.Name + tipo.Name)] = valor;
                }
                else
                    if (tipos.Contains(pi.PropertyType))
                    {
                        // A null nested object leaves its columns empty.
                        objetoAux = objetoBE == null ? null : pi.GetValue(objetoBE, null);
                        Type tipoObj = pi.PropertyType;
                        PropertyInfo[] piObj = tipoObj.GetProperties();

                        PreencherLinhas(objetoAux, rows, piObj, tipos, dt, tipoObj);
                    }
            }
        }
    }
}
