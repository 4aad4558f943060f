/*
 * Reads and updates document, layout and XML data through stored procedures called with Dapper,
 * mapping rows or output parameters onto business entities. Each method opens its own connection
 * from the base class and disposes it before returning, so no state is shared between calls.
 * ConsultaXPath fills the xPath and Ele that ConsultaDadosXml then reads from the same
 * TextoXmlAut, so those two run in that order. The nested enums turn stored codes into names and
 * numbers while a document is being mapped.
 */
namespace E047CCE.Repository
{
    using Dapper;
    using System;
    using System.Collections.Generic;
    using System.Data;
    using System.Linq;
    using System.Xml;
    using E047CCE.BusinessEntity;
    using E047CCE.Repository.Interfaces;
    using System.Data.OracleClient;
    using static E047CCE.Helpers.Database;

    public class CartaCorrecaoRepository : RepositoryBase, ICartaCorrecaoRepository
    {
        /// <summary>
        /// Dapper maps the first row to an XmlDocument and gives null when the procedure returns no
        /// row.
        /// </summary>
        public System.Xml.XmlDocument ConsultaXmlCTe(int IdCTe)
        {
            using (IDbConnection connection = base.GetConnection())
            {
                return connection.QueryFirstOrDefault<XmlDocument>("SP_047_CON_CTE_CARTA_CORRECAO"
            , new
            {
                _Ide_RemetenteCTe = IdCTe
            }
            , commandType: CommandType.StoredProcedure);
            }

        }

        /// <summary>
        /// Each row becomes one Campos, so no rows still gives a Leiaute with an empty, non-null
        /// list.
        /// </summary>
        public Leiaute ConsultaLeiaute(int layoutId)
        {
            using (IDbConnection connection = base.GetConnection())
            {
                var listAux = connection.Query("SP_047_CON_LAYOUT_CARTA_CORRECAO"
                , new
                {
                    _LayoutId = layoutId
                }
                , commandType: CommandType.StoredProcedure);

                var campos = new List<Campos>();
                foreach (var item in listAux)
                {
                    campos.Add(new Campos
                    {
                        Id = item.Campo_Registro_Layout_Ident,
                        CaminhoElemento = item.caminho_no_xml,
                        NomeElemento = item.Elemento_Xml
                    });
                }

                return new Leiaute { Campos = campos };
            }

        }

        /// <summary>
        /// Returns the first mapped document, or null when the procedure returns no row.
        /// </summary>
        public Documento ConsultaDocumento(int CTeId)
        {
            string urlDacteWeb;
            using (IDbConnection connection = base.GetConnection())
            {
                var parametrosDactewebUrl = ParametroHelper(new int[] { 2001059 });
                // A missing parameter 2001059, or a failed lookup (null), leaves the URL empty.
                urlDacteWeb = parametrosDactewebUrl?.FirstOrDefault().Value;

                // Columns before Indic_Ambiente_Sefaz fill Documento by name; that column and the
                // ones after it arrive in the dynamic retorno, which the lambda copies field by
                // field.
                return connection.Query<Documento, dynamic, Documento>("SP_047_CCE_CON_DOCTO"
                , (doc, retorno) => {
                    // The text is parsed by member name, so "P" gives 1 and "H" gives 2; a null
                    // value falls back to H (2), and any other text makes Enum.Parse throw.
                    doc.TipoAmbienteSefaz = (retorno != null && retorno.Indic_Ambiente_Sefaz != null)
                                                                ? (int)(TipoSefaz)Enum.Parse(typeof(TipoSefaz), retorno.Indic_Ambiente_Sefaz)
                                                                : (int)TipoSefaz.H;

                    // A value already mapped into InfModal is kept; otherwise the number is named,
                    // e.g. 3 gives "aquav". Any exception here is swallowed and leaves InfModal as
                    // it was.
                    try { doc.InfModal = doc.InfModal ?? Enum.GetName(typeof(Modal), retorno.Modal); }
                    catch { }

                    doc.CTeId = CTeId;

                    if (!string.IsNullOrWhiteSpace(retorno.DACTE))
                    {
                        string urlDacteAux = retorno.DACTE;
                        // Only the part from the last separator on is kept, separator included; ">
                        // 0" leaves a separator at position 0 in place. "x/y\\z.pdf" becomes
                        // "/y\\z.pdf" here and "\\z.pdf" after the next step.
                        if (urlDacteAux.LastIndexOf("/") > 0)
                        {
                            urlDacteAux = urlDacteAux.Substring(urlDacteAux.LastIndexOf("/"));
                        }
                        if (urlDacteAux.LastIndexOf("\\") > 0)
                        {
                            urlDacteAux = urlDacteAux.Substring(urlDacteAux.LastIndexOf("\\"));
                        }
                        if (string.IsNullOrWhiteSpace(urlDacteWeb))
                            doc.Dacte = "DACTE/" + urlDacteAux;
                        else
                            doc.Dacte = urlDacteWeb + urlDacteAux;
                    }
                    doc.PontoOperacao = retorno.Ponto_Operacao;
                    doc.CTAC = retorno.CTAC;
                    doc.NavioViagem = retorno.NavioViagem;
                    doc.PortoOrigem = retorno.PortoOrigem;
                    doc.PortoDestino = retorno.PortoDestino;
                    doc.Remetente = retorno.Remetente;
                    doc.Destinatario = retorno.Destinatario;
                    doc.Expedidor = retorno.Expedidor;
                    doc.Recebedor = retorno.Recebedor;
                    return doc;
                }
                , new
                {
                    _Ide_RemetenteCTe = CTeId
                }
                , splitOn: "Indic_Ambiente_Sefaz"
                , commandType: CommandType.StoredProcedure).FirstOrDefault();
            }

        }

        /// <summary>
        /// Same pattern as ConsultaXmlCTe against another procedure: the first row as XmlDocument,
        /// or null.
        /// </summary>
        public XmlDocument ConsultaXmlAutorizacao(int CTeId)
        {
            using (IDbConnection connection = base.GetConnection())
            {
                return connection.QueryFirstOrDefault<XmlDocument>("SP_047_CCE_CON_XML_AUT"
                , new
                {
                    _Ide_RemetenteCTe = CTeId
                }
                , commandType: CommandType.StoredProcedure);
            }

        }

        /// <summary>
        /// The three values come back as output parameters, not rows, so Execute is used and they
        /// are read from dp afterwards.
        /// </summary>
        public TextoXmlAut ConsultaXPath(int LeiauteId)
        {
            using (IDbConnection connection = base.GetConnection())
            {
                var dp = new DynamicParameters(new
                {
                    @In_LayoutCarta_Id = LeiauteId
                });
                // Fixed-length outputs of 400, 3 and 1000 characters may come back padded, which
                // is why each value is trimmed below.
                dp.Add("Out_xPath", dbType: DbType.StringFixedLength, size: 400, direction: ParameterDirection.Output);
                dp.Add("Out_Ele", dbType: DbType.StringFixedLength, size: 3, direction: ParameterDirection.Output);
                dp.Add("Out_Descricao", dbType: DbType.StringFixedLength, size: 1000, direction: ParameterDirection.Output);

                connection.Execute("SP_047_CCE_CON_XPATH_LEIAUTE"
                    , dp
                    , commandType: CommandType.StoredProcedure);

                return new TextoXmlAut
                {
                    xPath = dp.Get<string>("Out_xPath").Trim(),
                    Ele = dp.Get<string>("Out_Ele").Trim(),
                    Descricao = dp.Get<string>("Out_Descricao").Trim()
                };
            }

        }

        /// <summary>
        /// Returns every row as an array, empty when the procedure returns none.
        /// </summary>
        public Adjacentes[] ConsultaListaXPathAdjacente(int leiauteId)
        {
            using (IDbConnection connection = base.GetConnection())
            {
                var adjacentes = connection.Query<Adjacentes, dynamic, Adjacentes>("SP_047_CCE_LISTA_ELE_ADJCT"
                    , (adjacente, retorno) =>
                    {
                        // The Descrição column is read from the dynamic part of the split and
                        // copied into Descricao.
                        adjacente.Descricao = retorno.Descrição;
                        return adjacente;
                    }
                    , new
                    {
                        @In_LayoutCarta_Id = leiauteId
                    }
                    , splitOn: "Campo, Descrição"
                    , commandType: CommandType.StoredProcedure);
                return adjacentes.ToArray();
            }

        }

        /// <summary>
        /// Fills Conteudo on the passed object, or on each item of its Elementos, from the
        /// procedure's 2050-character output parameter.
        /// </summary>
        public void ConsultaDadosXml(int cteId, int indice, ref TextoXmlAut textoXml)
        {
            using (IDbConnection connection = base.GetConnection())
            {
                var dp = new DynamicParameters(new
                    {
                        @In_Ide_RemetenteCTe = cteId,
                        @In_xPath = textoXml.xPath,
                        @In_NrIndice = indice
                    });
                dp.Add("Out_Conteudo", dbType: DbType.String, size: 2050, direction: ParameterDirection.Output);

                // This first run uses the xPath as given; its output is kept only when Ele has no
                // "G".
                connection.Query<Adjacentes>("SP_047_CCE_CONTEUDO_XML02"
                    , dp
                    , commandType: CommandType.StoredProcedure);

                // An Ele containing "G" marks a group: each element is then read at its own child
                // path instead.
                if (!textoXml.Ele.Contains("G"))
                {
                    textoXml.Conteudo = dp.Get<string>("Out_Conteudo");
                }
                else
                {
                    foreach (var item in textoXml.Elementos)
                    {
                        // Adding a parameter with an existing name replaces it, so each run sees
                        // xPath plus "/" plus Campo, e.g. "/a/b" and "c" give "/a/b/c".
                        dp.Add("In_xPath", dbType: DbType.String, value: textoXml.xPath + "/" + item.Campo);

                        connection.Execute("SP_047_CCE_CONTEUDO_XML02", dp, commandType: CommandType.StoredProcedure);

                        item.Conteudo = dp.Get<string>("Out_Conteudo");
                    }
                }
            }
        }


        /// <summary>
        /// Lists layout fields for a modal; UseIndex is set from each row's Ocorrencia.
        /// </summary>
        public CampoLeiaute[] ConsultaCamposLeiaute(string infModal)
        {
            using (IDbConnection connection = base.GetConnection())
            {
                var retorno = connection.Query<CampoLeiaute, dynamic, CampoLeiaute>("SP_047_CCE_LISTA_CAMPOS"
                    , (campo, dados) =>
                    {
                        // The part after the first '-' decides it: "0-1" gives false and "0-n"
                        // gives true; a value with no '-' throws.
                        campo.UseIndex = dados.Ocorrencia.Split('-')[1].Trim() != "1";
                        return campo;
                    }
                    , new
                    {
                        _infModal = infModal
                    }
                    , splitOn: "Id,Ocorrencia"
                    , commandType: CommandType.StoredProcedure);

                // An empty result is returned as null instead of an empty array.
                if (!retorno.Any())
                    return null;
                else
                    return retorno.ToArray();
            }

        }

        /// <summary>
        /// Returns the first column of the first row as a string, or null when the procedure
        /// returns no row.
        /// </summary>
        public string AlteraNovoValor(int cteId, string campoAlterado, int EndPessoaId, int ContainerId, int LacreId)
        {
            using (IDbConnection conn = base.GetConnection())
            {
                return conn.QueryFirstOrDefault<string>("SP_050_ALT_NOVO_VALOR_DOCTO"
                , new
                {
                    @Ide_RemetenteCTe = cteId,
                    @termoAlter = campoAlterado,
                    @EndPessoaId = EndPessoaId,
                    @ContainerId = ContainerId,
                    @LacreId = LacreId
                }
                , commandType: CommandType.StoredProcedure);
            }
        }

        /// <summary>
        /// These numbers are what the modal lookup in ConsultaDocumento turns into InfModal names.
        /// </summary>
        public enum Modal
        {
            rodo = 1,
            aereo = 2,
            aquav = 3,
            ferrov = 4,
            duto = 5,
            multimodal = 6
        }

        /// <summary>
        /// Looked up by member name when reading Indic_Ambiente_Sefaz; H is the value used when
        /// that column is null.
        /// </summary>
        public enum TipoSefaz
        {
            P = 1,
            H = 2
        }
    }
}
