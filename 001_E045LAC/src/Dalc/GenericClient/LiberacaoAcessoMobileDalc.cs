/*
 * Calls the module's stored procedures and maps their results. The list query always sends three
 * integer filters, using 0 for any that is omitted, and builds one Liberacao per row, reading each
 * column only when it is not null. The status update sends id, status and user, and throws when no
 * row changes.
 */
using E045LAC.BusinessEntity;
using Microsoft.Practices.EnterpriseLibrary.Data;
using Mimenia.Common;
using System;
using System.Collections.Generic;
using System.Data;
using System.Data.Common;

namespace E045LAC.Dalc.GenericClient
{
    public class LiberacaoAcessoMobileDalc
    {
        /// <summary>
        /// All three filters are optional. For example, ConsultaLiberacaoPorId passes only
        /// acessoLibId, so user and device go as 0. Every column named below must exist in the
        /// result, since GetOrdinal throws for an unknown name.
        /// </summary>
        public List<Liberacao> ConsultaLiberacaoAcesso(Database db, DatabaseSettings _databaseSettings, int? acessoLibId = null, int? usuarioId = null, int? dispositivoId = null)
        {
            List<Liberacao> listaLib = null;

            // Sets the shared static settings used by ParametroHelper before the procedure runs.
            ParametroHelper.DatabaseSettings = _databaseSettings;

            String nomeSp = "SP_045_CON_LISTA_LIB_ACESSO02";

            DbCommand cmd = db.GetStoredProcCommand(nomeSp);

            db.AddInParameter(cmd, "In_Acesso_Lib_Id", DbType.Int32, DBHelper.Null(acessoLibId ?? 0));
            db.AddInParameter(cmd, "In_Usuario_Id", DbType.Int32, DBHelper.Null(usuarioId ?? 0));
            db.AddInParameter(cmd, "In_Dispositivo_Movel_Id", DbType.Int32, DBHelper.Null(dispositivoId ?? 0));

            using (IDataReader reader = db.ExecuteReader(cmd))
            {
                // The list is created once the reader opens, so a query with no rows yields an
                // empty list rather than null.
                listaLib = new List<Liberacao>();

                while (reader.Read())
                {
                    Liberacao liberacao = new Liberacao();

                    // A null column leaves the value from the Liberacao constructor: 0 for
                    // numbers, null for strings, and the prebuilt empty nested objects.
                    if (!reader.IsDBNull(reader.GetOrdinal("Acesso_Lib_Id")))
                    {
                        liberacao.Id = DBHelper.ToInt32(reader["Acesso_Lib_Id"]);
                    }

                    if (!reader.IsDBNull(reader.GetOrdinal("Tab_Status_Id")))
                    {
                        liberacao.Status = DBHelper.ToInt32(reader["Tab_Status_Id"]);
                    }

                    if (!reader.IsDBNull(reader.GetOrdinal("IMEI")))
                    {
                        liberacao.IMEI = DBHelper.ToString(reader["IMEI"]);
                    }

                    if (!reader.IsDBNull(reader.GetOrdinal("Modelo")))
                    {
                        // A non-null value replaces the whole nested object, so its other fields
                        // stay null.
                        liberacao.Dispositivo = new Dispositivo
                        {
                            Modelo = DBHelper.ToString(reader["Modelo"])
                        };
                    }

                    if (!reader.IsDBNull(reader.GetOrdinal("Usu_Nome")))
                    {
                        liberacao.Usuario = new Usuario
                        {
                            Nome = DBHelper.ToString(reader["Usu_Nome"]),
                        };
                    }

                    if (!reader.IsDBNull(reader.GetOrdinal("Mot_Nome_Fantasia")))
                    {
                        liberacao.Motorista = new Pessoa
                        {
                            NomeFantasia = DBHelper.ToString(reader["Mot_Nome_Fantasia"])
                        };
                    }

                    if (!reader.IsDBNull(reader.GetOrdinal("For_Nome_Fantasia")))
                    {
                        liberacao.Fornecedor = new Pessoa()
                        {
                            NomeFantasia = DBHelper.ToString(reader["For_Nome_Fantasia"])
                        };
                    }

                    if (!reader.IsDBNull(reader.GetOrdinal("EMP_NOME_FANTASIA")))
                    {
                        liberacao.EmpNomeEmpresa = DBHelper.ToString(reader["EMP_NOME_FANTASIA"]);
                    }

                    listaLib.Add(liberacao);
                }
            }
            return listaLib;
        }

        public void AlteracaoStatus(Database db, DatabaseSettings _databaseSettings, int usuarioId, int acessoLibId, int statusId)
        {
            String nameSP = "SP_045_ALT_ACESSO_LIB";

            DbCommand cmd = db.GetStoredProcCommand(nameSP);

            db.AddInParameter(cmd, "In_Acesso_Lib_Id", DbType.Int32, DBHelper.Null(acessoLibId));
            db.AddInParameter(cmd, "In_Status_Id", DbType.Int32, DBHelper.Null(statusId));
            db.AddInParameter(cmd, "In_Usuario_Id", DbType.Int32, DBHelper.Null(usuarioId));

            // ExecuteNonQuery returns the affected row count. Zero or a negative value, as when
            // row counting is turned off, becomes an exception that the business layer reports as
            // a failed status change.
            if (db.ExecuteNonQuery(cmd) <= 0) throw new Exception("Nenhum registro afetado.");
        }
    }
}
