/*
 * Wraps each repository query in its own try/catch so that a failure never throws to the caller:
 * the exception becomes text in a ref message parameter, and the method returns a default such as
 * an empty entity, an empty array or null. ConTextoXmlAutorizacao is the only multi-step path. It
 * loads an XPath definition for a layout id, then reads the matching XML data for a CTe id, then
 * splits the XPath into group and field tags and builds a title and content pair. Each method
 * reads one shared repository field.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Text;
using System.Xml;
using E047CCE.BusinessEntity;
using E047CCE.Helpers;
using E047CCE.Repository;
using E047CCE.Repository.Interfaces;

namespace E047CCE.BusinessObject
{
    public partial class CartaCorrecaoCTeBO
    {
        /// <summary>
        /// Set once in the constructor to a concrete CartaCorrecaoRepository, so each instance of
        /// this class has its own repository.
        /// </summary>
        private ICartaCorrecaoRepository _cartaCorrecaoRepository;

        public CartaCorrecaoCTeBO()
        {
            _cartaCorrecaoRepository = new CartaCorrecaoRepository();
        }

        /// <summary>
        /// If the repository throws, the caller gets an empty Documento rather than null, and
        /// mensagem holds the formatted error. On success, mensagem is left as it was passed in.
        /// </summary>
        public Documento ConsultaCTe(int cteId, ref string mensagem)
        {
            Documento documento = new Documento();
            try
            {
                documento = _cartaCorrecaoRepository.ConsultaDocumento(cteId);
            }
            catch (Exception ex)
            {
                mensagem = Message.MensagemErro("Não foi possível consultar os dados do documento.", ex);
            }

            return documento;
        }

        /// <summary>
        /// Returns null when the repository throws, and mensagem then carries the error.
        /// </summary>
        public XmlDocument ConsultaXmlAutorizacao(int cteId, ref string mensagem)
        {
            XmlDocument cteProc = null;
            try
            {
                cteProc = _cartaCorrecaoRepository.ConsultaXmlAutorizacao(cteId);
            }
            catch (Exception ex)
            {
                mensagem = Message.MensagemErro("Não foi possível consultar o Xml de Autorização.", ex);
            }

            return cteProc;
        }

        /// <summary>
        /// The three stages have separate try blocks. A failure in the first or second stage
        /// returns the still-empty RetTextoXmlAut at once. A failure in the third stage keeps
        /// whatever tags were already set.
        /// </summary>
        public Object ConTextoXmlAutorizacao(int cteId, int leiauteId, int indice, ref string mensagem)
        {
            TextoXmlAut textoXmlAutorizacao = new TextoXmlAut();
            RetTextoXmlAut retTextoXmlAut = new RetTextoXmlAut();
            try
            {
                textoXmlAutorizacao = _cartaCorrecaoRepository.ConsultaXPath(leiauteId);
                // When Ele contains "G", the adjacent XPath list is also loaded into Elementos,
                // and the content is later built from those items instead of the single Conteudo.
                if(textoXmlAutorizacao.Ele.Contains("G")) {
                    textoXmlAutorizacao.Elementos = _cartaCorrecaoRepository.ConsultaListaXPathAdjacente(leiauteId);
                }
            }
            catch (Exception ex)
            {
                mensagem = Message.MensagemErro("Não foi possível consultar os dados do leiaute.", ex);
                return retTextoXmlAut;
            }

            try
            {                          
                // textoXmlAutorizacao is passed by ref so the repository can fill it, or replace
                // it, with the data for cteId and indice.
                _cartaCorrecaoRepository.ConsultaDadosXml(cteId, indice, ref textoXmlAutorizacao);
            }
            catch (Exception ex)
            {
                mensagem = Message.MensagemErro("Não foi possível consultar os dados do xml de autorização.", ex);
                return retTextoXmlAut;
            }

            try
            {
                // The last two path segments give the tags: "a/b/c" yields TagGrupo "b" and
                // TagCampo "c". A path with no '/' makes the index -1, which throws and is caught
                // below.
                string[] lsTag                          = textoXmlAutorizacao.xPath.Split('/');
                retTextoXmlAut.TagGrupo                 = lsTag[lsTag.Length - 2];
                retTextoXmlAut.TagCampo                 = lsTag[lsTag.Length - 1];
                if (textoXmlAutorizacao.Ele.Contains("G"))
                {
                    StringBuilder builder               = new StringBuilder();
                    foreach (var item in textoXmlAutorizacao.Elementos)
                    {
                        // Blank contents are skipped. Items ("X","1") and ("Y","") produce only
                        // the line "X: 1" followed by a newline.
                        if (!string.IsNullOrWhiteSpace(item.Conteudo))
                        {
                            builder.AppendLine(item.Descricao + ": " + item.Conteudo);
                        } 
                    }
                    retTextoXmlAut.Titulo           = textoXmlAutorizacao.Descricao;
                    retTextoXmlAut.Conteudo         = builder.ToString();
                } else
                {
                    retTextoXmlAut.Titulo           = textoXmlAutorizacao.Descricao;
                    retTextoXmlAut.Conteudo         = textoXmlAutorizacao.Conteudo;
                }

            }
            catch (Exception ex)
            {
                mensagem = Message.MensagemErro("Não foi possível consultar os dados do xml de autorização.", ex);
            }

            return retTextoXmlAut;
        }

        /// <summary>
        /// Starts as an empty array, so callers get a zero-length array instead of null when the
        /// query fails.
        /// </summary>
        public CampoLeiaute[] ConsultaDadosLeiaute(string infModal, ref string mensagem)
        {
            CampoLeiaute[] campos = new CampoLeiaute[] { };

            try
            {
                campos = _cartaCorrecaoRepository.ConsultaCamposLeiaute(infModal);
            }
            catch (Exception ex)
            {
                mensagem = Message.MensagemErro("Não foi possível consultar os campos para alteração neste leiaute. ", ex);
            }

            return campos;
        }

        /// <summary>
        /// Parses with System.Json's JsonValue.Parse. On a parse error, the result stays null and
        /// mensagem gets the bare exception text, without MensagemErro formatting.
        /// </summary>
        public Object ConvertToJSON(string jsonString, ref string mensagem)
        {
            Object result = null;
            try
            {
                result = System.Json.JsonValue.Parse(jsonString);
            }
            catch (System.Exception ex)
            {
                mensagem = ex.Message;
            }
            return result;
        }
        /// <summary>
        /// Returns null and the exception text when the repository call fails. Otherwise it returns
        /// the string produced by the repository.
        /// </summary>
        public string AlteraNovoValor(int cteId, string campoAlterado, int EndPessoaId, int ContainerId, int LacreId, ref string mensagem)
        {
            string xmlCTeDAT = null;
            try
            {
                xmlCTeDAT = _cartaCorrecaoRepository.AlteraNovoValor(cteId, campoAlterado, EndPessoaId, ContainerId, LacreId);
            }
            catch (System.Exception ex)
            {
                mensagem = ex.Message;
            }
            return xmlCTeDAT;
        }
        /// <summary>
        /// Queries the layout with id 21, returning null if that fails and a new empty Documento
        /// otherwise.
        /// </summary>
        public Documento ConsultaDados(int idCTe, string Mensagem)
        {
            Documento documento = new Documento();

            Leiaute layout;
            try
            {
                layout = _cartaCorrecaoRepository.ConsultaLeiaute(21);
            }
            catch (Exception ex)
            {
                Mensagem = "Falha ao consultar o layout do CT-e. " + ex.Message;
                return null;
            }
            return (documento);
        }
        /// <summary>
        /// Linear search that stops at the first entry whose CaminhoElemento equals nomeElemento,
        /// using ordinal, case-sensitive string equality. An empty list returns false with outCampo
        /// null, and a null list throws.
        /// </summary>
        public Boolean BuscaCampoLeiaute(List<Campos> campos, string nomeElemento, out Campos outCampo)
        {
            outCampo = null;
            foreach (Campos campo in campos)
            {
                if (campo.CaminhoElemento == nomeElemento)
                {
                    outCampo = campo;
                    return true;
                }
            }
            return false;
        }
    }
}
