/*
 * Serves each data request by creating an Enterprise Library Database from the settings and
 * opening a connection for the length of the call. The stored-procedure work goes to a new
 * LiberacaoAcessoMobileDalc. Exceptions are rethrown unchanged after the connection is closed, so
 * the business layer sees the original error.
 */
using E045LAC.BusinessEntity;
using Microsoft.Practices.EnterpriseLibrary.Data;
using Mimenia.Common;
using System;
using System.Collections.Generic;

namespace E045LAC.Dalc.GenericClient
{
    public class LiberacaoAcessoMobileCompose : ILiberacaoAcessoMobileCompose
    {
        /// <summary>
        /// Replaced by a new instance on every call, so nothing carries over from one call to the
        /// next.
        /// </summary>
        private LiberacaoAcessoMobileDalc libAcessoDalc;
        public List<Liberacao> ConsultaListaLiberacao(DatabaseSettings _databaseSettings)
        {
            Database db = _databaseSettings.CreateDatabase();

            using (var cn = db.CreateConnection())
            {
                cn.Open();
                try
                {
                    libAcessoDalc = new LiberacaoAcessoMobileDalc();
                    return libAcessoDalc.ConsultaLiberacaoAcesso(db, _databaseSettings);
                }
                catch
                {
                    throw;
                }
                finally
                {
                    cn.Close();
                }
            }
        }

        public Liberacao ConsultaLiberacaoPorId(DatabaseSettings _databaseSettings, Int32 acessoLibId)
        {
            Database db = _databaseSettings.CreateDatabase();

            using (var cn = db.CreateConnection())
            {
                cn.Open();
                try
                {
                    libAcessoDalc = new LiberacaoAcessoMobileDalc();
                    // The lookup reuses the list query filtered by id and takes the first row. If
                    // no row matches, the index throws ArgumentOutOfRangeException.
                    return libAcessoDalc.ConsultaLiberacaoAcesso(db, _databaseSettings, acessoLibId: acessoLibId)[0];
                }
                catch
                {
                    throw;
                }
                finally
                {
                    cn.Close();
                }
            }
        }
        public bool AlteracaoStatus(DatabaseSettings _databaseSettings, Int32 usuarioId, Int32 acessoLibId, Int32 statusId)
        {
            Database db = _databaseSettings.CreateDatabase();

            using (var cn = db.CreateConnection())
            {
                cn.Open();
                try
                {
                    libAcessoDalc = new LiberacaoAcessoMobileDalc();
                    libAcessoDalc.AlteracaoStatus(db, _databaseSettings, usuarioId, acessoLibId, statusId);

                    // Reached only when the update raised no exception. A zero-row update throws
                    // in the Dalc instead of returning false here.
                    return true;
                }
                catch
                {
                    throw;
                }
                finally
                {
                    cn.Close();
                }
            }
        }
    }
}
