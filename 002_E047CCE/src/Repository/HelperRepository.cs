/*
 * Reads system parameters by id and writes log messages; both open their connection through
 * RepositoryBase and swallow every exception.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Linq;
using E047CCE.Repository.Interfaces;
using Dapper;

namespace E047CCE.Repository
{
    public class HelperRepository : RepositoryBase, IHelperRepository
    {
        public Dictionary<int, string> BuscaParametros(params int[] ids)
        {
            try
            {
                using (IDbConnection _conn = GetConnection())
                {
                    
                    // Dapper expands @Ids into one parameter per id, and an empty array yields no
                    // rows and an empty dictionary; any failure, including a repeated key in
                    // ToDictionary, returns null.
                    return _conn.Query(@"Select Tab_Parametro_Sistema_Id, Parametro
                                        From   Tab_Parametro_Sistema
                                        Where  Tab_Parametro_Sistema_Id In @Ids",
                                        new { Ids = ids }).ToDictionary(row => (int)row.Tab_Parametro_Sistema_Id,
                                                                        row => (string)row.Parametro);
                    
                }
            }
            catch (Exception)
            {
                return null;
            }
        }
        public void GravaLogMsg(int usuarioId, int tipoMsgId, string mensagem)
        {
            try
            {
                using (var conn = GetConnection())
                {
                    var msgs = new List<string>(5);
                    // Splits the text into 255-character chunks: length 600 gives 600/255+1 = 3
                    // chunks of 255, 255 and 90; length 510 also gives 3, the last one empty.
                    msgs.AddRange(Enumerable.Range(0, mensagem.Length / 255 + 1)
                                             .Select(i => mensagem.Substring(i * 255, Math.Min(255, mensagem.Length - i * 255))).ToList());
                    // Pads to at least five entries so msgs[0] to msgs[4] below can be indexed
                    // even for short messages.
                    for (int i = msgs.Count; i < 5; i++)
                    {
                        msgs.Add("");
                    }

                    // Only the first four chunks are stored, so at most 1020 characters reach the
                    // table; Getdate() stamps the row with the database server's time.
                    conn.Execute(@"Insert Log_Msg (Tab_Tipo_Msg_Id, Usuario_Internet_Id, Data_Log, Msg01, Msg02, Msg03, Msg04)
                                   Values (@TipoMsgId, @UsuarioId, Getdate(), @Msg01, @Msg02, @Msg03, @Msg04)
                                   ", new { UsuarioId = usuarioId, TipoMsgId = tipoMsgId, Msg01 = msgs[0], Msg02 = msgs[1], Msg03 = msgs[2], Msg04 = msgs[3], Msg05 = msgs[4] });
                }
            }
            catch (Exception)
            {

            }
        }
    }
}
