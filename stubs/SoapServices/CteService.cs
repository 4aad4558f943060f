// Stand-in for the CT-e web service (WebServiceCte.Service of 011/012): Cancelar, Inutilizar, RegistrarCartaCorrecao and
// ConsultarEventos. A cancellation (kept in memory by access key) and a voided range get a protocol number and date,
// correction letters are kept per DoctoTransporteId and ConsultarEventos (type 2) returns them.
using System;
using System.Collections.Generic;
using System.Linq;
using System.Xml.Linq;

namespace SoapServices
{
    static class CteService
    {
        static readonly Dictionary<string, string> Cancelados = new Dictionary<string, string>();
        static readonly Dictionary<int, List<XElement>> Cartas = new Dictionary<int, List<XElement>>();
        static readonly string[] CamposCCe = { "DoctoTransporteId", "RegistroEventoId", "GrupoAlterado", "CampoAlterado", "Indice",
            "ValorOriginal", "ValorAlterado", "DataRegistro", "Usuario", "Motivo", "MotivoOutros", "IDReferencia" };
        static long protocolo = 135000000000000;
        static int registroEvento;

        public static void Register()
        {
            Program.Operations["Cancelar"] = Cancelar;
            Program.Operations["Inutilizar"] = Inutilizar;
            Program.Operations["RegistrarCartaCorrecao"] = RegistrarCartaCorrecao;
            Program.Operations["ConsultarEventos"] = ConsultarEventos;
        }

        static string Campo(XElement e, string nome) => e.Descendants().FirstOrDefault(d => d.Name.LocalName == nome)?.Value ?? "";

        // The reply the callers read by position: code, description, protocol, date.
        static XElement Retorno(XElement req, int codigo, string descricao, string protocolo, string data) =>
            Program.Result(req, new XElement("retorno", new XElement("codigo", codigo), new XElement("descricao", descricao),
                new XElement("protocolo", protocolo), new XElement("data", data)));

        static object Cancelar(XElement req)
        {
            var chave = Campo(req, "chave");
            if (Cancelados.TryGetValue(chave, out var anterior))
                return Retorno(req, 1, "CT-e " + chave + " já cancelado (protocolo " + anterior + ")", "", "");
            var numero = (++protocolo).ToString();
            Cancelados[chave] = numero;
            return Retorno(req, 0, "Cancelamento de CT-e homologado", numero, DateTime.Now.ToString("s"));
        }

        static object Inutilizar(XElement req)
        {
            var faixa = req.Descendants().First(d => d.Name.LocalName == "inutilizacao");
            return Retorno(req, 0, "Inutilização de números homologada (" + Campo(faixa, "numeroDe") + " a " + Campo(faixa, "numeroAte") + ")",
                (++protocolo).ToString(), DateTime.Now.ToString("s"));
        }

        static object RegistrarCartaCorrecao(XElement req)
        {
            var docto = int.Parse(Campo(req, "DoctoTransporteId"));
            var usuario = Campo(req, "UsuarioId");
            if (!Cartas.ContainsKey(docto)) Cartas[docto] = new List<XElement>();
            foreach (var cce in req.Descendants(Program.Tns + "EventoCCe"))
            {
                var valores = cce.Elements().Where(e => e.Value != "").ToDictionary(e => e.Name.LocalName, e => e.Value);
                valores["RegistroEventoId"] = (++registroEvento).ToString();
                valores["DataRegistro"] = DateTime.Now.ToString("dd/MM/yyyy HH:mm:ss");
                valores["Usuario"] = usuario;
                Cartas[docto].Add(new XElement(Program.Tns + "EventoCCe",
                    CamposCCe.Where(valores.ContainsKey).Select(c => new XElement(Program.Tns + c, valores[c]))));
            }
            return Program.Result(req, new[] { new XElement(Program.Tns + "CodigoRetorno", 0), new XElement(Program.Tns + "MensagemRetorno", "Carta de correção registrada") });
        }

        static object ConsultarEventos(XElement req)
        {
            var docto = int.Parse(Campo(req, "DoctoTransporteId"));
            var cartas = Campo(req, "TipoEventoCteId") == "2" && Cartas.TryGetValue(docto, out var lista) ? lista : new List<XElement>();
            return Program.Result(req, new[] { new XElement(Program.Tns + "CodigoRetorno", 0), new XElement(Program.Tns + "ListaEventos", cartas) });
        }
    }
}
