/*
 * Writes a message record of up to five text parts through the SP_ECR_GRAVA_LOG_MSG stored
 * procedure, and prepares the text for those parts. A caller sets TipoMsg, UsuarioId and the
 * Mensagem fields, directly or by letting ValorizarMensagem cut one long text into the five
 * fields, and then calls GravarLogMsg. GravarLogMsg uses the instance's DatabaseSettings when set,
 * or the configured default database otherwise, and swallows any failure, so it never throws. The
 * static TratarErro turns an exception into one line with its message, its inner message and the
 * location of the first stack frame that has a line number.
 */
using System;
using System.Text;
using System.Diagnostics;
using Microsoft.Practices.EnterpriseLibrary.Data;
using Microsoft.Practices.EnterpriseLibrary.Data.Sql;
using System.Data;
using System.Data.Common;

namespace Mimenia.Common
{
    /// <summary>
    /// GravarLogMsg sends each member's number as IN_TAB_TIPO_MSG_ID, so the numbers of existing
    /// members must stay as they are to match the ids the database stores.
    /// </summary>
    public enum TipoMsg
    {
        Erro = 1,
        Consistencia = 2,

        IntegracaoABCJS = 15,
        Comp_XML_Aut = 52,
        Comp_XML_Canc = 53,
        Comp_DACTE = 54,
        Rel_Grande_Volume = 58,
        AbsorcaoEmail = 59,
        RodocredCFe = 73,

        IntegracaoMIVIVEX_OBRERIX = 20
    }

    /// <summary>
    /// Classe para Gravação de Log de Mensagens
    /// </summary>
    public class LogMsgHelper
    {
        public TipoMsg TipoMsg;
        /// <summary>
        /// Sent as IN_USUARIO_ID; it stays 0 unless the caller sets it.
        /// </summary>
        public int UsuarioId = 0;
        /// <summary>
        /// Mensagem a ser gradava
        /// </summary>
        public string Mensagem01;
        /// <summary>
        /// Mensagem02 to Mensagem05 hold the continuation parts that ValorizarMensagem fills for
        /// long text. Parts it does not reach keep their previous value, which is null on a new
        /// instance.
        /// </summary>
        public string Mensagem02;
        public string Mensagem03;
        public string Mensagem04;
        public string Mensagem05;

        /// <summary>
        /// When null, GravarLogMsg uses the configured default database.
        /// </summary>
        public DatabaseSettings DatabaseSettings;
        /// <summary>
        /// Grava o log de Mensagem para o Rotaweb
        /// </summary> 
        public void GravarLogMsg()
        {
            // Only an exactly empty Mensagem01 skips the write; a null Mensagem01 still reaches
            // the stored procedure.
            if (this.Mensagem01 == "")
                return;
            // Creating the database and opening the connection are inside the try as well, so no
            // failure from them reaches the caller.
            try
            {
                Database db = null;
                if (this.DatabaseSettings == null)
                {
                    db = DatabaseFactory.CreateDatabase();
                }
                else
                {
                    db = this.DatabaseSettings.CreateDatabase();
                }

                using (DbConnection connection = db.CreateConnection())
                {
                    connection.Open();
                    string storedProcedure = "SP_ECR_GRAVA_LOG_MSG";
                    DbCommand dbCommand = db.GetStoredProcCommand(storedProcedure);
                    // The enum is cast to its number; for example, TipoMsg.Consistencia goes out
                    // as 2.
                    db.AddInParameter(dbCommand, "IN_TAB_TIPO_MSG_ID", DbType.Int32, DBHelper.Null((Int32) this.TipoMsg));
                    db.AddInParameter(dbCommand, "IN_MSG01", DbType.String, DBHelper.Null(this.Mensagem01));
                    db.AddInParameter(dbCommand, "IN_MSG02", DbType.String, DBHelper.Null(this.Mensagem02));
                    db.AddInParameter(dbCommand, "IN_MSG03", DbType.String, DBHelper.Null(this.Mensagem03));
                    db.AddInParameter(dbCommand, "IN_MSG04", DbType.String, DBHelper.Null(this.Mensagem04));
                    db.AddInParameter(dbCommand, "IN_MSG05", DbType.String, DBHelper.Null(this.Mensagem05));
                    db.AddInParameter(dbCommand, "IN_USUARIO_ID", DbType.Int32, DBHelper.Null(this.UsuarioId));
                   
                    // Executa a INCLUSÃO no BD
                    db.ExecuteNonQuery(dbCommand);
                    connection.Close();
                }
            }
            catch (Exception)
            {
                //Caso não exista o View, irá retornar exceção.
                //Não faz tratativa pq a rotina de criar log, gera exceção
            }
        }

        /// <summary>
        /// Divide a mensagem a ser salva na tabela log_msg entre os campos Mensagem01 a Mensagem05.
        /// </summary>
        /// <param name="mensagem">Descrição do erro, podendo esta ser a mensagem da exceção ou mensagem definída na aplicação.</param>
        /// <param name="tamanho">Tamanho máximo de cada campo de mensagem.</param>
        public void ValorizarMensagem(string mensagem, int tamanho)
        {
            // Text shorter than tamanho goes whole into Mensagem01. Longer or equal text is cut
            // into chunks of tamanho characters. At each step, if more than tamanho characters
            // remain, the next field takes a full chunk; otherwise that field takes the rest and
            // the method stops. Example with 25 characters and tamanho 10: Mensagem01 gets 0-9, 15
            // remain so Mensagem02 gets 10-19, and 5 remain so Mensagem03 gets 20-24. mensagem
            // must not be null.
            if (mensagem.Length < tamanho)
            {
                Mensagem01 = mensagem;
            }
            else
            {
                int tamanhoLastString = 0;
                Mensagem01 = mensagem.Substring(0, tamanho);
                // tamanhoLastString is the offset of the next unread character; each filled
                // field's length is added to it.
                tamanhoLastString = this.Mensagem01.Length;
                if (mensagem.Substring(tamanhoLastString).Length > tamanho)
                {
                    Mensagem02 = mensagem.Substring(tamanhoLastString, tamanho);
                    tamanhoLastString += this.Mensagem02.Length;
                }
                else
                {
                    // With exactly tamanho characters, the remainder is empty, so Mensagem02
                    // becomes "" here.
                    Mensagem02 = mensagem.Substring(tamanhoLastString);
                    return;
                }
                if (mensagem.Substring(tamanhoLastString).Length > tamanho)
                {
                    Mensagem03 = mensagem.Substring(tamanhoLastString, tamanho);
                    tamanhoLastString += this.Mensagem03.Length;
                }
                else
                {
                    Mensagem03 = mensagem.Substring(tamanhoLastString);
                    return ;
                }
                if (mensagem.Substring(tamanhoLastString).Length > tamanho)
                {
                    Mensagem04 = mensagem.Substring(tamanhoLastString, tamanho);
                    tamanhoLastString += this.Mensagem04.Length;
                }
                else
                {
                    Mensagem04 = mensagem.Substring(tamanhoLastString);
                    return ;
                }
                // Mensagem05 takes at most tamanho characters. With 60 characters and tamanho 10,
                // it gets 40-49 and characters 50-59 are kept in no field.
                if (mensagem.Substring(tamanhoLastString).Length > tamanho)
                {
                    Mensagem05 = mensagem.Substring(tamanhoLastString, tamanho);
                    tamanhoLastString += this.Mensagem05.Length;
                }
                else
                {
                    Mensagem05 = mensagem.Substring(tamanhoLastString);
                }
            }
        }

        /// <summary>
        /// Tratar Exceção, para 'descriminar' onde ocorreu.
        /// </summary>
        /// <param name="ex">System.Exception</param>
        /// <returns>Mensagem com a descrição do erro e do local onde ocorreu</returns>
        public static string TratarErro(ref Exception ex)
        {
            // A null exception yields an empty string.
            if (ex == null)
            {
                return "";
            }

            StringBuilder sb = new StringBuilder();
            sb.Append("Erro: " + ex.Message);

            // The inner message is appended directly after the outer one, with no separator.
            if (ex.InnerException != null)
            {
                sb.Append(ex.InnerException.Message);
            }
            try
            {
                // Passing true asks for file, line and column details, which exist only when
                // symbol files are available.
                StackTrace stackTrace = new StackTrace(ex, true);
                if (stackTrace == null)
                {
                    return sb.ToString();
                }

                int indice = 0;
                int frame = -1;
                // Scans from frame 0, the frame where the exception was thrown, for the first
                // frame with a known line number.
                for (indice = 0; indice < stackTrace.FrameCount; indice++)
                {
                    if (stackTrace.GetFrame(indice).GetFileLineNumber() > 0)
                    {
                        frame = indice;
                        break;
                    }
                }

                if (frame == -1)
                {
                    for (indice = 0; indice < stackTrace.FrameCount; indice++)
                    {
                        if (stackTrace.GetFrame(indice).GetFileLineNumber() > 0)
                        {
                            frame = indice;
                            break;
                        }
                    }
                }

                // After the break, indice equals frame, so the appends below read the chosen
                // frame. Each part has its own try, so a detail that cannot be read does not drop
                // the others.
                if (frame >= 0)
                {
                    try
                    {
                        sb.Append(" - Classe: " + stackTrace.GetFrame(indice).GetFileName());
                    }
                    catch { }

                    try
                    {
                        sb.Append(" - Método: " + stackTrace.GetFrame(indice).GetMethod().Name);
                    }
                    catch { }

                    try
                    {
                        sb.Append(" - Linha: " + stackTrace.GetFrame(indice).GetFileLineNumber());
                    }
                    catch { }

                    try
                    {
                        sb.Append(" - Coluna: " + stackTrace.GetFrame(indice).GetFileColumnNumber());
                    }
                    catch { }
                }
            }
            catch { }
            // The result looks like 'Erro: msg - Classe: file - Método: name - Linha: 42 - Coluna:
            // 13', or has only the 'Erro:' part when no frame has a line number.
            return sb.ToString();
        }

    }
}
