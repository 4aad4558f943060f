using System;
using System.Text;
using System.Diagnostics;
using System.IO;

namespace Mimenia.Common
{
    public enum TipoEventLog
    {
        Error = System.Diagnostics.EventLogEntryType.Error,
        Warning = System.Diagnostics.EventLogEntryType.Warning,
        Information = System.Diagnostics.EventLogEntryType.Information
    }

    public class LogHelper
    {
        private static string pathFileLog;
        
        public static void Log(TipoEventLog tipo, Exception ex)
        {
            StringBuilder sb = new StringBuilder();
            int indice = 0;
            sb.AppendLine(ex.Message);
            while (ex.InnerException != null)
            {
                ex = ex.InnerException;
                sb.AppendLine(new string('\t', indice++) + "+" + ex.Message);
            }

            Log(tipo, sb.ToString());
        }

        /// <summary>
        /// Grava o erro no log de eventos.
        /// </summary>
        /// <param name="tipo">O tipo do evento ao ser registrado no log.</param>
        /// <param name="message">A mensagem do evento a ser registrado no log.</param>
        public static void Log(TipoEventLog tipo, string message)
        {
            string applicationName = System.Configuration.ConfigurationManager.AppSettings["Mimenia.Common.ApplicationName"];
            EventLogEntryType tipoTrace = EventLogEntryType.Information;

            if (string.IsNullOrEmpty(applicationName))
                throw new ArgumentException("Não foi encontrada a chave de configuração Mimenia.Common.ApplicationName no appSettings do Web.Config");
            //Verifica se a aplicação já existe como fonte de logs

            if (!EventLog.SourceExists(applicationName))
                EventLog.CreateEventSource(applicationName, "Application");

            switch (tipo)
            {
                case TipoEventLog.Information:
                    tipoTrace = EventLogEntryType.Information;
                    break;
                case TipoEventLog.Error:
                    tipoTrace = EventLogEntryType.Error;
                    break;
                case TipoEventLog.Warning:
                    tipoTrace = EventLogEntryType.Warning;
                    break;
                default:
                    break;
            }

            EventLog.WriteEntry(applicationName, message, tipoTrace);
        }

        /// <summary>
        /// Grava log de erro de exceção em arquivo definido no método SetPathLog. 
        /// </summary>
        /// <param name="ex">Exception ex</param>
        /// <returns>[true] se arquivo foi gravado com sucesso, [false] caso contrário.</returns>
        public static bool SalvaErroLog(System.Exception ex)
        {
            if (string.IsNullOrEmpty(pathFileLog))
            {
                Log(TipoEventLog.Error, "Não foi possivel gravar o arquivo de log. Não foi definido o SetPathFileLog.");
                return false;
            }
            else
            {
                SalvaErroLog(ex, pathFileLog);
                return true;
            }
        }

        /// <summary>
        /// Grava log de erro de exceção. 
        /// </summary>
        /// <param name="ex">Exception ex</param>
        /// <param name="fullPath">Path e Nome do arquivo de log - Padrão *.txt</param>
        public static void SalvaErroLog(System.Exception ex, string fullPath)
        {
            StringBuilder sb = new StringBuilder();
            StreamWriter sw = new StreamWriter(fullPath, true);
            int indice = 1;
            sw.WriteLine(new string('-', 255));
            sw.WriteLine("Exception:");

            sb.AppendLine(new string('\t', indice++) + "+" + LogMsgHelper.TratarErro(ref ex));

            sw.WriteLine(sb);
            sw.Close();
        }

        /// <summary>
        /// Define o caminho para gravação do arquivo de log. 
        /// </summary>
        public static string PathFileLog
        {
            get { return LogHelper.pathFileLog; }
            set { LogHelper.pathFileLog = value; }
        }

    }
}
