/*
 * Declares the COM-visible dual contract: settings as read-write properties, and six transfer
 * methods that each return a bool and pass a message back through a ref string.
 */
using System;
using System.Runtime.InteropServices;

namespace E066FTPNet
{
    /// <summary>
    /// Dual interface of E066FTPNet: the properties the ASP pages set and the transfer methods they call.
    /// </summary>
    [ComVisible(true)]
    [InterfaceType(ComInterfaceType.InterfaceIsDual)]
    public interface IE066FTPNet : IDisposable
    {
        /// <summary>
        /// Because the interface is dual, early-bound clients call members by vtable slot, which
        /// follows declaration order, so inserting or reordering members here breaks them.
        /// </summary>
        int QtdDownload { get; set; }
        string UsuarioFTP { get; set; }
        string SenhaFTP { get; set; }
        string EnderecoFTP { get; set; }
        int PortaFTP { get; set; }
        string PastaLocal { get; set; }
        string ArquivoUpload { get; set; }
        string ArquivoDownload { get; set; }
        int UsuarioInternetID { get; set; }
        bool ModoPassivo { get; set; }
        bool UseBinary { get; set; }
        string DeletaArquivoDownload { get; set; }
        int VersaoApiFtp { get; set; }
        bool EnviarArquivo(ref string msgRet);
        bool ReceberArquivo(ref string msgRet);
        bool ReceberListadeArquivos(ref string msgRet);
        bool ReceberListadeArquivosSFTP(ref string msgRet);
        bool EnviarArquivoSFTP(ref string msgRet);
        bool ReceberArquivoSFTP(ref string msgRet);
    }
}
