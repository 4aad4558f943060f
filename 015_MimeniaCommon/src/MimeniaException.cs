using System;

namespace Mimenia.Common
{
    /// <summary>
    /// MimeniaException
    /// </summary>
    public class MimeniaException : ApplicationException
    {
        /// <summary>
        /// Public fields hold the details; they are not passed to the base constructor, so Message
        /// keeps its default text.
        /// </summary>
        public String Classe;
        public String Metodo;
        public String Mensagem;

        /// <summary>
        /// Construtor
        /// </summary>
        /// <param name="nomeClasse">Nome Classe</param>
        /// <param name="nomeMetodo">Nome Metodo</param>
        /// <param name="mensagem">Mensagem de Erro</param>
        public MimeniaException(string nomeClasse, string nomeMetodo, string mensagem)
        {
            Classe = nomeClasse;
            Metodo = nomeMetodo;
            Mensagem = mensagem;
        }
    }
}
