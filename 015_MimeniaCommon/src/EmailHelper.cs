using System;
using System.Net.Mail;
using System.Net;
using System.ComponentModel;
using System.Runtime.CompilerServices;
using System.Threading;

namespace Mimenia.Common
{
    #region

    /// <summary>
    /// Classe responsável por enviar e-mails.
    /// </summary>
    public class EmailHelper
    {
        /// <summary>
        /// The send state is static, so all callers share one message and one SmtpClient; callers
        /// enter EnviarEmail one at a time, and only one send is in flight at a time.
        /// </summary>
        static StatusEnvio mailSent;
        static MailMessage mail;
        static SmtpClient smtp;
        static DateTime horarioInicioEspera;
        static TimeSpan span;

        /// <summary>
        /// Método responsável pelo envio de e-mails.
        /// </summary>
        /// <param name="_emailFrom">E-mail de Origem.</param>
        /// <param name="_emailsTo">Array com os e-mails de destino.</param>
        /// <param name="_emailsCc">Array com os e-mails em Cc.</param>
        /// <param name="_emailsBcc">Array com os e-mails em Cco.</param>
        /// <param name="_assunto">Assunto do e-mail.</param>
        /// <param name="_texto">Texto do e-mail.</param>
        /// <param name="_textoHtml">Flag que define se o texto é HTML(TRUE) ou não(FALSE).</param>
        /// <param name="_usuarioSmtp">Usuario de autenticação do e-mail.</param>
        /// <param name="_senhaSmtp">Senha de autenticação do e-mail.</param>
        /// <param name="_smtpSsl">Flag que define se o envio é com SSL(TRUE) ou não(FALSE).</param>
        /// <param name="_hostSmtp">Servidor SMTP para ser utilizado no envio.</param>
        /// <param name="_portaSmpt">Porta SMTP para ser utilizado no envio.</param>
        /// <param name="_anexos">Array com a lista de arquivos para anexar ao e-mail (passar o caminho completo dos arquivos).</param>
        [MethodImpl(MethodImplOptions.Synchronized)]
        public static void EnviarEmail(string _emailFrom, string[] _emailsTo, string[] _emailsCc, string[] _emailsBcc,
                                        string _assunto, string _texto, bool _textoHtml, string _usuarioSmtp, string _senhaSmtp,
                                        bool _smtpSsl, string _hostSmtp, int _portaSmpt, string[] _anexos)
        {

            horarioInicioEspera = DateTime.Now;
            int tempoTimeoutEnvioEmail = 0;

            try
            {
                // The timeout is in minutes, read from a parameter. If the lookup or conversion
                // fails, 7 minutes is used.
                tempoTimeoutEnvioEmail = Convert.ToInt32(ParametroHelper.ConsultarParametro(20013600L));
            }
            catch (Exception)
            {
                tempoTimeoutEnvioEmail = 7;
            }

            //enquanto estiver enviando um e-mail, fará o looping. Quando concluir a thread onmpletecallback irá mudar o status
            while (mailSent == StatusEnvio.Enviando)
            {
                span = DateTime.Now.Subtract(horarioInicioEspera);
                if (span.TotalMinutes >= tempoTimeoutEnvioEmail)
                {
                    mailSent = StatusEnvio.Falha;
                    // The state is set to Falha before cancelling, and the loop exits on the next
                    // test.
                    smtp?.SendAsyncCancel();
                }
                else
                {
                    // The loop polls every 5 seconds, blocking the calling thread until the
                    // earlier send finishes or times out.
                    Thread.Sleep(5000); //espera 5s
                }
            }
            
            try
            {
                mail = new MailMessage();
                smtp = new SmtpClient();
                smtp.Host = _hostSmtp;
                smtp.Port = _portaSmpt;
                smtp.EnableSsl = _smtpSsl;
                smtp.DeliveryMethod = SmtpDeliveryMethod.Network;

                if (_usuarioSmtp != null)
                {
                    smtp.Credentials = new NetworkCredential(_usuarioSmtp, _senhaSmtp);
                }

                mail = new MailMessage();
                mail.From = new MailAddress(_emailFrom);
                for (int i = 0; i < _emailsTo.Length; i++)
                {
                    mail.To.Add(_emailsTo[i]);
                }

                if (_emailsCc != null)
                {
                    for (int i = 0; i < _emailsCc.Length; i++)
                    {
                        mail.CC.Add(_emailsCc[i]);
                    }
                }

                if (_emailsBcc != null)
                {
                    for (int i = 0; i < _emailsBcc.Length; i++)
                    {
                        mail.Bcc.Add(_emailsBcc[i]);
                    }
                }

                mail.Subject = _assunto;
                if (_textoHtml)
                {
                    // HTML text goes into an alternate view with type text/html, and the plain
                    // Body is left empty.
                    AlternateView av1 = AlternateView.CreateAlternateViewFromString(_texto, null, "text/html");
                    mail.AlternateViews.Add(av1);
                    mail.IsBodyHtml = true;
                }
                else
                {
                    mail.Body = _texto;
                }

                if (_anexos != null)
                {
                    foreach (string anexo in _anexos)
                    {
                        Attachment att = new Attachment(anexo);
                        mail.Attachments.Add(att);
                    }
                }

                // A new SmtpClient is made for each send, so each handler is attached once to its
                // own client.
                smtp.SendCompleted += new SendCompletedEventHandler(SendCompletedCallback);
                // The state is set before SendAsync, so a completion that arrives at once is not
                // overwritten back to Enviando.
                mailSent = StatusEnvio.Enviando;
                smtp.SendAsync(mail, _assunto);
            }
            catch (Exception)
            {
                // mail was created just above, so it is not null here. The failure is recorded as
                // Falha and the exception is not raised to the caller.
                mail.Dispose();
                mail = null;
                smtp = null;
                mailSent = StatusEnvio.Falha;
            }
        }

        /// <summary>
        /// Método que receberá os dados de retorno da envio assíncrono de e-mails. Após processar daqui, terá a finalização da thread de envio de e-mails.
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private static void SendCompletedCallback(object sender, AsyncCompletedEventArgs e)
        {
            // UserState carries the subject passed to SendAsync, so the log line can name the
            // message.
            string assunto = (string)e.UserState;

            if (e.Cancelled)
            {
                mailSent = StatusEnvio.Falha;
            }
            // On error the message and its attachments are released; the client is kept. A send
            // that succeeds releases both.
            if (e.Error != null)
            {
                try
                {
                    LogMsgHelper logMsgHelper = new LogMsgHelper();
                    logMsgHelper.TipoMsg = TipoMsg.Erro;
                    logMsgHelper.UsuarioId = 1;
                    // The log text is passed with 255, and ValorizarMensagem is called before the
                    // other fields here.
                    logMsgHelper.ValorizarMensagem("Falha no envio de e-mail (" + assunto + ") com a descrição: " + e.Error.ToString(), 255);
                    logMsgHelper.GravarLogMsg();
                }
                catch (Exception)
                {

                }
                mail.Dispose();
                mailSent = StatusEnvio.Falha;
            }
            // A cancellation (by the timeout, which already set Falha and went on) stays Falha
            // and leaves the next send's message alone.
            else if (!e.Cancelled)
            {
                mail.Dispose();
                mail = null;
                smtp = null;
                mailSent = StatusEnvio.Enviado;
            }
        }

        #endregion
    }
}
