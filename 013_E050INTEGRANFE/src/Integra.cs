/*
 * Reads an electronic invoice (NF-e) XML and returns its totals, identifiers, weights and the
 * issuer's and recipient's tax data through out parameters, from a pooled COM+ component.
 * ConsultaWSNFeXML parses XML that the caller passes in. ConsultaWSNFe first fetches the XML
 * through the generated ConsultaNFe SOAP proxy and trims it to the NFe element, then runs the same
 * scan with a few extra lookups. Both methods read the same text twice: an XmlTextReader pass
 * matches element names and fills most outputs, then an XmlDocument pass follows fixed paths for
 * recipient and delivery fields. Each method returns 0 on success and 10 when any exception is
 * caught, with the text in msgRet. ConsultaWSNFe also returns 5 when the service answers with an
 * infconsulta document.
 */
using System;
using System.Runtime.InteropServices;
using System.EnterpriseServices;
using System.Xml;
using System.IO;
using System.Xml.Schema;
using System.Xml.Serialization;


namespace E050INTEGRANFE
{
    /// <summary>
    /// Pooled with exactly five instances, since the minimum and maximum are both 5, and activated
    /// just in time. AutoDispatch exposes the methods to COM clients under the ProgId below through
    /// late binding only.
    /// </summary>
    [ObjectPooling(Enabled = true, MaxPoolSize = 5, MinPoolSize = 5)]
    [ClassInterface(ClassInterfaceType.AutoDispatch)]
    [ProgId("E050INTEGRANFE39.Integra")]
    [ComVisible(true)]
    [JustInTimeActivation]
    public class Integra : ServicedComponent
    {


        /// <summary>
        /// Takes the invoice XML from the last parameter instead of calling the service. Its result
        /// is therefore only 0 or 10, never 5, and it has no infCpl, delivery, retXmlRet or
        /// NCM-list outputs.
        /// </summary>
        public int ConsultaWSNFeXML(string cnpj, string tokenAccess, string chaveNfe, string flagCalcPesoTonBrivara,
            out string msgRet, out string vICMS, out string vBC, out string vBCST, out string vSt, out string vNF,
            out string vProd, out string vSeg, out string nNF, out string serie, out string dEmi, out string NCM,
            out decimal pesoL, out decimal pesoB, out int qVol, out string xProd, out string CFOP, out string cnpjEmit,
            out string ieEmit, out string ufEmit, out string cnpjDest, out string ieDest, out string ufDest, out string indIEDest,
            string XML)
        {
            string xmlConsultaNFe;
            string xmlUnidMedida = "";

            // These flags and counters form a small state machine for each party. For nEmitXML, 0
            // waits for CNPJ or CPF after an emit tag, 1 waits for enderEmit, 2 waits for the UF
            // inside it, 3 waits for IE, and 4 stops capture. nDestXML steps the same way through
            // dest and enderDest. Same-named tags outside this sequence are ignored.
            bool isEmitXML = false;
            bool isDestXML = false;
            bool isEndEmitXML = false;
            bool isEndDestXML = false;
            // These are set by the first vol element. Weights and volume counts before any vol are
            // ignored, and from then on every pesoL, pesoB and qVol is added up.
            bool isPesoLXML = false;
            bool isPesoBXML = false;
            bool isQVolXML = false;

            int nEmitXML = 0;
            int nDestXML = 0;

            // Every out parameter is assigned before the try, so the catch can return with empty
            // strings and zero totals for anything not yet read.
            msgRet = "";
            vICMS = "";
            vBC = "";
            vBCST = "";
            vSt = "";
            vNF = "";
            vProd = "";
            vSeg = "";
            nNF = "";
            serie = "";
            dEmi = "";
            NCM = "";
            pesoL = 0;
            pesoB = 0;
            qVol = 0;
            xProd = "";
            CFOP = "";
            cnpjEmit = "";
            ieEmit = "";
            ufEmit = "";
            cnpjDest = "";
            ieDest = "";
            ufDest = "";
            indIEDest = "";

            try
            {
                int resultCall = 0;

                xmlConsultaNFe = XML;

                // With DTD processing prohibited, a DOCTYPE makes Read throw, and the method
                // returns 10.
                XmlTextReader textReader = new XmlTextReader(new System.IO.StringReader(xmlConsultaNFe));
                textReader.DtdProcessing = DtdProcessing.Prohibit;
                while (textReader.Read())
                {
                    // Element names are upper-cased before matching, so the case of tags in the
                    // XML does not matter.
                    switch (textReader.Name.ToUpper())
                    {
                        case "STATUSDESCRICAO": msgRet = textReader.ReadString(); break;
                        case "NNF": nNF = textReader.ReadString(); break;
                        case "VICMS": vICMS = textReader.ReadString(); break;
                        case "VBC": vBC = textReader.ReadString(); break;
                        case "VBCST": vBCST = textReader.ReadString(); break;
                        case "VST": vSt = textReader.ReadString(); break;
                        case "VNF": vNF = textReader.ReadString(); break;
                        case "VPROD": vProd = textReader.ReadString(); break;
                        case "VSEG": vSeg = textReader.ReadString(); break;
                        case "SERIE": serie = textReader.ReadString(); break;
                        case "DEMI": dEmi = textReader.ReadString(); break;
                        // dEmi and dhEmi both write the same output; whichever appears last wins.
                        case "DHEMI": dEmi = textReader.ReadString(); break;
                        case "NCM": NCM = textReader.ReadString(); break;
                        case "VOL": isPesoLXML = true; isPesoBXML = true; isQVolXML = true; break;
                        // Only the most recently read uCom is kept, so the ton check below uses
                        // the unit of the last item read before the weight tag.
                        case "UCOM": xmlUnidMedida = textReader.ReadString(); break;
                        case "PESOL": //peso liquido
                            if (isPesoLXML == true)
                            {
                                // With unit TO or TON and flagCalcPesoTonBrivara equal to "S", the
                                // weight is multiplied by 1000. For example, pesoL "1.5" becomes
                                // "1,5", parses as 1.5 and adds 1500. The dot is swapped for a
                                // comma because Convert.ToDecimal parses with the current culture.
                                if ((xmlUnidMedida == "TO" || xmlUnidMedida == "TON") && flagCalcPesoTonBrivara == "S")
                                {
                                    string pesoLAux = textReader.ReadString();
                                    decimal pesoLKg = Convert.ToDecimal(pesoLAux.Replace(".", ",")) * 1000;
                                    pesoL += pesoLKg;
                                }
                                else
                                {
                                    string pesoLAux = textReader.ReadString();
                                    pesoL += Convert.ToDecimal(pesoLAux.Replace(".", ","));
                                }
                            }
                            break;
                        case "PESOB": //peso bruto
                            if (isPesoBXML == true)
                            {
                                if ((xmlUnidMedida == "TO" || xmlUnidMedida == "TON") && flagCalcPesoTonBrivara == "S")
                                {
                                    string pesoBAux = textReader.ReadString();
                                    decimal pesoBKg = Convert.ToDecimal(pesoBAux.Replace(".", ",")) * 1000;
                                    pesoB += pesoBKg;
                                }
                                else
                                {
                                    string pesoBAux = textReader.ReadString();
                                    pesoB += Convert.ToDecimal(pesoBAux.Replace(".", ","));
                                }
                            }
                            break;
                        // qVol is parsed as an integer and added across vol elements. A
                        // non-integer value throws, and the method returns 10.
                        case "QVOL": if (isQVolXML == true) qVol += Int32.Parse(textReader.ReadString()); break;
                        case "XPROD": xProd = textReader.ReadString(); break;
                        case "CFOP": CFOP = textReader.ReadString(); break;
                        // emit and dest arm capture only while their counter is still 0, so a
                        // later block with the same name is not read again.
                        case "EMIT": if (nEmitXML == 0) isEmitXML = true; break;
                        case "DEST": if (nDestXML == 0) isDestXML = true; break;
                        case "CNPJ":
                            if (isEmitXML == true && nEmitXML == 0)
                            {
                                cnpjEmit = textReader.ReadString();
                                nEmitXML++;
                            }
                            if (isDestXML == true && nDestXML == 0) { cnpjDest = textReader.ReadString(); nDestXML++; }
                            break;
                        // CPF is used only when no CNPJ was captured for that party, and it is
                        // stored in the same cnpjEmit or cnpjDest output.
                        case "CPF":
                            if (isEmitXML == true && nEmitXML == 0 && cnpjEmit == "")
                            {
                                cnpjEmit = textReader.ReadString();
                                nEmitXML++;
                            }
                            if (isDestXML == true && nDestXML == 0 && cnpjDest == "") { cnpjDest = textReader.ReadString(); nDestXML++; }
                            break;
                        // Advances to the address step only after the party's document number has
                        // been taken.
                        case "ENDEREMIT": if (nEmitXML == 1) { nEmitXML++; isEndEmitXML = true; } break;
                        case "ENDERDEST": if (nDestXML == 1) { nDestXML++; isEndDestXML = true; } break;
                        // UF is taken only inside enderEmit or enderDest. The address flag is
                        // cleared after reading so that later UF tags are skipped.
                        case "UF":
                            if (nEmitXML == 2 & isEndEmitXML == true)
                            {
                                ufEmit = textReader.ReadString();
                                nEmitXML++;
                                isEndEmitXML = false;
                            }
                            if (nDestXML == 2 & isEndDestXML == true) { ufDest = textReader.ReadString(); nDestXML++; isEndDestXML = false; }
                            break;
                        // IE is the last step: clearing isEmitXML or isDestXML stops any further
                        // capture for that party.
                        case "IE":
                            if (isEmitXML == true && nEmitXML == 3)
                            {
                                ieEmit = textReader.ReadString();
                                nEmitXML++;
                                isEmitXML = false;
                            }
                            if (isDestXML == true && nDestXML == 3) { ieDest = textReader.ReadString(); nDestXML++; isDestXML = false; }
                            break;
                    }
                }

                // This DOM pass follows NFe/infNFe/dest directly, so the document root must be
                // NFe. If any element on that path is missing, the indexer chain throws and the
                // method returns 10. Clearing XmlResolver keeps LoadXml from resolving external
                // references.
                XmlDocument rootXml = new XmlDocument();
                rootXml.XmlResolver = null;
                rootXml.LoadXml(xmlConsultaNFe);

                // indIEDest 2 or 9 forces ieDest to ISENTO, whatever the scan read.
                if (rootXml["NFe"]["infNFe"]["dest"]["indIEDest"] != null && (rootXml["NFe"]["infNFe"]["dest"]["indIEDest"].InnerText == "2" || rootXml["NFe"]["infNFe"]["dest"]["indIEDest"].InnerText == "9"))
                {
                    ieDest = "ISENTO";
                }

                indIEDest = (rootXml["NFe"]["infNFe"]["dest"]["indIEDest"] == null) ? "" : rootXml["NFe"]["infNFe"]["dest"]["indIEDest"].InnerText;
                string ieDestXML = (rootXml["NFe"]["infNFe"]["dest"]["IE"] == null) ? "" : rootXml["NFe"]["infNFe"]["dest"]["IE"].InnerText;
                // A recipient with no IE element is also ISENTO unless indIEDest is 2, which was
                // already handled. For example, indIEDest 1 with no IE gives ISENTO, while
                // indIEDest 1 with IE 123 keeps 123.
                if (indIEDest != "2" && ieDestXML == "")
                    ieDest = "ISENTO";

                return resultCall;
            }
            catch (Exception exception)
            {
                // Any failure, including a bad number or a missing element, gives 10. Outputs
                // filled before the exception keep their values.
                int resultCall = 10;
                msgRet = "Problemas na comunicação com a integração de NFe. " + exception.Message;
                return resultCall;
            }
        }

        /// <summary>
        /// Fetches the invoice from the SOAP service using cnpj, tokenAccess and chaveNfe, then
        /// parses it like ConsultaWSNFeXML. It also returns the infCpl text, the delivery CNPJ and
        /// UF, and the processed XML in retXmlRet. When vntFlagProjetoImo is "S", it returns every
        /// NCM joined together.
        /// </summary>
        public int ConsultaWSNFe(string cnpj, string tokenAccess, string chaveNfe, string flagCalcPesoTonBrivara,
            out string msgRet, out string vICMS, out string vBC, out string vBCST, out string vSt, out string vNF,
            out string vProd, out string vSeg, out string nNF, out string serie, out string dEmi, out string NCM,
            out decimal pesoL, out decimal pesoB, out int qVol, out string xProd, out string CFOP, out string cnpjEmit,
            out string ieEmit, out string ufEmit, out string cnpjDest, out string ieDest, out string ufDest, out string indIEDest,
            out string infCpl, out string cnpjEntrega, out string ufEntrega, out string retXmlRet, string vntFlagProjetoImo, out string outAllNcm)
        {
            string xmlConsultaNFe;
            string xmlUnidMedida = "";

            // Same per-party state machine as in ConsultaWSNFeXML: each counter steps 0 to 4
            // through document number, address, UF and IE.
            bool isEmitXML = false;
            bool isDestXML = false;
            bool isEndEmitXML = false;
            bool isEndDestXML = false;
            bool isPesoLXML = false;
            bool isPesoBXML = false;
            bool isQVolXML = false;

            int nEmitXML = 0;
            int nDestXML = 0;

            msgRet = "";
            vICMS = "";
            vBC = "";
            vBCST = "";
            vSt = "";
            vNF = "";
            vProd = "";
            vSeg = "";
            nNF = "";
            serie = "";
            dEmi = "";
            NCM = "";
            pesoL = 0;
            pesoB = 0;
            qVol = 0;
            xProd = "";
            CFOP = "";
            cnpjEmit = "";
            ieEmit = "";
            ufEmit = "";
            cnpjDest = "";
            ieDest = "";
            ufDest = "";
            indIEDest = "";

            // Extra outputs of this method, left empty when the matching elements are absent.
            infCpl = "";
            cnpjEntrega = "";
            ufEntrega = "";

            // The proxy reads its endpoint from application settings in its constructor. It is
            // created outside the try block.
            E050INTEGRANFE.WSIntegraNFe.ConsultaNFe consultaNFe = new E050INTEGRANFE.WSIntegraNFe.ConsultaNFe();

            retXmlRet = "";
            outAllNcm = "";

            try
            {
                int resultCall = 0;
                    xmlConsultaNFe = consultaNFe.CallConsultaNFe(cnpj, tokenAccess, chaveNfe);

            // When the response has the NFe element after other content (index above 0),
            // everything before <NFe and after </NFe> is dropped. For example, a wrapper holding
            // NFe followed by its protocol becomes only the NFe element. A response that starts
            // with <NFe, or has no <NFe, is left as it is. A null or empty response reaches the
            // parsers and ends in the catch with code 10.
            if (!string.IsNullOrEmpty(xmlConsultaNFe))
            {
                string nfeTag = "<NFe";
                if (xmlConsultaNFe.IndexOf(nfeTag) > 0)
                {
                    int indexStart = xmlConsultaNFe.IndexOf(nfeTag);

                    nfeTag = "</NFe>";
                    int indexEnd = xmlConsultaNFe.IndexOf(nfeTag);
                    xmlConsultaNFe = xmlConsultaNFe.Substring(indexStart, (indexEnd + nfeTag.Length - indexStart));
                }
            }

            // retXmlRet keeps the trimmed XML, including on the code 5 path and when parsing fails
            // afterwards.
            retXmlRet = xmlConsultaNFe;

            XmlTextReader textReader = new XmlTextReader(new System.IO.StringReader(retXmlRet));
            textReader.DtdProcessing = DtdProcessing.Prohibit;
            while (textReader.Read())
            {
                switch (textReader.Name.ToUpper())
                {
                    case "STATUSDESCRICAO": msgRet = textReader.ReadString(); break;
                    case "NNF": nNF = textReader.ReadString(); break;
                    case "VICMS": vICMS = textReader.ReadString(); break;
                    case "VBC": vBC = textReader.ReadString(); break;
                    case "VBCST": vBCST = textReader.ReadString(); break;
                    case "VST": vSt = textReader.ReadString(); break;
                    case "VNF": vNF = textReader.ReadString(); break;
                    case "VPROD": vProd = textReader.ReadString(); break;
                    case "VSEG": vSeg = textReader.ReadString(); break;
                    case "SERIE": serie = textReader.ReadString(); break;
                    case "DEMI": dEmi = textReader.ReadString(); break;
                    case "DHEMI": dEmi = textReader.ReadString(); break;
                    case "NCM":
                        NCM = textReader.ReadString();

                        // With vntFlagProjetoImo "S", every NCM is collected in document order;
                        // for example, items 1111 and 2222 give "1111, 2222". NCM itself keeps
                        // only the last one.
                        if (vntFlagProjetoImo.Equals("S"))
                        {
                            outAllNcm = string.IsNullOrEmpty(outAllNcm) ? NCM : outAllNcm + ", " + NCM;
                        }
                        break;
                    // Same accumulation as in ConsultaWSNFeXML: weights and volume counts are
                    // summed only after the first vol, and TO or TON units are multiplied by 1000
                    // when the flag is "S".
                    case "VOL": isPesoLXML = true; isPesoBXML = true; isQVolXML = true; break;
                    case "UCOM": xmlUnidMedida = textReader.ReadString(); break;
                    case "PESOL": //peso liquido
                        if (isPesoLXML == true)
                        {
                            if ((xmlUnidMedida == "TO" || xmlUnidMedida == "TON") && flagCalcPesoTonBrivara == "S")
                            {
                                string pesoLAux = textReader.ReadString();
                                decimal pesoLKg = Convert.ToDecimal(pesoLAux.Replace(".", ",")) * 1000;
                                pesoL += pesoLKg;
                            }
                            else
                            {
                                string pesoLAux = textReader.ReadString();
                                pesoL += Convert.ToDecimal(pesoLAux.Replace(".", ","));
                            }
                        }
                        break;
                    case "PESOB": //peso bruto
                        if (isPesoBXML == true)
                        {
                            if ((xmlUnidMedida == "TO" || xmlUnidMedida == "TON") && flagCalcPesoTonBrivara == "S")
                            {
                                string pesoBAux = textReader.ReadString();
                                decimal pesoBKg = Convert.ToDecimal(pesoBAux.Replace(".", ",")) * 1000;
                                pesoB += pesoBKg;
                            }
                            else
                            {
                                string pesoBAux = textReader.ReadString();
                                pesoB += Convert.ToDecimal(pesoBAux.Replace(".", ","));
                            }
                        }
                        break;
                    case "QVOL": if (isQVolXML == true) qVol += Int32.Parse(textReader.ReadString()); break;
                    case "XPROD": xProd = textReader.ReadString(); break;
                    case "CFOP": CFOP = textReader.ReadString(); break;
                    case "EMIT": if (nEmitXML == 0) isEmitXML = true; break;
                    case "DEST": if (nDestXML == 0) isDestXML = true; break;
                    case "CNPJ":
                        if (isEmitXML == true && nEmitXML == 0)
                        {
                            cnpjEmit = textReader.ReadString();
                            nEmitXML++;
                        }
                        if (isDestXML == true && nDestXML == 0) { cnpjDest = textReader.ReadString(); nDestXML++; }
                        break;
                    case "CPF":
                        if (isEmitXML == true && nEmitXML == 0 && cnpjEmit == "")
                        {
                            cnpjEmit = textReader.ReadString();
                            nEmitXML++;
                        }
                        if (isDestXML == true && nDestXML == 0 && cnpjDest == "") { cnpjDest = textReader.ReadString(); nDestXML++; }
                        break;
                    case "ENDEREMIT": if (nEmitXML == 1) { nEmitXML++; isEndEmitXML = true; } break;
                    case "ENDERDEST": if (nDestXML == 1) { nDestXML++; isEndDestXML = true; } break;
                    case "UF":
                        if (nEmitXML == 2 & isEndEmitXML == true)
                        {
                            ufEmit = textReader.ReadString();
                            nEmitXML++;
                            isEndEmitXML = false;
                        }
                        if (nDestXML == 2 & isEndDestXML == true) { ufDest = textReader.ReadString(); nDestXML++; isEndDestXML = false; }
                        break;
                    case "IE":
                        if (isEmitXML == true && nEmitXML == 3)
                        {
                            ieEmit = textReader.ReadString();
                            nEmitXML++;
                            isEmitXML = false;
                        }
                        if (isDestXML == true && nDestXML == 3) { ieDest = textReader.ReadString(); nDestXML++; isDestXML = false; }
                        break;
                }

            }

            XmlDocument rootXml = new XmlDocument();
            rootXml.XmlResolver = null;
            rootXml.LoadXml(retXmlRet);
            // A root named infconsulta is the service's error answer. Its statusdescricao, if
            // present, is appended to the fixed message, replacing what the scan put in msgRet,
            // and 5 is returned.
            if (rootXml["infconsulta"] != null)
            {
                msgRet = (rootXml["infconsulta"]["statusdescricao"] == null) ? "Serviço de consulta de nota fiscal da FR instável." : "Serviço de consulta de nota fiscal da FR instável. " + rootXml["infconsulta"]["statusdescricao"].InnerText;
                resultCall = 5;
                return resultCall;
            }

            // Reaching this point means the root is not infconsulta. The dest path must still
            // exist, or the chain throws and the method returns 10.
            indIEDest = (rootXml["NFe"]["infNFe"]["dest"]["indIEDest"] == null) ? "" : rootXml["NFe"]["infNFe"]["dest"]["indIEDest"].InnerText;
            // Unlike ConsultaWSNFeXML, only indIEDest 2 forces ISENTO here. indIEDest 9 with an IE
            // present keeps the scanned value.
            if (indIEDest == "2")
                ieDest = "ISENTO";

            string ieDestXML = (rootXml["NFe"]["infNFe"]["dest"]["IE"] == null) ? "" : rootXml["NFe"]["infNFe"]["dest"]["IE"].InnerText;
            if (indIEDest != "2" && ieDestXML == "")
                ieDest = "ISENTO";

            // infCpl and the delivery CNPJ and UF stay empty when their parent element or the
            // child is absent.
            if (rootXml["NFe"]["infNFe"]["infAdic"] != null) 
            {
                infCpl = (rootXml["NFe"]["infNFe"]["infAdic"]["infCpl"] == null) ? "" : rootXml["NFe"]["infNFe"]["infAdic"]["infCpl"].InnerText;
            }

            if (rootXml["NFe"]["infNFe"]["entrega"] != null)
            {
                cnpjEntrega = (rootXml["NFe"]["infNFe"]["entrega"]["CNPJ"] == null) ? "" : rootXml["NFe"]["infNFe"]["entrega"]["CNPJ"].InnerText;
                ufEntrega = (rootXml["NFe"]["infNFe"]["entrega"]["UF"] == null) ? "" : rootXml["NFe"]["infNFe"]["entrega"]["UF"].InnerText;
            }

                return resultCall;
            }
            catch (Exception exception)
            {
                int resultCall = 10;
                // The exception text is appended to the fixed message. retXmlRet and any outputs
                // filled before the failure keep their values.
                msgRet = "Serviço de consulta de nota fiscal da FR instável. " + exception.Message;
                return resultCall;
            }
        }
    }
}
