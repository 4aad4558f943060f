using System;
using System.Collections;
using System.Collections.Specialized;
using System.Configuration;
using System.Data.Common;
using System.Data.OleDb;

namespace Mimenia.Common
{
	/// <summary>
	/// Summary description for SettingsReader.
	/// </summary>
	public static class SettingsReader
	{
        /// <summary>
        /// Pega o valor da seção indicada na chave indicada, do arquivo de 
        /// configurações
        /// </summary>
        /// <param name="sectionName">Nome da seção</param>
        /// <param name="keyName">Nome da chave</param>
        /// <returns>Valor da chave</returns>
		public static string GetKeyValue(string sectionName, string keyName)
		{
			// Errors are thrown as MimeniaConfigException with a readable message. A missing key in
			// an existing section returns null.
			try
			{
				// Pega a lista de chaves/valores do arquivo de configurações
				NameValueCollection nameValueCollection = (NameValueCollection)ConfigurationManager.GetSection(sectionName);

				// Pega o valor da chave
                return nameValueCollection[keyName];
            }
			catch (NullReferenceException e)
			{
                // LogApplicationError throws when Mimenia.Common.ApplicationName is missing, so
                // this path can throw its error instead of the message.
                LogExceptionHelper.LogApplicationError(e, ConfigurationManager.AppSettings["Mimenia.Common.ApplicationName"]);
				throw new MimeniaConfigException("Seção '" + sectionName + "' não existe no arquivo de configuração!");
            }
			catch (Exception e)
			{
                LogExceptionHelper.LogApplicationError(e, ConfigurationManager.AppSettings["Mimenia.Common.ApplicationName"]);
				throw new MimeniaConfigException("Problemas com o arquivo de configuração!");
			}
		}

        /// <summary>
        /// Pega o valor da seção indicada na chave indicada, do arquivo de 
        /// configurações em appsettings
        /// </summary>
        /// <param name="keyName">Nome da chave</param>
        /// <returns>Valor da chave</returns>
        public static string GetKeyValue(string keyName)
        {
            // A missing key makes GetValue throw, and the key name is thrown inside the error
            // text.
            try
            {
                AppSettingsReader settingsReader = new AppSettingsReader();
                return settingsReader.GetValue(keyName, typeof(System.String)).ToString();
            }
            catch (Exception)
            {
                throw new MimeniaConfigException("Problemas com o arquivo de configuração!, chave : " + keyName + "!");
            }
        }

        /// <summary>
        /// Pega o valor da seção indicada nas chaves indicadas, do arquivo de 
        /// configurações
        /// </summary>
        /// <param name="sectionName">Nome da seção</param>
        /// <param name="keyName">Array de nomes de chaves</param>
        /// <returns>Sorted List de chaves/valores</returns>
        public static SortedList GetCollectionValue(string sectionName, string[] keyName)
		{
			SortedList sortedList;
            NameValueCollection nameValueCollection;

            try
			{
				sortedList = new SortedList();
				nameValueCollection = (NameValueCollection)ConfigurationManager.GetSection(sectionName);
				foreach(string item in keyName)
				{
					if(nameValueCollection[item] != null)
                        sortedList.Add(item, nameValueCollection[item]);
					else
						throw new MimeniaConfigException("Chave '"+item.ToString()+"' não existe na seção '"+sectionName+"' do arquivo de configuração!");
				}
				return sortedList;
			}
			catch (NullReferenceException e)
			{
                LogExceptionHelper.LogApplicationError(e, ConfigurationManager.AppSettings["Mimenia.Common.ApplicationName"]);
                throw new MimeniaConfigException("Seção '" + sectionName + "' não existe no arquivo de configuração!");
            }
			catch (MimeniaConfigException)
			{
				throw;
			}
			catch (Exception ex)
			{
                LogExceptionHelper.LogApplicationError(ex, ConfigurationManager.AppSettings["Mimenia.Common.ApplicationName"]);
                throw new MimeniaConfigException("Problemas com o arquivo de configuração!");
            }
        }
	}
}
