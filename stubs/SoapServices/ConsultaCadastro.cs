// Stand-in for the registry lookup service ConsultaCadastro.ConsultarCadastro(xml) that 003 calls: reads the request's
// Parser (ReceitaFederalCNPJ, ReceitaFederalCPF, Sintegra) and documents, finds the record in DATA_DIR/cadastro.xml
// (<Registro Parser=".." Cnpj/Cpf/Ie/Uf/dtNascto="..">, each child a field) and answers it as Key/Value pairs.
using System.IO;
using System.Linq;
using System.Xml.Linq;

namespace SoapServices
{
    static class ConsultaCadastro
    {
        public static void Register() => Program.Operations["ConsultarCadastro"] = ConsultarCadastro;

        static object ConsultarCadastro(XElement req)
        {
            var consulta = XElement.Parse(Program.Arg(req, "xml"));
            string Campo(string nome) => consulta.Elements().FirstOrDefault(e => e.Name.LocalName == nome)?.Value ?? "";
            var parser = Campo("Parser");
            if (parser == "") return Program.Result(req, Erro("Parser não informado").ToString());
            // A record matches when it is of the request's parser and each document it names equals the request's.
            var registro = XElement.Load(Path.Combine(Program.DataDir, "cadastro.xml")).Elements("Registro").FirstOrDefault(r =>
                (string)r.Attribute("Parser") == parser && r.Attributes().All(a => a.Name == "Parser" || a.Value == Campo(a.Name.LocalName)));
            var retorno = registro == null ? Erro("Consulta executada - Inexistente") : new XElement("ConsultaRetorno",
                registro.Elements().Select(c => new XElement("Item", new XElement("Key", c.Name.LocalName), new XElement("Value", c.Value))));
            return Program.Result(req, retorno.ToString());
        }

        static XElement Erro(string texto) => new XElement("ConsultaRetorno", new XElement("HasError", "True"), new XElement("ErrorDesc", texto));
    }
}
