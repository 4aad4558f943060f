/*
 * Thin Dapper wrappers that each open a new connection through RepositoryBase.Connection, run one
 * SQL text and dispose the connection before returning. The overloads differ only in how
 * parameters reach Dapper: none, a single id, any parameter object, or a list of ids. Any SET
 * options string given to the constructor is run by Connection each time it opens, so it applies
 * to every call made here.
 */
using System.Collections.Generic;
using System.Data;
using Dapper;

namespace OBLEVIO.Data.Repository
{
    internal class GenericDAO : RepositoryBase
    {
        public GenericDAO(string connectionString, string setOptions = null)
        {
            _connectionString = connectionString;
            _setOptions = setOptions;
        }


        public T ExecuteScalar<T>(string sqlCommand) 
        {
            using (var conection = Connection)
            {
                return conection.ExecuteScalar<T>(sqlCommand, commandType: CommandType.Text);
            }
        }
        /// <summary>
        /// The value is bound as a parameter named id, so the SQL must refer to that name.
        /// </summary>
        public T ExecuteScalar<T>(string sqlCommand, int id)
        {
            using (var conection = Connection)
            {
                return conection.ExecuteScalar<T>(sqlCommand, new { id });
            }
        }

        public T ExecuteScalar<T>(string sqlCommand, object param)
        {
            using (var conection = Connection)
            {
                return conection.ExecuteScalar<T>(sqlCommand, param);
            }
        }
        /// <summary>
        /// Dapper buffers the rows by default, so the returned sequence can still be read after the
        /// using block has closed the connection.
        /// </summary>
        public IEnumerable<dynamic> Query(string sqlCommand, object param)
        {
            using (var conection = Connection)
            {
                return conection.Query(sqlCommand, param);
            }
        }

        public IEnumerable<T> Query<T>(string sqlCommand)
        {
            using (var conection = Connection)
            {
                return conection.Query<T>(sqlCommand, commandType: CommandType.Text);
            }
        }

        /// <summary>
        /// When the query returns no rows this yields default(T), for example null or 0, rather
        /// than throwing.
        /// </summary>
        public T QueryFirst<T>(string sqlCommand)
        {
            using (var conection = Connection)
            {
                return conection.QueryFirstOrDefault<T>(sqlCommand, commandType: CommandType.Text);
            }
        }
        public dynamic QueryFirst(string sqlCommand)
        {
            using (var conection = Connection)
            {
                return conection.QueryFirstOrDefault(sqlCommand, commandType: CommandType.Text);
            }
        }
        public IEnumerable<dynamic> Query(string sqlCommand)
        {
            using (var conection = Connection)
            {
                return conection.Query(sqlCommand, commandType: CommandType.Text);
            }
        }
        /// <summary>
        /// Dapper expands the ids list into one parameter per element, so the SQL can use it in an
        /// IN clause.
        /// </summary>
        public IEnumerable<T> Query<T>(string sqlCommand, IEnumerable<int> ids)
        {
            using (var conection = Connection)
            {
                return conection.Query<T>(sqlCommand, new { ids }, commandType: CommandType.Text);
            }
        }

    }
}
