/*
 * Looks up a customer's registration data through a SOAP service and hands the fields back to a
 * COM caller as out parameters. Each public method builds a request XML string, sends it through
 * the generated WSIntegraCliente.ConsultaCadastro client and walks the returned XML with an
 * XmlTextReader. A "Key" element arms a local flag, and the next "Value" element is read into the
 * matching output. The return code is 0 on success and 10 on any error or blocked registration
 * status. The second method can also return 5 when the service reports that the record does not
 * exist. No state is kept in fields, so calls do not depend on one another.
 */
using System;
using System.Web.Services;
using System.Xml; 
using System.Xml.Serialization;
using System.IO;


namespace E050INTEGRACLIENTE 
{
    /// <summary>
    /// COM+ serves this component from a fixed pool of five instances, because MinPoolSize equals
    /// MaxPoolSize, and activates them just in time. The ProgId and AutoDispatch interface let
    /// late-bound COM clients create it and call its methods by name. Every call creates its own
    /// service client and local variables, so any pooled instance can serve any call.
    /// </summary>
    [System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.AutoDispatch)]
    [System.Runtime.InteropServices.ProgId("E050INTEGRACLIENTE15.Integra")]
    [System.EnterpriseServices.JustInTimeActivation(true)]
    [System.EnterpriseServices.ObjectPooling(MinPoolSize=5, MaxPoolSize=5)]
    [System.Runtime.InteropServices.ComVisible(true)]
    public class Integra : System.EnterpriseServices.ServicedComponent 
    {

        /// <summary>
        /// Runs the query with the "ReceitaFederalCNPJ" parser for "PJ" or the "ReceitaFederalCPF"
        /// parser for "PF" and fills the out fields from the Key/Value pairs in the reply. Unless
        /// flagIntegraConsultaWS is "S", it stops with 10 when the returned registration status is
        /// one of the blocked values. A field whose key never appears in the reply comes back as an
        /// empty string.
        /// </summary>
        public int ConsultaWSCliente(string chaveAcesso, string cnpjMRC, String indicPJPF, string cnpjCPF, string inUf, out string msgRet,
                                     out string nome, out string codDescAtivPrinc, out string razaoSocial, out string nomeFantasia, out string logradouro,
                                     out string numero, out string compl, out string cep, out string bairro, out string municipio, out string uf,
                                     out string situacao_Cadastro_Srfb, out string data_Situacao_Cadastro_Srfb, out string data_Consulta, out string codigo_Consulta_Srfb,
                                     string flagIntegraConsultaWS, string dataNasc)
        {
            string xml = "";
            // Set only by a "HasError" element whose text is exactly "True". An "ErrorDesc"
            // element is acted on only after this flag is set, so an ErrorDesc that comes before
            // HasError in the reply is skipped.
            bool hasError = false;

            // There is one flag per expected key. A "Key" element sets the flag for its text, and
            // the next "Value" element reads into the matching output and clears the flag again.
            // Keys with any other text set nothing, so their values are ignored.
            bool blSituacaoCadastro = false;
            bool blNome = false;
            bool blCodDescAtivPrinc = false;
            bool blRazaoSocial = false;
            bool blNomeFantasia = false;
            bool blLogradouro = false;
            bool blNumero = false;
            bool blCompl = false;
            bool blCep = false;
            bool blBairro = false;
            bool blMunicipio = false;
            bool blUf = false;
            bool blDataSituacaoCadastro = false;
            bool blCodigoConsulta = false;
            bool blDataConsulta = false;

            // Holds the raw status text so the blocking checks below can compare it in upper case
            // while the out parameter keeps the original text.
            string situacao;

            // Scratch buffer used only when the activity code is rebuilt into the "NNNNNN/NN"
            // shape further down.
            string novoCodDescAtivPrinc;
            novoCodDescAtivPrinc = "";

            // The request is one string: an XML declaration, a namespaced ConsultaRetorno root,
            // the access key and cnpjMRC, then elements that depend on the person type.
            xml = "<?xml version='1.0' encoding='utf-8'?>";
            xml = xml + "<ConsultaRetorno  xmlns='http://ws.logisticadainformacao.srv.br/consultacadastro/consultacadastro.asmx'>";
            xml = xml + "<ChaveAcesso>" + chaveAcesso + "</ChaveAcesso>";
            xml = xml + "<CNPJClienteFR>" + cnpjMRC + "</CNPJClienteFR>";

            // Only "PJ" and "PF" add a Parser element; any other indicPJPF value sends a request
            // with just the key and cnpjMRC.
            if (indicPJPF == "PJ")
            {
                xml = xml + "<Parser>ReceitaFederalCNPJ</Parser>";
                xml = xml + "<Cnpj>" + cnpjCPF + "</Cnpj>";
                xml = xml + "<Uf>" + inUf + "</Uf>";
            }
            // A "PF" request carries the CPF and birth date instead of a UF.
            if (indicPJPF == "PF")
            {
                xml = xml + "<Parser>ReceitaFederalCPF</Parser>";
                xml = xml + "<Cpf>" + cnpjCPF + "</Cpf>";
                xml = xml + "<dtNascto>" + dataNasc + "</dtNascto>";
            }
            xml = xml + "</ConsultaRetorno>";

            // Every out parameter gets "" before the try block. This satisfies C#'s
            // definite-assignment rule on every return path, including the early returns and the
            // catch, and gives callers empty strings for fields the reply did not contain.
            msgRet = "";
            situacao = "";

            //Saídas
            nome = "";
            codDescAtivPrinc = "";
            razaoSocial = "";
            nomeFantasia = "";
            logradouro = "";
            numero = "";
            compl = "";
            cep = "";
            bairro = "";
            municipio = "";
            uf = "";
            situacao_Cadastro_Srfb = "";
            data_Situacao_Cadastro_Srfb = "";
            codigo_Consulta_Srfb = "";
            data_Consulta = "";

            int codRetorno;

            //Configura parametros
            WSIntegraCliente.ConsultaCadastro wsObjCliente = new E050INTEGRACLIENTE.WSIntegraCliente.ConsultaCadastro();
            codRetorno = 10;

            try
            {
                // 0 stays the result only if the reply has no StatusDescricao element, no flagged
                // error and no blocked status.
                codRetorno = 0;

                //Faz a consulta ao serviço
                XmlTextReader xml_reader = new XmlTextReader(new StringReader(wsObjCliente.ConsultarCadastro(xml).Replace("&", "E")));
                // With no resolver, the reader does not fetch any external DTD or entity while it
                // parses. The response has already had every "&" replaced by "E" on the line
                // above, so no entity or character reference reaches the reader.
                xml_reader.XmlResolver = null;
                // The switch uses only the element name. It matches end tags with the same name as
                // well as start tags.
                while (xml_reader.Read())
                {
                    switch (xml_reader.Name)
                    {
                        // Any StatusDescricao element makes the final result 10 and puts its text
                        // in msgRet. Parsing still continues, so the outputs may be filled even
                        // though the call reports failure.
                        case "StatusDescricao":
                            codRetorno = 10;
                            msgRet = xml_reader.ReadString();
                            break;
                        case "HasError":
                            // msgRet is used here only as a scratch slot for the HasError text and
                            // is cleared right after, so it never carries "True" or "False" back
                            // to the caller.
                            msgRet = xml_reader.ReadString();
                            if (msgRet == "True")
                            {
                                hasError = true;
                            }
                            msgRet = "";
                            break;
                        case "ErrorDesc":
                            // When the reply flagged an error, the error description becomes
                            // msgRet and the method returns 10 at once. Outputs read before this
                            // point keep their values.
                            if (hasError)
                            {
                                msgRet = xml_reader.ReadString();
                                codRetorno = 10;
                                return codRetorno;
                            }
                            break;
                        case "Key":
                            // ReadString consumes the key's text and moves the reader forward. The
                            // Value element that follows is then picked up on a later loop pass.
                            switch (xml_reader.ReadString())
                            {
                                case "SituacaoCadastro":
                                    blSituacaoCadastro = true;
                                    break;
                                case "Nome":
                                    blNome = true;
                                    break;
                                case "CodDescAtividadePrincipal":
                                    blCodDescAtivPrinc = true;
                                    break;
                                case "RazaoSocial":
                                    blRazaoSocial = true;
                                    break;
                                case "NomeFantasia":
                                    blNomeFantasia = true;
                                    break;
                                case "Logradouro":
                                    blLogradouro = true;
                                    break;
                                case "Numero":
                                    blNumero = true;
                                    break;
                                case "Complemento":
                                    blCompl = true;
                                    break;
                                case "CEP":
                                    blCep = true;
                                    break;
                                case "Bairro":
                                    blBairro = true;
                                    break;
                                case "Municipio":
                                    blMunicipio = true;
                                    break;
                                case "UF":
                                    blUf = true;
                                    break;
                                case "DataSituacaoCadastro":
                                    blDataSituacaoCadastro = true;
                                    break;
                                case "CodigoConsulta":
                                    blCodigoConsulta = true;
                                    break;
                                case "DataConsulta":
                                    blDataConsulta = true;
                                    break;
                            }
                            break;
                        case "Value":
                            // The flags are tested one after another, and each true flag consumes
                            // the Value text with ReadString. Normally only the flag armed by the
                            // last Key is set.
                            if (blSituacaoCadastro == true)
                            {
                                blSituacaoCadastro = false;
                                situacao = xml_reader.ReadString();
                                situacao_Cadastro_Srfb = situacao;
                                // Passing "S" turns off the blocking checks. The status is still
                                // copied to situacao_Cadastro_Srfb either way.
                                if (flagIntegraConsultaWS != "S")
                                {
                                    if (indicPJPF == "PJ")
                                    {
                                        // For a company, the comparison is on the upper-cased
                                        // text. For example, "Baixada" is blocked and the message
                                        // contains "baixada". Any other status, including an empty
                                        // one, lets the lookup continue.
                                        if (situacao.ToUpper() == "BAIXADA" || situacao.ToUpper() == "INAPTA" || situacao.ToUpper() == "NULA" || situacao.ToUpper() == "SUSPENSA")
                                        {
                                            msgRet = "A Situação cadastral do seu CNPJ está " + situacao.ToLower() + ", não será possível carregar os dados. ";
                                            codRetorno = 10;
                                            return codRetorno;
                                        }
                                    }
                                    else
                                    {       //PF
                                        // Any indicPJPF other than "PJ" is checked against this
                                        // person list. An exact upper-case match on one of the
                                        // four values returns 10 with the lower-cased status in
                                        // msgRet.
                                        if (situacao.ToUpper() == "CANCELADA" || situacao.ToUpper() == "PENDENTE DE REGULARIZAÇÃO" || situacao.ToUpper() == "SUSPENSA" || situacao.ToUpper() == "NULA")
                                        {
                                            msgRet = "A Situação cadastral do seu CPF está " + situacao.ToLower() + ", não será possível carregar os dados. ";
                                            codRetorno = 10;
                                            return codRetorno;
                                        }
                                    }
                                }
                            }
                            if (blNome == true)
                            {
                                blNome = false;
                                nome = xml_reader.ReadString();
                            }
                            if (blCodDescAtivPrinc == true)
                            {
                                blCodDescAtivPrinc = false;
                                codDescAtivPrinc = xml_reader.ReadString();
                                // Only text longer than 10 characters is reshaped; shorter codes
                                // are returned as read. Example with a dash at index 8: "1234567 -
                                // Desc" becomes its first 7 characters, "1234567".
                                if (codDescAtivPrinc.Length > 10)
                                {
                                    if (codDescAtivPrinc.Substring(8, 1) == "-")
                                    {
                                        codDescAtivPrinc = codDescAtivPrinc.Substring(0, 7);
                                    }
                                    else
                                    {
                                        // Otherwise it keeps the first 10 characters and joins
                                        // characters 0–1, 3–6, a "/" and 8–9. Example: "12.3456-78
                                        // Desc" gives "12.3456-78" and then "123456/78".
                                        codDescAtivPrinc = codDescAtivPrinc.Substring(0, 10);
                                        novoCodDescAtivPrinc = codDescAtivPrinc.Substring(0, 2);
                                        novoCodDescAtivPrinc = novoCodDescAtivPrinc + codDescAtivPrinc.Substring(3, 4) + "/";
                                        novoCodDescAtivPrinc = novoCodDescAtivPrinc + codDescAtivPrinc.Substring(8, 2);
                                        codDescAtivPrinc = novoCodDescAtivPrinc;
                                    }
                                }
                            }
                            if (blRazaoSocial == true)
                            {
                                blRazaoSocial = false;
                                razaoSocial = xml_reader.ReadString();
                            }
                            if (blNomeFantasia == true)
                            {
                                blNomeFantasia = false;
                                nomeFantasia = xml_reader.ReadString();
                            }
                            if (blLogradouro == true)
                            {
                                blLogradouro = false;
                                logradouro = xml_reader.ReadString();
                            }
                            if (blNumero == true)
                            {
                                blNumero = false;
                                numero = xml_reader.ReadString();
                            }
                            if (blCompl == true)
                            {
                                blCompl = false;
                                compl = xml_reader.ReadString();
                            }
                            if (blCep == true)
                            {
                                blCep = false;
                                cep = xml_reader.ReadString();
                                // Dots and hyphens are removed from a non-empty CEP, so
                                // "12.345-678" becomes "12345678". An empty value is left as "".
                                if (cep != "")
                                {
                                    cep = cep.Replace(".", "");
                                    cep = cep.Replace("-", "");
                                }
                            }
                            if (blBairro == true)
                            {
                                blBairro = false;
                                bairro = xml_reader.ReadString();
                            }
                            if (blMunicipio == true)
                            {
                                blMunicipio = false;
                                municipio = xml_reader.ReadString();
                            }
                            if (blUf == true)
                            {
                                blUf = false;
                                uf = xml_reader.ReadString();
                            }
                            if (blDataSituacaoCadastro == true)
                            {
                                blDataSituacaoCadastro = false;
                                data_Situacao_Cadastro_Srfb = xml_reader.ReadString();
                            }
                            if (blCodigoConsulta == true)
                            {
                                blCodigoConsulta = false;
                                codigo_Consulta_Srfb = xml_reader.ReadString();

                            }
                            if (blDataConsulta == true)
                            {
                                blDataConsulta = false;
                                data_Consulta = xml_reader.ReadString();
                            }
                            break;

                    }
                }
                // The end of the reply was reached without an early return, so the result is 0, or
                // 10 if a StatusDescricao element appeared.
                return codRetorno;
            }
            catch (System.Exception ex)
            {
                // Any exception from the service call or the XML parsing ends here. The exception
                // text is appended to a fixed message, and outputs already read are still returned
                // with code 10.
                codRetorno = 10;
                msgRet = "Problemas na comunicação com a integração de Cliente. " + ex.Message;
                return codRetorno;
            }
        }


        /// <summary>
        /// Runs the same request/response loop with the "Sintegra" parser and additionally returns
        /// email, phone and IE. The status check here is a prefix test for an active state rather
        /// than a list of blocked values. An error description of "CONSULTA EXECUTADA -
        /// INEXISTENTE", compared in upper case, returns 5 instead of 10.
        /// </summary>
        public int ConsultaWSClienteSintegra(string chaveAcesso, string cnpjMRC, String indicPJPF, string cnpjCPF, string ufSint, string inIe, out string msgRet, 
                     out string razaoSocial, out string nomeFantasia, out string logradouro, out string numero, out string compl, 
                     out string cep, out string bairro, out string municipio, out string uf, out string email, out string telefone, out string ie, string flagConsultaTelefoneWS,
                     out string situacao_Cadastro_Sintegra, out string data_Situacao_Cadastro_Sintegra, out string data_Consulta, out string codigo_Consulta_Sintegra, string FlagIntegraConsultaWS)
        {
            string xml = "";
            bool hasError = false;

            // These flags follow the same pairing rule as in the first method: a Key arms one flag
            // and the next Value consumes and clears it.
            bool blSituacaoCadastro = false;
            bool blRazaoSocial = false;
            bool blNomeFantasia = false;
            bool blLogradouro = false;
            bool blNumero = false;
            bool blCompl = false;
            bool blCep = false;
            bool blBairro = false;
            bool blMunicipio = false;
            bool blUf = false;
            bool blEmail = false;
            bool blTelefone = false;
            bool blIe = false;
            bool blDataSituacaoCadastro = false;
            bool blCodigoConsulta = false;
            bool blDataConsulta = false;

            string situacao;
            situacao = "";


            xml = "<?xml version='1.0' encoding='utf-8'?>";
            xml = xml + "<ConsultaRetorno  xmlns='http://ws.logisticadainformacao.srv.br/consultacadastro/consultacadastro.asmx'>";
            xml = xml + "<ChaveAcesso>" + chaveAcesso + "</ChaveAcesso>";
            xml = xml + "<CNPJClienteFR>" + cnpjMRC + "</CNPJClienteFR>";

            // Both branches use the same parser. A company sends its Ie, while a person sends an
            // empty Ie element. The UF comes from ufSint in both cases.
            if (indicPJPF == "PJ")
            {
                xml = xml + "<Parser>Sintegra</Parser>";
                xml = xml + "<Cnpj>" + cnpjCPF + "</Cnpj>";
                xml = xml + "<Ie>" + inIe + "</Ie>";
                xml = xml + "<Uf>" + ufSint + "</Uf>";
            }
            if (indicPJPF == "PF")
            {
                xml = xml + "<Parser>Sintegra</Parser>";
                xml = xml + "<Cpf>" + cnpjCPF + "</Cpf>";
                xml = xml + "<Ie></Ie>";
                xml = xml + "<Uf>" + ufSint + "</Uf>";
            }
            xml = xml + "</ConsultaRetorno>";

            // All outputs start as "" so the early returns and the catch block leave them
            // definitely assigned.
            msgRet = "";
            situacao = "";

            //Saídas
            razaoSocial = "";
            nomeFantasia = "";
            logradouro = "";
            numero = "";
            compl = "";
            cep = "";
            bairro = "";
            municipio = "";
            uf = "";
            email = "";
            telefone = "";
            ie = "";
            situacao_Cadastro_Sintegra = "";
            data_Situacao_Cadastro_Sintegra = "";
            codigo_Consulta_Sintegra = "";
            data_Consulta = "";
            int codRetorno;

            //Configura parametros
            WSIntegraCliente.ConsultaCadastro wsObjCliente = new E050INTEGRACLIENTE.WSIntegraCliente.ConsultaCadastro();
            // 10 is only the starting value; the try block sets 0 before the service is called.
            codRetorno = 10;

            try
            {
                codRetorno = 0;

                //Faz a consulta ao serviço
                XmlTextReader xml_reader = new XmlTextReader(new StringReader(wsObjCliente.ConsultarCadastro(xml).Replace("&", "E")));
                // External resources are not resolved, and the response text has already had "&"
                // replaced by "E" before parsing.
                xml_reader.XmlResolver = null;
                while (xml_reader.Read())
                {
                    switch (xml_reader.Name)
                    {
                        case "StatusDescricao":
                            // As in the first method, any StatusDescricao turns the final result
                            // into 10 while parsing continues.
                            codRetorno = 10;
                            msgRet = xml_reader.ReadString();
                            break;
                        case "HasError":
                            msgRet = xml_reader.ReadString();
                            if (msgRet == "True")
                            {
                                hasError = true;
                            }
                            msgRet = "";
                            break;
                        case "ErrorDesc":
                            if (hasError)
                            {
                                msgRet = xml_reader.ReadString();
                                // The comparison is done in upper case. A "not found" reply
                                // therefore gives code 5 with the description still in msgRet. Any
                                // other flagged error gives 10.
                                if (msgRet.ToUpper() == "CONSULTA EXECUTADA - INEXISTENTE")
                                {
                                    codRetorno = 5;                           
                                    return codRetorno;           
                                }
                                codRetorno = 10;
                                return codRetorno;
                            }
                            break;
                        case "Key":
                            switch (xml_reader.ReadString())
                            {
                                case "SituacaoCadastro":
                                    blSituacaoCadastro = true;
                                    break;
                                case "RazaoSocial":
                                    blRazaoSocial = true;
                                    break;
                                case "NomeFantasia":
                                    blNomeFantasia = true;
                                    break;
                                case "Logradouro":
                                    blLogradouro = true;
                                    break;
                                case "Numero":
                                    blNumero = true;
                                    break;
                                case "Complemento":
                                    blCompl = true;
                                    break;
                                case "CEP":
                                    blCep = true;
                                    break;
                                case "Bairro":
                                    blBairro = true;
                                    break;
                                case "Municipio":
                                    blMunicipio = true;
                                    break;
                                case "UF":
                                    blUf = true;
                                    break;
                                case "Email":
                                    blEmail = true;
                                    break;
                                case "Telefone":
                                    blTelefone = true;
                                    break;
                                case "IE":
                                    blIe = true;
                                    break;
                                case "DataSituacaoCadastro":
                                    blDataSituacaoCadastro = true;
                                    break;
                                case "CodigoConsulta":
                                    blCodigoConsulta = true;
                                    break;
                                case "DataConsulta":
                                    blDataConsulta = true;
                                    break;
                            }
                            break;
                        case "Value":
                            if (blSituacaoCadastro == true)
                            {
                                blSituacaoCadastro = false;
                                situacao = xml_reader.ReadString();
                                situacao_Cadastro_Sintegra = situacao;
                                // Unless FlagIntegraConsultaWS is "S", the status must show an
                                // active state. The raw text is still returned in
                                // situacao_Cadastro_Sintegra.
                                if (FlagIntegraConsultaWS != "S")
                                {
                                    if (indicPJPF == "PJ")
                                    {
                                        // Text shorter than 9 characters passes only if it starts
                                        // with "ATIV" in upper case. For example, "Ativa" passes
                                        // and "BAIXADO" returns 10. An empty status also fails
                                        // this test.
                                        if (situacao.Length < 9)
	                                    {
                                            if (!situacao.ToUpper().StartsWith("ATIV"))
                                            {
                                                msgRet = "A Situação cadastral do seu CNPJ não está ativa, não será possível carregar os dados. ";
                                                codRetorno = 10;
                                                return codRetorno;
                                            }
	                                    }
                                        else if (situacao.Substring(0,4).ToUpper() != "ATIV" && situacao.Substring(0,9).ToUpper() != "HABILITAD")
                                        {
                                            msgRet = "A Situação cadastral do seu CNPJ não está ativa, não será possível carregar os dados. ";
                                            codRetorno = 10;
                                            return codRetorno;
                                        }
                                    }
                                    else
                                    {
                                        // The same prefix rule, with the length cases in the
                                        // opposite order, applies to every non-"PJ" lookup. Only
                                        // the message text differs, naming the CPF.
                                        if (situacao.Length >= 9)
                                        {
                                            if (situacao.Substring(0,4).ToUpper() != "ATIV" && situacao.Substring(0,9).ToUpper() != "HABILITAD")
                                            {
                                                msgRet = "A Situação cadastral do seu CPF não está ativa, não será possível carregar os dados. ";
                                                codRetorno = 10;
                                                return codRetorno;
                                            }
                                        }
                                        else if (!situacao.ToUpper().StartsWith("ATIV"))
                                        {
                                            msgRet = "A Situação cadastral do seu CPF não está ativa, não será possível carregar os dados. ";
                                            codRetorno = 10;
                                            return codRetorno;
                                        }
                                    }
                                }
                            }
                            if (blRazaoSocial == true)
                            {
                                blRazaoSocial = false;
                                razaoSocial = xml_reader.ReadString();
                            }
                            if (blNomeFantasia == true)
                            {
                                blNomeFantasia = false;
                                nomeFantasia = xml_reader.ReadString();
                            }
                            if (blLogradouro == true)
                            {
                                blLogradouro = false;
                                logradouro = xml_reader.ReadString();
                            }
                            if (blNumero == true)
                            {
                                blNumero = false;
                                numero = xml_reader.ReadString();
                            }
                            if (blCompl == true)
                            {
                                blCompl = false;
                                compl = xml_reader.ReadString();
                            }
                            if (blCep == true)
                            {
                                blCep = false;
                                cep = xml_reader.ReadString();
                                // As above, dots and hyphens are removed from a non-empty CEP.
                                if (cep != "")
                                {
                                    cep = cep.Replace(".", "");
                                    cep = cep.Replace("-", "");
                                }
                            }
                            if (blBairro == true)
                            {
                                blBairro = false;
                                bairro = xml_reader.ReadString();
                            }
                            if (blMunicipio == true)
                            {
                                blMunicipio = false;
                                municipio = xml_reader.ReadString();
                            }
                            if (blUf == true)
                            {
                                blUf = false;
                                uf = xml_reader.ReadString();
                            }
                            if (blEmail == true)
                            {
                                blEmail = false;
                                email = xml_reader.ReadString();
                            }
                            if (blTelefone == true)
                            {
                                blTelefone = false;
                                telefone = xml_reader.ReadString();
                                // The phone is always read from the reply so the reader moves past
                                // its value. It is blanked unless flagConsultaTelefoneWS is "S".
                                if (flagConsultaTelefoneWS != "S")
                                {
                                    telefone = "";
                                }
                            }
                            if (blIe == true)
                            {
                                blIe = false;
                                ie = xml_reader.ReadString();
                            }
                            if (blDataSituacaoCadastro == true)
                            {
                                blDataSituacaoCadastro = false;
                                data_Situacao_Cadastro_Sintegra = xml_reader.ReadString();
                            }
                            if (blCodigoConsulta == true)
                            {
                                blCodigoConsulta = false;
                                codigo_Consulta_Sintegra = xml_reader.ReadString();

                            }
                            if (blDataConsulta == true)
                            {
                                blDataConsulta = false;
                                data_Consulta = xml_reader.ReadString();
                            }
                            break;

                    }
                }
                // Reaching the end of the reply gives 0, unless a StatusDescricao element set 10.
                return codRetorno;
            }
            catch (System.Exception ex)
            {
                // Service or parsing exceptions return 10 with the exception text appended to a
                // message that names the Sintegra lookup.
                codRetorno = 10;
                msgRet = "Problemas na comunicação com a integração de Cliente com Sintegra. " + ex.Message;
                return codRetorno;
            }
        }

    }

}
