/*
 * Stores an exception in Log_Msg together with the user's message, the exception text, the method
 * it was taken from and the stack trace, then returns the text to show to the user. Any failure
 * while building or inserting the row is swallowed, so the caller always gets a message back.
 */
using System;
using System.Data.Odbc;
using System.Diagnostics;
using System.Data.SqlClient;
using System.Security.Principal;
using OBLEVIO.Data.Entities;
using OBLEVIO.Data.Repository;

namespace OBLEVIO.Helpers
{
    internal class DatabaseLog
    {
        public string GravaLog(string mensagemUsuario, Exception ex, string connectionString, int usuarioId)
        {
            string msg = mensagemUsuario;
            try
            {
                var st = new StackTrace(ex, true);
                // A trace built from an exception lists the frame where it was thrown first, so
                // the last frame is the outermost method it passed through.
                var frame = st.GetFrame(st.FrameCount - 1);

                var log = new LogMsg
                {
                    DataLog = DateTime.Now,
                    Msg01 = mensagemUsuario,
                    Msg02 = ex.Message,
                    Msg03 = frame.GetMethod().DeclaringType.Name + "." + frame.GetMethod().Name,
                    Msg04 = ex.StackTrace,
                    TabTipoMsgId = 1,
                    UsuarioInternetId = usuarioId,

                };
                // Only for user id 1, the method name and the exception message are appended
                // directly to the returned text with no separator in front.
                if (usuarioId == 1)     {
                    msg += log.Msg03 + " " + log.Msg02;
                }
                var repositoryMsg = new LogMsgDAO(connectionString);
                repositoryMsg.Insert(log);
            }
            catch (Exception)
            { 
            }
            return msg;
        }




    }
}
