/*
 * Moves files between a local folder and a remote server over FTP or SFTP, and exposes this to COM
 * callers through a pooled serviced component. A caller sets the connection and file properties on
 * one instance and then calls one operation. That operation validates the fields, splits
 * EnderecoFTP into host, port and remote folder, and returns true or false with a reason written
 * to msgRet. FTP transfers go through FtpWebRequest, or through FluentFTP for uploads when
 * VersaoApiFtp is 2, and each SFTP method opens its own Tamir.SharpSsh session. The list-download
 * methods call ReceberArquivo or ReceberArquivoSFTP once per listed name, overwriting
 * ArquivoDownload each time, and operations write defaults such as the port and the delete flag
 * back into the fields.
 */
using System;
using System.Collections.Generic;
using System.EnterpriseServices;
using System.IO;
using System.Net;
using System.Runtime.InteropServices;
using System.Threading;

namespace E066FTPNet
{
    /// <summary>
    /// Registers the class for COM late binding under this ProgId and under COM+ object pooling
    /// with a fixed pool of five instances, since the minimum and maximum sizes are equal.
    /// Configuration lives in instance fields, so a caller must set the properties and call the
    /// operation on the same instance. The class itself never resets those fields between calls.
    /// </summary>
    [ProgId("E066FTPNet01.E066FTPNet")]
    [ObjectPooling(Enabled = true, MinPoolSize = 5, MaxPoolSize = 5)]
    [ClassInterface(ClassInterfaceType.AutoDispatch)]
    [ComVisible(true)]
    [JustInTimeActivation]
    public class E066FTPNet : ServicedComponent, IE066FTPNet
    {
        /// <summary>
        ///	564 - UsuarioFTP 
        ///	Usuario do servidor virtual para envio do arquivo. 
        /// </summary>
        private string _usuarioFTP = "";
        /// <summary>
        ///	565 - senhaFTP 
        ///	Senha do servidor virtual para envio do arquivo. 
        /// </summary>
        private string _senhaFTP = "";
        /// <summary>
        ///	566 - enderecoFTP 
        ///	Endereco e pasta do servidor virtual para envio do arquivo. EX: 10.32.1.180
        /// </summary>
        private string _enderecoFTP = "";
        /// <summary>
        /// Zero means no port was given: FTP operations then use 21 and SFTP operations 22. A port
        /// written in EnderecoFTP after a colon replaces the value only while it still equals that
        /// default. The result is stored back here and stays in effect for later calls on this
        /// instance.
        /// </summary>
        private int _portaFTP;
        /// <summary>
        ///	567 - pastaLocal 
        ///	Endereco e pasta do servidor CIP. EX: nomealiasvirtual\\Punx
        /// </summary>
        private string _pastaLocal = "";
        /// <summary>
        ///	568 - arquivoUpload 
        ///	Arquivo que será enviado para o FTP. 
        /// </summary>
        private string _arquivoUpload = "";
        /// <summary>
        ///	569 - arquivoDownload 
        ///	Arquivo que será baixado do FTP.
        /// </summary>
        private string _arquivoDownload = "";
        /// <summary>
        /// When this equals 1, the download, delete and SFTP methods append the exception text to
        /// their error message; otherwise only the fixed message is returned. The FTP upload
        /// methods append the exception message and stack trace regardless of this value.
        /// </summary>
        private int _usuarioInternetID;
        /// <summary>
        /// Sets UsePassive on each FtpWebRequest; the FluentFTP and SFTP paths do not read it.
        /// </summary>
        private bool _modoPassivo;
        /// <summary>
        /// Read only by the FtpWebRequest upload. Every FtpWebRequest download, listing, size check
        /// and delete is sent with UseBinary set to true.
        /// </summary>
        private bool _useBinary = true;
        /// <summary>
        /// These properties are plain pass-throughs to the fields; all checks and defaults are
        /// applied by the operation methods when they run.
        /// </summary>
        public int QtdDownload { get => _qtdDownload; set => _qtdDownload = value; }
        public string UsuarioFTP { get => _usuarioFTP; set => _usuarioFTP = value; }
        public string SenhaFTP { get => _senhaFTP; set => _senhaFTP = value; }
        /// <summary>
        /// Expected as a host, optionally followed by :port, optionally followed by /folder. For
        /// example, "ftp.exemplo:2121/entrada/lote" yields host "ftp.exemplo", remote folder
        /// "/entrada/lote" and port 2121, provided PortaFTP is 0 or the protocol default.
        /// </summary>
        public string EnderecoFTP { get => _enderecoFTP; set => _enderecoFTP = value; }
        public int PortaFTP { get => _portaFTP; set => _portaFTP = value; }
        public string PastaLocal { get => _pastaLocal; set => _pastaLocal = value; }
        public string ArquivoUpload { get => _arquivoUpload; set => _arquivoUpload = value; }
        /// <summary>
        /// Names the file to fetch for single downloads, or the listing target for the list
        /// downloads. The list methods overwrite it with each name they fetch, so after they return
        /// it holds the last name they attempted.
        /// </summary>
        public string ArquivoDownload { get => _arquivoDownload; set => _arquivoDownload = value; }
        public int UsuarioInternetID { get => _usuarioInternetID; set => _usuarioInternetID = value; }
        public bool ModoPassivo { get => _modoPassivo; set => _modoPassivo = value; }
        /// <summary>
        /// Upload file in Binary.
        /// </summary>
        public bool UseBinary { get => _useBinary; set => _useBinary = value; }
        //Passei a não deletar o arquivo do FTP via C#.
        /// <summary>
        ///   ''' 564 - DeletaArquivoDownload 
        /// 	''' Deleta o arquivo baixado do servidor na origem. 
        /// </summary>
        private string _deletaArquivoDownload = "N";

        /// <summary>
        /// A positive value caps how many listed entries the list-download methods fetch, counted
        /// by position in the listing; zero or less fetches them all. Example: with 3 and five
        /// listed names, only the first three positions are visited.
        /// </summary>
        private int _qtdDownload = 1;
        /// <summary>
        /// "S" makes a single download delete the remote file after it is saved. Before using this
        /// flag, the single-download methods reset any value other than "S" or "N" to "N".
        /// </summary>
        public string DeletaArquivoDownload { get => _deletaArquivoDownload; set => _deletaArquivoDownload = value; }
        /// <summary>
        /// 1 : usa-se FtpWebRequest, classe do .Net.
        /// 2 : usa-se lib FluentFTP baixada do Nuget.
        /// </summary>
        private int _versaoApiFtp = 1;
        /// <summary>
        /// 1 : usa-se FtpWebRequest, classe do .Net.
        /// 2 : usa-se lib FluentFTP baixada do Nuget.
        /// </summary>
        public int VersaoApiFtp { get => _versaoApiFtp; set => _versaoApiFtp = value; }
        /// <summary>
        /// Validates an upload request and hands it to the FtpWebRequest or the FluentFTP
        /// implementation, chosen by VersaoApiFtp. A missing local file returns false before any
        /// network work starts.
        /// </summary>
        public bool EnviarArquivo(ref string msgRet)
        {
            // Any version other than 1 or 2 falls back to 1, the FtpWebRequest path, and the field
            // keeps the corrected value.
            if (_versaoApiFtp != 1 && _versaoApiFtp != 2)
            {
                _versaoApiFtp = 1;
            }

            // A port of 0 becomes 21 before the URL is built. SetarPortaHost treats 21 as not
            // chosen and may replace it with the port written in the address.
            if (_portaFTP == 0)
            {
                _portaFTP = 21;
            }

            string nomeArquivoUpload = "";
            if (!ConsistirDadosEntrada(ref msgRet))
                return false;

            if (_arquivoUpload.Trim() == "")
            {
                msgRet = "Informe o arquivo a ser enviado para o servidor FTP.";
                return false;
            }

            // Upload and download fields are mutually exclusive. An instance last used for a
            // download must therefore have ArquivoDownload cleared before it can upload.
            if (_arquivoDownload.Trim() != "")
            {
                msgRet = "Não é possível informar um arquivo para download nessa operação.";
                return false;
            }

            // Built with a literal backslash. Example: PastaLocal "C:\dados" and ArquivoUpload
            // "nota.txt" give "C:\dados\nota.txt".
            nomeArquivoUpload = _pastaLocal + "\\" + _arquivoUpload;

            if (!File.Exists(nomeArquivoUpload))
            {
                msgRet = "O arquivo " + _arquivoUpload + " não foi encontrado no diretório " + _pastaLocal + ".";
                return false;
            }

            if (_versaoApiFtp == 2)
                return EnviarArquivoFluentFTP(ref msgRet, nomeArquivoUpload);
            else
                return EnviarArquivoFtpWebRequest(ref msgRet, nomeArquivoUpload);
        }

        /// <summary>
        /// Streams the local file into an FTP upload request in 2048-byte blocks. SetarPortaHost
        /// must follow SetarHost because it trims the port off that host string, and DefiniUrl
        /// needs the host and the folder from SetarPasta. Success is reported once the request
        /// stream and the file close without an exception; no FtpWebResponse is read.
        /// </summary>
        private bool EnviarArquivoFtpWebRequest(ref string msgRet, string nomeArquivoUpload)
        {
            // Declared outside the try so the catch can report the URL. It stays empty if the
            // failure happens before DefiniUrl runs.
            string caminhoFTP = "";
            FileStream fs = null;
            try
            {
                string _host;
                int posicao = 0;
                int tamanho = 0;
                _host = SetarHost();

                // posicao and tamanho are only scratch values here; SetarPasta overwrites them
                // next.
                SetarPortaHost(ref _host, ref posicao, ref tamanho);

                string _caminhoFTP, _pasta;
                FileInfo infoArquivo;

                SetarPasta(nomeArquivoUpload, out posicao, out tamanho, out _pasta, out infoArquivo);

                DefiniUrl(out caminhoFTP, _host, _pasta, infoArquivo, out _caminhoFTP);

                FtpWebRequest reqFTP = (FtpWebRequest)FtpWebRequest.Create(new Uri(_caminhoFTP));

                reqFTP.Credentials = new NetworkCredential(_usuarioFTP, _senhaFTP);
                reqFTP.KeepAlive = false;
                reqFTP.Method = WebRequestMethods.Ftp.UploadFile;
                reqFTP.UseBinary = _useBinary;
                reqFTP.UsePassive = _modoPassivo;
                // ContentLength is taken from the local file size, so the request announces the
                // exact byte count before streaming starts.
                reqFTP.ContentLength = infoArquivo.Length;

                int buffLength = 2048;
                // Two minutes, in milliseconds.
                reqFTP.Timeout = 120000;

                byte[] buff = new byte[buffLength];
                int contentLen;

                fs = infoArquivo.OpenRead();

                Stream strm;

                try
                {
                    // Opening the request stream connects and logs in. A failure here is reported
                    // as a connection problem, with the exception message, stack trace, URL and
                    // API version.
                    strm = reqFTP.GetRequestStream();
                }
                catch (Exception e)
                {
                    msgRet = String.Format("Não foi possível a conexão ao endereço de FTP. Verifique as configurações. {0} {1}. _caminhoFTP: {2} || _versaoApiFtp: {3}", e.Message, e.StackTrace, _caminhoFTP, _versaoApiFtp);
                    fs.Close();
                    infoArquivo = null;
                    reqFTP = null; //empty the request
                    return false;
                }

                // Read returns 0 at end of file, which ends the loop, and an empty file writes
                // nothing but still succeeds. Example: a 5000-byte file typically goes out as
                // blocks of 2048, 2048 and 904 bytes.
                contentLen = fs.Read(buff, 0, buffLength);

                if (strm.CanWrite)
                {
                    while (contentLen != 0)
                    {
                        strm.Write(buff, 0, contentLen);
                        contentLen = fs.Read(buff, 0, buffLength);
                    }
                }
                else
                {
                    msgRet = "Não é possível escrever no endereço de FTP. Verifique as configurações.";
                    strm.Close();
                    return false;
                }

                // Closing the request stream completes the upload. The file is closed here and
                // again in finally.
                strm.Close();
                fs.Close();

                infoArquivo = null;
                reqFTP = null; //empty the request
                msgRet = "";
                return true;
            }
            catch (Exception e)
            {
                // Errors from building the URL land here too, such as a non-numeric port after the
                // colon, which makes Convert.ToInt32 throw.
                msgRet = "Acesso ao envio do arquivo para o servidor FTP não disponível.";
                msgRet += String.Format("{0} {1} || _caminhoFTP: {2} || _versaoApiFtp: {3}", e.Message, e.StackTrace, caminhoFTP, _versaoApiFtp);
                return false;
            }
            finally
            {
                if (fs != null)
                    fs.Close();
            }
        }

        /// <summary>
        /// Uploads through FluentFTP instead: it connects with host, port and credentials, deletes
        /// any remote file of the same name, then uploads and disconnects. The remote path is the
        /// folder from SetarPasta plus the file name, so an address with no folder puts the file at
        /// "/nota.txt".
        /// </summary>
        private bool EnviarArquivoFluentFTP(ref string msgRet, string nomeArquivoUpload)
        {
            string caminhoFTP = "";
            FluentFTP.FtpClient client = null;
            try
            {
                string _host;
                int posicao = 0;
                int tamanho = 0;
                _host = SetarHost();

                SetarPortaHost(ref _host, ref posicao, ref tamanho);

                string _pasta;
                FileInfo infoArquivo;
                SetarPasta(nomeArquivoUpload, out posicao, out tamanho, out _pasta, out infoArquivo);

                client = new FluentFTP.FtpClient(_host);
                client.Port = _portaFTP;              
                client.Credentials = new System.Net.NetworkCredential(_usuarioFTP, _senhaFTP);
                client.Connect();
                
                // Rebuilt from PastaLocal and the file name, which points at the same file that
                // EnviarArquivo checked.
                var localFile = System.IO.Path.Combine(_pastaLocal, infoArquivo.Name);
                var ftpFile = _pasta + "/" + infoArquivo.Name;

                // Any existing remote copy is removed before the new one is written.
                if (client.FileExists(ftpFile))
                {
                    client.DeleteFile(ftpFile);
                }
                client.UploadFile(localFile, ftpFile);
                client.Disconnect();
                
                infoArquivo = null;
                msgRet = "";
                return true;
            }
            catch (Exception e)
            {
                msgRet = "Acesso ao envio do arquivo para o servidor FTP não disponível.";
                msgRet += String.Format("{0} {1} || _caminhoFTP: {2} || _versaoApiFtp: {3}", e.Message, e.StackTrace, caminhoFTP, _versaoApiFtp);
                return false;
            }
            finally
            {
                // Releases the client whether or not Connect or the upload failed.
                if (client != null)
                    client.Dispose();
            }
        }

        private void DefiniUrl(out string caminhoFTP, string _host, string _pasta, FileInfo infoArquivo, out string _caminhoFTP)
        {
            _caminhoFTP = "ftp://" + _host + ":" + _portaFTP.ToString() + _pasta + "/" + infoArquivo.Name;
            caminhoFTP = _caminhoFTP;
        }

        /// <summary>
        /// Takes the remote folder from the text after the first slash of EnderecoFTP, and wraps
        /// the local upload path in a FileInfo. posicao is the index just after that slash: it is 0
        /// when there is no slash and 1 when the slash is at index 0. Both of those leave the
        /// folder empty, because only values above 1 are used. Example:
        /// "ftp.exemplo:2121/entrada/lote" has its slash at index 16, so posicao is 17 and the
        /// folder is "entrada/lote".
        /// </summary>
        private void SetarPasta(string nomeArquivoUpload, out int posicao, out int tamanho, out string _pasta, out FileInfo infoArquivo)
        {
            posicao = 0;
            posicao = _enderecoFTP.IndexOf("/");
            posicao += 1; //não considerar o '/', caracteres usados na separação dos dados;
            tamanho = 0;
            tamanho = _enderecoFTP.Length;

            _pasta = "";
            if (posicao > 1)
                _pasta = _enderecoFTP.Substring(posicao, tamanho - posicao);

            infoArquivo = new FileInfo(nomeArquivoUpload);

            // Only a folder longer than one character gets a leading slash, so DefiniUrl produces
            // ":2121/entrada" rather than ":2121entrada". A trailing slash such as "host/" leaves
            // the folder empty.
            if (_pasta.Length > 1 && !_pasta.Substring(0, 1).Equals("/"))
                _pasta = "/" + _pasta;
        }

        /// <summary>
        /// Splits a "host:port" string in place. The text after the first colon becomes PortaFTP
        /// only while the field is 21, so an explicit non-default PortaFTP wins over the address;
        /// the host is then cut back to the part before the colon. Example: "ftp.exemplo:2121" has
        /// its colon at index 11, so posicao is 12, the port is 2121 and the host is "ftp.exemplo".
        /// A colon at index 0 is ignored.
        /// </summary>
        private void SetarPortaHost(ref string _host, ref int posicao, ref int tamanho)
        {
            if (_host.IndexOf(":") > 0)
            {
                posicao = _host.IndexOf(":");
                posicao += 1; //não considerar o ':', caracteres usados na separação dos dados;
                tamanho = _host.Length;
                if (_portaFTP == 21)
                {
                    if (_host.Substring(posicao, tamanho - posicao) != "21")
                    {
                        _portaFTP = Convert.ToInt32(_host.Substring(posicao, tamanho - posicao));
                    }
                }
                _host = _host.Substring(0, _host.IndexOf(":"));
            }
        }

        /// <summary>
        /// Returns everything before the first slash of EnderecoFTP, or the whole address when
        /// there is no slash or when it starts with one. Example: "ftp.exemplo:2121/entrada" gives
        /// "ftp.exemplo:2121".
        /// </summary>
        private string SetarHost()
        {
            string _host;
            if (_enderecoFTP.IndexOf("/") > 0)
            {
                _host = _enderecoFTP.Substring(0, _enderecoFTP.IndexOf("/"));
            }
            else
            {
                _host = _enderecoFTP;
            }

            return _host;
        }

        /// <summary>
        /// 195 - Recebe arquivo via FTP
        /// </summary>
        /// <remarks>Terminada em 15/03/2002 - Análise: 02</remarks>
        public bool ReceberArquivo(ref string msgRet)
        {
            // Downloads ArquivoDownload from the remote folder into PastaLocal. The output stream
            // and the response are declared outside the try so finally can close them after the
            // early returns and the exceptions.
            FileStream outputStream = null;
            FtpWebResponse response = null;
            try
            {
                if (_portaFTP == 0)
                {
                    _portaFTP = 21;
                }

                if (!ConsistirDadosEntrada(ref msgRet))
                    return false;

                if (_pastaLocal.Trim() == "")
                {
                    msgRet = "Informe a pasta onde o arquivo será salvo.";
                    return false;
                }

                // Upload and download names are mutually exclusive on one call.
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

                DirectoryInfo downloadFolder = new DirectoryInfo(_pastaLocal);
                if (!downloadFolder.Exists)
                {
                    msgRet = "A pasta " + _pastaLocal + " não foi encontrado.";
                    return false;
                }

                // Asks the server for the file size first. A file-unavailable reply becomes the
                // not-found message, while exceptions thrown by the check fall to the generic
                // catch below.
                if (!VerificarExistenciaArquivoFTP())
                {
                    msgRet = "O arquivo " + _arquivoDownload + " não foi encontrado no servidor FTP.";
                    return false;
                }

                // Normalises the flag once and writes it back to the field, so a blank or
                // unexpected value means the remote file is kept.
                if (_deletaArquivoDownload.Trim() != "S" && _deletaArquivoDownload.Trim() != "N")
                {
                    DeletaArquivoDownload = "N";
                }

                // The local target must resolve inside PastaLocal. A name such as "..\outro.txt"
                // resolves to the parent folder and is refused before any local file is created.
                string arquivoLocal = _pastaLocal + "\\" + _arquivoDownload;
                if (!CaminhoDentroDaPastaLocal(arquivoLocal))
                {
                    msgRet = "O arquivo " + _arquivoDownload + " não pode ser salvo fora da pasta " + _pastaLocal + ".";
                    return false;
                }

                // FileMode.Create replaces an existing local file of the same name.
                outputStream = new FileStream(arquivoLocal, FileMode.Create);

                string _host;

                // Uses the same host, port and folder parsing as SetarHost, SetarPortaHost and
                // SetarPasta, written inline here. A change to the address format has to be
                // repeated in each copy.
                if (_enderecoFTP.IndexOf("/") > 0)
                {
                    _host = _enderecoFTP.Substring(0, _enderecoFTP.IndexOf("/"));
                }
                else
                {
                    _host = _enderecoFTP;
                }
                int posicao = 0;
                int tamanho = 0;
                if (_host.IndexOf(":") > 0)
                {
                    posicao = _host.IndexOf(":");
                    posicao += 1; //não considerar o ':', caracteres usados na separação dos dados;
                    tamanho = _host.Length;
                    if (_portaFTP == 21)
                    {
                        if (_host.Substring(posicao, tamanho - posicao) != "21")
                        {
                            _portaFTP = Convert.ToInt32(_host.Substring(posicao, tamanho - posicao));
                        }
                    }
                    _host = _host.Substring(0, _host.IndexOf(":"));
                }

                posicao = 0;
                posicao = _enderecoFTP.IndexOf("/");
                posicao += 1; //não considerar o '/', caracteres usados na separação dos dados;
                tamanho = 0;
                tamanho = _enderecoFTP.Length;
                string _pasta;
                if (posicao > 1)
                {
                    _pasta = _enderecoFTP.Substring(posicao, tamanho - posicao);
                }
                else
                {
                    _pasta = "";
                }

                if (_pasta.Length > 1 && !_pasta.Substring(0, 1).Equals("/"))
                    _pasta = "/" + _pasta;

                FtpWebRequest reqFTP;
                // The URL has the same shape as DefiniUrl's, with ArquivoDownload as the file
                // name.
                reqFTP = (FtpWebRequest)FtpWebRequest.Create(new Uri("ftp://" + _host + ":" + _portaFTP.ToString() + _pasta + "/" + _arquivoDownload));
                reqFTP.Method = WebRequestMethods.Ftp.DownloadFile;
                // Downloads are always binary regardless of UseBinary, so the bytes are saved
                // unchanged.
                reqFTP.UseBinary = true;
                reqFTP.UsePassive = _modoPassivo;
                reqFTP.Credentials = new NetworkCredential(_usuarioFTP, _senhaFTP);
                // GetResponse connects, logs in and starts the file retrieval. A failure here is
                // caught below as a generic download error.
                response = (FtpWebResponse)reqFTP.GetResponse();

                Stream ftpStream;

                try
                {
                    ftpStream = response.GetResponseStream();
                }
                catch (Exception ex1)
                {
                    msgRet = "Não foi possível a conexão ao endereço de FTP. Verifique as configurações.";
                    return false;
                }

                int bufferSize = 2048;
                int readCount;
                byte[] buffer = new byte[bufferSize];

                if (!ftpStream.CanRead)
                {
                    msgRet = "Não foi possível a leitura no endereço de FTP. Verifique as configurações.";
                    return false;
                }

                // Copies in 2048-byte blocks until Read returns 0.
                readCount = ftpStream.Read(buffer, 0, bufferSize);
                while (readCount > 0)
                {
                    outputStream.Write(buffer, 0, readCount);
                    readCount = ftpStream.Read(buffer, 0, bufferSize);
                }

                // The download is complete and the local file is closed before any request to
                // delete the remote copy is made.
                ftpStream.Close();
                outputStream.Close();
                response.Close();

                // The delete runs only after a successful save. If it fails, DeleteFtpFile's
                // message is returned and the downloaded local file stays in place.
                if (DeletaArquivoDownload.Trim() == "S" && !DeleteFtpFile(ref msgRet, _arquivoDownload))
                {
                    return false;
                }

                msgRet = "";
                return true;
            }

            catch (Exception ex)
            {

                msgRet = "Acesso ao download do arquivo não disponível.";
                if (_usuarioInternetID == 1)
                    msgRet = msgRet + " " + ex.Message;
                return false;
            }
            finally
            {
                // These cover the early returns that leave the local file or the response open.
                if (outputStream != null)
                    outputStream.Close();
                if (response != null)
                    response.Close();
            }
        }

        /// <summary>
        /// 201 - Recebe todos os arquivos existentes na pasta FTP de uma vez para uma pasta local
        /// </summary>
        /// <remarks>Terminada em 15/10/2003 - Análise: 02</remarks>
        private List<string> ListarArquivos()
        {
            // Returns the names the server lists for the folder plus ArquivoDownload, one per
            // response line. Validation failures throw exceptions that carry the validation
            // message, and the catch rethrows, so the caller receives every problem as an
            // exception.
            string msgRet = "";
            List<string> listaArquivos = new List<string>();
            try
            {
                if (_portaFTP == 0)
                {
                    _portaFTP = 21;
                }

                if (!ConsistirDadosEntrada(ref msgRet))
                {
                    throw new Exception(msgRet);
                }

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
                DirectoryInfo downloadFolder = new DirectoryInfo(_pastaLocal);
                if (!downloadFolder.Exists)
                {
                    msgRet = "A pasta " + _pastaLocal + " não foi encontrado.";
                    throw new Exception(msgRet);
                }

                // Host and port parsing matches SetarHost and SetarPortaHost.
                string _host = _enderecoFTP.IndexOf("/") > 0 ? _enderecoFTP.Substring(0, _enderecoFTP.IndexOf("/")) : _enderecoFTP;

                int posicao = 0;
                int tamanho = 0;
                if (_host.IndexOf(":") > 0)
                {
                    posicao = _host.IndexOf(":");
                    posicao += 1; //não considerar o ':', caracteres usados na separação dos dados;
                    tamanho = _host.Length;
                    if (_portaFTP == 21)
                    {
                        if (_host.Substring(posicao, tamanho - posicao) != "21")
                        {
                            _portaFTP = Convert.ToInt32(_host.Substring(posicao, tamanho - posicao));
                        }
                    }
                    _host = _host.Substring(0, _host.IndexOf(":"));
                }
                posicao = 0;
                posicao = _enderecoFTP.IndexOf("/");
                posicao += 1; //não considerar o '/', caracteres usados na separação dos dados;
                tamanho = 0;
                tamanho = _enderecoFTP.Length;

                // This copy accepts posicao above 0 rather than above 1, and adds no leading
                // slash. Example: "host/entrada" gives "entrada" both here and in SetarPasta, but
                // "/entrada" gives "entrada" here and an empty folder in SetarPasta.
                string _pasta = posicao > 0 ? _enderecoFTP.Substring(posicao, tamanho - posicao) : "";

                //Verificar o endereço e o caminho
                Uri uriResult;
                UriBuilder uriBuilder = new UriBuilder();

                uriBuilder.Host = _host;
                uriBuilder.Port = _portaFTP;
                // Example: folder "entrada" and ArquivoDownload "lote" give the path
                // "entrada/lote".
                uriBuilder.Path = _pasta + "/" + _arquivoDownload;
                uriBuilder.Scheme = Uri.UriSchemeFtp;
                uriResult = uriBuilder.Uri;

                FtpWebRequest reqFTP;
                reqFTP = (FtpWebRequest)FtpWebRequest.Create(uriResult);
                reqFTP.Method = WebRequestMethods.Ftp.ListDirectory;
                reqFTP.UseBinary = true;
                reqFTP.UsePassive = _modoPassivo;
                reqFTP.Credentials = new NetworkCredential(_usuarioFTP, _senhaFTP);
                // ListDirectory returns a name list. Each line read, empty ones included, goes
                // into the result, and closing the reader also closes the response stream.
                StreamReader responseFilesList = new StreamReader(reqFTP.GetResponse().GetResponseStream());
                string fileName = responseFilesList.ReadLine();
                while (fileName != null)
                {
                    listaArquivos.Add(fileName);
                    fileName = responseFilesList.ReadLine();
                }

                responseFilesList.Close();
                responseFilesList.Dispose();
                return listaArquivos;
            }
            catch (Exception ex)
            {
                throw ex;
            }
        }

        /// <summary>
        /// Reports whether ArquivoDownload exists on the server by asking for its size. It repeats
        /// ReceberArquivo's validations, throwing instead of returning, and uses the
        /// SetarPasta-style folder rule with posicao above 1 and a leading slash.
        /// </summary>
        private bool VerificarExistenciaArquivoFTP()
        {
            FtpWebRequest reqFTP;
            string msgRet = "";
            try
            {
                if (_portaFTP == 0)
                {
                    _portaFTP = 21;
                }

                if (!ConsistirDadosEntrada(ref msgRet))
                {
                    throw new Exception(msgRet);
                }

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

                string _host;

                if (_enderecoFTP.IndexOf("/") > 0)
                {
                    _host = _enderecoFTP.Substring(0, _enderecoFTP.IndexOf("/"));
                }
                else
                {
                    _host = _enderecoFTP;
                }
                int posicao = 0;
                int tamanho = 0;

                if (_host.IndexOf(":") > 0)
                {
                    posicao = _host.IndexOf(":");
                    posicao += 1; //não considerar o ':', caracteres usados na separação dos dados;
                    tamanho = _host.Length;
                    if (_portaFTP == 21)
                    {
                        if (_host.Substring(posicao, tamanho - posicao) != "21")
                        {
                            _portaFTP = Convert.ToInt32(_host.Substring(posicao, tamanho - posicao));
                        }
                    }
                    _host = _host.Substring(0, _host.IndexOf(":"));
                }

                posicao = 0;
                posicao = _enderecoFTP.IndexOf("/");
                posicao += 1; //não considerar o '/', caracteres usados na separação dos dados;
                tamanho = 0;
                tamanho = _enderecoFTP.Length;
                string _pasta;
                if (posicao > 1)
                {
                    _pasta = _enderecoFTP.Substring(posicao, tamanho - posicao);
                }
                else
                {
                    _pasta = "";
                }

                if (_pasta.Length > 1 && !_pasta.Substring(0, 1).Equals("/"))
                    _pasta = "/" + _pasta;

                reqFTP = (FtpWebRequest)FtpWebRequest.Create(new Uri("ftp://" + _host + ":" + _portaFTP.ToString() + _pasta + "/" + _arquivoDownload));
                reqFTP.UseBinary = true;
                reqFTP.UsePassive = _modoPassivo;
                reqFTP.Credentials = new NetworkCredential(_usuarioFTP, _senhaFTP);
                // Only the reply status matters; the size value itself is never read.
                reqFTP.Method = WebRequestMethods.Ftp.GetFileSize;

                try
                {
                    FtpWebResponse response = (FtpWebResponse)reqFTP.GetResponse();
                    response.Close();
                }
                catch (WebException ex)
                {
                    FtpWebResponse response = (FtpWebResponse)ex.Response;

                    // Only a file-unavailable status counts as missing. Any other FTP error status
                    // is treated as present, which leaves the actual download to report it.
                    if (response.StatusCode == FtpStatusCode.ActionNotTakenFileUnavailable)
                    {
                        response.Close();
                        return false;
                    }

                    response.Close();
                }

                reqFTP = null;
                return true;
            }
            catch (Exception ex)
            {
                throw ex;
            }
        }

        /// <summary>
        /// 195 - Recebe arquivo via FTP
        /// </summary>
        /// <remarks>Terminada em 15/03/2002 - Análise: 02</remarks>
        /// Obs: se quiser melhorar a performance, criar uma nova função.
        public bool ReceberListadeArquivos(ref string msgRet)
        {
            // Downloads the entries of a server listing one by one through ReceberArquivo.
            // ArquivoDownload first names the listing target for ListarArquivos, then is
            // overwritten with each name before ReceberArquivo runs. Each download therefore
            // repeats validation, the existence check and the optional delete with its own
            // requests.
            try
            {
                // No port default is set here; ListarArquivos sets 21 when the port is 0.
                if (!ConsistirDadosEntrada(ref msgRet))
                    return false;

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

                DirectoryInfo downloadFolder = new DirectoryInfo(_pastaLocal);
                if (!downloadFolder.Exists)
                {
                    msgRet = "A pasta " + _pastaLocal + " não foi encontrado.";
                    return false;
                }

                //Recebe lista com os arquivos
                List<string> Lista_de_Arquivos = ListarArquivos();
                // An empty listing is not an error: the method returns true having downloaded
                // nothing.
                if (Lista_de_Arquivos != null && Lista_de_Arquivos.Count > 0)
                {
                    // Example: QtdDownload 2 over ["a.txt", "", "b.txt"] visits indexes 0 and 1,
                    // downloads a.txt and skips the empty entry, so b.txt is not fetched.
                    if (_qtdDownload > 0)
                    {
                        for (int i = 0; i < _qtdDownload && i < Lista_de_Arquivos.Count; i++)
                        {
                            var item = Lista_de_Arquivos[i];
                            if (item.Length > 0)
                            {
                                _arquivoDownload = item;
                                // The first failed download stops the loop and its message is
                                // returned. Files already downloaded stay in PastaLocal.
                                if (!ReceberArquivo(ref msgRet))
                                {
                                    return false;
                                }
                            }
                        }
                    }
                    else
                    {
                        // A QtdDownload of zero or less fetches every non-empty entry.
                        foreach (string item in Lista_de_Arquivos)
                        {
                            if (item.Length > 0)
                            {
                                _arquivoDownload = item;
                                if (!ReceberArquivo(ref msgRet))
                                {
                                    return false;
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
                // Exceptions from ListarArquivos arrive here, including its validation messages.
                // Their text is shown only for UsuarioInternetID 1.
                msgRet = "Acesso ao download dos arquivos não disponível.";

                if (_usuarioInternetID == 1)
                    msgRet = msgRet + " " + ex.Message;

                return false;
            }
        }

        /// <summary>
        /// Lists the remote folder plus ArquivoDownload over SFTP and downloads the entries through
        /// ReceberArquivoSFTP. That method opens its own session for each file, while this listing
        /// session stays open until finally. The port defaults to 22, and a port written in the
        /// address is taken only while the field is 22.
        /// </summary>
        public bool ReceberListadeArquivosSFTP(ref string msgRet)
        {
            Tamir.SharpSsh.jsch.Session session = null;
            try
            {
                if (_portaFTP == 0)
                {
                    _portaFTP = 22;
                }

                if (!ConsistirDadosEntrada(ref msgRet))
                    return false;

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

                DirectoryInfo downloadFolder = new DirectoryInfo(_pastaLocal);
                if (!downloadFolder.Exists)
                {
                    msgRet = "A pasta " + _pastaLocal + " não foi encontrado.";
                    return false;
                }

                string _host;
                _host = _enderecoFTP.IndexOf("/") > 0 ? _enderecoFTP.Substring(0, _enderecoFTP.IndexOf("/")) : _enderecoFTP;
                int posicao = 0;
                int tamanho = 0;
                if (_host.IndexOf(":") > 0)
                {
                    posicao = _host.IndexOf(":");
                    posicao += 1; //não considerar o ':', caracteres usados na separação dos dados;
                    tamanho = _host.Length;
                    if (_portaFTP == 22)
                    {
                        if (_host.Substring(posicao, tamanho - posicao) != "22")
                        {
                            _portaFTP = Convert.ToInt32(_host.Substring(posicao, tamanho - posicao));
                        }
                    }
                    _host = _host.Substring(0, _host.IndexOf(":"));
                }
                posicao = 0;
                posicao = _enderecoFTP.IndexOf("/");
                posicao += 1; //não considerar o '/', caracteres usados na separação dos dados;
                tamanho = 0;
                tamanho = _enderecoFTP.Length;
                // A posicao above 0 counts here, so "/entrada" gives "entrada" before the leading
                // slash is added below.
                string _pasta = posicao > 0 ? _enderecoFTP.Substring(posicao, tamanho - posicao) : "";
                // Absolute, as ReceberArquivoSFTP fetches each listed name.
                if (_pasta.Length > 1 && !_pasta.Substring(0, 1).Equals("/"))
                    _pasta = "/" + _pasta;
                Tamir.SharpSsh.jsch.JSch jSch = new Tamir.SharpSsh.jsch.JSch();
                // JSch takes the user, host and port here; the password goes in through the
                // user-info object set next.
                session = jSch.getSession(_usuarioFTP, _host, _portaFTP);
                Tamir.SharpSsh.jsch.UserInfo ui = new MyUserInfo
                {
                    setPassword = _senhaFTP
                };
                session.setUserInfo(ui);
                try
                {
                    // A connect failure is rethrown, so the outer catch returns the generic
                    // message and adds the connection detail only for UsuarioInternetID 1.
                    session.connect();
                }
                catch (Exception ex)
                {
                    msgRet = "Não foi possivel conectar ao SFTP. " + ex.Message;
                    throw new Exception(msgRet);
                }

                Tamir.SharpSsh.jsch.Channel _channel = session.openChannel("sftp");
                
                _channel.connect();

                Tamir.SharpSsh.jsch.ChannelSftp sftp = (Tamir.SharpSsh.jsch.ChannelSftp)_channel;
                System.Collections.ArrayList filenames;
                try
                {
                    // An exception from ls, such as one for a missing path, becomes the not-found
                    // message.
                    filenames = sftp.ls((_pasta + "/" + _arquivoDownload));
                }
                catch (Exception ex)
                {
                    msgRet = "Arquivo(s) não encontrado(s) no servidor SFTP.";
                    return false;
                }

                if (filenames != null && filenames.Count > 0)
                {
                    if (_qtdDownload > 0)
                    {
                        // QtdDownload counts list positions, so entries that are skipped still use
                        // up the quota.
                        for (int i = 0; i < _qtdDownload && i < filenames.Count; i++)
                        {
                            Tamir.SharpSsh.jsch.ChannelSftp.LsEntry item = (Tamir.SharpSsh.jsch.ChannelSftp.LsEntry)filenames[i];
                            if (item != null)
                            {
                                _arquivoDownload = item.getFilename();
                                // Names of four characters or fewer are skipped. This drops the
                                // "." and ".." entries, and also any other short name such as
                                // "a.tx".
                                if (_arquivoDownload.Length > 4)
                                {
                                    // ReceberArquivoSFTP reconnects for this single name. The
                                    // first failure ends the run and returns its message.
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
                        for (int i = 0; i < filenames.Count; i++)
                        {
                            Tamir.SharpSsh.jsch.ChannelSftp.LsEntry item = (Tamir.SharpSsh.jsch.ChannelSftp.LsEntry)filenames[i];
                            if (item != null)
                            {
                                _arquivoDownload = item.getFilename();
                                if (_arquivoDownload.Length > 4)
                                {
                                    if (!ReceberArquivoSFTP(ref msgRet))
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

                if (_usuarioInternetID == 1)
                    msgRet = msgRet + " " + ex.Message;

                return false;
            }
            finally
            {
                // Releases the listing session on every exit from the method.
                if (session != null)
                    session.disconnect();
            }
        }

        /// <summary>
        /// Checks the fields every operation needs, in the order user, password, address, local
        /// folder, and stops at the first blank one. msgret is cleared first, so a success leaves
        /// it empty. Values made only of whitespace count as blank.
        /// </summary>
        private bool ConsistirDadosEntrada(ref string msgret)
        {
            msgret = "";

            if (_usuarioFTP.Trim() == "")
            {
                msgret = "Informe o usuário para acessar o servidor FTP.";
                return false;
            }
            if (_senhaFTP.Trim() == "")
            {
                msgret = "Informe a senha para acessar o servidor FTP.";
                return false;
            }
            if (_enderecoFTP.Trim() == "")
            {
                msgret = "Informe o endereço e a pasta do servidor FTP.";
                return false;
            }
            if (_pastaLocal.Trim() == "")
            {
                msgret = "Informe a pasta onde está localizado o arquivo a ser enviado para o servidor FTP.";
                return false;
            }

            return true;
        }

        /// <summary>
        /// Resolves both paths to absolute form and requires the file path to start with the folder
        /// path plus a separator, compared without regard to case. The added separator keeps
        /// "C:\dados2\x.txt" from matching the base "C:\dados". Example: PastaLocal "C:\dados" with
        /// the name "..\outro.txt" resolves to "C:\outro.txt", which lies outside, so the result is
        /// false.
        /// </summary>
        private bool CaminhoDentroDaPastaLocal(string caminhoArquivo)
        {
            string pastaBase = Path.GetFullPath(_pastaLocal).TrimEnd(Path.DirectorySeparatorChar, Path.AltDirectorySeparatorChar) + Path.DirectorySeparatorChar;
            string caminhoCompleto = Path.GetFullPath(caminhoArquivo);
            return caminhoCompleto.StartsWith(pastaBase, StringComparison.OrdinalIgnoreCase);
        }

        /// <summary>
        /// Deletes the remote file named by fileName in the folder taken from EnderecoFTP. It
        /// returns false with a message on any failure instead of throwing. It defaults the port to
        /// 21 and parses host, port and folder like ListarArquivos, with posicao above 0 and no
        /// added slash, then builds the URL with UriBuilder.
        /// </summary>
        private bool DeleteFtpFile(ref string msgRet, string fileName)
        {
            try
            {
                if (_portaFTP == 0)
                {
                    _portaFTP = 21;
                }

                string _host;
                int posicao = 0;
                int tamanho = 0;
                _host = _enderecoFTP.IndexOf("/") > 0 ? _enderecoFTP.Substring(0, _enderecoFTP.IndexOf("/")) : _enderecoFTP;
                if (_host.IndexOf(":") > 0)
                {
                    posicao = _host.IndexOf(":");
                    posicao += 1; //não considerar o ':', caracteres usados na separação dos dados;
                    tamanho = _host.Length;
                    if (_portaFTP == 21)
                    {
                        if (_host.Substring(posicao, tamanho - posicao) != "21")
                        {
                            _portaFTP = Convert.ToInt32(_host.Substring(posicao, tamanho - posicao));
                        }
                    }
                    _host = _host.Substring(0, _host.IndexOf(":"));
                }

                posicao = 0;
                posicao = _enderecoFTP.IndexOf("/");
                posicao += 1; //não considerar o '/', caracteres usados na separação dos dados;
                tamanho = 0;
                tamanho = _enderecoFTP.Length;
                string _pasta = posicao > 0 ? _enderecoFTP.Substring(posicao, tamanho - posicao) : "";

                UriBuilder uriBuilder = new UriBuilder();
                uriBuilder.Host = _host;
                uriBuilder.Port = _portaFTP;
                uriBuilder.Path = _pasta + "/" + fileName;
                uriBuilder.Scheme = Uri.UriSchemeFtp;
                Uri uriResult = uriBuilder.Uri;

                FtpWebRequest reqFTP;
                reqFTP = (FtpWebRequest)FtpWebRequest.Create(uriResult);
                reqFTP.UseBinary = true;
                reqFTP.UsePassive = _modoPassivo;
                reqFTP.Credentials = new NetworkCredential(_usuarioFTP, _senhaFTP);
                reqFTP.Method = WebRequestMethods.Ftp.DeleteFile;

                // The delete is carried out at GetResponse. A server refusal raises a
                // WebException, which the catch below handles.
                FtpWebResponse response = (FtpWebResponse)reqFTP.GetResponse();
                response.Close();

                msgRet = "";
                return true;
            }
            catch (Exception ex)
            {
                msgRet = "Acesso a exclusão do arquivos não disponível.";
                if (_usuarioInternetID == 1)
                    msgRet = msgRet + " " + ex.Message;
                return false;
            }
        }

        /// <summary>
        /// 203 - Envia Arquivo para o SFTP
        /// </summary>
        public bool EnviarArquivoSFTP(ref string msgRet)
        {
            // Uploads ArquivoUpload from PastaLocal to the remote folder over SFTP, replacing any
            // remote file of the same name. session and fs are declared outside the try so finally
            // can disconnect and close them on every path.
            Tamir.SharpSsh.jsch.Session session = null;
            FileStream fs = null;
            try
            {
                if (_portaFTP == 0)
                {
                    // SFTP default port. A port written in the address replaces it only while the
                    // field is still 22.
                    _portaFTP = 22;
                }

                string nomeArquivoUpload = "";

                if (!ConsistirDadosEntrada(ref msgRet))
                    return false;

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

                nomeArquivoUpload = _pastaLocal + "\\" + _arquivoUpload;

                if (!File.Exists(nomeArquivoUpload))
                {
                    msgRet = "O arquivo " + _arquivoUpload + " não foi encontrado no diretório " + _pastaLocal + ".";
                    return false;
                }

                string _host;
                int posicao = 0;
                int tamanho = 0;

                if (_enderecoFTP.IndexOf("/") > 0)
                {
                    _host = _enderecoFTP.Substring(0, _enderecoFTP.IndexOf("/"));
                }
                else
                {
                    _host = _enderecoFTP;
                }
                if (_host.IndexOf(":") > 0)
                {
                    posicao = _host.IndexOf(":");
                    posicao += 1; //não considerar o ':', caracteres usados na separação dos dados;
                    tamanho = _host.Length;
                    if (_portaFTP == 22)
                    {
                        if (_host.Substring(posicao, tamanho - posicao) != "22")
                        {
                            _portaFTP = Convert.ToInt32(_host.Substring(posicao, tamanho - posicao));
                        }
                    }
                    _host = _host.Substring(0, _host.IndexOf(":"));
                }

                posicao = 0;
                posicao = _enderecoFTP.IndexOf("/");
                posicao += 1; //não considerar o '/', caracteres usados na separação dos dados;
                tamanho = 0;
                tamanho = _enderecoFTP.Length;
                string _pasta;
                // The folder rule matches SetarPasta: posicao must be above 1, and a leading slash
                // is added below.
                if (posicao > 1)
                {
                    _pasta = _enderecoFTP.Substring(posicao, tamanho - posicao);
                }
                else
                {
                    _pasta = "";
                }

                if (_pasta.Length > 1 && !_pasta.Substring(0, 1).Equals("/"))
                    _pasta = "/" + _pasta;


                FileInfo infoArquivo = new FileInfo(nomeArquivoUpload);


                Tamir.SharpSsh.jsch.JSch jSch = new Tamir.SharpSsh.jsch.JSch();


                session = jSch.getSession(_usuarioFTP, _host, _portaFTP);
                Tamir.SharpSsh.jsch.UserInfo ui = new MyUserInfo
                {
                    setPassword = _senhaFTP
                };
                session.setUserInfo(ui);
                try
                {
                    // Unlike the listing method, a connect failure here returns directly with the
                    // library's message.
                    session.connect();
                }
                catch (Exception ex)
                {
                    msgRet = "Não foi possivel conectar ao SFTP. " + ex.Message;
                    return false;
                }

                fs = infoArquivo.OpenRead();

                Tamir.SharpSsh.jsch.Channel _channel = session.openChannel("sftp");
                
                _channel.connect();

                Tamir.SharpSsh.jsch.ChannelSftp sftp = (Tamir.SharpSsh.jsch.ChannelSftp)_channel;
                try
                {
                    // put copies from the local path to folder plus slash plus file name, such as
                    // "/entrada/nota.txt", and OVERWRITE replaces an existing remote file. An
                    // SftpException becomes a message naming the file; other exceptions fall to
                    // the outer catch.
                    sftp.put(nomeArquivoUpload, (_pasta + "/" + infoArquivo.Name), Tamir.SharpSsh.jsch.ChannelSftp.OVERWRITE);
                }
                catch (Tamir.SharpSsh.jsch.SftpException ex)
                {
                    msgRet = "Problemas no envio SFTP do arquivo " + infoArquivo.Name + ". " + ex.Message;
                    return false;
                }

                fs.Close();

                infoArquivo = null;

                // Returns true after quit and exit; the session is disconnected below.
                sftp.quit();
                sftp.exit();


                msgRet = "";
                return true;
            }
            catch (Exception ex)
            {
                msgRet = "Acesso ao envio do arquivo para o servidor SFTP não disponível.";
                if (_usuarioInternetID == 1)
                    msgRet = msgRet + " " + ex.Message;
                return false;
            }
            finally
            {
                if (fs != null)
                    fs.Close();
                if (session != null)
                    session.disconnect();
            }
        }

        /// <summary>
        /// Downloads the one file named by ArquivoDownload over SFTP into PastaLocal, then
        /// optionally removes the remote copy. The steps run in order: validation, delete-flag
        /// normalisation, address parsing with port default 22, session and channel setup, an ls to
        /// confirm the path exists, the local-path guard, get, and rm when DeletaArquivoDownload is
        /// "S".
        /// </summary>
        public bool ReceberArquivoSFTP(ref string msgRet)
        {
            Tamir.SharpSsh.jsch.Session session = null;
            try
            {
                if (_portaFTP == 0)
                {
                    _portaFTP = 22;
                }

                if (!ConsistirDadosEntrada(ref msgRet))
                    return false;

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

                DirectoryInfo downloadFolder = new DirectoryInfo(_pastaLocal);
                if (!downloadFolder.Exists)
                {
                    msgRet = "A pasta " + _pastaLocal + " não foi encontrado.";
                    return false;
                }

                if (_deletaArquivoDownload.Trim() != "S" && _deletaArquivoDownload.Trim() != "N")
                {
                    DeletaArquivoDownload = "N";
                }
                string _host;

                if (_enderecoFTP.IndexOf("/") > 0)
                {
                    _host = _enderecoFTP.Substring(0, _enderecoFTP.IndexOf("/"));
                }
                else
                {
                    _host = _enderecoFTP;
                }

                int posicao = 0;
                int tamanho = 0;
                if (_host.IndexOf(":") > 0)
                {
                    posicao = _host.IndexOf(":");
                    posicao += 1; //não considerar o ':', caracteres usados na separação dos dados;
                    tamanho = _host.Length;
                    if (_portaFTP == 22)
                    {
                        if (_host.Substring(posicao, tamanho - posicao) != "22")
                        {
                            _portaFTP = Convert.ToInt32(_host.Substring(posicao, tamanho - posicao));
                        }
                    }
                    _host = _host.Substring(0, _host.IndexOf(":"));
                }

                posicao = 0;
                posicao = _enderecoFTP.IndexOf("/");
                posicao += 1; //não considerar o '/', caracteres usados na separação dos dados;
                tamanho = 0;
                tamanho = _enderecoFTP.Length;
                string _pasta;
                if (posicao > 1)
                {
                    _pasta = _enderecoFTP.Substring(posicao, tamanho - posicao);
                }
                else
                {
                    _pasta = "";
                }

                if (_pasta.Length > 1 && !_pasta.Substring(0, 1).Equals("/"))
                    _pasta = "/" + _pasta;


                Tamir.SharpSsh.jsch.JSch jSch = new Tamir.SharpSsh.jsch.JSch();


                session = jSch.getSession(_usuarioFTP, _host, _portaFTP);
                Tamir.SharpSsh.jsch.UserInfo ui = new MyUserInfo
                {
                    setPassword = _senhaFTP
                };
                session.setUserInfo(ui);
                try
                {
                    session.connect();
                }
                catch (Exception ex)
                {
                    msgRet = "Não foi possivel conectar ao SFTP. " + ex.Message;
                    return false;
                }


                Tamir.SharpSsh.jsch.Channel _channel = session.openChannel("sftp");
                
                _channel.connect();

                Tamir.SharpSsh.jsch.ChannelSftp sftp = (Tamir.SharpSsh.jsch.ChannelSftp)_channel;
                System.Collections.ArrayList filenames;
                try
                {
                    // An ls that throws and an ls that returns no entries both produce the same
                    // not-found message.
                    filenames = sftp.ls((_pasta + "/" + _arquivoDownload));
                }
                catch (Exception ex)
                {
                    msgRet = "O arquivo " + _arquivoDownload + " não foi encontrado no servidor SFTP.";
                    return false;
                }

                if (filenames == null || filenames.Count == 0)
                {
                    msgRet = "O arquivo " + _arquivoDownload + " não foi encontrado no servidor SFTP.";
                    return false;
                }

                string arquivoLocal = _pastaLocal + "\\" + _arquivoDownload;
                // Checked before get, so a name that resolves outside PastaLocal is refused before
                // anything is written.
                if (!CaminhoDentroDaPastaLocal(arquivoLocal))
                {
                    msgRet = "O arquivo " + _arquivoDownload + " não pode ser salvo fora da pasta " + _pastaLocal + ".";
                    return false;
                }

                try
                {
                    Tamir.SharpSsh.jsch.SftpProgressMonitor monitor = new MyProgressMonitor();
                    // get writes to arquivoLocal with OVERWRITE, replacing an existing local file,
                    // and a progress monitor is passed to the call.
                    sftp.get((_pasta + "/" + _arquivoDownload), arquivoLocal, monitor, Tamir.SharpSsh.jsch.ChannelSftp.OVERWRITE);
                }
                catch (Exception ex)
                {
                    msgRet = "Problemas no recebimento SFTP do arquivo " + _arquivoDownload + ". " + ex.Message;
                    return false;
                }

                //Delete
                if (DeletaArquivoDownload.Trim() == "S")
                {
                    try
                    {
                        // rm runs only after a successful get. A failure here returns false even
                        // though the local file has already been saved.
                        sftp.rm((_pasta + "/" + _arquivoDownload));
                    }
                    catch (Exception ex)
                    {
                        msgRet = "Problemas ao deletar via SFTP o arquivo " + _arquivoDownload + ". " + ex.Message;
                        return false;
                    }
                }

                // The channel is quit and exited before finally disconnects the session.
                sftp.quit();
                sftp.exit();

                msgRet = "";
                return true;
            }
            catch (Exception ex)
            {
                msgRet = "Acesso ao download do arquivo não disponível.";

                if (_usuarioInternetID == 1)
                    msgRet = msgRet + " " + ex.Message;

                return false;
            }
            finally
            {
                if (session != null)
                    session.disconnect();
            }
        }
    }
}
