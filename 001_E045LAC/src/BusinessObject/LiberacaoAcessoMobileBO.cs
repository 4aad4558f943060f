/*
 * Runs each access-release request against the data layer and turns any exception into a logged
 * message plus a fallback value. The two-argument constructor must run first: it builds the
 * database settings, sets them on the shared ParametroHelper, reads the stack-trace switch and
 * gets the compose object. Each public method passes those settings down and catches every
 * exception. It then calls MensagemErro, which writes a log entry and returns the text put in the
 * ref message.
 */
using E045LAC.BusinessEntity;
using E045LAC.Dalc;
using Mimenia.Common;
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.IO;

namespace E045LAC.BusinessObject
{
    public class LiberacaoAcessoMobileBO
    {
        private DatabaseSettings _databaseSettings;
        private ILiberacaoAcessoMobileCompose libAcessoCompose;
        private Boolean isAddStackTrace;

        public LiberacaoAcessoMobileBO()
        { }
        public LiberacaoAcessoMobileBO(string inConectaDB, string inBancoDados)
        {
            DefineObjetoDB(inConectaDB, inBancoDados);
            libAcessoCompose = new DalcFactory().GetLibAcesso;
        }

        /// <summary>
        /// UsuarioId is used only for error logging. On failure the caller gets an empty list plus
        /// the message.
        /// </summary>
        public List<Liberacao> ConsultaLista(Int32 UsuarioId, ref String Mensagem)
        {
            try
            {
                return libAcessoCompose.ConsultaListaLiberacao(_databaseSettings);
            }
            catch (Exception exception)
            {
                Mensagem = MensagemErro("Não foi possível efetuar a consulta.", UsuarioId, exception);
                return new List<Liberacao>();
            }
        }

        public Liberacao ConsultaPorLibId(int usuarioId, int acessoLibId, ref string msgRet)
        {
            // This is the fallback, an empty Liberacao with Id 0. It is returned when the lookup
            // throws, including when no row matches the id.
            Liberacao cadastro = new Liberacao();
            try
            {
                return libAcessoCompose.ConsultaLiberacaoPorId(_databaseSettings, acessoLibId);
            }
            catch (Exception exception)
            {
                msgRet = MensagemErro("Não foi possível efetuar a consulta.", usuarioId, exception);
                return cadastro;
            }
        }
        /// <summary>
        /// Returns false both when the update throws and when it changes no rows, because the data
        /// layer throws on zero rows.
        /// </summary>
        public Boolean AlteraStatus(int usuarioId, int acessoLibId, Int32 statusId, ref String msgRet)
        {
            try
            {
                return libAcessoCompose.AlteracaoStatus(_databaseSettings, usuarioId, acessoLibId, statusId);
            }
            catch (Exception exception)
            {
                msgRet = MensagemErro("Não foi possível alterar o status da liberação.", usuarioId, exception);
                return false;
            }
        }

        private void DefineObjetoDB(string conectaDB, string bancoDados)
        {
            _databaseSettings = new DatabaseSettings();
            _databaseSettings.ConnectionString = conectaDB;

            // The comparison ignores case, and any other value selects SQL Server: "oracle" gives
            // Oracle, "SQL" gives SQL Server.
            if (bancoDados.ToUpper() == "ORACLE")
            {
                _databaseSettings.Database = DatabaseEnum.ORACLE;
            }
            else
            {
                _databaseSettings.Database = DatabaseEnum.SQLSERVER;
            }

            // Sets the shared static settings that the parameter lookup below depends on, so this
            // assignment must come before ConsultarParametro.
            ParametroHelper.DatabaseSettings = _databaseSettings;

            var addStackTrace = ParametroHelper.ConsultarParametro(7842);

            // Only the exact value "S" makes logged messages include the exception's stack trace.
            isAddStackTrace = addStackTrace == "S" ? true : false;
        }

        /// <summary>
        /// Builds a detailed text from the exception's first stack frame: message, line, column,
        /// method and file. It logs that text and returns either the detailed or the plain message.
        /// </summary>
        public string MensagemErro(string mensagemEspecifica, int usuarioId, Exception ex)
        {
            string mensagem = mensagemEspecifica;
            StackFrame sf = new StackTrace(ex, true).GetFrame(0);
            string nomeArquivo = "";

            string coluna = "Coluna: " + sf.GetFileColumnNumber().ToString() + ". ";
            string linha = "Linha: " + sf.GetFileLineNumber().ToString() + ". ";

            try
            {
                // GetFileName returns null when no symbol file is available, so ToString throws
                // here. The catch then leaves the file part empty.
                nomeArquivo = "Arquivo: " + Path.GetFileName(sf.GetFileName().ToString()) + ". ";            
            }
            catch(Exception)
            {}

            string nomeMetodo = "Método: " + sf.GetMethod().Name + ". ";
            mensagem = mensagem + " " + ex.Message + " " + linha + coluna + nomeMetodo + nomeArquivo;


            if (isAddStackTrace == true)
                mensagem = mensagem + " " + ex.StackTrace;
            

            // Only user 1 gets the detailed text back. Every other user receives the plain
            // specific message, while the log always gets the detailed text.
            if (usuarioId == 1)
                mensagemEspecifica = mensagem;


            LogMsgHelper logMsg = new LogMsgHelper
            {
                DatabaseSettings = _databaseSettings,
                TipoMsg = TipoMsg.Erro
            };
            logMsg.ValorizarMensagem(mensagem, 255);
            logMsg.UsuarioId = usuarioId;
            logMsg.GravarLogMsg();

            return mensagemEspecifica;
        }
    }
}
