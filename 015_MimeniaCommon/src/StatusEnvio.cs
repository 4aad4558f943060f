namespace Mimenia.Common
{
    /// <summary>
    /// Situação do envio.
    /// </summary>
    public enum StatusEnvio
    {
        Enviado = 0,
        Enviando = 1,
        Falha = 2
    }
}
