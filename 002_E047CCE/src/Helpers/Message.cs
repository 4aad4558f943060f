/*
 * Builds an error text from a caller's message and an exception, adding line, column, method and
 * file from the frame where the exception was thrown.
 */
using System;
using System.IO;
using System.Linq;
using System.Diagnostics;

namespace E047CCE.Helpers
{
    public class Message
    {
        public static string MensagemErro(string mensagemEspecifica, Exception ex)
        {
            var mensagem = mensagemEspecifica;
            // A null dictionary, a missing row or any value other than "S" leaves this false.
            var debugSistema = Database.ParametroHelper(7842)?.FirstOrDefault().Value == "S";

            StackFrame stackFrame = new StackTrace(ex, true).GetFrame(0);
            var arquivoOrigem = "";

            var coluna = "Coluna: " + stackFrame.GetFileColumnNumber() + ". ";
            var linha = "Linha: " + stackFrame.GetFileLineNumber() + ". ";
            try
            {
                // Without file information GetFileName returns null and this throws; the catch
                // leaves arquivoOrigem empty, and line and column read 0.
                arquivoOrigem = "Arquivo: " + Path.GetFileName(stackFrame.GetFileName().ToString()) + ". ";
            }
            catch (Exception) { }
            var metodo = "Método: " + stackFrame.GetMethod().Name + ". ";

            mensagem = mensagem + " " + ex.Message + " " + linha + coluna + metodo + arquivoOrigem;

            if (debugSistema) { mensagem = mensagem + " " + ex.StackTrace; }
            // Only user 1 gets the detailed text; any other user gets mensagemEspecifica
            // unchanged.
            if (Globals.UsuarioId == 1) { mensagemEspecifica = mensagem; }

            return mensagemEspecifica;
        }
    }
}
