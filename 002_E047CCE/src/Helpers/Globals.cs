/*
 * Process-wide settings; SetVariables has to run before a repository is built with its default
 * constructor, because RepositoryBase copies ConnectionString and ProviderName at construction
 * time.
 */
using System.Data;

namespace E047CCE.Helpers
{
    public static class Globals
    {
        public static string ConnectionString { get; set; }
        public static string ProviderName { get; set; }
        public static int UsuarioId { get; set; }
        public static IDbConnection Connection { get; set; }

        public static void SetVariables(string connectionString, string providerName, int usuarioId)
        {
            ConnectionString = connectionString;
            ProviderName = providerName;
            UsuarioId = usuarioId;
        }
    }
}
