namespace Mimenia.Common.ExceptionHelper
{
    using System;
    using System.Configuration;
    using System.Diagnostics;
    using System.Text;

    /// <summary>
    /// Classe SigLogException que irá efetuar os tratamentos para exceções do sistema.
    /// </summary>
    public class SigLogException : Exception
    {
        /// <summary>
        /// Mensagem de erro a ser exibida ao usuário final.
        /// </summary>
        private string mensagemUsuario;

        /// <summary>
        /// Mensagem de erro a ser exibida ao usuário final.
        /// </summary>
        public string MensagemUsuario
        {
            get
            {
                return this.mensagemUsuario;
            }
        }

        /// <summary>
        /// Construtor da classe SigLogException.
        /// </summary>
        /// <param name="usuarioAdmin">Flag que indica se o usuário será Administrador ou Usuario.</param>
        /// <param name="nomeObjeto">Nome do objeto que está capturando a exceção que não será do tipo "Page".</param>
        /// <param name="metodo">Nome do método que está capturando a exceção que não será do tipo "Page".</param>
        /// <param name="mensagemAmigavel">Mensagem amigável com informações para o usuário final.</param>
        /// <param name="ex">Objeto a ser capturado na exceção.</param>
        public SigLogException(bool usuarioAdmin, string nomeObjeto, string metodo, string mensagemAmigavel, Exception ex) :
            base (ex.Message)
        {
            this.TratarErro(usuarioAdmin, nomeObjeto, metodo, mensagemAmigavel, ex);
        }
        
        /// <summary>
        /// Método que irá efetuar os tratamentos para exceções do sistema.
        /// </summary>
        /// <param name="usuarioAdmin">Flag que indica se o usuário será Administrador ou Usuario.</param>
        /// <param name="nomeObjeto">Nome do objeto que está capturando a exceção que não será do tipo "Page".</param>
        /// <param name="metodo">Nome do método que está capturando a exceção que não será do tipo "Page".</param>
        /// <param name="mensagemAmigavel">Mensagem amigável com informações para o usuário final.</param>
        /// <param name="ex">Objeto a ser capturado na exceção.</param>
        private void TratarErro(
            bool usuarioAdmin,
            string nomeObjeto,
            string metodo,
            string mensagemAmigavel,
            Exception ex)
        {
            string appName = string.Empty;

            try
            {
                // A missing key returns null without throwing, so the fallback name is used only
                // when reading the configuration itself throws.
                appName = ConfigurationManager.AppSettings["ApplicationName"];
            }
            catch (Exception)
            {
                appName = "Mimenia.ecargo";
            }

            StringBuilder mensagem = new StringBuilder();
            mensagem.Append(appName);
            mensagem.Append(" - " + mensagemAmigavel);
            // The user message is taken before the technical detail is appended, so non-admin
            // users see only the application name and the friendly text.
            this.mensagemUsuario = mensagem.ToString();
            
            if (!string.IsNullOrWhiteSpace(nomeObjeto))
            {
                mensagem.Append(" - Objeto: " + nomeObjeto);
            }

            if (!string.IsNullOrWhiteSpace(metodo))
            {
                mensagem.Append(" - Método: " + metodo);
            }

            mensagem.Append(" - Erro: " + ex.Message);
            StackTrace stackTrace = new StackTrace(ex, true);
            // Frame 0 is the method where the exception was thrown. Line and column are 0 when no
            // symbol file is present, and those parts are then left out.
            StackFrame stackFrame = stackTrace.GetFrame(0);
            mensagem.Append(stackFrame.GetMethod().Name != "" ? " - MethodName: " + stackFrame.GetMethod().Name : "");
            mensagem.Append(stackFrame.GetFileLineNumber().ToString() != "" && stackFrame.GetFileLineNumber().ToString() != "0" ? " - Line: " + stackFrame.GetFileLineNumber().ToString() : "");
            mensagem.Append(stackFrame.GetFileColumnNumber().ToString() != "" && stackFrame.GetFileColumnNumber().ToString() != "0" ? " - Column: " + stackFrame.GetFileColumnNumber().ToString() : "");

            if (ex.InnerException != null)
            {
                mensagem.Append(" - InnerException: " + ex.InnerException.Message);
            }

            if (!string.IsNullOrWhiteSpace(ex.StackTrace))
            {
                mensagem.Append(" - StackTrace: " + ex.StackTrace);
            }

            // Logging failures are ignored so that building the exception never throws a second
            // time.
            try
            {
                LogMsgHelper logMsgHelper = new LogMsgHelper();
                logMsgHelper.ValorizarMensagem(mensagem.ToString(), 255);
                logMsgHelper.TipoMsg = TipoMsg.Erro;
                logMsgHelper.UsuarioId = 1;
                logMsgHelper.GravarLogMsg();
            }
            catch (Exception)
            {
            }

            // Administrators get the full technical text, including the stack trace, in place of
            // the friendly message.
            if (usuarioAdmin)
            {
                this.mensagemUsuario = mensagem.ToString();
            }
        }
    }
}
