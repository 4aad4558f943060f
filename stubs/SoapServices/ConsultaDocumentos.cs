// Stand-in for the document services ConsultaNFe.ConsultaNFe and ConsultaCTe.ConsultaCTe(CNPJ, Token, chDOC) that
// 004, 013 and 014 call: answers the XML stored as DATA_DIR/nfe/<chDOC>.xml or DATA_DIR/cte/<chDOC>.xml, else an
// infconsulta reply whose statusdescricao says the document was not found.
using System.IO;
using System.Xml.Linq;

namespace SoapServices
{
    static class ConsultaDocumentos
    {
        public static void Register()
        {
            Program.Operations["ConsultaNFe"] = req => Consulta(req, "nfe");
            Program.Operations["ConsultaCTe"] = req => Consulta(req, "cte");
        }

        static object Consulta(XElement req, string pasta)
        {
            var chave = Program.Arg(req, "chDOC") ?? "";
            var arquivo = Path.Combine(Program.DataDir, pasta, Path.GetFileName(chave) + ".xml");
            return Program.Result(req, File.Exists(arquivo) ? File.ReadAllText(arquivo) : new XElement("infconsulta",
                new XElement("chDOC", chave), new XElement("statusdescricao", "Documento " + chave + " não encontrado")).ToString());
        }
    }
}
