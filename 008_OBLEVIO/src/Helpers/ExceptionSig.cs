/*
 * Exception type that carries only a message.
 */
using System;

namespace OBLEVIO.Helpers
{
    internal class ExceptionSig : Exception
    {
        public ExceptionSig(string message) : base(message) { }
    }
}
