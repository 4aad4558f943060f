/*
 * Extracts fiscal invoice fields from NF-e XML and hands them back to COM callers through out
 * parameters. ConsultaWSNFeXML parses XML it is given, while ConsultaWSNFe and
 * ConsultaWSNFeConecta both delegate to ConsultaWSNFeCore, which first fetches the XML from the
 * SOAP consultation service. Each parser streams the text once with XmlTextReader, copying element
 * text by upper-cased name and summing volume weights and counts. Small level counters make it
 * take the first CNPJ or CPF, UF and IE under the issuer and under the recipient. It then loads
 * the same text into an XmlDocument to settle the recipient's IE indicator and the optional
 * sections. The result is 0 on success and 10 when something throws; ConsultaWSNFeCore also
 * returns 5 for a service status reply, and with a connection string and project flag "S" it joins
 * item NCM codes and descriptions and records each pair through VerificaNcm.
 */
using System;
using System.Collections.Concurrent;
using System.Collections.Generic;
using System.Data.Odbc;
using System.IO;
using System.Net.NetworkInformation;
using System.Runtime.InteropServices;
using System.Xml;
using System.EnterpriseServices;


namespace E050INTEGRANFE
{
    /// <summary>
    /// Registered for COM under this ProgId with late-bound dispatch, and pooled by COM+ at a fixed
    /// five instances, since the minimum and maximum match. The class declares no fields: each call
    /// keeps its state in locals and out parameters, so a pooled instance carries nothing from one
    /// caller to the next.
    /// </summary>
    [
        ProgId("E050INTEGRANFE44.Integra"),
        ObjectPooling(Enabled=true,MinPoolSize=5,MaxPoolSize=5),
        ClassInterface(ClassInterfaceType.AutoDispatch),
        ComVisible(true),
        JustInTimeActivation
    ]        
    public class Integra : ServicedComponent, IDisposable
    {   

        /*****
        * 
        * Funcional Integra
        * 
        */
        #region _Funcional_Legacy

        #region ConsultaWSNFeXML

        public int ConsultaWSNFeXML(string cnpj, string tokenAccess, string chaveNfe, string flagCalcPesoTonBrivara, out string msgRet, out string vICMS, out string vBC, out string vBCST, out string vSt, out string vNF, out string vProd, out string vSeg, out string nNF, out string serie, out string dEmi, out string NCM, out decimal pesoL, out decimal pesoB, out int qVol, out string xProd, out string CFOP, out string cnpjEmit, out string ieEmit, out string ufEmit, out string cnpjDest, out string ieDest, out string ufDest, out string indIEDest, string XML)
        {

            // Issuer and recipient tracking: flagEmit or flagDest is raised at the EMIT or DEST
            // element. The matching level counter then moves 0 to 1 on the first CNPJ or CPF, 1 to
            // 2 on the address element, 2 to 3 on its UF and 3 to 4 on IE. The counters never go
            // down, so identically named elements later in the document, such as another CNPJ or
            // UF, are skipped.
            bool flagEmit = false;
            bool flagDest = false;
            bool flagEmitUF = false;
            bool flagDestUF = false;
            // All three volume flags are raised together at the first VOL element and stay up.
            // PESOL, PESOB and QVOL text met before any VOL is therefore ignored, while every
            // occurrence after it is added to the totals.
            bool flagVol = false;
            bool flagUCom = false;
            bool flagQVol = false;
            int nivelEmit = 0;
            int nivelDest = 0;

            // inicializa variaveis de retorno

            msgRet = "";
            // Every out parameter gets its default before the try, so a missing element leaves ""
            // or 0. The catch block can then return without assigning them again.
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

            // inicializo variaveis auxiliares

            string uCom = "";
            string pesoLAux = "";
            string pesoBAux = "";
            decimal pesoLKg = 0;
            decimal pesoBKg = 0;

            try
            {

                int retFunc;

                string msgXML;

                retFunc = 0; // Retorna como sucesso

                msgXML = XML;


                // A forward-only pass over the caller's string; the loop sees nodes in document
                // order, which the flags and counters depend on.
                XmlTextReader readerXML = new XmlTextReader(new StringReader(msgXML));
                // With no resolver, DTDs or external entity references in the text are not fetched
                // while reading.
                readerXML.XmlResolver = null;

                while (readerXML.Read())
                {

                    // Read stops on every node, and text and whitespace nodes have an empty Name
                    // that matches no case. Upper-casing makes tag matching case-insensitive. End
                    // tags carry the element name too, so a case that reads no text, such as VOL
                    // or EMIT, is reached again at its closing tag.
                    switch (readerXML.Name.ToUpper())
                    {
                        case "STATUSDESCRICAO":
                            {
                                // Plain fields are overwritten at each occurrence. When a name
                                // appears more than once, for example per item and again in the
                                // totals, the value returned is the last one in document order.
                                msgRet = readerXML.ReadString();
                                break;
                            }
                        case "NNF":
                            {
                                nNF = readerXML.ReadString();
                                break;
                            }
                        case "VICMS":
                            {
                                vICMS = readerXML.ReadString();
                                break;
                            }
                        case "VBC":
                            {
                                vBC = readerXML.ReadString();
                                break;
                            }
                        case "VBCST":
                            {
                                vBCST = readerXML.ReadString();
                                break;
                            }
                        case "VST":
                            {
                                vSt = readerXML.ReadString();
                                break;
                            }
                        case "VNF":
                            {
                                vNF = readerXML.ReadString();
                                break;
                            }
                        case "VPROD":
                            {
                                vProd = readerXML.ReadString();
                                break;
                            }
                        case "VSEG":
                            {
                                vSeg = readerXML.ReadString();
                                break;
                            }
                        case "SERIE":
                            {
                                serie = readerXML.ReadString();
                                break;
                            }
                        case "DEMI":
                            {
                                dEmi = readerXML.ReadString();
                                break;
                            }
                        // DEMI and DHEMI both fill dEmi; if a document held both, the later one
                        // would be kept.
                        case "DHEMI":
                            {
                                dEmi = readerXML.ReadString();
                                break;
                            }
                        case "NCM":
                            {
                                // With several items, NCM keeps the code of the last item read.
                                NCM = readerXML.ReadString();
                                break;
                            }
                        case "VOL":
                            {

                                // A VOL element opens the volume sums. Repeated VOL elements, and
                                // the closing tag, only raise the flags again, so their weights
                                // and counts keep adding to the same totals.
                                flagVol = true;
                                // AddOn 20-10-2016 
                                flagQVol = true;


                                // AddOn 20-10-2016 para múltiplos volumes
                                flagUCom = true;

                                break;
                            }

                        // AddOn 20-10-2016 para múltiplos volumes
                        case "UCOM":
                            {
                                // The unit is not reset per volume, so the TO/TON test below uses
                                // whichever UCOM appeared most recently before each weight.
                                uCom = readerXML.ReadString();
                                break;
                            }

                        case "PESOL":
                            {

                                // Net weight is added only once a VOL has been seen; before that
                                // its text is left unread.
                                if (flagUCom)
                                {

                                    if (uCom == "TO" || uCom == "TON")
                                    {

                                        // With a tonne unit, the caller's flag sets the scale: "S"
                                        // multiplies by 1000, and anything else, including null,
                                        // adds the figure as written.
                                        if (flagCalcPesoTonBrivara == "S")
                                        {
                                            pesoLAux = readerXML.ReadString(); // AddOn 20-10-2016 para múltiplos volumes
                                            // The dot is swapped for a comma before
                                            // Convert.ToDecimal, which parses with the current
                                            // culture. Under a comma-decimal culture, text "2.5"
                                            // becomes "2,5", reads as 2.5 and adds 2500 to pesoL.
                                            // Text that does not parse throws and ends the call
                                            // with 10.
                                            pesoLKg = Convert.ToDecimal(pesoLAux.Replace(".", ",")) * 1000;
                                            pesoL = pesoL + pesoLKg;

                                        }
                                        else
                                        {
                                            pesoLAux = readerXML.ReadString();
                                            pesoL = pesoL + Convert.ToDecimal(pesoLAux.Replace(".", ","));
                                        }

                                    }
                                    else
                                    {

                                        pesoLAux = readerXML.ReadString();
                                        pesoL = pesoL + Convert.ToDecimal(pesoLAux.Replace(".", ","));

                                    }


                                }

                                break;
                            }
                        case "PESOB":
                            {

                                // Gross weight is guarded by flagVol rather than flagUCom. Both
                                // are set at the same VOL, so the two weights start counting at
                                // the same point.
                                if (flagVol)
                                {

                                    if (uCom == "TO" || uCom == "TON")
                                    {
                                        if (flagCalcPesoTonBrivara == "S")
                                        {
                                            pesoBAux = readerXML.ReadString();
                                            // Example: with uCom "TON" and flag "S" under a
                                            // comma-decimal culture, two volumes with pesoB "1.2"
                                            // and "0.3" add 1200 and 300, giving pesoB 1500.
                                            pesoBKg = Convert.ToDecimal(pesoBAux.Replace(".", ",")) * 1000;
                                            pesoB = pesoB + pesoBKg;

                                        }
                                        else
                                        {
                                            pesoBAux = readerXML.ReadString();
                                            pesoB = pesoB + Convert.ToDecimal(pesoBAux.Replace(".", ","));
                                        }
                                    }
                                    else
                                    {
                                        pesoBAux = readerXML.ReadString();

                                        pesoB = pesoB + Convert.ToDecimal(pesoBAux.Replace(".", ","));
                                    }
                                }

                                break;
                            }

                        case "QVOL":
                            {

                                // Volume counts are summed across VOL elements: qVol texts "3" and
                                // "2" give 5. Text that Convert.ToInt32 rejects, such as "1.0",
                                // throws and the call returns 10.
                                if (flagQVol)
                                {
                                    // AddOn 20-10-2016 para múltiplos volumes
                                    qVol = qVol + Convert.ToInt32(readerXML.ReadString());

                                }

                                break;
                            }

                        case "XPROD":
                            {
                                // Like NCM, xProd ends up with the description of the last item.
                                xProd = readerXML.ReadString();
                                break;
                            }
                        case "CFOP":
                            {
                                CFOP = readerXML.ReadString();
                                break;
                            }
                        case "EMIT":
                            {
                                // Tracking opens only while the level is 0. Once the issuer's
                                // document number is read the level is at least 1, so the closing
                                // EMIT tag or a later EMIT cannot reopen it.
                                if (nivelEmit == 0)
                                    flagEmit = true;
                                break;
                            }
                        case "DEST":
                            {
                                if (nivelDest == 0)
                                    flagDest = true;
                                break;
                            }
                        case "CNPJ":
                            {
                                // The first CNPJ after EMIT is taken as the issuer's and moves the
                                // level to 1. Any later CNPJ, for example in the recipient or
                                // carrier section, fails the issuer's level test.
                                if (flagEmit && nivelEmit == 0)
                                {

                                    cnpjEmit = readerXML.ReadString();
                                    nivelEmit = nivelEmit + 1;

                                }

                                // The recipient's CNPJ follows the same rule once DEST has been
                                // met. The two ifs are independent, so the issuer's and
                                // recipient's levels advance separately.
                                if (flagDest && nivelDest == 0)
                                {

                                    cnpjDest = readerXML.ReadString();
                                    nivelDest = nivelDest + 1;

                                }

                                break;
                            }
                        case "CPF":
                            {
                                // A CPF is taken only while no document number is stored, so a
                                // person issuer or recipient fills the same cnpjEmit or cnpjDest
                                // output. Once one is stored, the level is 1 and further CPFs are
                                // skipped.
                                if (flagEmit && nivelEmit == 0 && cnpjEmit == "")
                                {

                                    cnpjEmit = readerXML.ReadString();
                                    nivelEmit = nivelEmit + 1;

                                }

                                if (flagDest && nivelDest == 0 && cnpjDest == "")
                                {

                                    cnpjDest = readerXML.ReadString();
                                    nivelDest = nivelDest + 1;

                                }

                                break;
                            }
                        case "ENDEREMIT":
                            {
                                // The address is entered only after the document number. If the
                                // issuer had neither CNPJ nor CPF, the level stays 0, so ufEmit
                                // and ieEmit stay empty.
                                if (nivelEmit == 1)
                                {
                                    nivelEmit = nivelEmit + 1;
                                    flagEmitUF = true;
                                }

                                break;
                            }
                        case "ENDERDEST":
                            {
                                if (nivelDest == 1)
                                {
                                    nivelDest = nivelDest + 1;
                                    flagDestUF = true;
                                }

                                break;
                            }

                        case "UF":
                            {
                                // The UF flag is cleared after the first read, so only the UF
                                // inside the issuer's address is kept. The level then reaches 3,
                                // the state that IE waits for.
                                if (nivelEmit == 2 & flagEmitUF)
                                {
                                    ufEmit = readerXML.ReadString();
                                    nivelEmit = nivelEmit + 1;
                                    flagEmitUF = false;
                                }

                                if (nivelDest == 2 & flagDestUF)
                                {
                                    ufDest = readerXML.ReadString();
                                    nivelDest = nivelDest + 1;
                                    flagDestUF = false;

                                }

                                break;
                            }

                        case "IE":
                            {
                                // IE ends issuer tracking: the level goes to 4 and flagEmit drops,
                                // so no later element changes the issuer's outputs.
                                if (flagEmit && nivelEmit == 3)
                                {

                                    ieEmit = readerXML.ReadString();
                                    nivelEmit = nivelEmit + 1;
                                    flagEmit = false;

                                }

                                // The recipient's IE is read here, but the indicator checks after
                                // the loop may replace it with "ISENTO".
                                if (flagDest && nivelDest == 3)
                                {

                                    ieDest = readerXML.ReadString();
                                    nivelDest = nivelDest + 1;
                                    flagDest = false;

                                }
                                break;
                            }
                    }

                }


                // A second pass loads the whole string into an XmlDocument to reach fields by
                // path, which the streaming pass does not track.
                XmlDocument xDocument = new XmlDocument();
                xDocument.XmlResolver = null;

                xDocument.LoadXml(msgXML);

                // Each indexer returns the first child element with that name, or null. If NFe,
                // infNFe or dest is missing, the next indexer is applied to null and throws, and
                // the call returns 10. Indicator "2" or "9" turns ieDest into "ISENTO".
                if (xDocument["NFe"]["infNFe"]["dest"]["indIEDest"] != null && (xDocument["NFe"]["infNFe"]["dest"]["indIEDest"].InnerText == "2" || xDocument["NFe"]["infNFe"]["dest"]["indIEDest"].InnerText == "9"))
                    ieDest = "ISENTO";

                // indIEDest is "" when the recipient has no indIEDest element.
                indIEDest = xDocument["NFe"]["infNFe"]["dest"]["indIEDest"] == null ? "" : xDocument["NFe"]["infNFe"]["dest"]["indIEDest"].InnerText;

                string ieDestXML = xDocument["NFe"]["infNFe"]["dest"]["IE"] == null ? "" : xDocument["NFe"]["infNFe"]["dest"]["IE"].InnerText;

                // Any indicator other than "2" with an absent or empty IE also yields "ISENTO".
                // Indicator "1" with IE "123" keeps the streamed IE, while indicator "1" with no
                // IE gives "ISENTO".
                if (indIEDest != "2" && ieDestXML == "")
                {
                    ieDest = "ISENTO";
                }

                return retFunc;
            }
            catch (Exception exception)
            {
                // Any exception, from parsing, conversion or path lookup, returns 10 with the
                // exception message after a fixed prefix. Outputs filled before the throw keep
                // their values.
                int retFunc = 10;
                msgRet = "Problemas na comunicação com a integração de NFe. " + exception.Message;
                return retFunc; // em caso de problemas no processamento do componente WS
            }

        }

        #endregion ConsultaWSNFeXML



        #region ConsultaWSNFe

        public int ConsultaWSNFe(string cnpj, string tokenAccess, string chaveNfe, string flagCalcPesoTonBrivara, out string msgRet, out string vICMS, out string vBC, out string vBCST, out string vSt, out string vNF, out string vProd, out string vSeg, out string nNF, out string serie, out string dEmi, out string NCM, out decimal pesoL, out decimal pesoB, out int qVol, out string xProd, out string CFOP, out string cnpjEmit, out string ieEmit, out string ufEmit, out string cnpjDest, out string ieDest, out string ufDest, out string indIEDest, out string infCpl, out string cnpjEntrega, out string ufEntrega, out string retXmlRet, string vntFlagProjetoImo, out string outAllNcm, out string outAllDescrNcm)
        {


            // Passes an empty connection string, so ConsultaWSNFeCore writes no NCM rows, and
            // outAllNcm and outAllDescrNcm stay empty.
            return (ConsultaWSNFeCore(cnpj, tokenAccess, chaveNfe, flagCalcPesoTonBrivara, out  msgRet, out  vICMS, out  vBC, out  vBCST, out  vSt, out  vNF, out  vProd, out  vSeg, out  nNF, out  serie, out  dEmi, out  NCM, out  pesoL, out  pesoB, out  qVol, out  xProd, out  CFOP, out  cnpjEmit, out  ieEmit, out  ufEmit, out  cnpjDest, out  ieDest, out  ufDest, out  indIEDest, out  infCpl, out  cnpjEntrega, out  ufEntrega, out retXmlRet, vntFlagProjetoImo, out outAllNcm, out outAllDescrNcm, ""));


        }


        #endregion ConsultaWSNFe


        #region ConsultaWSNFeConecta
        public int ConsultaWSNFeConecta(string cnpj, string tokenAccess, string chaveNfe, string flagCalcPesoTonBrivara, out string msgRet, out string vICMS, out string vBC, out string vBCST, out string vSt, out string vNF, out string vProd, out string vSeg, out string nNF, out string serie, out string dEmi, out string NCM, out decimal pesoL, out decimal pesoB, out int qVol, out string xProd, out string CFOP, out string cnpjEmit, out string ieEmit, out string ufEmit, out string cnpjDest, out string ieDest, out string ufDest, out string indIEDest, out string infCpl, out string cnpjEntrega, out string ufEntrega, out string retXmlRet, string vntFlagProjetoImo, out string outAllNcm, out string outAllDescrNcm, string conectaDB)
        {


            // Same call as ConsultaWSNFe but with the caller's connection string, which lets the
            // NCM recording run when vntFlagProjetoImo is "S".
            return (ConsultaWSNFeCore(cnpj, tokenAccess, chaveNfe, flagCalcPesoTonBrivara, out  msgRet, out  vICMS, out  vBC, out  vBCST, out  vSt, out  vNF, out  vProd, out  vSeg, out  nNF, out  serie, out  dEmi, out  NCM, out  pesoL, out  pesoB, out  qVol, out  xProd, out  CFOP, out  cnpjEmit, out  ieEmit, out  ufEmit, out  cnpjDest, out  ieDest, out  ufDest, out  indIEDest, out  infCpl, out  cnpjEntrega, out  ufEntrega, out retXmlRet, vntFlagProjetoImo, out outAllNcm, out outAllDescrNcm, conectaDB));


        }

        #endregion ConsultaWSNFeConecta


        /// <summary>
        /// Runs the stored procedure once with an NCM code and its description. It catches nothing,
        /// so connection or procedure errors reach the caller, where ConsultaWSNFeCore turns them
        /// into return code 10.
        /// </summary>
        public void VerificaNcm(string connectionString, string codNcm, string descNcm)
        {
            
            // ODBC binds the ? markers by position, so the order of the two AddWithValue calls,
            // code then description, matters; the names do not.
            OdbcCommand cmd = new OdbcCommand("exec Sp_061_Insere_Novo_Ncm ?,?");
            // Null arguments are sent as empty strings.
            cmd.Parameters.AddWithValue("@codNcm", codNcm ?? "");
            cmd.Parameters.AddWithValue("@descNcm", descNcm ?? "");

            // The using block disposes the connection even when ExecuteNonQuery throws.
            using (OdbcConnection connection = new OdbcConnection(connectionString))
            {
                cmd.Connection = connection;
                connection.Open();
                cmd.ExecuteNonQuery();
                connection.Close();
            }

        }

        public int ConsultaWSNFeCore(string cnpj, string tokenAccess, string chaveNfe, string flagCalcPesoTonBrivara, out string msgRet, out string vICMS, out string vBC, out string vBCST, out string vSt, out string vNF, out string vProd, out string vSeg, out string nNF, out string serie, out string dEmi, out string NCM, out decimal pesoL, out decimal pesoB, out int qVol, out string xProd, out string CFOP, out string cnpjEmit, out string ieEmit, out string ufEmit, out string cnpjDest, out string ieDest, out string ufDest, out string indIEDest, out string infCpl, out string cnpjEntrega, out string ufEntrega, out string retXmlRet, string vntFlagProjetoImo, out string outAllNcm, out string outAllDescrNcm, string conectaDB)
        {

            // The same issuer and recipient counters and volume flags as in ConsultaWSNFeXML,
            // fresh on each call.
            bool flagEmit = false;
            bool flagDest = false;
            bool flagEmitUF = false;
            bool flagDestUF = false;
            bool flagVol = false;
            bool flagUCom = false;
            bool flagQVol = false;
            int nivelEmit = 0;
            int nivelDest = 0;


            // Parallel lists, filled at each NCM element when vntFlagProjetoImo is "S". Index i
            // holds one item's code and the description read before it.
            List<string> ncmAux = new List<string>();
            List<string> ncmDescrAux = new List<string>();

            // inicializa variaveis de retorno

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

            // inicializo variaveis auxiliares

            string uCom = "";
            string pesoLAux = "";
            string pesoBAux = "";
            string auxString = "";
            infCpl = "";
            cnpjEntrega = "";
            ufEntrega = "";

            decimal pesoLKg = 0;
            decimal pesoBKg = 0;

            // A new proxy on each call; its endpoint comes from application settings.
            WSIntegraNFe.ConsultaNFe consultaNFe = new WSIntegraNFe.ConsultaNFe();



            // retXmlRet starts empty, so it is defined if the service call throws.
            retXmlRet = "";

            outAllNcm = "";
            outAllDescrNcm = "";


            try
            {

                int retFunc;

                string msgXML;

                retFunc = 0; // Retorna como sucesso

                // Synchronous SOAP call with the caller's CNPJ, token and access key. Network or
                // SOAP faults throw and end the call with 10.
                msgXML = consultaNFe.CallConsultaNFe(cnpj, tokenAccess, chaveNfe);

                if (!String.IsNullOrEmpty(msgXML))
                {

                    auxString = "<NFe";
                    // The invoice is cut out only when "<NFe" appears after the first character. A
                    // reply that starts with it, or lacks it, is parsed whole.
                    if (msgXML.IndexOf(auxString) > 0)
                    {
                        int indiceIni = msgXML.IndexOf(auxString);
                        auxString = "</NFe>";
                        int indiceFim = msgXML.IndexOf(auxString);
                        // Example: for the reply "<r><NFe>…</NFe></r>", the start index is 3. The
                        // length adds the 6 characters of "</NFe>", so the closing tag is kept.
                        msgXML = msgXML.Substring(indiceIni, (indiceFim + auxString.Length - indiceIni));


                    }

                }

                // retXmlRet is returned to the caller with exactly the text that gets parsed,
                // trimmed or whole.
                retXmlRet = msgXML;



                XmlTextReader readerXML = new XmlTextReader(new StringReader(retXmlRet));
                readerXML.XmlResolver = null;

                while (readerXML.Read())
                {

                    switch (readerXML.Name.ToUpper())
                    {
                        case "STATUSDESCRICAO":
                            {
                                // Filled from a service status reply; the infconsulta check below
                                // may replace it with a longer message.
                                msgRet = readerXML.ReadString();                                
                                break;
                            }
                        case "NNF":
                            {
                                nNF = readerXML.ReadString();                                
                                break;
                            }
                        case "VICMS":
                            {
                                vICMS = readerXML.ReadString();                                
                                break;
                            }
                        case "VBC":
                            {
                                vBC = readerXML.ReadString();                                
                                break;
                            }
                        case "VBCST":
                            {
                                vBCST = readerXML.ReadString();                                
                                break;
                            }
                        case "VST":
                            {
                                vSt = readerXML.ReadString();                                
                                break;
                            }
                        case "VNF":
                            {
                                vNF = readerXML.ReadString();                                
                                break;
                            }
                        case "VPROD":
                            {
                                vProd = readerXML.ReadString();                                
                                break;
                            }
                        case "VSEG":
                            {
                                vSeg = readerXML.ReadString();                                
                                break;
                            }
                        case "SERIE":
                            {
                                serie = readerXML.ReadString();                                
                                break;
                            }
                        case "DEMI":
                            {
                                dEmi = readerXML.ReadString();                                
                                break;
                            }
                        case "DHEMI":
                            {
                                dEmi = readerXML.ReadString();                                
                                break;
                            }
                        case "NCM":
                            {
                                NCM = readerXML.ReadString();

                                // vntFlagProjetoImo must not be null once an NCM element is met,
                                // since Equals is called on it. A null throws and the call returns
                                // 10.
                                if (vntFlagProjetoImo.Equals("S")){
                                
                                    ncmAux.Add(NCM);
                                    // xProd here is the last XPROD read before this NCM, which
                                    // pairs the code with its own item's description when XPROD
                                    // comes first in each item. Before any XPROD it is "".
                                    ncmDescrAux.Add(xProd);
                                
                                }
                                break;
                            }
                        case "VOL":
                            {

                                flagVol = true;
                                // AddOn 20-10-2016 
                                flagQVol = true;


                                // AddOn 20-10-2016 para múltiplos volumes
                                flagUCom = true;

                                break;
                            }

                        // AddOn 20-10-2016 para múltiplos volumes
                        case "UCOM":
                            {
                                uCom = readerXML.ReadString();
                                break;
                            }

                        case "PESOL":
                            {

                                if (flagUCom)
                                {

                                    if (uCom == "TO" || uCom == "TON")
                                    {

                                        if (flagCalcPesoTonBrivara == "S")
                                        {
                                            pesoLAux = readerXML.ReadString(); // AddOn 20-10-2016 para múltiplos volumes
                                            // Same tonne scaling as in ConsultaWSNFeXML: with uCom
                                            // "TO" and flag "S" under a comma-decimal culture,
                                            // text "0.75" adds 750.
                                            pesoLKg = Convert.ToDecimal(pesoLAux.Replace(".", ",")) * 1000;
                                            pesoL = pesoL + pesoLKg;

                                        }
                                        else
                                        {
                                            pesoLAux = readerXML.ReadString();
                                            pesoL = pesoL + Convert.ToDecimal(pesoLAux.Replace(".", ","));
                                        }

                                    }
                                    else
                                    {

                                        pesoLAux = readerXML.ReadString();
                                        pesoL = pesoL + Convert.ToDecimal(pesoLAux.Replace(".", ","));

                                    }


                                }


                                break;
                            }
                        case "PESOB":
                            {

                                if (flagVol)
                                {

                                    if (uCom == "TO" || uCom == "TON")
                                    {
                                        if (flagCalcPesoTonBrivara == "S")
                                        {
                                            pesoBAux = readerXML.ReadString();
                                            pesoBKg = Convert.ToDecimal(pesoBAux.Replace(".", ",")) * 1000;
                                            pesoB = pesoB + pesoBKg;

                                        } 
                                        else
                                        {
                                            pesoBAux = readerXML.ReadString();
                                            pesoB = pesoB + Convert.ToDecimal(pesoBAux.Replace(".", ","));
                                        }
                                    }
                                    else
                                    {
                                        pesoBAux = readerXML.ReadString();

                                        pesoB = pesoB + Convert.ToDecimal(pesoBAux.Replace(".", ","));
                                    }
                                }


                                break;
                            }

                        case "QVOL":
                            {

                                // Counts add across volumes the same way as in ConsultaWSNFeXML.
                                if (flagQVol)
                                {
                                    // AddOn 20-10-2016 para múltiplos volumes
                                    qVol = qVol + Convert.ToInt32(readerXML.ReadString());


                                }


                                break;
                            }

                        case "XPROD":
                            {
                                xProd = readerXML.ReadString();                                
                                break;
                            }
                        case "CFOP":
                            {
                                CFOP = readerXML.ReadString();                                
                                break;
                            }
                        case "EMIT":
                            {
                                if (nivelEmit == 0)
                                    flagEmit = true;                                
                                break;
                            }
                        case "DEST":
                            {
                                if (nivelDest == 0)
                                    flagDest = true;                               
                                break;
                            }
                        case "CNPJ":
                            {
                                if (flagEmit && nivelEmit == 0)
                                {

                                    cnpjEmit = readerXML.ReadString();
                                    nivelEmit = nivelEmit + 1;                                    
                                }

                                if (flagDest && nivelDest == 0)
                                {

                                    cnpjDest = readerXML.ReadString();
                                    nivelDest = nivelDest + 1;                            
                                }

                                break;
                            }
                        case "CPF":
                            {
                                // CPF is the fallback document for the issuer and the recipient,
                                // taken only while the CNPJ output is still empty at level 0.
                                if (flagEmit && nivelEmit == 0 && cnpjEmit == "")
                                {

                                    cnpjEmit = readerXML.ReadString();
                                    nivelEmit = nivelEmit + 1;                                    

                                }

                                if (flagDest && nivelDest == 0 && cnpjDest == "")
                                {

                                    cnpjDest = readerXML.ReadString();
                                    nivelDest = nivelDest + 1;                                    

                                }

                                break;
                            }
                        case "ENDEREMIT":
                            {
                                if (nivelEmit == 1)
                                {
                                    nivelEmit = nivelEmit + 1;
                                    flagEmitUF = true;                                    
                                }

                                break;
                            }
                        case "ENDERDEST":
                            {
                                if (nivelDest == 1)
                                {
                                    nivelDest = nivelDest + 1;
                                    flagDestUF = true;                                    
                                }

                                break;
                            }

                        case "UF":
                            {
                                // Level 2 plus the UF flag limit this to the UF inside the
                                // issuer's or recipient's address.
                                if (nivelEmit == 2 & flagEmitUF)
                                {
                                    ufEmit = readerXML.ReadString();
                                    nivelEmit = nivelEmit + 1;
                                    flagEmitUF = false;
                                }

                                if (nivelDest == 2 & flagDestUF)
                                {
                                    ufDest = readerXML.ReadString();
                                    nivelDest = nivelDest + 1;
                                    flagDestUF = false;

                                }
                              
                                break;
                            }

                        case "IE":
                            {
                                // Reading IE at level 3 ends tracking for that party.
                                if (flagEmit && nivelEmit == 3)
                                {

                                    ieEmit = readerXML.ReadString();
                                    nivelEmit = nivelEmit + 1;
                                    flagEmit = false;
                                    
                                }

                                if (flagDest && nivelDest == 3)
                                {

                                    ieDest = readerXML.ReadString();
                                    nivelDest = nivelDest + 1;
                                    flagDest = false;
                                    
                                }
                                break;
                            }

                    }

                }


                XmlDocument xDocument = new XmlDocument();
                xDocument.XmlResolver = null;

                // For a status reply that contains no NFe, this is the service's own document,
                // checked next.
                xDocument.LoadXml(msgXML);

                // A root element named infconsulta means the service answered with a status
                // document instead of an invoice, so the call returns 5 before any NFe path is
                // touched. The indexer is case-sensitive.
                if (xDocument["infconsulta"] != null)
                {

                    // msgRet gets a fixed prefix, plus the statusdescricao text when that child
                    // exists.
                    msgRet = xDocument["infconsulta"]["statusdescricao"] == null ? "Serviço de consulta de nota fiscal da FR instável." : "Serviço de consulta de nota fiscal da FR instável. " + xDocument["infconsulta"]["statusdescricao"].InnerText;

                    retFunc = 5;
                    return retFunc;
                }

                indIEDest = xDocument["NFe"]["infNFe"]["dest"]["indIEDest"] == null ? "" : xDocument["NFe"]["infNFe"]["dest"]["indIEDest"].InnerText;

                // Unlike ConsultaWSNFeXML, only indicator "2" forces "ISENTO" here. Indicator "9"
                // gets it only through the empty-IE rule below.
                if (indIEDest == "2")
                    ieDest = "ISENTO";

                string ieDestXML = xDocument["NFe"]["infNFe"]["dest"]["IE"] == null ? "" : xDocument["NFe"]["infNFe"]["dest"]["IE"].InnerText;

                if (indIEDest != "2" && ieDestXML == "")
                {
                    ieDest = "ISENTO";
                }

                // infAdic and entrega are optional; each output stays "" when its section or child
                // is absent.
                if (xDocument["NFe"]["infNFe"]["infAdic"] != null)
                {
                    infCpl = xDocument["NFe"]["infNFe"]["infAdic"]["infCpl"] == null ? "" : xDocument["NFe"]["infNFe"]["infAdic"]["infCpl"].InnerText;
                }

                if (xDocument["NFe"]["infNFe"]["entrega"] != null)
                {
                    // Only a CNPJ child is read, so a delivery place given by CPF leaves
                    // cnpjEntrega empty.
                    cnpjEntrega = xDocument["NFe"]["infNFe"]["entrega"]["CNPJ"] == null ? "" : xDocument["NFe"]["infNFe"]["entrega"]["CNPJ"].InnerText;
                    ufEntrega = xDocument["NFe"]["infNFe"]["entrega"]["UF"] == null ? "" : xDocument["NFe"]["infNFe"]["entrega"]["UF"].InnerText;
                }

                // NCM work runs only with a connection string and the project flag. ConsultaWSNFe
                // passes "", so it never gets here.
                if (conectaDB != "" && vntFlagProjetoImo == "S"){

                    for (int i = 0; i < ncmAux.Count; i++)
                    {
                        try
                        {
                                // Codes are joined with ", ": "1234" and "5678" give "1234, 5678".
                                outAllNcm = String.IsNullOrEmpty(outAllNcm) ? ncmAux[i] : outAllNcm + ", " + ncmAux[i];
                                // Commas are removed from each description so the separator stays
                                // unambiguous: "Pipe, steel" and "Sheet" give "Pipe steel, Sheet".
                                outAllDescrNcm = String.IsNullOrEmpty(outAllDescrNcm) ? ncmDescrAux[i].Replace(",", "") : outAllDescrNcm + ", " + ncmDescrAux[i].Replace(",", "");

                                // Each pair is written as it is visited. A code that repeats
                                // across items is sent again, and the description passed to the
                                // database keeps its commas.
                                VerificaNcm(conectaDB, ncmAux[i], ncmDescrAux[i]);

                        }
                        catch (Exception e) 
                        {
                            // The first failed write stops the loop with 10. Rows written earlier
                            // stay written, and the joined lists end at the failing item.
                            int retFuncErr = 10;
                            msgRet = "Problema na gravação de NCM. " + e.Message;

                            return retFuncErr;
                        }

                    }

                }

                // Returns 0 once all outputs and any NCM writes are done.
                return retFunc;
            }
            catch (Exception exception)
            {
                // Anything thrown outside the NCM loop, including the service call and both
                // parses, returns 10 with the exception message.
                int retFunc = 10;
                msgRet = "Serviço de consulta de nota fiscal da FR instável. " + exception.Message;
                return retFunc; // em caso de problemas no processamento do componente WS
            }

        }

        #endregion _Funcional_Legacy

    }


}
