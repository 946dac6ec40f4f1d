/*
 * Maps a TokenManagerType value to a new ITokenManager instance, so each call creates a fresh
 * object. Any value not matched by a case falls back to the in-memory manager.
 */
namespace ConsumerHelpers.TokenManagers
{
    public class TokenManagerFactory
    {
        public static ITokenManager GetTokenManager(TokenManagerType type)
        {
            switch (type)
            {
                case (TokenManagerType.InMemoryTokenManager):
                    return new InMemoryTokenManager();
                case (TokenManagerType.RegistryTokenManager):
                    return new RegistryTokenManager();
                case (TokenManagerType.DatabaseTokenManger):
                    return new DatabaseTokenManager();
                default:
                    return new InMemoryTokenManager();
            }
        }
    }
}
