namespace Mimenia.Common
{
    using System;
    using System.Diagnostics.CodeAnalysis;
    using System.Runtime.Serialization;
    using System.Security;
    using System.Security.Permissions;

    /// <summary>
    /// Exceção de configuração
    /// </summary>
    [Serializable]
    public class MimeniaConfigException : Exception, ISerializable
    {
        #region Constructor

        /// <summary>
        /// Inicia uma nova instância da classe <see cref="MimeniaConfigException"/>
        /// </summary>
        public MimeniaConfigException()
        {
        }

        /// <summary>
        /// Inicia uma nova instância da classe <see cref="MimeniaConfigException"/>.
        /// </summary>
        /// <param name="message">mensagem</param>
        public MimeniaConfigException(string message)
            : base(message)
        {
        }

        /// <summary>
        /// Inicia uma nova instância da classe <see cref="MimeniaConfigException"/>.
        /// </summary>
        /// <param name="message">mensagem</param>
        /// <param name="inner">exeção interna</param>
        public MimeniaConfigException(string message, Exception inner)
            : base(message, inner)
        {
        }
        #endregion

        /// <summary>
        /// Initializes a new instance of the <see cref="MimeniaConfigException"/> class with serialized data.
        /// </summary>
        /// <param name="info">
        /// The SerializationInfo that holds the serialized object data about the exception being thrown.
        /// </param>
        /// <param name="context">
        /// The StreamingContext that contains contextual information about the source or destination.
        /// </param>
        protected MimeniaConfigException(SerializationInfo info, StreamingContext context)
            : base(info, context)
        {
        }
    }
}
