/*
 * Adapts the COM calls to the business layer. Each method builds a new LiberacaoAcessoMobileBO
 * from the connection text and database kind, forwards the call, and passes the ref message
 * through.
 */
using E045LAC.BusinessEntity;
using E045LAC.BusinessObject;
using System;
using System.Linq;

namespace E045LAC.UI.Components
{
    public class LiberacaoAcessoMobileUI
    {
        public Liberacao [] ConsultaLista(String stringConexao, String bancoDados, Int32 usuarioId, ref String msgRet)
        {
            LiberacaoAcessoMobileBO bo = new LiberacaoAcessoMobileBO(stringConexao, bancoDados);
            // The list becomes an array, which is empty when the query failed.
            return bo.ConsultaLista(usuarioId, ref msgRet).ToArray();
        }

        public Liberacao ConsultaPorLiberacaoId(String stringConexao, String bancoDados, Int32 usuarioId, Int32 acessoLibId, ref String msgRet)
        {
            LiberacaoAcessoMobileBO bo = new LiberacaoAcessoMobileBO(stringConexao, bancoDados);
            // On failure an empty Liberacao comes back, with msgRet set.
            return bo.ConsultaPorLibId(usuarioId, acessoLibId, ref msgRet);
        }

        public Boolean AlteraStatus(String stringConexao, String bancoDados, Int32 usuarioId, Int32 acessoLibId, Int32 statusId, ref String msgRet)
        {
            LiberacaoAcessoMobileBO bo = new LiberacaoAcessoMobileBO(stringConexao, bancoDados);
            return bo.AlteraStatus(usuarioId, acessoLibId, statusId, ref msgRet);
        }

    }
}
