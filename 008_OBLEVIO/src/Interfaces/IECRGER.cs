/*
 * COM-visible dual interface, so clients can call it through IDispatch by name or bind to it
 * directly. Most methods start with the connection string, company id, user id, database kind and
 * product name, return an int, and report text through msgRet. Arrays come back in object out
 * parameters so that COM can pass them as variants, and most counts travel as strings.
 * Implementers must also provide Dispose.
 */
using System;
using System.Data.SqlClient;
using System.Data.Odbc;

using OBLEVIO.Helpers;
using OBLEVIO.Data.Repository;
using System.Runtime.InteropServices;

namespace OBLEVIO.Interfaces
{
    [ComVisible(true)]
    [InterfaceType(ComInterfaceType.InterfaceIsDual)]
    public interface IECRGER : IDisposable
    {
        /// <summary>
        /// Takes two tables, their id fields and a join field, and returns one id array for each
        /// table.
        /// </summary>
        int gBusca_Geral_Join(string Conectadb, string empresaId, string usuarioId, string bancoDados,
                              string nomeProduto, string nomeTabela1, string NomeTabela2, string nomeCampo,
                              string nomeCampoJoin, string NomeCampoId1, string nomeCampoId2, string filtroSql,
                              string campoOrder, string conteudoCampo, out object arrNomeCampo,
                              out object arrNomeCampoId1, out object arrNomeCampoId2, out string qtdeOcorr, out string msgRet);
        /// <summary>
        /// Looks up one record by RegistroId and returns a single value in conteudoCampo rather
        /// than arrays.
        /// </summary>
        int gBusca_Geral_Id(string Conectadb, string empresaId, string usuarioId, string bancoDados,
                     string nomeProduto, string nomeTabela, string nomeCampo, string nomeCampoId, string RegistroId,
                     string filtroSql, out string conteudoCampo, out string msgRet);

        int gVerifica_Parametro(string Conectadb, string empresaId, string usuarioId, string bancoDados, string nomeProduto, string parametroId, out string valorParametro, out string msgRet);

        /// <summary>
        /// tamArr is ref, so the array size goes in and can come back changed.
        /// </summary>
        int gVerifica_Multi_Parametro(string Conectadb, string empresaId, string usuarioId, string bancoDados, string nomeProduto, object arrParametroId, out object arrValorParametro, out string msgRet, ref string tamArr);

        /// <summary>
        /// The only method whose first parameter is a group id rather than the connection string.
        /// </summary>
        int gVerifica_Multi_Particul_Funcao(string GrupoUsuarioId, string Conectadb, string empresaId, string usuarioId, string bancoDados, string nomeProduto, object arrParticulFuncaoId, out object arrPresencaParticularidade, out string msgRet, ref string tamArr);
        /// <summary>
        /// Same shape as gBusca_Geral with an extra tituloCampo input.
        /// </summary>
        int gBusca_Geral_Titulo(string Conectadb, string empresaId, string usuarioId, string bancoDados,
                      string nomeProduto, string nomeTabela, string nomeCampo, string nomeCampoId,
                      string filtroSql, string campoOrder, string conteudoCampo, string tituloCampo, out object arrNomeCampo,
                      out object arrNomeCampoId, out string qtdeOcorr, out string msgRet);
        int gBusca_Geral(string Conectadb, string empresaId, string usuarioId, string bancoDados,
                         string nomeProduto, string nomeTabela, string nomeCampo, string nomeCampoId,
                         string filtroSql, string campoOrder, string conteudoCampo, out object arrNomeCampo,
                         out object arrNomeCampoId, 
                         out string qtdeOcorr, out string msgRet);

        /// <summary>
        /// Unlike gBusca_Geral, qtdeOcorr is an input here, not an output.
        /// </summary>
        int gBusca_Geral2(string Conectadb, string empresaId, string usuarioId, string bancoDados,
                  string nomeProduto, string nomeTabela, string nomeCampo, string nomeCampoId,
                  string filtroSql, string campoOrder, string conteudoCampo, out object arrNomeCampo,
                  out object arrNomeCampoId, 
                  string qtdeOcorr, out string msgRet);


        /// <summary>
        /// tipoSelec is optional and defaults to null when the caller leaves it out.
        /// </summary>
        int gBusca_Geral_Novo(string Conectadb, string empresaId, string usuarioId, string bancoDados,
                         string nomeProduto, string nomeTabela, string nomeCampo, string nomeCampoId,
                         string filtroSql, string campoOrder, string conteudoCampo, out object arrNomeCampo,
                         out object arrNomeCampoId,
                         string qtdeOcorr, out string msgRet, string tipoSelec = null);

        /// <summary>
        /// Column names and formats come in as object arrays with their count in qtdeColunas, and
        /// the column contents come back as one string.
        /// </summary>
        int gBusca_Geral_Mais_Colunas(string conectadb, string empresaId, string usuarioId, string bancoDados,
                                      string nomeProduto, string nomeTabela, string nomeCampo, string nomeCampoId,
                                      string filtroSql, string campoOrder, string conteudoCampo, out object arrNomeCampo,
                                      out object arrNomeCampoId, out string qtdeOcorr, out string msgRet,
                                      object arrNomecoluna, object arrFormatocoluna, string qtdeColunas, out string arrConteudoColuna);



        /// <summary>
        /// Same as gBusca_Geral_Mais_Colunas, except that the column contents come back as an
        /// object array and tipoSelec is required.
        /// </summary>
        int gBusca_Geral_Mais_Colunas_Novo(string Conectadb, string empresaId, string usuarioId, string bancoDados,
                                       string nomeProduto, string nomeTabela, string nomeCampo, string nomeCampoId,
                                       string filtroSql, string campoOrder, string conteudoCampo, out object arrNomeCampo,
                                       out object arrNomeCampoId, out string qtdeOcorr, out string msgRet,
                                       object arrNomecoluna, object arrFormatocoluna, string qtdeColunas,
                                       out object  arrConteudoColuna, string tipoSelec);

        /// <summary>
        /// Unlike the other methods, the column and row counts come back as ints, and msgRet comes
        /// right after the database kind, with no product name parameter.
        /// </summary>
        int gBusca_Selger_Ajax(string Conectadb, string empresaId, string usuarioId, string bancoDados,
                               out string msgRet, string tabela, object arrCampos, string campoValor,
                               string valor, string whereAdic, string operador, string qtdeReg, string tipo,
                               string naoUsaTop, string indicQueryOption, string clausulaCollate, out object arrFormato,
                               out object arrResultado, out int qtdeColuna, out int qtdeRegistro);
    }
}
