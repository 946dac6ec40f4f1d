using System.Collections.Concurrent;
using System.Linq;
using System.Web;

using DotNetOpenAuth.OAuth.ChannelElements;
using DotNetOpenAuth.OAuth.Messages;

using ConsumerHelpers.Config;

namespace ConsumerHelpers.TokenManagers
{
    /// <summary>
    /// An enum identifiying the different token manager types that
    /// can be used with the IdentityOAuthConsumer.
    /// An "InMemoryTokenManager" stores the tokens in-memory.
    /// A "RegistryTokenManager" stores the tokens in the Windows registry.
    /// A "DatabaseTokenManager" stores the tokens in a SQL Server database.
    /// </summary>
    public enum TokenManagerType
    {
        InMemoryTokenManager = 0,
        RegistryTokenManager = 1,
        DatabaseTokenManger  = 2,
        MemcachedTokenManager = 3,
    }

    /// <summary>
    /// This interface is implemented to provide a storage manager for OAuth tokens that will be used
    /// within the IdentityOAuthConsumer class.
    /// Token managers derived from this interface will be used by the IdentityOAuthConsumer in all calls.
    /// Three methods derived from the DotNetOpenAuth interface IConsumerTokenManager need to be re-implemented
    /// in token managers that derive from this interface: InsertAuthorizedToken.  GetToken, and the second (secret)
    /// method of GetToken.
    /// The additional methods GetToken (no parameters), GetTokenSecret, insertAuthorisedTokenSecret and
    /// ExpireAccessTokenAndStoreNewAccessToken must be implemented in all token managers derived
    /// from this interface.
    /// </summary>
    public interface ITokenManager : IConsumerTokenManager, IOpenIdOAuthTokenManager
    {
        string ConsumerKey { get; set; }
        string ConsumerSecret { get; set; }
        bool isExpired { get; set; }
        string GetToken();
        string GetTokenSecret(string token);
        void insertAuthorisedTokenSecret(string token, string secret);
        void ExpireAccessTokenAndStoreNewAccessToken(string consumerKey, string expiredAccessToken, string accessToken, string accessTokenSecret);
    }
}
