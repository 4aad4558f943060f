using System;
using System.Net;
using System.IO;
using System.Collections.Generic;

namespace Mimenia.Common
{
    /// <summary>
    /// Classe de Helper para trabalhar com FTP
    /// </summary>
    public class FTPHelper
    {
        //propriedades privadas
        private String _usuarioFTP = "";
        private String _senhaFTP = "";
        private String _enderecoFTP = "";
        private String _pastaLocal = "";
        private String _arquivoUpload = "";
        private String _arquivoDownload = "";
        private int _usuarioInternetID;
        private Boolean _modoPassivo;
        private String  _deletaArquivoDownload = "N";
        private int _qtdDownload;
        private Boolean _enableSSL = false;

        /// <summary>
        /// Obtem ou define a quantidade de arquivos que deseja realizar o download.
        /// </summary>
        public int QtdDownload
        {
            set { this._qtdDownload = value; }
            get { return this._qtdDownload; }
        }
        /// <summary>
        /// Obtem ou define o usuario que irá acessar o FTP
        /// </summary>
        public String UsuarioFTP
        {
            set { this._usuarioFTP = value; }
            get { return this._usuarioFTP; }
        }
        /// <summary>
        /// Obtem ou define a senha de acesso ao FTP
        /// </summary>
        public String SenhaFTP
        {
            set { this._senhaFTP = value; }
            get { return this._senhaFTP; }
        }
        /// <summary>
        /// Obtem ou define o endereço do FTP
        /// </summary>
        public String EnderecoFTP
        {
            set { this._enderecoFTP = value; }
            get { return this._enderecoFTP; }
        }
        /// <summary>
        /// Obtem ou define a pasta local onde o arquivo para upload se encontra, caso seja para download do servidor FTP, será a pasta
        /// de destino onde será salvo
        /// </summary>
        public String PastaLocal
        {
            set { this._pastaLocal = value; }
            get { return this._pastaLocal; }
        }
        /// <summary>
        /// Obtem ou define o arquivo para upload (Envio para servidor FTP)
        /// </summary>
        public String ArquivoUpload
        {
            set { this._arquivoUpload = value; }
            get { return this._arquivoUpload; }
        }
        /// <summary>
        /// Obtem ou define o arquivo para download (Recepção do servidor FTP)
        /// </summary>
        public String ArquivoDownload
        {
            set { this._arquivoDownload = value; }
            get { return this._arquivoDownload; }
        }
        /// <summary>
        /// Obtem ou define o codigo do usuario que esta realizando a operação
        /// </summary>
        public int UsuarioInternetID
        {
            set { this._usuarioInternetID = value; }
            get { return this._usuarioInternetID; }
        }
        /// <summary>
        /// Obtem ou define o valor para Modo Passivo indicando True ou False
        /// </summary>
        public bool ModoPassivo
        {
            set { this._modoPassivo = value; }
            get { return this._modoPassivo; }
        }
        /// <summary>
        /// Obtem ou define a informação se o arquivo será deletado após o download indicando S(sim) ou N(não)
        /// </summary>
        public string DeletaArquivoDownload
        {
            set { this._deletaArquivoDownload = value; }
            get { return this._deletaArquivoDownload; }
        }

        /// <summary>
        /// Obtem ou define a propriedade EnableSSL.
        /// </summary>
        public Boolean EnableSSL
        {
            set { this._enableSSL = value; }
            get { return this._enableSSL; }
        }

        /// <summary>
        /// Metodo para enviar um arquivo para um servidor FTP
        /// </summary>
        /// <param name="msgRet">Mensagem de retorno</param>
        /// <returns>Retorna o status da operação indicando True ou False</returns>
        public Boolean EnviarArquivo(ref String msgRet)
        {
            // Every failure returns false with a message in msgRet; nothing is thrown to the
            // caller.
            try
            {
                String caminhoArquivo = "";

                //verificando se os parametros foram informados
                if (this._usuarioFTP.Trim() == "")
                {
                    msgRet = "Informe o usuário para acessar o servidor FTP.";
                    return false;
                }
                else if (this._senhaFTP.Trim() == "")
                {
                    msgRet = "Informe a senha para acessar o servidor FTP.";
                    return false;
                }
                else if (this._enderecoFTP.Trim() == "")
                {
                    msgRet = "Informe o endereço e a pasta do servidor FTP.";
                    return false;
                }
                else if (this._arquivoUpload.Trim() == "")
                {
                    msgRet = "Informe o arquivo a ser enviado para o servidor FTP.";
                    return false;
                }
                else if (this._arquivoDownload.Trim() != "")
                {
                    msgRet = "Não é possível informar um arquivo para download nessa operação.";
                    return false;
                }

                //verificando se optou por informar apenas o nome do arquivo 
                if (this._pastaLocal != "")
                    caminhoArquivo = this._pastaLocal + "\\" + this._arquivoUpload;
                else
                    caminhoArquivo = this._arquivoUpload;

                //obtendo o arquivo desejado
                if (!File.Exists(caminhoArquivo))
                { 
                    msgRet = "O arquivo " + this._arquivoUpload + " não foi encontrado.";
                    return false;
                }

                FileInfo fileInf = new FileInfo(caminhoArquivo);
                FtpWebRequest reqFTP;
                string enderecoArquivo = "";

                //criando o objeto de requisição FTP, retirando 'ftp://' do endereço caso esteja duplicado
                if (this._enderecoFTP.Substring(0, 3) != "ftp")
                    enderecoArquivo = "ftp://" + this._enderecoFTP + "/" + fileInf.Name;
                else
                    enderecoArquivo = this._enderecoFTP + "/" + fileInf.Name;

                reqFTP = (FtpWebRequest)FtpWebRequest.Create(new Uri(enderecoArquivo));

                // Seta as credenciais da conexão FTP
                if (this._usuarioFTP != "" && this._usuarioFTP != null)
                    reqFTP.Credentials = new NetworkCredential(this._usuarioFTP, this._senhaFTP);

                // Encerra a conexão após a requisição
                reqFTP.KeepAlive = false;

                if (this._enableSSL)
                    reqFTP.EnableSsl = true;

                //Atribuimos o método de upload
                reqFTP.Method = WebRequestMethods.Ftp.UploadFile;
                // Binary mode keeps bytes unchanged, which matters for archives.
                reqFTP.UseBinary = true;
                reqFTP.UsePassive = this._modoPassivo;

                //Seta o tamanho do arquivo a ser enviado
                reqFTP.ContentLength = fileInf.Length;
                // Bypasses any system proxy and connects directly.
                reqFTP.Proxy = null;

                // Criamos um buffer para a transferencia do arquivo.
                int buffLength = 2048;
                byte[] buff = new byte[buffLength];
                int contentLen;

                // Abrimos o arquivo em um FileStream
                using FileStream fs = fileInf.OpenRead();

                // Pegamos a stream de requisição
                using Stream strm = reqFTP.GetRequestStream();

                // Lemos o arquivo do inicio do buffer e colocamos o conteúdo em um FileStream
                contentLen = fs.Read(buff, 0, buffLength);

                // Loop até finalizar a leitura do arquivo 
                while (contentLen != 0)
                {
                    strm.Write(buff, 0, contentLen);
                    contentLen = fs.Read(buff, 0, buffLength);
                }

                // Close de acesso ao servidor FTP.
                strm.Close();
                fs.Close();

                fileInf = null;
                reqFTP = null;

                msgRet = "";
                return true;
            }
            catch (Exception ex)
            {
                msgRet = "Acesso ao envio do arquivo para o servidor FTP não disponível.";

                // Only user id 1 sees the exception text; everyone else gets the generic message.
                if (this._usuarioInternetID == 1)
                    msgRet += " " + ex.Message;

                return false;
            }
        }

        /// <summary>
        /// Metodo para receber um arquivo de um servidor FTP
        /// </summary>
        /// <param name="msgRet">Mensagem de retorno</param>
        /// <returns>Retorna o status da operação indicando True ou False</returns>
        public Boolean ReceberArquivo(ref String msgRet)
        {
            try
            {
                //verificando se os parametros foram informados
                if (this._usuarioFTP.Trim() == "")
                {
                    msgRet = "Informe o usuário para acessar o servidor FTP.";
                    return false;
                }
                else if (this._senhaFTP.Trim() == "")
                {
                    msgRet = "Informe a senha para acessar o servidor FTP.";
                    return false;
                }
                else if (this._enderecoFTP.Trim() == "")
                {
                    msgRet = "Informe o endereço e a pasta do servidor FTP.";
                    return false;
                }
                else if (this._pastaLocal.Trim() == "")
                {
                    msgRet = "Informe a pasta onde o arquivo será salvo.";
                    return false;
                }
                else if (this._arquivoUpload.Trim() != "")
                {
                    msgRet = "Não é possível informar um arquivo para upload nessa operação.";
                    return false;
                }
                else if (this._arquivoDownload.Trim() == "")
                {
                    msgRet = "Informe o arquivo que será baixado do servidor FTP.";
                    return false;
                }
                
                //verificando se a pasta local existe
                DirectoryInfo directoryInf = new DirectoryInfo(this._pastaLocal);

                if (!directoryInf.Exists)
                {
                    msgRet = "A pasta " + this._pastaLocal + " não foi encontrado.";
                    return false;
                }

                //verificando se o arquivo local permanece dentro da pasta informada
                string pastaBase = Path.GetFullPath(this._pastaLocal).TrimEnd(Path.DirectorySeparatorChar) + Path.DirectorySeparatorChar;
                // GetFullPath resolves ".." segments, so "..\x.txt" lands outside the folder and
                // is rejected below.
                string caminhoArquivoLocal = Path.GetFullPath(this._pastaLocal + "\\" + this._arquivoDownload);

                if (!caminhoArquivoLocal.StartsWith(pastaBase, StringComparison.OrdinalIgnoreCase))
                {
                    msgRet = "O nome do arquivo " + this._arquivoDownload + " não é válido para a pasta " + this._pastaLocal + ".";
                    return false;
                }

                //verificando se o arquivo informado existe
                if (!this.VerificarExistenciaArquivoFTP())
                {
                    msgRet = "O arquivo " + this._arquivoDownload + " não foi encontrado no servidor FTP.";
                    return false;
                }

                //caso inválido, define como N
                if (this._deletaArquivoDownload.Trim() != "S" && this._deletaArquivoDownload.Trim() != "N")
                    this.DeletaArquivoDownload = "N";

                //criando o arquivo local
                using FileStream arquivoTemp = new FileStream(caminhoArquivoLocal, FileMode.Create);

                //cria conexão FTP
                FtpWebRequest reqFTP;
                reqFTP = (FtpWebRequest)FtpWebRequest.Create(new Uri((this._enderecoFTP.StartsWith("ftp") ? "" : "ftp://") + this._enderecoFTP + "/" + this._arquivoDownload));

                reqFTP.Method = WebRequestMethods.Ftp.DownloadFile;
                reqFTP.UseBinary = true;
                reqFTP.UsePassive = this._modoPassivo;

                if (this._enableSSL)
                    reqFTP.EnableSsl = true;

                if (this._usuarioFTP != "" && this._usuarioFTP != null)
                    reqFTP.Credentials = new NetworkCredential(this._usuarioFTP, this._senhaFTP);

                using FtpWebResponse respFTP = (FtpWebResponse)reqFTP.GetResponse();

                //lê o object 
                using Stream streamResposta = respFTP.GetResponseStream();

                int tamanhobuffer = 2048;
                int leitura;
                byte[] buffer = new byte[tamanhobuffer];
                leitura = streamResposta.Read(buffer, 0, tamanhobuffer);

                // Copies until the server stream ends; the response's ContentLength is not used to
                // stop.
                while (leitura > 0)
                {
                    arquivoTemp.Write(buffer, 0, leitura);
                    leitura = streamResposta.Read(buffer, 0, tamanhobuffer);
                }

                streamResposta.Close();
                arquivoTemp.Close();
                respFTP.Close();

                // Deletion runs only after the local file is closed. If it fails, the method
                // returns false even though the file was downloaded.
                if (this.DeletaArquivoDownload.Trim() == "S" && !this.DeleteFtpFile(ref msgRet, this._arquivoDownload))
                    return false;

                msgRet = "";
                return true;
            }
            catch (Exception ex)
            {
                msgRet = "Acesso ao download do arquivo não disponível.";

                if (this._usuarioInternetID == 1)
                    msgRet += " " + ex.Message;

                return false;
            }
        }

        /// <summary>
        /// Metodo para listar os arquivos de um diretorio no servidor FTP
        /// </summary>
        /// <returns>Retorna a relação de arquivos do servidor FTP</returns>
        private List<String> ListarArquivos()
        {
            FtpWebRequest reqFTP;
            String msgRet = "";
            List<String> filenames = new List<String>();

            try
            {
                //verificando se os parametros foram informados
                if (this._usuarioFTP.Trim() == "")
                {
                    msgRet = "Informe o usuário para acessar o servidor FTP.";
                    throw new Exception(msgRet);
                }
                else if (this._senhaFTP.Trim() == "")
                {
                    msgRet = "Informe a senha para acessar o servidor FTP.";
                    throw new Exception(msgRet);
                }
                else if (this._enderecoFTP.Trim() == "")
                {
                    msgRet = "Informe o endereço e a pasta do servidor FTP.";
                    throw new Exception(msgRet);
                }
                else if (this._pastaLocal.Trim() == "")
                {
                    msgRet = "Informe a pasta onde os arquivos serão salvos.";
                    throw new Exception(msgRet);
                }
                else if (this._arquivoUpload.Trim() != "")
                {
                    msgRet = "Não é possível informar um arquivo para upload nessa operação.";
                    throw new Exception(msgRet);
                }
                else if (this._arquivoDownload.Trim() == "")
                {
                    msgRet = "Informe o arquivo que será baixado do servidor FTP.";
                    throw new Exception(msgRet);
                }

                //verificando se a pasta local existe
                DirectoryInfo directoryInf = new DirectoryInfo(this._pastaLocal);

                if (!directoryInf.Exists)
                {
                    msgRet = "A pasta " + this._pastaLocal + " não foi encontrado.";
                    throw new Exception(msgRet);
                }

                reqFTP = (FtpWebRequest)FtpWebRequest.Create(new System.Uri((this._enderecoFTP.StartsWith("ftp") ? "" : "ftp://") + this._enderecoFTP + "/" + this._arquivoDownload));
                reqFTP.UseBinary = true;
                reqFTP.UsePassive = this._modoPassivo;

                if (this._enableSSL)
                    reqFTP.EnableSsl = true;

                if (this._usuarioFTP != "" && this._usuarioFTP != null)
                    reqFTP.Credentials = new NetworkCredential(this._usuarioFTP, this._senhaFTP);

                reqFTP.Method = WebRequestMethods.Ftp.ListDirectory;

                // Each line of the ListDirectory response is one entry name; blank lines are
                // skipped by the caller.
                using WebResponse response = reqFTP.GetResponse();
                using StreamReader streamReader = new StreamReader(response.GetResponseStream());

                string line = streamReader.ReadLine();

                while (line != null)
                {
                    filenames.Add(line);
                    line = streamReader.ReadLine();
                }

                streamReader.Close();
                streamReader.Dispose();

                reqFTP = null;

                return filenames;
            }
            catch (Exception ex)
            {
                reqFTP = null;

                throw ex;
            }
        }

        /// <summary>
        /// Metodo para verificar se o arquivo existe no diretorio informado no servidor FTP
        /// </summary>
        /// <returns>Retorna o status da operação indicando True ou False</returns>
        private bool VerificarExistenciaArquivoFTP()
        {
            FtpWebRequest reqFTP;
            String msgRet = "";

            try
            {
                //verificando se os parametros foram informados
                if (this._usuarioFTP.Trim() == "")
                {
                    msgRet = "Informe o usuário para acessar o servidor FTP.";
                    throw new Exception(msgRet);
                }
                else if (this._senhaFTP.Trim() == "")
                {
                    msgRet = "Informe a senha para acessar o servidor FTP.";
                    throw new Exception(msgRet);
                }
                else if (this._enderecoFTP.Trim() == "")
                {
                    msgRet = "Informe o endereço e a pasta do servidor FTP.";
                    throw new Exception(msgRet);
                }
                else if (this._pastaLocal.Trim() == "")
                {
                    msgRet = "Informe a pasta onde os arquivos serão salvos.";
                    throw new Exception(msgRet);
                }
                else if (this._arquivoUpload.Trim() != "")
                {
                    msgRet = "Não é possível informar um arquivo para upload nessa operação.";
                    throw new Exception(msgRet);
                }
                else if (this._arquivoDownload.Trim() == "")
                {
                    msgRet = "Informe o arquivo que será baixado do servidor FTP.";
                    throw new Exception(msgRet);
                }

                reqFTP = (FtpWebRequest)FtpWebRequest.Create(new System.Uri((this._enderecoFTP.StartsWith("ftp") ? "" : "ftp://") + this._enderecoFTP + "/" + this._arquivoDownload));
                reqFTP.UseBinary = true;
                reqFTP.UsePassive = this._modoPassivo;

                if (this._enableSSL)
                    reqFTP.EnableSsl = true;

                if (this._usuarioFTP != "" && this._usuarioFTP != null)
                    reqFTP.Credentials = new NetworkCredential(this._usuarioFTP, this._senhaFTP);

                reqFTP.Method = WebRequestMethods.Ftp.GetFileSize;

                //verifica o arquivo pelo tamanho
                try
                {
                    FtpWebResponse response = (FtpWebResponse)reqFTP.GetResponse();
                    response.Close();
                }
                catch (WebException ex)
                {
                    // Only "file unavailable" (550) counts as absent. Any other FTP error status
                    // is treated as the file existing.
                    FtpWebResponse response = (FtpWebResponse)ex.Response;

                    if (response.StatusCode == FtpStatusCode.ActionNotTakenFileUnavailable)
                    {
                        //o arquivo não existe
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
                reqFTP = null;
                
                throw ex;
            }
        }

        /// <summary>
        /// Metodo para receber uma listagem de arquivos do servidor FTP
        /// </summary>
        /// <param name="msgRet">Mensagem de retorno</param>
        /// <returns>Retorna o status da operação indicando True ou False</returns>
        public Boolean ReceberListadeArquivos(ref String msgRet)
        {
            // Each download sets ArquivoDownload to the file's name; the listed pattern is put back at the end.
            String arquivosLista = this._arquivoDownload;
            try
            {
                //verificando se os parametros foram informados
                if (this._usuarioFTP.Trim() == "")
                {
                    msgRet = "Informe o usuário para acessar o servidor FTP.";
                    return false;
                }
                else if (this._senhaFTP.Trim() == "")
                {
                    msgRet = "Informe a senha para acessar o servidor FTP.";
                    return false;
                }
                else if (this._enderecoFTP.Trim() == "")
                {
                    msgRet = "Informe o endereço e a pasta do servidor FTP.";
                    return false;
                }
                else if (this._pastaLocal.Trim() == "")
                {
                    msgRet = "Informe a pasta onde os arquivos serão salvos.";
                    return false;
                }
                else if (this._arquivoUpload.Trim() != "")
                {
                    msgRet = "Não é possível informar um arquivo para upload nessa operação.";
                    return false;
                }
                else if (this._arquivoDownload.Trim() == "")
                {
                    msgRet = "Informe os arquivos que serão baixados do servidor FTP.";
                    return false;
                }

                //verificando se a pasta local existe
                DirectoryInfo directoryInf = new DirectoryInfo(this._pastaLocal);

                if (!directoryInf.Exists)
                {
                    msgRet = "A pasta " + this._pastaLocal + " não foi encontrado.";
                    return false;
                }

                //obtendo a lista de arquivos FTP
                List<String> lstFiles = this.ListarArquivos();

                if (lstFiles != null && lstFiles.Count > 0) //verificando se existe algum arquivo
                {
                    // A QtdDownload of zero or less means download every listed entry.
                    if (this._qtdDownload > 0)
                    {
                        // Stops at whichever is smaller, QtdDownload or the number of entries.
                        // Example: 5 with 3 entries downloads 3.
                        for (int i = 0; i < this._qtdDownload && i < lstFiles.Count; i++)
                        {
                            if (lstFiles[i].Length > 0)
                            {
                                //pegando outro aquivo
                                this._arquivoDownload = lstFiles[i];

                                //realizando o download do proximo arquivo
                                if (!this.ReceberArquivo(ref msgRet))
                                    return false;
                            }
                        }
                    }
                    else
                    {
                        //listando arquivo a arquivo
                        foreach (String item in lstFiles)
                        {
                            if (item.Length > 0)
                            {
                                //pegando outro aquivo
                                this._arquivoDownload = item;

                                //realizando o download do proximo arquivo
                                if (!this.ReceberArquivo(ref msgRet))
                                    return false;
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

                if (this._usuarioInternetID == 1)
                    msgRet += " " + ex.Message;

                return false;
            }
            finally
            {
                this._arquivoDownload = arquivosLista;
            }
        }

        /// <summary>
        /// Metodo para deletar um arquivo do servidor FTP
        /// </summary>
        /// <param name="msgRet">Mensagem de retorno</param>
        /// <param name="fileName">Nome do arquivo a ser deletado</param>
        /// <returns>Retorna o status da operação indicando True ou False</returns>
        private Boolean DeleteFtpFile(ref String msgRet, String fileName)
        {
            try
            {
                FtpWebRequest reqFTP;
                // Like the upload, the scheme is prepended only when the address lacks it.
                String enderecoArquivo = (this._enderecoFTP.StartsWith("ftp") ? "" : "ftp://") + this._enderecoFTP + "/" + fileName;

                reqFTP = (FtpWebRequest)WebRequest.Create(new System.Uri(enderecoArquivo));
                reqFTP.UseBinary = true;
                reqFTP.UsePassive = this._modoPassivo;

                if (this._enableSSL)
                    reqFTP.EnableSsl = true;

                if (this._usuarioFTP != "" && this._usuarioFTP != null)
                    reqFTP.Credentials = new NetworkCredential(this._usuarioFTP, this._senhaFTP);

                reqFTP.Method = WebRequestMethods.Ftp.DeleteFile; 
                
                FtpWebResponse response = (FtpWebResponse)reqFTP.GetResponse();
                response.Close();

                msgRet = "";
                return true;
            }
            catch (Exception ex)
            {
                msgRet = "Acesso a exclusão do arquivos não disponível.";

                if (this._usuarioInternetID == 1)
                    msgRet += " " + ex.Message;

                return false;
            }
        }

    }
}
