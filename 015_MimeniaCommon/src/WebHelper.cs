using System;
using System.Data;
using System.Data.Common;
using System.Globalization;
using System.Xml;
using Microsoft.Practices.EnterpriseLibrary.Data;
using Microsoft.Practices.EnterpriseLibrary.Data.Sql;

namespace Mimenia.Common
{
    using System.Web.UI.WebControls;

    public class WebHelper
    {
        #region DropDownList

        public void MontaDropDownList(ref System.Web.UI.WebControls.DropDownList dropDownList, string tabela, string colunaDesc, string colunaID, string where)
        {
            if (dropDownList != null)
            {
                dropDownList.Items.Clear();
                dropDownList.DataSource = consultaDadosDropDownList(tabela, colunaDesc, colunaID, where);
                dropDownList.DataTextField = colunaDesc;
                dropDownList.DataValueField = colunaID;
                dropDownList.DataBind();
                dropDownList.Items.Insert(0, new ListItem("...", "0"));
            }
        }


        private System.Data.DataTable consultaDadosDropDownList(string tabela, string colunaDesc, string colunaID, string where)
        {
            string sqlCommand;
            Database db = DatabaseFactory.CreateDatabase();
            using (DbConnection connection = db.CreateConnection())
            {
                connection.Open();
                try
                {
                    sqlCommand = "Select " + colunaDesc;
                    sqlCommand = sqlCommand + "," + colunaID;
                    sqlCommand = sqlCommand + " From " + tabela;
                    if (string.IsNullOrEmpty(where) == false)
                    {
                        sqlCommand = sqlCommand + " Where " + where;
                    }
                    sqlCommand = sqlCommand + " Order by  " + colunaDesc;

                    DbCommand dbCommand = db.GetSqlStringCommand(sqlCommand);
                    return db.ExecuteDataSet(dbCommand).Tables[0];
                }

                finally
                {
                    connection.Close();
                }
            }
        }

        #endregion

        #region ConvertOracle

        /// <summary>
        /// Converter conteúdo em string para um inteiro de 16 bits (Int16)
        /// </summary>
        /// <param name="nomeCampo">Nome do campo que está sendo atribuído</param>
        /// <param name="value">value</param>
        /// <returns>value convertido em Int16</returns>
        public static Int16 ToInt16(string nomeCampo, string value)
        {
            try
            {
                if (string.IsNullOrEmpty(value) == false)
                    return Convert.ToInt16(value);
                return 0;
            }
            catch 
            {
                throw new Exception("O valor informado no campo " + nomeCampo + " é inválido");
            }
        }

        /// <summary>
        /// Converter conteúdo em string para um inteiro de 32 bits (int)
        /// </summary>
        /// <param name="nomeCampo">Nome do campo que está sendo atribuído</param>
        /// <param name="value">value</param>
        /// <returns>value convertido em int</returns>
        public static int ToInt32(string nomeCampo, string value)
        {
            try
            {
                if (string.IsNullOrEmpty(value) == false)
                    return Convert.ToInt32(value);
                return 0;
            }
            catch
            {
                throw new Exception("O valor informado no campo " + nomeCampo + " é inválido");
            }
        }

        /// <summary>
        /// Converter conteúdo em string para um inteiro de 64 bits (Int64)
        /// </summary>
        /// <param name="nomeCampo">Nome do campo que está sendo atribuído</param>
        /// <param name="value">value</param>
        /// <returns>value convertido em Int64</returns>
        public static Int64 ToInt64(string nomeCampo, string value)
        {
            try
            {
                if (string.IsNullOrEmpty(value) == false)
                    return Convert.ToInt64(value);
                return 0;
            }
            catch 
            {
                throw new Exception("O valor informado no campo " + nomeCampo + " é inválido");
            }
        }

        /// <summary>
        /// Converter conteúdo em string para um double de 64 bits (Double)
        /// </summary>
        /// <param name="nomeCampo">Nome do campo que está sendo atribuído</param>
        /// <param name="value">value</param>
        /// <returns>value convertido em Double</returns>
        public static Double ToDouble(string nomeCampo, string value)
        {
            try
            {
                if (string.IsNullOrEmpty(value) == false)
                {
                    return Convert.ToDouble(value);
                }
                return 0;
            }
            catch 
            {
                throw new Exception("O valor informado no campo " + nomeCampo + " é inválido");
            }
        }

        /// <summary>
        /// Converter conteúdo em string para um decimal de 64 bits (Decimal)
        /// </summary>
        /// <param name="nomeCampo">Nome do campo que está sendo atribuído</param>
        /// <param name="value">value</param>
        /// <returns>value convertido em Decimal</returns>
        public static Decimal ToDecimal(string nomeCampo, string value)
        {
            try
            {
                if (string.IsNullOrEmpty(value) == false)
                {
                    return Convert.ToDecimal(value);
                }
                return 0;
            }
            catch
            {
                throw new Exception("O valor informado no campo " + nomeCampo + " é inválido");
            }
        }

        /// <summary>
        /// Converter conteúdo em string para uma DataTime
        /// </summary>
        /// <param name="nomeCampo">Nome do campo que está sendo atribuído</param>
        /// <param name="value">value</param>
        /// <returns>value convertido em DataTime</returns>
        public static DateTime ToDateTime(string nomeCampo, string value)
        {
            try
            {
                if (string.IsNullOrEmpty(value) == false)
                    return System.Convert.ToDateTime(value);
                return DateTime.MinValue;
            }
            catch
            {
                throw new Exception("O valor informado no campo " + nomeCampo + " é inválido");
            }
        }

        /// <summary>
        /// Converter conteúdo em string para uma DataTime
        /// </summary>
        /// <param name="nomeCampo">Nome do campo que está sendo atribuído</param>
        /// <param name="valor">valor</param>
        /// <param name="cultureInfo">Ativar cultura info caso tenha erro na conversão da data</param>
        /// <returns>valor convertido em DataTime</returns>
        public static DateTime ToDateTime(string nomeCampo, string valor, bool cultureInfo)
        {
            try
            {
                string culture = "";
                if (cultureInfo)
                {
                    try
                    {
                        culture = System.Configuration.ConfigurationManager.AppSettings["CultureInfo"];
                    }
                    catch
                    {
                        culture = "pt-BR";
                    }
                    if (string.IsNullOrEmpty(culture))
                        culture = "pt-BR";
                }
                if (!string.IsNullOrEmpty(valor))
                {
                    if (cultureInfo)
                    {
                        CultureInfo provider = new CultureInfo(culture);
                        return Convert.ToDateTime(valor, provider);
                    }

                    return Convert.ToDateTime(valor);
                }
                return DateTime.MinValue;
            }
            catch
            {
                throw new Exception("O valor informado no campo " + nomeCampo + " é inválido");
            }
        }

        public static XmlDocument ToXmlDocument(string nomeCampo, string value)
        {
            try
            {
                XmlDocument xmlDoc = new XmlDocument();
                xmlDoc.XmlResolver = null;
                try
                {
                    xmlDoc.LoadXml(value);
                }
                catch
                {
                    xmlDoc = null;
                }
                return xmlDoc;
            }
            catch
            {
                throw new Exception("O valor informado no campo " + nomeCampo + " é inválido");
            }
        }

        #endregion

        #region Convert BancoDeDados


        public static string Null(DateTime data)
        {
            if (data == DateTime.MinValue || data == DateTime.MaxValue)
                return "";
            return data.ToString("dd/MM/yyyy");
        }

        public static string Null(DateTime data, string formato)
        {
            if (data == DateTime.MinValue || data == DateTime.MaxValue)
                return "";
            return data.ToString(formato);
        }

        public static string Null(Int32 numero)
        {
            if (numero == 0)
                return "";
            return numero.ToString();
        }

        public static string Null(double numero)
        {
            if (numero == 0)
                return "";
            return numero.ToString();
        }

        public static string Null(double numero, int qtdeCasasDecimais)
        {
            // Cria a string que vai definir o formato da mascara:
            // Qdte de Casas Inteiras: tipo array do mesmo tamanho da qdte de casas decimais
            int[] qtdeInteiro = new int[qtdeCasasDecimais];
            // Iniciaiza como se nao houvesse nenhum digito inteiro
            string formato = "#.";
            // Verifica quais posicoes devem ser inicializadas com o digito 0
            // Obs.: Como o valor do array deve ser lido na ordem inversa, entao, basta ler de 0 em 0
            //       pois o valor eh omitido pelo sistema mas a posicoa eh preenchida com o digito 0
            foreach (int qtdeInt in qtdeInteiro)
                // Monta a mascara do formato pois assim vai ficar visualmente melhor
                formato = formato + qtdeInt;
            // Verifica se o tem algum valor a ser exibido sem valores alterados
            if (numero == 0)
                return "";
            // Retorna o valor formatado com as casas decimais
            return numero.ToString(formato);
        }

        public static string Null(double numero, string formato)
        {
            if (numero == 0)
                return "";
            return numero.ToString(formato);
        }


        public static string Null(decimal numero, int qtdeCasasDecimais)
        {
            // Cria a string que vai definir o formato da mascara:
            // Qdte de Casas Inteiras: tipo array do mesmo tamanho da qdte de casas decimais
            int[] qtdeInteiro = new int[qtdeCasasDecimais];
            // Iniciaiza como se nao houvesse nenhum digito inteiro
            string formato = "#.";
            // Verifica quais posicoes devem ser inicializadas com o digito 0
            // Obs.: Como o valor do array deve ser lido na ordem inversa, entao, basta ler de 0 em 0
            //       pois o valor eh omitido pelo sistema mas a posicoa eh preenchida com o digito 0
            foreach (int qtdeInt in qtdeInteiro)
                // Monta a mascara do formato pois assim vai ficar visualmente melhor
                formato = formato + qtdeInt;
            // Verifica se o tem algum valor a ser exibido sem valores alterados
            if (numero == 0)
                return "";
            // Retorna o valor formatado com as casas decimais
            return numero.ToString(formato);
        }


        public static string Null(decimal numero, string formato)
        {
            if (numero == 0)
                return "";
            return numero.ToString(formato);
        }


        #endregion

        public static string DefaultCombo(string valor)
        {
            if (valor == "0" || valor == "")
                return "...";
            return valor.ToString();
        }
    }
}
