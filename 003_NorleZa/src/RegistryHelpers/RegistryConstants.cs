namespace NorleZa.RegistryHelpers
{
    /// <summary>
    /// Registry Constants
    /// </summary>
    public class RegistryConstants
    {
        /// <summary>
        /// Registry location for credentials
        /// </summary>
        public const string FABRICATION_CLOUD_KEY = @"Software\Autodesk\Fabrication\Cloud Services";

        /// <summary>
        /// Key for the UserName
        /// </summary>
        public const string USER_NAME = @"UserName";

        /// <summary>
        /// Key for UserGUID
        /// </summary>
        public const string USER_GUID = @"UserGUID";

        /// <summary>
        /// Key for the Session Handle
        /// </summary>
        public const string SESSION_HANDLE = @"SessionHandle";

        /// <summary>
        /// Key for when the TokenExpires
        /// </summary>
        public const string TOKEN_EXPIRES = @"TokenExpires";

        /// <summary>
        /// Key for when the token was issued
        /// </summary>
        public const string TOKEN_ISSUED = @"TokenIssued";

        /// <summary>
        /// Key for the access token
        /// </summary>
        public const string ACCESS_TOKEN = @"AccessToken";

        /// <summary>
        /// Key for the secret provided by fabrication
        /// </summary>
        public const string SECRET = @"Secret";

        // Glue Specific Keys

        public const string GLUE_UPLOAD_PATH = @"GlueModelUploadPath";

        /// <summary>
        /// If these are stored under FABRICATION_CLOUD_KEY, ClearRegKeys on that key removes them
        /// too, because it deletes every value there.
        /// </summary>
        public const string GLUE_ACCESS_TOKEN = @"GlueAccessToken";

        /// <summary>
        /// Kept as text: UpdateRegKey writes every value as a string, and GetRegKeyValue returns an
        /// empty string when the value is absent.
        /// </summary>
        public const string GLUE_ACCESS_TOKEN_ISSUED = @"GlueAccessTokenIssued";

        public const string GLUE_ACCESS_TOKEN_EXPIRES = @"GlueAccessTokenExpires";

    }
}
