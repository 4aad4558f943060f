/*
 * Application exception that carries an integer result code alongside its message.
 */
using System;

namespace Mimenia.Common.ExceptionHelper
{

    public class SigRNException : ApplicationException
    {
        public int Code { get; set; }

        /// <summary>
        /// A call with no arguments binds here, not to the defaulted overload, so Code stays 0.
        /// </summary>
        public SigRNException()
        {
        }

        public SigRNException( int codigoRetorno = 10,  string mensagemRetorno = "") : base(mensagemRetorno)
        {
            Code = codigoRetorno;
        }
    }
}
