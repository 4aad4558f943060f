/*
 * Defines the three data operations the business layer calls; each takes the database settings,
 * and DalcFactory supplies the implementation by type name.
 */
using System;
using System.Collections.Generic;
using E045LAC.BusinessEntity;
using Mimenia.Common;

namespace E045LAC.Dalc
{
    public interface ILiberacaoAcessoMobileCompose
    {
        List<Liberacao> ConsultaListaLiberacao(DatabaseSettings _databaseSettings);
        Liberacao ConsultaLiberacaoPorId(DatabaseSettings _databaseSettings, Int32 acessoLibId);
        Boolean AlteracaoStatus(DatabaseSettings _databaseSettings, Int32 usuarioId, Int32 acessoLibId, Int32 statusId);
    }
}
