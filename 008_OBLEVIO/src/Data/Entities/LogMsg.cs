/*
 * One log row: a message type id, a user id, a timestamp and five text fields that DatabaseLog
 * fills and LogMsgDAO inserts.
 */
using System;
namespace OBLEVIO.Data.Entities
{
    public   class LogMsg 
    {
        public int TabTipoMsgId { get; set; }
        public int UsuarioInternetId { get; set; }
        public DateTime DataLog { get; set; }
        public string Msg01 { get; set; }
        public string Msg02 { get; set; }
        public string Msg03 { get; set; }
        public string Msg04 { get; set; }
        public string Msg05 { get; set; }

    }
}
