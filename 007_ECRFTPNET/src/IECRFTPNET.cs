/*
 * Declares the COM-visible dual contract: settings as read-write properties, and seven methods
 * that each return a bool and pass a message back through a ref string.
 */
using System;
using System.Runtime.InteropServices;

namespace ECRFTPNET
{
	/// <summary>
	/// Dual interface of ECRFTPNET: the properties the ASP pages set and the transfer methods they call.
	/// </summary>
	[ComVisible(true)]
	[InterfaceType(ComInterfaceType.InterfaceIsDual)]
	public interface IECRFTPNET : IDisposable
	{
		/// <summary>
		/// Early-bound clients call these members by vtable slot, which follows this declaration
		/// order, so only members appended at the end leave the existing slots where they were.
		/// </summary>
		string UsuarioFTP { get; set; }
		string SenhaFTP { get; set; }
		string EnderecoFTP { get; set; }
		int PortaFTP { get; set; }
		string PastaLocal { get; set; }
		string ArquivoUpload { get; set; }
		string ArquivoDownload { get; set; }
		int UsuarioInternetID { get; set; }
		bool ModoPassivo { get; set; }
		string DeletaArquivoDownload { get; set; }
		int QtdDownload { get; set; }
		bool EnviarArquivo(ref string msgRet);
		bool ReceberArquivo(ref string msgRet);
		bool ReceberListadeArquivos(ref string msgRet);
		bool ReceberListadeArquivosSFTP(ref string msgRet);
		bool EnviarArquivoSFTP(ref string msgRet);
		bool ReceberArquivoSFTP(ref string msgRet);
		bool ConnectFTPS(ref string msgRet);
	}
}
