using System;
using System.Net;
using System.IO;
using System.Collections;
using System.Collections.Generic;
using System.EnterpriseServices;
using System.Runtime.InteropServices;
using Tamir.SharpSsh.jsch;

namespace ECRFTPNET
{
	[ClassInterface(ClassInterfaceType.AutoDispatch)]
	[ProgId("ECRFTPNET25.ECRFTPNET")]
	[Transaction(TransactionOption.NotSupported)]
	[JustInTimeActivation]
	[EventTrackingEnabled(true)]
	[ComVisible(true)]
	public class ECRFTPNET : ServicedComponent, IECRFTPNET
	{
		private string _usuarioFTP = "";
		public string UsuarioFTP
		{
			get { return _usuarioFTP; }
			set { _usuarioFTP = value; }
		}

		private string _senhaFTP = "";
		public string SenhaFTP
		{
			get { return _senhaFTP; }
			set { _senhaFTP = value; }
		}

		private string _enderecoFTP = "";
		public string EnderecoFTP
		{
			get { return _enderecoFTP; }
			set { _enderecoFTP = value; }
		}

		private int _portaFTP = 0;
		public int PortaFTP
		{
			get { return _portaFTP; }
			set { _portaFTP = value; }
		}

		private string _pastaLocal = "";
		public string PastaLocal
		{
			get { return _pastaLocal; }
			set { _pastaLocal = value; }
		}

		private string _arquivoUpload = "";
		public string ArquivoUpload
		{
			get { return _arquivoUpload; }
			set { _arquivoUpload = value; }
		}

		private string _arquivoDownload = "";
		public string ArquivoDownload
		{
			get { return _arquivoDownload; }
			set { _arquivoDownload = value; }
		}

		private int _usuarioInternetID = 0;
		public int UsuarioInternetID
		{
			get { return _usuarioInternetID; }
			set { _usuarioInternetID = value; }
		}
		
		private bool _modoPassivo = false;
		public bool ModoPassivo
		{
			get { return _modoPassivo; }
			set { _modoPassivo = value; }
		}

		private string _deletaArquivoDownload = "N";
		public string DeletaArquivoDownload
		{
			get { return _deletaArquivoDownload; }
			set { _deletaArquivoDownload = value; }
		}
		
		private int _qtdDownload = 1;
		public int QtdDownload
		{
			get { return _qtdDownload; }
			set { _qtdDownload = value; }
		}
				
		public bool EnviarArquivo(ref string msgRet)
		{
			FileStream fs = null;
			try
			{
				// The port is defaulted before any check and kept on the instance, so a later SFTP
				// call on the same object will not fall back to 22.
				if (_portaFTP == 0) { _portaFTP = 21; }

				String nomeArquivoUpload = "";
				if (!Consiste(ref msgRet)) { return false; }

				if (_pastaLocal.Trim() == "")
				{
					msgRet = "Informe a pasta onde está localizado o arquivo a ser enviado para o servidor FTP.";
					return false;
				}
				if (_arquivoUpload.Trim() == "")
				{
					msgRet = "Informe o arquivo a ser enviado para o servidor FTP.";
					return false;
				}
				if (_arquivoDownload.Trim() != "")
				{
					msgRet = "Não é possível informar um arquivo para download nessa operação.";
					return false;
				}

				//Montar o nome completo do arquivo que está na pasta a ser enviado para o FTP
				nomeArquivoUpload = _pastaLocal + "\\" + _arquivoUpload;
				//verifica se o arquivo existe
				if (!File.Exists(nomeArquivoUpload))
				{
					msgRet = "O arquivo " + _arquivoUpload + " não foi encontrado no diretório " + _pastaLocal + ".";
					return false;
				}

				//Consistir o endereço do FTP
				string servidorDeFTP;
				if (_enderecoFTP.IndexOf("/") > 0)
				{
					servidorDeFTP = _enderecoFTP.Substring(0, _enderecoFTP.IndexOf("/"));
					if (_enderecoFTP.Contains("ftp://"))
						servidorDeFTP = _enderecoFTP.Substring(6, _enderecoFTP.LastIndexOf("/") - 6);
				}
				else
				{
					servidorDeFTP = _enderecoFTP;
				}

				int posicaoInicial = 0;
				int posicaoFinal = 0;

				//Se tiver informado a porta na rota do FTP
				if (servidorDeFTP.IndexOf(":") > 0)
				{
					posicaoInicial = servidorDeFTP.IndexOf(":");
					posicaoInicial += 1;
					posicaoFinal = servidorDeFTP.Length;
					//porta informada na rota do FTP tem que ser igual a informada na IECRFTPNET, caso contrario ele assumirá o valor informado na rota
					if (_portaFTP == 21 && servidorDeFTP.Substring(posicaoInicial, posicaoFinal - posicaoInicial) != "21")
					{
						_portaFTP = Convert.ToInt32(servidorDeFTP.Substring(posicaoInicial, posicaoFinal - posicaoInicial));
					}
					servidorDeFTP = servidorDeFTP.Substring(0, servidorDeFTP.IndexOf(":"));
				}

				posicaoInicial = 0;
				posicaoInicial = _enderecoFTP.IndexOf("/");
				posicaoInicial += 1;
				posicaoFinal = 0;
				posicaoFinal = _enderecoFTP.Length;

				string pastaServidor;
				// posicaoInicial is IndexOf plus 1, so it is 0 when there is no slash and 1 when
				// the address starts with one. Only a slash after the first character yields a
				// folder.
				if (posicaoInicial > 1)
				{
					pastaServidor = _enderecoFTP.Substring(posicaoInicial, posicaoFinal - posicaoInicial);
					if (_enderecoFTP.Contains("ftp://"))
						pastaServidor = _enderecoFTP.Substring(_enderecoFTP.LastIndexOf("/") + 1);
				}
				else
				{
					pastaServidor = "";
				}

				FileInfo objFile = new FileInfo(nomeArquivoUpload);

				if (pastaServidor.Length > 1)
				{ 
				    if(!pastaServidor.Substring(0, 1).Equals("/")){ 
					  pastaServidor = "/" + pastaServidor;
					}
				}
				
				//Criar o objeto FtpWebRequest
				string FullAddress = "ftp://" + servidorDeFTP + ":" + _portaFTP.ToString() + pastaServidor + "/" + objFile.Name;
				FtpWebRequest request = (FtpWebRequest)WebRequest.Create(new Uri(FullAddress));
				request.Credentials = new NetworkCredential(_usuarioFTP, _senhaFTP);
				request.KeepAlive = false;
				request.Method = "STOR";
				request.UseBinary = true;
				request.UsePassive = _modoPassivo;
				// ContentLength is the file length read when FileInfo was built. A file that grows
				// before the read loop finishes sends more bytes than announced.
				request.ContentLength = objFile.Length;
				//Definir o tamanho do buffer  

				int buffLength = 2048;
				request.Timeout = 120000;

				byte[] buff = new Byte[buffLength];

				//Abrir o arquivo para leitura
				fs = objFile.OpenRead();

				//Armazenar o objeto da conexão
				Stream strm;
				try
				{
					// This is where the connection and login actually happen, so bad credentials
					// or an unreachable host surface here with the server's message appended.
					strm = request.GetRequestStream();
				}
				catch (Exception e)
				{
					msgRet = "Não foi possível a conexão ao endereço de FTP. Verifique as configurações." + e.Message;
					fs.Close();
					objFile = null;
					request = null;
					return false;
				}

				//Leitura do objeto de FileStream escrevendo nos dados de Stream do FTP.
				int contentLen = fs.Read(buff, 0, buffLength);
				if (!strm.CanWrite)
				{
					msgRet = "Não é possível escrever no endereço de FTP. Verifique as configurações.";
					strm.Close();
					return false;
				}

				while (contentLen != 0)
				{
					strm.Write(buff, 0, contentLen);
					contentLen = fs.Read(buff, 0, buffLength);
				}

				//fechar os arquivos abertos.
				strm.Close();
				fs.Close();
				objFile = null;
				request = null;
				msgRet = "";
				return true;
			}
			catch (Exception ex)
			{
				msgRet = "Acesso ao envio do arquivo para o servidor FTP não disponível.";
				// Exception text is appended only for user ID 1. Every other caller gets just the
				// fixed message.
				if (_usuarioInternetID == 1) { msgRet += " " + ex.Message; }
				return false;
			}
			finally
			{
				if (fs != null) { fs.Close(); }
			}
		}
		
		//Método para obter o arquivo do servidor de FTP, o ECR não tem acesso direto então tem que executar esse método.    
		public bool ReceberArquivo(ref string msgRet)
		{
			FileStream outputStream = null;
			FtpWebResponse response = null;
			try
			{
				if (_portaFTP == 0) { _portaFTP = 21; }

				//Consistir os atributos
				if (!Consiste(ref msgRet)) { return false; }
				if (_pastaLocal.Trim() == "")
				{
					msgRet = "Informe a pasta onde o arquivo será salvo.";
					return false;
				}
				if (_arquivoUpload.Trim() != "")
				{
					msgRet = "Não é possível informar um arquivo para upload nessa operação.";
					return false;
				}
				if (_arquivoDownload.Trim() == "")
				{
					msgRet = "Informe o arquivo que será baixado do servidor FTP.";
					return false;
				}

				//Consistir se a Pasta existe 
				FtpWebRequest request;
				DirectoryInfo dir = new DirectoryInfo(_pastaLocal);
				if (!dir.Exists)
				{
					msgRet = "A pasta " + _pastaLocal + " não foi encontrado.";
					return false;
				}

				//Consistir se o arquivo existe
				if (!VerificarExistenciaArquivoFTP(ref msgRet))
				{
					msgRet = "O arquivo " + _arquivoDownload + " não foi encontrado no servidor FTP.";
					return false;
				}

				//Consistir se o DeletaArquivoDownload se foi configurado corretamente
				if (_deletaArquivoDownload.Trim() != "S" && _deletaArquivoDownload.Trim() != "N")
				{
					DeletaArquivoDownload = "N";
				}

				//Criar o arquivo no servidor local 
				outputStream = new FileStream(_pastaLocal + "\\" + _arquivoDownload, FileMode.Create);

				//Consistir o endereço do FTP
				string servidorDeFTP;
				if (_enderecoFTP.IndexOf("/") > 0)
				{
					servidorDeFTP = _enderecoFTP.Substring(0, _enderecoFTP.IndexOf("/"));
					if (_enderecoFTP.Contains("ftp://"))
						servidorDeFTP = _enderecoFTP.Substring(6, _enderecoFTP.LastIndexOf("/") - 6);
				}
				else
				{
					servidorDeFTP = _enderecoFTP;
				}

				int posicaoInicial = 0;
				int posicaoFinal = 0;

				//Se tiver informado a porta na rota do FTP
				if (servidorDeFTP.IndexOf(":") > 0)
				{
					posicaoInicial = servidorDeFTP.IndexOf(":");
					posicaoInicial += 1;
					posicaoFinal = servidorDeFTP.Length;
					//porta informada na rota do FTP tem que ser igual a informada na IECRFTPNET, caso contrario ele assumirá o valor informado na rota
					if (_portaFTP == 21 && servidorDeFTP.Substring(posicaoInicial, posicaoFinal - posicaoInicial) != "21")
					{
						_portaFTP = Convert.ToInt32(servidorDeFTP.Substring(posicaoInicial, posicaoFinal - posicaoInicial));
					}
					servidorDeFTP = servidorDeFTP.Substring(0, servidorDeFTP.IndexOf(":"));
				}

				posicaoInicial = 0;
				posicaoInicial = _enderecoFTP.IndexOf("/");
				posicaoInicial += 1;
				posicaoFinal = 0;
				posicaoFinal = _enderecoFTP.Length;

				string pastaServidor;
				if (posicaoInicial > 1)
				{
					pastaServidor = _enderecoFTP.Substring(posicaoInicial, posicaoFinal - posicaoInicial);
					if (_enderecoFTP.Contains("ftp://"))
						pastaServidor = _enderecoFTP.Substring(_enderecoFTP.LastIndexOf("/") + 1);
				}
				else
				{
					pastaServidor = "";
				}

				if (pastaServidor.Length > 1)
				{ 
				    if(!pastaServidor.Substring(0, 1).Equals("/")){ 
					  pastaServidor = "/" + pastaServidor;
					}
				}
				
				//Criar o objeto de FTP  
				string FullAddress = "ftp://" + servidorDeFTP + ":" + _portaFTP.ToString() + pastaServidor + "/" + _arquivoDownload;
				request = (FtpWebRequest)FtpWebRequest.Create(new Uri(FullAddress));
				request.Method = "RETR";
				request.UseBinary = true;
				request.UsePassive = _modoPassivo;
				request.Credentials = new NetworkCredential(_usuarioFTP, _senhaFTP);

				// GetResponse sends RETR and is where a missing or unreadable remote file throws,
				// caught by the outer handler.
				response = (FtpWebResponse)request.GetResponse();

				//Criando objeto para a leitura da resposta do servidor FTP
				Stream ftpStream;
				try
				{
					ftpStream = response.GetResponseStream();
				}
				catch (Exception)
				{
					// These messages use += so they keep any text left in msgRet by the earlier
					// checks.
					msgRet += "Não foi possível a conexão ao endereço de FTP. Verifique as configurações.";
					return false;
				}
				int bufferSize = 2048;

				//armazenar os dados
				int readCount;
				byte[] buffer = new byte[bufferSize];

				//percorrendo os dados do FTP e armazenando no arquivo
				if (!ftpStream.CanRead)
				{
					msgRet += "Não foi possível a leitura no endereço de FTP. Verifique as configurações.";
					return false;
				}

				readCount = ftpStream.Read(buffer, 0, bufferSize);
				while (readCount > 0)
				{
					outputStream.Write(buffer, 0, readCount);
					readCount = ftpStream.Read(buffer, 0, bufferSize);
				}

				//Fechar objetos abertos
				ftpStream.Close();
				outputStream.Close();
				response.Close();

				//Quando chega nessa parte, o download foi executado com sucesso
				//Verificar se é necessário deletar no servidor de FTP
				//'S' para sim, e para não, o valor precisa ser 'N'
				if (DeletaArquivoDownload.Trim() == "S")
				{
					//Método para deletar o arquivo de FTP
					if (!DeleteFtpFile(ref msgRet, _arquivoDownload))
					{
						return false;
					}
				}
				msgRet = "";
				return true;
			}
			catch (Exception ex)
			{
				msgRet = "Acesso ao download do arquivo não disponível.";
				if (_usuarioInternetID == 1) { msgRet += " " + ex.Message; }
				return false;
			}
			finally
			{
				if (outputStream != null) { outputStream.Close(); }
				if (response != null) { response.Close(); }
			}
		}
		
		//Método para obter a lista de arquivos do servidor de FTP
		private List<string> ListarArquivos(ref string msgRet)
		{
			FtpWebRequest request;
			List<string> listaDeArquivos = new List<string>();
			//Perguntar o diretório diretamente no FTP
			try
			{
				if (_portaFTP == 0) { _portaFTP = 21; }

				if (!Consiste(ref msgRet)) { throw new Exception(msgRet); }

				if (_pastaLocal.Trim() == "")
				{
					msgRet = "Informe a pasta onde os arquivos serão salvos.";
					throw new Exception(msgRet);
				}
				if (_arquivoUpload.Trim() != "")
				{
					msgRet = "Não é possível informar um arquivo para upload nessa operação.";
					throw new Exception(msgRet);
				}
				if (_arquivoDownload.Trim() == "")
				{
					msgRet = "Informe o arquivo que será baixado do servidor FTP.";
					throw new Exception(msgRet);
				}

				//Consistir se a Pasta existe 
				DirectoryInfo dir = new DirectoryInfo(_pastaLocal);
				if (!dir.Exists)
				{
					msgRet = "A pasta " + _pastaLocal + " não foi encontrado.";
					throw new Exception(msgRet);
				}

				//Consistir o FullAddress
				string servidorDeFTP = _enderecoFTP.IndexOf("/") > 0 ? _enderecoFTP.Substring(0, _enderecoFTP.IndexOf("/")) : _enderecoFTP;
				if (_enderecoFTP.Contains("ftp://"))
				{
					servidorDeFTP = _enderecoFTP.Substring(6, _enderecoFTP.LastIndexOf("/")-6);
				}

				int posicaoInicial = 0;
				int posicaoFinal = 0;

				if (servidorDeFTP.IndexOf(":") > 0)
				{
					posicaoInicial = servidorDeFTP.IndexOf(":");
					posicaoInicial += 1;
					posicaoFinal = servidorDeFTP.Length;
					//porta informada na rota do FTP tem que ser igual a informada na IECRFTPNET, caso contrario ele assumirá o valor informado na rota
					if (_portaFTP == 21 && servidorDeFTP.Substring(posicaoInicial, posicaoFinal - posicaoInicial) != "21")
					{
						_portaFTP = Convert.ToInt32(servidorDeFTP.Substring(posicaoInicial, posicaoFinal - posicaoInicial));
					}
					servidorDeFTP = servidorDeFTP.Substring(0, servidorDeFTP.IndexOf(":"));
				}

				posicaoInicial = 0;
				posicaoInicial = _enderecoFTP.IndexOf("/");
				posicaoInicial += 1;
				posicaoFinal = 0;
				posicaoFinal = _enderecoFTP.Length;
				string pastaServidor = posicaoInicial > 0 ? _enderecoFTP.Substring(posicaoInicial, posicaoFinal - posicaoInicial) : "";

				if (_enderecoFTP.Contains("ftp://"))
				{
					pastaServidor = _enderecoFTP.Substring(_enderecoFTP.LastIndexOf("/")+1);
				}

				//Criar o objeto de FTP  
				StreamReader sr;
				try
				{
					UriBuilder uri = new UriBuilder();
					uri.Host = servidorDeFTP;
					uri.Port = _portaFTP;
					// UriBuilder may escape characters in the path, whereas the other FTP methods
					// build the URI by string concatenation.
					uri.Path = pastaServidor + "/" + _arquivoDownload;
					uri.Scheme = Uri.UriSchemeFtp;

					request = (FtpWebRequest)FtpWebRequest.Create(uri.Uri);
					request.Method = "NLST";
					request.UseBinary = true;
					request.UsePassive = _modoPassivo;
					request.Credentials = new NetworkCredential(_usuarioFTP, _senhaFTP);
				}
				catch (Exception)
				{
					// The password is masked in this message, so it can reach the caller through
					// ex.Message for user ID 1.
					throw new Exception(String.Format("Erro ao acessar FTP. Host: {0} Port: {1} Path:  {2}/{3} Usuario: {4} Senha: {5}", servidorDeFTP, _portaFTP, pastaServidor, _arquivoDownload, _usuarioFTP, "****"));
				}

				sr = new StreamReader(request.GetResponse().GetResponseStream());

				string fileName;
				// Each NLST line is taken as a file name. Depending on the server it may include
				// the folder prefix, which the containment check then judges.
				while ((fileName = sr.ReadLine()) != null) {
					listaDeArquivos.Add(fileName);
				}

				sr.Close();
				sr.Dispose();
				request = null;
				return listaDeArquivos;
			}
			catch (Exception ex)
			{
				throw ex;
			}
		}
		//Método para saber se o arquivo existe no servidor de FTP ou não
		private bool VerificarExistenciaArquivoFTP(ref string msgRet)
		{
			try
			{
				if (_portaFTP == 0) { _portaFTP = 21; }

				if (!Consiste(ref msgRet)) { throw new Exception(msgRet); }
				if (_pastaLocal.Trim() == "")
				{
					msgRet = "Informe a pasta onde os arquivos serão salvos.";
					throw new Exception(msgRet);
				}
				if (_arquivoUpload.Trim() != "")
				{
					msgRet = "Não é possível informar um arquivo para upload nessa operação.";
					throw new Exception(msgRet);
				}
				if (_arquivoDownload.Trim() == "")
				{
					msgRet = "Informe o arquivo que será baixado do servidor FTP.";
					throw new Exception(msgRet);
				}

				//Consistir o FullAddress
				FtpWebRequest request;
				string servidorDeFTP;
				if (_enderecoFTP.IndexOf("/") > 0)
				{
					servidorDeFTP = _enderecoFTP.Substring(0, _enderecoFTP.IndexOf("/"));
					if (_enderecoFTP.Contains("ftp://"))
						servidorDeFTP = _enderecoFTP.Substring(6, _enderecoFTP.LastIndexOf("/") - 6);
				}
				else
				{
					servidorDeFTP = _enderecoFTP;
				}

				int posicaoInicial = 0;
				int posicaoFinal = 0;

				if (servidorDeFTP.IndexOf(":") > 0)
				{
					posicaoInicial = servidorDeFTP.IndexOf(":");
					posicaoInicial += 1;
					posicaoFinal = servidorDeFTP.Length;
					//porta informada na rota do FTP tem que ser igual a informada na IECRFTPNET, caso contrario ele assumirá o valor informado na rota
					if (_portaFTP == 21 && servidorDeFTP.Substring(posicaoInicial, posicaoFinal - posicaoInicial) != "21")
					{
						_portaFTP = Convert.ToInt32(servidorDeFTP.Substring(posicaoInicial, posicaoFinal - posicaoInicial));
					}
					servidorDeFTP = servidorDeFTP.Substring(0, servidorDeFTP.IndexOf(":"));
				}

				posicaoInicial = 0;
				posicaoInicial = _enderecoFTP.IndexOf("/");
				posicaoInicial += 1;
				posicaoFinal = 0;
				posicaoFinal = _enderecoFTP.Length;

				string pastaServidor;
				if (posicaoInicial > 1)
				{
					pastaServidor = _enderecoFTP.Substring(posicaoInicial, posicaoFinal - posicaoInicial);
					if (_enderecoFTP.Contains("ftp://"))
						pastaServidor = _enderecoFTP.Substring(_enderecoFTP.LastIndexOf("/") + 1);
				}
				else
				{
					pastaServidor = "";
				}

				if (pastaServidor.Length > 1) { 
				  if(!pastaServidor.Substring(0, 1).Equals("/")){ 
				    pastaServidor = "/" + pastaServidor;
				  }
				}

				//Criar o objeto de FTP  

				string FullAddress = "ftp://" + servidorDeFTP + ":" + _portaFTP.ToString() + pastaServidor + "/" + _arquivoDownload;
				request = (FtpWebRequest)FtpWebRequest.Create(new Uri(FullAddress));

				request.UseBinary = true;
				request.UsePassive = _modoPassivo;
				request.Credentials = new NetworkCredential(_usuarioFTP, _senhaFTP);
				//Definir o método como tamanho
				request.Method = "SIZE";

				try
				{
					//Resposta para guardar se o arquivo existe
					FtpWebResponse response = (FtpWebResponse)request.GetResponse();
					response.Close();
				}
				catch (WebException ex)
				{

					// ex.Response is null when no FTP reply was received, e.g. a timeout. Reading
					// StatusCode then throws, and the outer catch rethrows.
					FtpWebResponse response = (FtpWebResponse)ex.Response;
					if (response.StatusCode == FtpStatusCode.ActionNotTakenFileUnavailable)
					{
						response.Close();
						return false;
					}
					response.Close();
				}

				request = null;
				return true;
			}
			catch (Exception ex)
			{
				throw ex;
			}
		}
		
		//Método para obter a lista de arquivos do servidor de FTP, o ECR não tem acesso direto então tem que executar esse método.    
		public bool ReceberListadeArquivos(ref string msgRet)
		{
			try
			{
				//Consistir os atributos
				if (!Consiste(ref msgRet)) { return false; }
				if (_arquivoUpload.Trim() != "")
				{
					msgRet = "Não é possível informar um arquivo para upload nessa operação.";
					return false;
				}
				if (_arquivoDownload.Trim() == "")
				{
					msgRet = "Informe os arquivos que serão baixados do servidor FTP.";
					return false;
				}

				//Consistir se a Pasta existe 
				DirectoryInfo dir = new DirectoryInfo(_pastaLocal);
				if (!dir.Exists)
				{
					msgRet = "A pasta " + _pastaLocal + " não foi encontrado.";
					return false;
				}

				// ListarArquivos throws on any failure, so a missing list reaches the catch below
				// and not the null check.
				List<String> listaDeArquivos = ListarArquivos(ref msgRet);

				//Consistir se o arquivo existe
				if (listaDeArquivos != null)
				{
					if (listaDeArquivos.Count > 0)
					{
						if (_qtdDownload > 0)
						{
							// A positive QtdDownload caps how many names are taken in server
							// order. Zero or negative means all. Example: QtdDownload 3 with 10
							// names downloads the first 3.
							for (var i = 0; i < _qtdDownload && i < listaDeArquivos.Count; i++)
							{	
								var fileName = listaDeArquivos[i];	
								if(fileName.Length > 0)
								{
									if (!ArquivoNaPastaLocal(fileName))
									{
										msgRet = "O arquivo " + fileName + " não pode ser salvo fora da pasta " + _pastaLocal + ".";
										return false;
									}
									// ArquivoDownload is overwritten with each listed name, so
									// after the call it holds the last file handled, not the
									// original pattern. ReceberArquivo re-validates and reconnects
									// per file.
									_arquivoDownload = fileName;
									//Método para receber o arquivo do servidor de FTP, o ECR não tem acesso direto
									if (!ReceberArquivo(ref msgRet))
									{
										return false;
									}
								}
							}
						}
						else
						{
							//Efetuar o download de todos os arquivos										
							foreach (String fileName in listaDeArquivos)
							{
								if (fileName.Length > 0)
								{
									if (!ArquivoNaPastaLocal(fileName))
									{
										msgRet = "O arquivo " + fileName + " não pode ser salvo fora da pasta " + _pastaLocal + ".";
										return false;
									}
									_arquivoDownload = fileName;
									//Método para receber o arquivo do servidor de FTP, o ECR não tem acesso direto
									if (!ReceberArquivo(ref msgRet))
									{
										return false;
									}
								}
							}
						}	
					}	
				}

				msgRet = "";
				return true;
			}
			catch (Exception ex)
			{
				msgRet = "Acesso ao download dos arquivos não disponível.";
				if (_usuarioInternetID == 1) { msgRet += " " + ex.Message; }
				return false;
			}
		}
		//Método para obter os arquivos do servidor de SFTP, o ECR não tem acesso direto então tem que executar esse método.    
		public bool ReceberListadeArquivosSFTP(ref string msgRet)
		{
			Session session = null;
			try
			{
				// The SFTP default is 22. The port override below compares against 22 instead of
				// 21.
				if (_portaFTP == 0){ _portaFTP = 22; }

				//Consistir os atributos
				if (!Consiste(ref msgRet)) { return false; }
				if (_arquivoUpload.Trim() != "")
				{
					msgRet = "Não é possível informar um arquivo para upload nessa operação.";
					return false;
				}
				if (_arquivoDownload.Trim() == "")
				{
					msgRet = "Informe os arquivos que serão baixados do servidor FTP.";
					return false;
				}

				//Consistir se a Pasta existe 
				DirectoryInfo dir = new DirectoryInfo(_pastaLocal);
				if (!dir.Exists)
				{
					msgRet = "A pasta " + _pastaLocal + " não foi encontrado.";
					return false;
				}

				//Consistir o endereço do FTP
				string servidorDeFTP;
				servidorDeFTP = _enderecoFTP.IndexOf("/") > 0 ? _enderecoFTP.Substring(0, _enderecoFTP.IndexOf("/")) : _enderecoFTP;

				int posicaoInicial = 0;
				int posicaoFinal = 0;

				if (servidorDeFTP.IndexOf(":") > 0)
				{
					posicaoInicial = servidorDeFTP.IndexOf(":");
					posicaoInicial += 1;
					posicaoFinal = servidorDeFTP.Length;
					//porta informada na rota do FTP tem que ser igual a informada na IECRFTPNET, caso contrario ele assumirá o valor informado na rota
					if (_portaFTP == 22 && servidorDeFTP.Substring(posicaoInicial, posicaoFinal - posicaoInicial) != "22")
					{
						_portaFTP = Convert.ToInt32(servidorDeFTP.Substring(posicaoInicial, posicaoFinal - posicaoInicial));
					}
					servidorDeFTP = servidorDeFTP.Substring(0, servidorDeFTP.IndexOf(":"));
				}

				posicaoInicial = 0;
				posicaoInicial = _enderecoFTP.IndexOf("/");
				posicaoInicial += 1;
				posicaoFinal = 0;
				posicaoFinal = _enderecoFTP.Length;

				string pastaServidor = posicaoInicial > 0 ? _enderecoFTP.Substring(posicaoInicial, posicaoFinal - posicaoInicial) : "";
				if (pastaServidor.Length > 1 && !pastaServidor.Substring(0, 1).Equals("/")) { pastaServidor = "/" + pastaServidor; }
				//Conectar no SFTP											
				JSch jSch = new JSch();
				session = jSch.getSession(_usuarioFTP, servidorDeFTP, _portaFTP);
				MyUserInfo ui = new MyUserInfo();
				ui.setPassword = _senhaFTP;
				session.setUserInfo(ui);

				try
				{
					session.connect();
				}
				catch (Exception ex)
				{
					msgRet = "Não foi possivel conectar ao SFTP. " + ex.Message;
					throw new Exception(msgRet);
				}
				Channel channel = session.openChannel("sftp");
				channel.connect();
				ChannelSftp sftp = (ChannelSftp)channel;

				//Se o arquivo existir, efetua o download, se não retorna false
				ArrayList ls;
				try
				{
					// The path passed to ls contains ArquivoDownload, so it can act as a wildcard.
					// Any exception, including a missing folder, is reported as "not found."
					ls = sftp.ls(pastaServidor + "/" + _arquivoDownload);
				}
				catch (Exception)
				{				
					msgRet = "Arquivo(s) não encontrado(s) no servidor SFTP.";
					return false;
				}

				if (ls != null)
				{
					if (ls.Count > 0)
					{						
						if (_qtdDownload > 0)
						{
							for (var i = 0; i < _qtdDownload && i < ls.Count; i++)
							{
								ChannelSftp.LsEntry le = (ChannelSftp.LsEntry)ls[i];
								if (le != null)
								{
									_arquivoDownload = le.getFilename();
									// Names of 4 characters or fewer are skipped without any
									// error, which also drops "." and "..".
									if (_arquivoDownload.Length > 4 && !ArquivoNaPastaLocal(_arquivoDownload))
									{
										msgRet = "O arquivo " + _arquivoDownload + " não pode ser salvo fora da pasta " + _pastaLocal + ".";
										return false;
									}
									if (_arquivoDownload.Length > 4) { 
										//Método para receber o arquivo do servidor de FTP, o ECR não tem acesso direto
										if (!ReceberArquivoSFTP(ref msgRet))
										{
											return false;
										}
									}	
								}
							}
						}
						else
						{
							//Efetuar o download de todos os arquivos		
							for (var i = 0; i < ls.Count; i++)
							{
								ChannelSftp.LsEntry le = (ChannelSftp.LsEntry)ls[i];
								if (le != null)
								{
									_arquivoDownload = le.getFilename();
									if (_arquivoDownload.Length > 4 && !ArquivoNaPastaLocal(_arquivoDownload))
									{
										msgRet = "O arquivo " + _arquivoDownload + " não pode ser salvo fora da pasta " + _pastaLocal + ".";
										return false;
									}
									if (_arquivoDownload.Length > 4)
									{
										//Método para receber o arquivo do servidor de FTP, o ECR não tem acesso direto
										if (!ReceberArquivoSFTP(ref msgRet))
										{
											return false;
										}
									}	

								}
							}
						}			
					}
				}

				msgRet = "";
				return true;
			}
			catch (Exception ex)
			{
				msgRet = "Acesso ao download dos arquivos não disponível.";
				if (_usuarioInternetID == 1) { msgRet += " " + ex.Message; }
				return false;
			}
			finally
			{
				if (session != null) { session.disconnect(); }
			}
		}
		//Consiste os atributos.
		private bool Consiste(ref string msgret)
		{
			msgret = "";

			if (_usuarioFTP.Trim() == "")
			{
				msgret = "Informe o usuário para acessar o servidor FTP.";
				return false;
			}
			else if (_senhaFTP.Trim() == "")
			{
				msgret = "Informe a senha para acessar o servidor FTP.";
				return false;
			}
			else if (_enderecoFTP.Trim() == "")
			{
				msgret = "Informe o endereço e a pasta do servidor FTP.";
				return false;
			}

			return true;
		}

		//Verifica se o arquivo informado fica dentro da pasta local
		private bool ArquivoNaPastaLocal(string arquivo)
		{
			// The trailing separator keeps a sibling such as "C:\\in2" from matching the prefix
			// "C:\\in".
			string pasta = Path.GetFullPath(_pastaLocal + "\\");
			string caminho = Path.GetFullPath(_pastaLocal + "\\" + arquivo);
			// The length test rejects a name that resolves to the folder itself, e.g. "." or "",
			// while the prefix test rejects anything outside it. Example: folder "C:\\in" with
			// "..\\x.txt" gives "C:\\x.txt", which does not start with "C:\\in\\" and is refused.
			return caminho.StartsWith(pasta, StringComparison.OrdinalIgnoreCase) && caminho.Length > pasta.Length;
		}

		//Método para deletar o arquivo do FTP
		private bool DeleteFtpFile(ref string msgRet, string fileName)
		{
			try
			{
				if (_portaFTP == 0) { _portaFTP = 21; }

				//Consistir o FullAddress
				string servidorDeFTP = _enderecoFTP.IndexOf("/") > 0 ? _enderecoFTP.Substring(0, _enderecoFTP.IndexOf("/")) : _enderecoFTP;
				if (_enderecoFTP.Contains("ftp://"))
					servidorDeFTP = _enderecoFTP.Substring(6, _enderecoFTP.LastIndexOf("/") - 6);
				int posicaoInicial = 0;
				int posicaoFinal = 0;

				if (servidorDeFTP.IndexOf(":") > 0)
				{
					posicaoInicial = servidorDeFTP.IndexOf(":");
					posicaoInicial += 1;
					posicaoFinal = servidorDeFTP.Length;
					//porta informada na rota do FTP tem que ser igual a informada na IECRFTPNET, caso contrario ele assumirá o valor informado na rota
					if (_portaFTP == 21 && servidorDeFTP.Substring(posicaoInicial, posicaoFinal - posicaoInicial) != "21")
					{
						_portaFTP = Convert.ToInt32(servidorDeFTP.Substring(posicaoInicial, posicaoFinal - posicaoInicial));
					}
					servidorDeFTP = servidorDeFTP.Substring(0, servidorDeFTP.IndexOf(":"));
				}

				posicaoInicial = 0;
				posicaoInicial = _enderecoFTP.IndexOf("/");
				posicaoInicial += 1;
				posicaoFinal = 0;
				posicaoFinal = _enderecoFTP.Length;

				string pastaServidor = posicaoInicial > 0 ? _enderecoFTP.Substring(posicaoInicial, posicaoFinal - posicaoInicial) : "";
				if (_enderecoFTP.Contains("ftp://"))
				{
					pastaServidor = _enderecoFTP.Substring(_enderecoFTP.LastIndexOf("/")+1);
				}

				//Criar o objeto de FTP  
				UriBuilder uri = new UriBuilder();
				uri.Host = servidorDeFTP;
				uri.Port = _portaFTP;
				uri.Path = pastaServidor + "/" + fileName;
				uri.Scheme = Uri.UriSchemeFtp;
				FtpWebRequest request = (FtpWebRequest)FtpWebRequest.Create(uri.Uri);

				request.UseBinary = true;
				request.UsePassive = _modoPassivo;
				request.Credentials = new NetworkCredential(_usuarioFTP, _senhaFTP);
				//Chamar método para deletar o arquivo FTP.
				request.Method = WebRequestMethods.Ftp.DeleteFile;

				FtpWebResponse res = (FtpWebResponse)request.GetResponse();
				res.Close();
				msgRet = "";
				return true;
			}
			catch (Exception ex)
			{
				msgRet = "Acesso a exclusão do arquivos não disponível.";
				if (_usuarioInternetID == 1) { msgRet += " " + ex.Message; }
				return false;
			}
		}
		public bool EnviarArquivoSFTP(ref string msgRet)
		{
			Session session = null;
			FileStream fs = null;
			try
			{
				if (_portaFTP == 0) { _portaFTP = 22; }

				String nomeArquivoUpload = "";
				if (!Consiste(ref msgRet)) { return false; }

				if (_pastaLocal.Trim() == "")
				{
					msgRet = "Informe a pasta onde está localizado o arquivo a ser enviado para o servidor FTP.";
					return false;
				}
				if (_arquivoUpload.Trim() == "")
				{
					msgRet = "Informe o arquivo a ser enviado para o servidor FTP.";
					return false;
				}
				if (_arquivoDownload.Trim() != "")
				{
					msgRet = "Não é possível informar um arquivo para download nessa operação.";
					return false;
				}

				//Montar o nome completo do arquivo que está na pasta a ser enviado para o FTP
				nomeArquivoUpload = _pastaLocal + "\\" + _arquivoUpload;
				//verifica se o arquivo existe
				if (!File.Exists(nomeArquivoUpload))
				{
					msgRet = "O arquivo " + _arquivoUpload + " não foi encontrado no diretório " + _pastaLocal + ".";
					return false;
				}

				//Consistir o endereço do FTP
				string servidorDeFTP;	
				if (_enderecoFTP.IndexOf("/") > 0)
				{
					servidorDeFTP = _enderecoFTP.Substring(0, _enderecoFTP.IndexOf("/"));
				}
				else
				{
					servidorDeFTP = _enderecoFTP;
				}
				
				int posicaoInicial = 0;
				int posicaoFinal = 0;
				
				//Se tiver informado a porta na rota do FTP
				if (servidorDeFTP.IndexOf(":") > 0)
				{
					posicaoInicial = servidorDeFTP.IndexOf(":");
					posicaoInicial += 1;
					posicaoFinal = servidorDeFTP.Length;
					//porta informada na rota do FTP tem que ser igual a informada na IECRFTPNET, caso contrario ele assumirá o valor informado na rota
					if (_portaFTP == 22 && servidorDeFTP.Substring(posicaoInicial, posicaoFinal - posicaoInicial) != "22")
					{
						_portaFTP = Convert.ToInt32(servidorDeFTP.Substring(posicaoInicial, posicaoFinal - posicaoInicial));
					}
					servidorDeFTP = servidorDeFTP.Substring(0, servidorDeFTP.IndexOf(":"));
				}
				
				posicaoInicial = 0;			
				posicaoInicial = _enderecoFTP.IndexOf("/");
				posicaoInicial += 1;
				posicaoFinal = 0;
				posicaoFinal = _enderecoFTP.Length;

				string pastaServidor;
				if (posicaoInicial > 1) 
				{ 
				  pastaServidor = _enderecoFTP.Substring(posicaoInicial, posicaoFinal - posicaoInicial);
				}
				else
				{
				  pastaServidor = "";
				}

				if (pastaServidor.Length > 1)
				{ 
				    if(!pastaServidor.Substring(0, 1).Equals("/")){ 
					  pastaServidor = "/" + pastaServidor;
					}
				}

				//Extraido as configuraçãoes ok.  
				FileInfo objFile = new FileInfo(nomeArquivoUpload);
				    									
				//Conectar no SFTP											
				JSch jSch = new JSch();
				session = jSch.getSession(_usuarioFTP, servidorDeFTP, _portaFTP);
				MyUserInfo ui = new MyUserInfo();
				ui.setPassword = _senhaFTP;
				session.setUserInfo(ui);
				try
				{
					session.connect();
				}
				catch (Exception ex)
				{
					msgRet = "Não foi possivel conectar ao SFTP. "+ ex.Message;
					return false;
				}

				//Abrir o arquivo para leitura
				fs = objFile.OpenRead();
				
				//Enviar o arquivo para o SFTP													
				Channel channel = session.openChannel("sftp");
				channel.connect();
				ChannelSftp sftp = (ChannelSftp)channel;
				try
				{
					// OVERWRITE replaces an existing remote file with the same name.
					sftp.put(nomeArquivoUpload, pastaServidor + "/" + objFile.Name, ChannelSftp.OVERWRITE);
				}
				catch (Tamir.SharpSsh.jsch.SftpException ex)
				{
					msgRet = "Problemas no envio SFTP do arquivo " + objFile.Name + ". " + ex.Message;
					return false;
				}
				//fechar os arquivos abertos.
				fs.Close();
				objFile = null;
				// quit and exit close the channel; the SSH session is disconnected below.
				sftp.quit();
				sftp.exit();
				msgRet = "";
				return true;
			}
			catch (Exception ex)
			{
				msgRet = "Acesso ao envio do arquivo para o servidor SFTP não disponível.";
				if (_usuarioInternetID == 1) { msgRet += " " + ex.Message; }
				return false;
			}
			finally
			{
				if (fs != null) { fs.Close(); }
				if (session != null) { session.disconnect(); }
			}
		}
		//Método para obter o arquivo do servidor de FTP, o ECR não tem acesso direto então tem que executar esse método.    
		public bool ReceberArquivoSFTP(ref string msgRet)
		{
			Session session = null;
			try
			{
				if (_portaFTP == 0) { _portaFTP = 22; }

				//Consistir os atributos
				if (!Consiste(ref msgRet)) { return false; }
				if (_pastaLocal.Trim() == "")
				{
					msgRet = "Informe a pasta onde o arquivo será salvo.";
					return false;
				}
				if (_arquivoUpload.Trim() != "")
				{
					msgRet = "Não é possível informar um arquivo para upload nessa operação.";
					return false;
				}
				if (_arquivoDownload.Trim() == "")
				{
					msgRet = "Informe o arquivo que será baixado do servidor FTP.";
					return false;
				}

				//Consistir se a Pasta existe 
				DirectoryInfo dir = new DirectoryInfo(_pastaLocal);
				if (!dir.Exists)
				{
					msgRet = "A pasta " + _pastaLocal + " não foi encontrado.";
					return false;
				}
				
				if (_deletaArquivoDownload.Trim() != "S" && _deletaArquivoDownload.Trim() != "N")
				{
					DeletaArquivoDownload = "N";
				}

				//Consistir o endereço do FTP
				string servidorDeFTP;
				if (_enderecoFTP.IndexOf("/") > 0)
				{
					servidorDeFTP = _enderecoFTP.Substring(0, _enderecoFTP.IndexOf("/"));
				}
				else
				{
					servidorDeFTP = _enderecoFTP;
				}

				int posicaoInicial = 0;
				int posicaoFinal = 0;

				if (servidorDeFTP.IndexOf(":") > 0)
				{
					posicaoInicial = servidorDeFTP.IndexOf(":");
					posicaoInicial += 1;
					posicaoFinal = servidorDeFTP.Length;
					//porta informada na rota do FTP tem que ser igual a informada na IECRFTPNET, caso contrario ele assumirá o valor informado na rota
					if (_portaFTP == 22 && servidorDeFTP.Substring(posicaoInicial, posicaoFinal - posicaoInicial) != "22")
					{
						_portaFTP = Convert.ToInt32(servidorDeFTP.Substring(posicaoInicial, posicaoFinal - posicaoInicial));
					}
					servidorDeFTP = servidorDeFTP.Substring(0, servidorDeFTP.IndexOf(":"));
				}

				posicaoInicial = 0;
				posicaoInicial = _enderecoFTP.IndexOf("/");
				posicaoInicial += 1;
				posicaoFinal = 0;
				posicaoFinal = _enderecoFTP.Length;

				string pastaServidor;
				if (posicaoInicial > 1)
				{
					pastaServidor = _enderecoFTP.Substring(posicaoInicial, posicaoFinal - posicaoInicial);
				}
				else
				{
					pastaServidor = "";
				}

				if (pastaServidor.Length > 1)
				{ 
				    if(!pastaServidor.Substring(0, 1).Equals("/")){ 
					  pastaServidor = "/" + pastaServidor;
					}
				}

				//Extraido as configuraçãoes ok.  
				//buscar o arquivo no servidor
				//Conectar no SFTP											
				JSch jSch = new JSch();
				session = jSch.getSession(_usuarioFTP, servidorDeFTP, _portaFTP);
				MyUserInfo ui = new MyUserInfo();
				ui.setPassword = _senhaFTP;
				session.setUserInfo(ui);

				try
				{
					session.connect();
				}
				catch (Exception ex)
				{
					msgRet = "Não foi possivel conectar ao SFTP. "+ ex.Message;
					return false;
				}

				Channel channel = session.openChannel("sftp");
				channel.connect();
				ChannelSftp sftp = (ChannelSftp)channel;

				//Se o arquivo existir, efetua o download, se não retorna false
				ArrayList ls;
				try
				{
					ls = sftp.ls(pastaServidor + "/" + _arquivoDownload);
				}
				catch (Exception)
				{
					msgRet = "O arquivo " + _arquivoDownload + " não foi encontrado no servidor SFTP.";
					return false;
				}
				// An empty or null listing is reported the same as a failed ls.
				if (ls == null)
				{
					msgRet = "O arquivo " + _arquivoDownload + " não foi encontrado no servidor SFTP.";
					return false;
				}
				if (ls.Count == 0)
				{
					msgRet = "O arquivo " + _arquivoDownload + " não foi encontrado no servidor SFTP.";
					return false;
				}

				//Efetua o download
				try
				{
					SftpProgressMonitor monitor = new MyProgressMonitor();
					// The local target is overwritten. The monitor only receives transfer
					// progress.
					sftp.get(pastaServidor + "/" + _arquivoDownload, _pastaLocal + "\\" + _arquivoDownload, monitor, ChannelSftp.OVERWRITE); 
				}
				catch (Exception ex)
				{
					msgRet = "Problemas no recebimento SFTP do arquivo " + _arquivoDownload + ". " + ex.Message;
					return false;
				}

				// Removal happens on the same channel after a successful get. If it fails, the
				// local copy is kept but the result is false.
				if (DeletaArquivoDownload.Trim() == "S")
				{
					try
					{
						sftp.rm(pastaServidor + "/" + _arquivoDownload);
					}
					catch (Exception ex)
					{
						msgRet = "Problemas ao deletar via SFTP o arquivo " + _arquivoDownload + ". " + ex.Message;
						return false;
					}
				}
				//fechar os arquivos abertos.
				sftp.quit();
				sftp.exit();
				msgRet = "";
				return true;
			}
			catch (Exception ex)
			{
				msgRet = "Acesso ao download do arquivo não disponível.";
				if (_usuarioInternetID == 1) { msgRet += " " + ex.Message; }
				return false;
			}
			finally
			{
				if (session != null) { session.disconnect(); }
			}
		}
		public bool ConnectFTPS(ref string msgRet)
		{
			try
			{
				string servidorDeFTP = "";

				// These locals are snapshots of the properties, so the loop below uses the values
				// present when the call began.
				int portaFTP = _portaFTP;
				string pastaLocal = _pastaLocal;
				string usuarioFTP = _usuarioFTP;
				string senhaFTP = _senhaFTP;
				string arquivoDownload = _arquivoDownload;

				if (_enderecoFTP.IndexOf("/") > 0)
				{
					servidorDeFTP = _enderecoFTP.Substring(0, _enderecoFTP.IndexOf("/"));
				}
				else
				{
					servidorDeFTP = _enderecoFTP;
				}

				int posicaoInicial = 0;
				int posicaoFinal = 0;

				//Se tiver informado a porta na rota do FTP, ela vale quando a PortaFTP for 0 ou 21
				if (servidorDeFTP.IndexOf(":") > 0)
				{
					if (portaFTP == 0 || portaFTP == 21) { portaFTP = Convert.ToInt32(servidorDeFTP.Substring(servidorDeFTP.IndexOf(":") + 1)); }
					servidorDeFTP = servidorDeFTP.Substring(0, servidorDeFTP.IndexOf(":"));
				}

				posicaoInicial = _enderecoFTP.IndexOf("/");
				posicaoInicial += 1;
				posicaoFinal = 0;
				posicaoFinal = _enderecoFTP.Length;

				string pastaServidor;
				if (posicaoInicial > 1)
				{
					pastaServidor = _enderecoFTP.Substring(posicaoInicial, posicaoFinal - posicaoInicial);
				}
				else
				{
					pastaServidor = "";
				}

				if (pastaServidor.Length > 1)
				{
				    if(!pastaServidor.Substring(0, 1).Equals("/")){ 
					  pastaServidor = "/" + pastaServidor;
					}
				}
				
				// FluentFTP https://fluentftp.com/
				using (FluentFTP.FtpClient conn = new FluentFTP.FtpClient(servidorDeFTP, usuarioFTP, senhaFTP))
				{
					conn.EncryptionMode = FluentFTP.FtpEncryptionMode.Explicit;
					conn.Port = portaFTP;

					// Explicit mode opens a plain connection and upgrades it to TLS before login;
					// a port of 0 (none in PortaFTP or in the address) leaves the FtpClient default (21).
					conn.Connect();

					// Listando os arquivos dentro da Pasta
					foreach (FluentFTP.FtpListItem item in conn.GetListing(pastaServidor))
					{
						// Obtem o tempo de modificação
						var modifTime = conn.GetModifiedTime(item.FullName);

						// Caso seja um arquivo
						if (item.Type == FluentFTP.FtpFileSystemObjectType.File)
						{
							// Every listed file goes through the same containment check before any
							// download or delete, so a server name with ".." or a rooted path
							// stops the whole run at that file and leaves later files untouched.
							if (!ArquivoNaPastaLocal(item.Name))
							{
								msgRet = "O arquivo " + item.Name + " não pode ser salvo fora da pasta " + pastaLocal + ".";
								return false;
							}

							// fileSize and hash are fetched per file but never read; each still
							// costs a round trip to the server before the download starts.
							long fileSize = conn.GetFileSize(item.FullName);

							FluentFTP.FtpHash hash = conn.GetChecksum(item.FullName);
							
							// Download do arquivo para a maquina local
						    conn.DownloadFile(pastaLocal + "\\" + item.Name, item.FullName);
							
							// Apaga o arquivo no FTP quando DeletaArquivoDownload for 'S'
							if (_deletaArquivoDownload.Trim() == "S") { conn.DeleteFile(item.FullName); }
						}
					}

					conn.Disconnect();
				}
				
				// msgRet is left as it came in on success, unlike the other public methods, which
				// clear it.
				return true;
			}
			catch (Exception ex)
			{
				msgRet = "Acesso ao download do arquivo não disponível.";
				if (_usuarioInternetID == 1) { msgRet += " " + ex.Message + ex.InnerException?.ToString(); }
				return false;
			}
		}
	}
}
