/*
 * Writes one LogMsg as a new row of Log_Msg on a freshly opened connection.
 */
using System;
using System.Data;
using Dapper;
using OBLEVIO.Data.Entities;


namespace OBLEVIO.Data.Repository
{
    public class LogMsgDAO:RepositoryBase
    {
        public LogMsgDAO(string connectionString)
        {
            _connectionString = connectionString;
        }

  

        public  void Insert(LogMsg log)
        {
            using (var conection = Connection)
            {
                // The ?Name? markers are Dapper pseudo-positional parameters, filled from the
                // LogMsg properties of the same names in the order they appear.
                conection.Execute(
                "Insert Log_Msg (Tab_Tipo_Msg_Id, Usuario_Internet_Id, Data_Log, Msg01, Msg02, Msg03, Msg04, Msg05)" + Environment.NewLine +
                "Values (?TabTipoMsgId?, ?UsuarioInternetId?, ?DataLog?, ?Msg01?, ?Msg02?, ?Msg03?, ?Msg04?, ?Msg05?)"
            , log, commandType: CommandType.Text);
            }
        }




    }
}
