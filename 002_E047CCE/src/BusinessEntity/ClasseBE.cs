/*
 * Plain data holders for correction-letter fields, layouts and text read from an authorization
 * XML, with no logic; a Leiaute groups Campos entries that pair an element name with its path, and
 * a TextoXmlAut holds one located value with its Adjacentes neighbours.
 */
using System.Collections.Generic;

namespace E047CCE.BusinessEntity
{
    public class DadosCartaCorrecao
    {
        public int Id;
        public string Nome;
        public string Valor;
        public int Indice;
    }

    public class Leiaute
    {
        public int Id;
        public List<Campos> Campos;

        /// <summary>
        /// Creating the list here means Campos starts as an empty list, not null, on every new
        /// Leiaute.
        /// </summary>
        public Leiaute()
        {
            Campos = new List<Campos>();
        }
    }

    public class Campos
    {
        public int Id;
        public string CaminhoElemento;
        public string NomeElemento;
    }

    

    public class CampoLeiaute
    {
        public int Id { get; set; }
        public string Descricao { get; set; }
        public string Categoria { get; set; }
        public int IdPai { get; set; }
        public string Elemento { get; set; }
        public int Exibir { get; set; }
        /// <summary>
        /// Declared dynamic, so its type is known only at run time and member access on it is bound
        /// late.
        /// </summary>
        public dynamic UseIndex { get; set; }
    }

    public class RetTextoXmlAut
    {
        public string TagGrupo { get; set; }
        public string TagCampo { get; set; }
        public string Titulo { get; set; }
        public string Conteudo { get; set; }
    }
    public class TextoXmlAut
    {
        public string xPath { get; set; }
        public string Conteudo { get; set; }
        public string Ele { get; set; }
        public string Descricao { get; set; }
        public Adjacentes[] Elementos { get; set; }
    }

    public class Adjacentes
    {
        public string Campo { get; set; }
        public string Conteudo { get; set; }
        public string Descricao { get; set; }
    }
}
