/*
 * Queries a remote SOAP service for one document key and flattens the returned XML into string
 * out-parameters for four parties (issuer, recipient, sender, receiver), plus a comma-joined list
 * of keys found under INFNFE elements. ConsultaWSCte first resets every output to empty, then
 * calls the generated ConsultaCTe client. It streams the response with an XmlTextReader, switches
 * on element names, and reads each party's block through a subtree reader. The result is 0 when
 * the whole response was scanned. It is 10 when the response has a status-description element or
 * when any exception is thrown, and msgRet then holds the reason.
 */
using System;
using System.IO;
using System.Xml;
namespace IntegraCteBo
{
    public class E050INTEGRACTEBO
    {
        /// <summary>
        /// The caller gets the raw response in retXml and each parsed field separately; a field
        /// whose tag is absent stays "" and is never null. Each party has one field for the CNPJ or
        /// CPF value, and the matching indicPJPF output is set to "PJ" or "PF" to show which tag
        /// filled it.
        /// </summary>
        public Int32 ConsultaWSCte(string cnpj, string tokenAccess, string chaveCte, out string msgRet, out string indicPJPFemit, out string cnpjEmit, out string ieEmit, out string ufEmit, out string retXml, out string chavesNFe, out string nomeEmit, out string fantasiaEmit, out string logradouroEmit, out string numeroEmit, out string complementoEmit, out string bairroEmit, out string codMunicipioEmit, out string MunicipioEmit, out string cepEmit, out string indicPJPFdest, out string cnpjDest, out string ieDest, out string nomeDest, out string fantasiaDest, out string logradouroDest, out string numeroDest, out string complementoDest, out string bairroDest, out string codMunicipioDest, out string municipioDest, out string cepDest, out string ufDest, out string codPaisDest, out string paisDest,out string indicPJPFremet,out string cnpjRemet, out string ieRemet, out string nomeRemet, out string fantasiaRemet, out string logradouroRemet, out string numeroRemet, out string complementoRemet, out string bairroRemet, out string codMunicipioRemet, out string municipioRemet, out string cepRemet, out string ufRemet, out string codPaisRemet, out string paisRemet,out string indicPJPFrecebedor,out string cnpjRecebedor, out string ieRecebedor, out string nomeRecebedor, out string fantasiaRecebedor, out string logradouroRecebedor, out string numeroRecebedor, out string complementoRecebedor, out string bairroRecebedor, out string codMunicipioRecebedor, out string municipioRecebedor, out string cepRecebedor, out string ufRecebedor, out string codPaisRecebedor, out string paisRecebedor)
        {
            // Starts at the failure code so the early status-description return reports 10 without
            // reassigning it; only the full-scan path changes it to 0.
            Int32 codRetorno=10;
            // Every out parameter must be definitely assigned before any return, including the
            // early one inside the loop. Defaulting them here also means a failure midway leaves
            // the not-yet-parsed fields as "" while already-parsed ones keep their values.
            retXml = "";
            msgRet = "";
            indicPJPFemit="";
            cnpjEmit = "";
            ieEmit = "";
            chavesNFe = "";
            nomeEmit="";
            fantasiaEmit="";
            logradouroEmit = "";
            numeroEmit = "";
            complementoEmit = "";
            bairroEmit = "";
            codMunicipioEmit= "";
            MunicipioEmit = "";
            cepEmit = "";
            ufEmit = "";
            indicPJPFdest = "";
            cnpjDest = "";
            ieDest = "";
            nomeDest = "";
            fantasiaDest = "";
            logradouroDest = "";
            numeroDest = "";
            complementoDest = "";
            bairroDest = "";
            codMunicipioDest = "";
            municipioDest = "";
            cepDest = "";
            ufDest = "";
            codPaisDest = "";
            paisDest = "";
            indicPJPFremet="";
            cnpjRemet="";
            ieRemet="";
            nomeRemet="";
            fantasiaRemet="";
            logradouroRemet="";
            numeroRemet="";
            complementoRemet="";
            bairroRemet="";
            codMunicipioRemet="";
            municipioRemet="";
            cepRemet="";
            ufRemet="";
            codPaisRemet="";
            paisRemet="";
            indicPJPFrecebedor="";
            cnpjRecebedor="";
            ieRecebedor="";
            nomeRecebedor="";
            fantasiaRecebedor="";
            logradouroRecebedor="";
            numeroRecebedor="";
            complementoRecebedor="";
            bairroRecebedor="";
            codMunicipioRecebedor="";
            municipioRecebedor="";
            cepRecebedor="";
            ufRecebedor="";
            codPaisRecebedor="";
            paisRecebedor="";
            
            // Created outside the try, so a failure while building the client propagates to the
            // caller instead of becoming code 10; its constructor takes the endpoint from the
            // application settings.
            WSIntegraCte.ConsultaCTe cte = new WSIntegraCte.ConsultaCTe();

 
            try
            {
                // Synchronous SOAP call; faults throw into the catch below. The raw XML is stored
                // before parsing, so the caller still has it if parsing later fails.
                retXml = cte.CallConsultaCTe(cnpj, tokenAccess, chaveCte);
                XmlTextReader reader = new XmlTextReader(new StringReader(retXml));
                // A response containing a DTD makes the reader throw, which the catch turns into
                // code 10; the null resolver stops the reader from fetching any external resource.
                reader.DtdProcessing = DtdProcessing.Prohibit;
                reader.XmlResolver = null;
                while (reader.Read())
                {
                    // Upper-casing makes tag matching ignore case. Name is the qualified name, so
                    // an element written with a namespace prefix matches no case and is skipped.
                    switch (reader.Name.ToUpper())
                    {
                        case "STATUSDESCRICAO":
                            // The fixed prefix is what separates a service-reported error from an
                            // exception message, since both paths return 10.
                            msgRet = "Erro na integração com a FR: " + reader.ReadString();
                            // Returns at once, so blocks after this element are never parsed and
                            // their outputs stay empty, while blocks before it keep what was
                            // already read.
                            return codRetorno;

                        case "INFNFE":
                            // ReadSubtree gives a reader limited to this element and its
                            // descendants at every depth, so keys nested in child elements are
                            // found too.
                            XmlReader dfe = reader.ReadSubtree();
                            while (dfe.Read())
                            {
                                if (dfe.Name.ToUpper() == "CHAVE")
                                {
                                    // Each key gets a trailing comma: two keys give "k1,k2," and
                                    // none gives "". Keys accumulate across every INFNFE block in
                                    // the response.
                                    chavesNFe = chavesNFe + dfe.ReadString()+",";
                                }
                            }
                            break;
                        case "EMIT":
                            // Visits every descendant node of the issuer block. A tag repeated
                            // inside it overwrites the earlier value, so the last occurrence wins.
                            XmlReader emit = reader.ReadSubtree();
                            while (emit.Read())
                            {
                                // CNPJ and CPF fill the same output, and the indicator records
                                // which tag did; if both appear, the later one in the block
                                // decides both values.
                                if (emit.Name.ToUpper() == "CNPJ")
                                {
                                    cnpjEmit = emit.ReadString();
                                    indicPJPFemit = "PJ";
                                }
                                if (emit.Name.ToUpper() == "CPF")
                                {
                                    cnpjEmit = emit.ReadString();
                                    indicPJPFemit = "PF";
                                }
                                // Each remaining tag maps to one output. Any other element is
                                // passed over, but its children are still visited by the loop.
                                if (emit.Name.ToUpper() == "IE") { ieEmit = emit.ReadString(); }
                                 if (emit.Name.ToUpper() == "XNOME") { nomeEmit = emit.ReadString(); }
                                if (emit.Name.ToUpper() == "XFANT") { fantasiaEmit = emit.ReadString(); }
                                if (emit.Name.ToUpper() == "XLGR") { logradouroEmit = emit.ReadString(); }
                                if (emit.Name.ToUpper() == "NRO") { numeroEmit = emit.ReadString(); }
                                if (emit.Name.ToUpper() == "XCPL") { complementoEmit = emit.ReadString(); }
                                if (emit.Name.ToUpper() == "XBAIRRO") { bairroEmit = emit.ReadString(); }
                                if (emit.Name.ToUpper() == "CMUN") { codMunicipioEmit = emit.ReadString(); }
                                if (emit.Name.ToUpper() == "XMUN") { MunicipioEmit = emit.ReadString(); }
                                if (emit.Name.ToUpper() == "CEP") { cepEmit = emit.ReadString(); }
                                if (emit.Name.ToUpper() == "UF") { ufEmit = emit.ReadString(); }
                            }
                            break;
                        // Same extraction as the issuer block, with two extra tags, CPAIS and
                        // XPAIS, filling codPaisDest and paisDest.
                        case "DEST":
                            XmlReader dest = reader.ReadSubtree();
                            while (dest.Read())
                            {
                                if (dest.Name.ToUpper() == "CNPJ")
                                {
                                    cnpjDest = dest.ReadString();
                                    indicPJPFdest = "PJ";
                                }
                                if (dest.Name.ToUpper() == "CPF")
                                {
                                    cnpjDest = dest.ReadString();
                                    indicPJPFdest = "PF";
                                }
                                if (dest.Name.ToUpper() == "IE") { ieDest = dest.ReadString(); }
                                if (dest.Name.ToUpper() == "XNOME") { nomeDest = dest.ReadString(); }
                                if (dest.Name.ToUpper() == "XFANT") { fantasiaDest = dest.ReadString(); }
                                if (dest.Name.ToUpper() == "XLGR") { logradouroDest = dest.ReadString(); }
                                if (dest.Name.ToUpper() == "NRO") { numeroDest = dest.ReadString(); }
                                if (dest.Name.ToUpper() == "XCPL") { complementoDest = dest.ReadString(); }
                                if (dest.Name.ToUpper() == "XBAIRRO") { bairroDest = dest.ReadString(); }
                  if (dest.Name.ToUpper() == "CMUN") { codMunicipioDest = dest.ReadString(); }
                                if (dest.Name.ToUpper() == "XMUN") { municipioDest = dest.ReadString(); }
                                if (dest.Name.ToUpper() == "CEP") { cepDest = dest.ReadString(); }
                                if (dest.Name.ToUpper() == "UF") { ufDest = dest.ReadString(); }
                                if (dest.Name.ToUpper() == "CPAIS") { codPaisDest = dest.ReadString(); }
                                if (dest.Name.ToUpper() == "XPAIS") { paisDest = dest.ReadString(); }
                            }
                            break;
                        // Sender block, parsed exactly like the recipient block into the Remet
                        // outputs.
                        case "REM":
                            XmlReader rem = reader.ReadSubtree();
                            while (rem.Read())
                            {
                                if (rem.Name.ToUpper() == "CNPJ")
                                {
                                    cnpjRemet= rem.ReadString();
                                    indicPJPFremet= "PJ";
                                }
                                if (rem.Name.ToUpper() == "CPF")
                                {
                                    cnpjRemet= rem.ReadString();
                                    indicPJPFremet= "PF";
                                }
                                if (rem.Name.ToUpper() == "IE") { ieRemet= rem.ReadString(); }
                                if (rem.Name.ToUpper() == "XNOME") { nomeRemet= rem.ReadString(); }
                                if (rem.Name.ToUpper() == "XFANT") { fantasiaRemet= rem.ReadString(); }
                                if (rem.Name.ToUpper() == "XLGR") { logradouroRemet= rem.ReadString(); }
                                if (rem.Name.ToUpper() == "NRO") { numeroRemet= rem.ReadString(); }
                                if (rem.Name.ToUpper() == "XCPL") { complementoRemet= rem.ReadString(); }
                                if (rem.Name.ToUpper() == "XBAIRRO") { bairroRemet= rem.ReadString(); }
                                if (rem.Name.ToUpper() == "CMUN") { codMunicipioRemet= rem.ReadString(); }
                                if (rem.Name.ToUpper() == "XMUN") { municipioRemet= rem.ReadString(); }
                                if (rem.Name.ToUpper() == "CEP") { cepRemet= rem.ReadString(); }
                                if (rem.Name.ToUpper() == "UF") { ufRemet= rem.ReadString(); }
                                if (rem.Name.ToUpper() == "CPAIS") { codPaisRemet= rem.ReadString(); }
                                if (rem.Name.ToUpper() == "XPAIS") { paisRemet= rem.ReadString(); }
                            }
                            break;
                        // Receiver block, parsed the same way into the Recebedor outputs. If a
                        // block name appears more than once in the response, each occurrence is
                        // parsed and later values overwrite earlier ones field by field.
                        case "RECEB":
                            XmlReader receb = reader.ReadSubtree();
                            while (receb.Read())
                            {
                                if (receb.Name.ToUpper() == "CNPJ")
                                {
                                    cnpjRecebedor = receb.ReadString();
                                    indicPJPFrecebedor = "PJ";
                                }
                                if (receb.Name.ToUpper() == "CPF")
                                {
                                    cnpjRecebedor= receb.ReadString();
                                    indicPJPFrecebedor = "PF";
                                }
                                if (receb.Name.ToUpper() == "IE") { ieRecebedor= receb.ReadString(); }
                                if (receb.Name.ToUpper() == "XNOME") { nomeRecebedor= receb.ReadString(); }
                                if (receb.Name.ToUpper() == "XFANT") { fantasiaRecebedor= receb.ReadString(); }
                                if (receb.Name.ToUpper() == "XLGR") { logradouroRecebedor= receb.ReadString(); }
                                if (receb.Name.ToUpper() == "NRO") { numeroRecebedor= receb.ReadString(); }
                                if (receb.Name.ToUpper() == "XCPL") { complementoRecebedor= receb.ReadString(); }
                                if (receb.Name.ToUpper() == "XBAIRRO") { bairroRecebedor= receb.ReadString(); }
                                if (receb.Name.ToUpper() == "CMUN") { codMunicipioRecebedor= receb.ReadString(); }
                                if (receb.Name.ToUpper() == "XMUN") { municipioRecebedor= receb.ReadString(); }
                                if (receb.Name.ToUpper() == "CEP") { cepRecebedor= receb.ReadString(); }
                                if (receb.Name.ToUpper() == "UF") { ufRecebedor= receb.ReadString(); }
                                if (receb.Name.ToUpper() == "CPAIS") { codPaisRecebedor= receb.ReadString(); }
                                if (receb.Name.ToUpper() == "XPAIS") { paisRecebedor= receb.ReadString(); }
                            }
                            break;
                    }

                }

                // Reached only when the whole response was read without a status-description
                // element. A response with none of the expected blocks still returns 0 with every
                // parsed field empty.
                codRetorno = 0;
                return codRetorno;
            }
            catch (Exception ex)
            {
                // Covers failures of the SOAP call and of XML parsing, including a prohibited DTD.
                // Outputs assigned before the failure keep their values, so with code 10 they may
                // be partly filled.
                codRetorno = 10;
                msgRet = "Problemas na comunicação de integração com o CTE: " + ex.Message;
                return codRetorno;
            }

        }
    }     
}
