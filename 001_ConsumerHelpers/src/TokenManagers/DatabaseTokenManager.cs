/*
 * Stores OAuth tokens as rows in one relational table, reached through a DbProviderFactory that is
 * resolved when the object is built. Every operation opens its own connection in Open, builds a
 * parameterised command in Command, and runs it through Execute or Scalar. Access tokens are tied
 * to the ConsumerKey property, so it must be set before tokens are stored or read, and the row
 * with the largest issued value decides GetToken and isExpired. Storing a token deletes any row
 * with the same token first, so storing it again replaces the row.
 */
using System;
using System.Collections.Generic;
using System.Data.Common;
using ConsumerHelpers.Config;

namespace ConsumerHelpers.TokenManagers
{
    /// <summary>
    /// Keeps request and access tokens in the table oauth_tokens of the database named by the
    /// settings tokenDatabaseProvider (the assembly-qualified type name of the provider's
    /// DbProviderFactory, e.g. "Npgsql.NpgsqlFactory, Npgsql") and tokenDatabaseConnection.
    /// The table is created when missing.
    /// </summary>
    public class DatabaseTokenManager : ITokenManager
    {
        /// <summary>
        /// Taken from the provider type's public static Instance field.
        /// </summary>
        private readonly DbProviderFactory _factory;
        private readonly string _connectionString;

        public DatabaseTokenManager()
        {
            // throwOnError is true, so an unknown type name throws while the manager is being
            // constructed.
            Type factoryType = Type.GetType(CloudConfig.AppSetting("tokenDatabaseProvider"), true);
            // A provider type without a static Instance field fails here.
            _factory = (DbProviderFactory)factoryType.GetField("Instance").GetValue(null);
            _connectionString = CloudConfig.AppSetting("tokenDatabaseConnection");
            // Runs on every construction; IF NOT EXISTS makes repeated runs harmless, provided the
            // provider's SQL dialect accepts it.
            Execute("CREATE TABLE IF NOT EXISTS oauth_tokens (token VARCHAR(255) PRIMARY KEY, secret VARCHAR(255) NOT NULL, " +
                    "kind VARCHAR(16) NOT NULL, consumer_key VARCHAR(255), issued BIGINT NOT NULL, expired INT NOT NULL)");
        }

        public string ConsumerKey { get; set; }
        public string ConsumerSecret { get; set; }

        /// <summary>
        /// Whether the newest access token of this consumer is marked expired; true when it has none.
        /// </summary>
        public bool isExpired
        {
            get
            {
                // ExecuteScalar takes the first row, which is the newest because of ORDER BY
                // issued DESC.
                object expired = Scalar("SELECT expired FROM oauth_tokens WHERE kind = 'access' AND consumer_key = @consumer ORDER BY issued DESC",
                                        "@consumer", ConsumerKey);
                return expired == null || Convert.ToInt32(expired) != 0;
            }
            set
            {
                // Updates only the newest access token; when there is none, GetToken yields an
                // empty string and no row matches.
                Execute("UPDATE oauth_tokens SET expired = @expired WHERE token = @token",
                        "@expired", value ? 1 : 0, "@token", GetToken());
            }
        }

        /// <summary>
        /// The newest access token of this consumer, or an empty string.
        /// </summary>
        public string GetToken()
        {
            object token = Scalar("SELECT token FROM oauth_tokens WHERE kind = 'access' AND consumer_key = @consumer ORDER BY issued DESC",
                                  "@consumer", ConsumerKey);
            return token == null ? string.Empty : (string)token;
        }

        /// <summary>
        /// Throws KeyNotFoundException for a token the table does not hold.
        /// </summary>
        public string GetTokenSecret(string token)
        {
            object secret = Scalar("SELECT secret FROM oauth_tokens WHERE token = @token", "@token", token);
            if (secret == null)
                throw new KeyNotFoundException("Unknown token: " + token);
            return (string)secret;
        }

        public void StoreNewRequestToken(string requestToken, string requestTokenSecret)
        {
            Store(requestToken, requestTokenSecret, "request");
        }

        public void ExpireRequestTokenAndStoreNewAccessToken(string consumerKey, string requestToken, string accessToken, string accessTokenSecret)
        {
            // The request-token row is removed before the access token is written under the
            // current ConsumerKey.
            Execute("DELETE FROM oauth_tokens WHERE token = @token", "@token", requestToken);
            Store(accessToken, accessTokenSecret, "access");
        }

        public void insertAuthorisedTokenSecret(string token, string secret)
        {
            Store(token, secret, "access");
        }

        public void ExpireAccessTokenAndStoreNewAccessToken(string consumerKey, string expiredAccessToken, string accessToken, string accessTokenSecret)
        {
            Execute("DELETE FROM oauth_tokens WHERE token = @token", "@token", expiredAccessToken);
            Store(accessToken, accessTokenSecret, "access");
        }

        private void Store(string token, string secret, string kind)
        {
            Execute("DELETE FROM oauth_tokens WHERE token = @token", "@token", token);
            // issued holds UtcNow ticks (100 ns units), so a later store sorts newer, and expired
            // starts at 0.
            Execute("INSERT INTO oauth_tokens (token, secret, kind, consumer_key, issued, expired) VALUES (@token, @secret, @kind, @consumer, @issued, 0)",
                    "@token", token, "@secret", secret, "@kind", kind, "@consumer", ConsumerKey, "@issued", DateTime.UtcNow.Ticks);
        }

        private void Execute(string sql, params object[] parameters)
        {
            // The connection and command are disposed after each statement, so no connection is
            // held between calls.
            using (DbConnection connection = Open())
            using (DbCommand command = Command(connection, sql, parameters))
                command.ExecuteNonQuery();
        }

        /// <summary>
        /// The first column of the first row, or null when there is no row.
        /// </summary>
        private object Scalar(string sql, params object[] parameters)
        {
            using (DbConnection connection = Open())
            using (DbCommand command = Command(connection, sql, parameters))
            {
                object value = command.ExecuteScalar();
                // ExecuteScalar gives null for no rows and DBNull for a NULL column, and both
                // become null here.
                return value == DBNull.Value ? null : value;
            }
        }

        private DbConnection Open()
        {
            DbConnection connection = _factory.CreateConnection();
            connection.ConnectionString = _connectionString;
            connection.Open();
            return connection;
        }

        /// <summary>
        /// parameters are name, value pairs.
        /// </summary>
        private static DbCommand Command(DbConnection connection, string sql, object[] parameters)
        {
            DbCommand command = connection.CreateCommand();
            command.CommandText = sql;
            // Pairs are read two at a time: ("@token", "abc") yields one parameter, and an odd
            // count throws IndexOutOfRangeException.
            for (int i = 0; i < parameters.Length; i += 2)
            {
                DbParameter parameter = command.CreateParameter();
                parameter.ParameterName = (string)parameters[i];
                // A null value is sent as DBNull so that the provider writes SQL NULL.
                parameter.Value = parameters[i + 1] ?? DBNull.Value;
                command.Parameters.Add(parameter);
            }
            return command;
        }
    }
}
