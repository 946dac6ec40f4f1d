/*
 * Describes the OAuth 1.0 service provider. Its three endpoint URLs and the protocol version come
 * from CloudConfig settings, read once in static field initialisers. Each instance wraps them in a
 * ServiceProviderDescription that signs with HMAC-SHA1. The derived consumers in this library pass
 * ServiceDescription to DotNetOpenAuth's DesktopConsumer or WebConsumer.
 */
using System;
using ConsumerHelpers.Config;
using DotNetOpenAuth.Messaging;
using DotNetOpenAuth.OAuth;
using DotNetOpenAuth.OAuth.ChannelElements;

namespace ConsumerHelpers.Identity
{
    public class IdentityOAuthConsumer
    {
        

        /// <summary>
        /// OAuth 1.0a endpoint paths on the service provider.
        /// </summary>
        private static readonly bool UseVersion10A = Convert.ToBoolean(CloudConfig.AppSetting("identityOAuthUseVersion10a"));

        /// <summary>
        /// Read when the type is initialised, so CloudConfigHelper.configPath has to be set before
        /// then; an absent setting leaves the URL null.
        /// </summary>
        private static readonly string RequestTokenStr =
                CloudConfig.AppSetting("identityOAuthRequestTokenURL");
        private static readonly string UserAuthStr =
                CloudConfig.AppSetting("identityOAuthAuthorizeUserURL");
        private static readonly string AccessTokenStr =
                CloudConfig.AppSetting("identityOAuthAccessTokenURL");

        /// <summary>
        /// Built by the base constructor, which runs before derived constructors, so it is ready
        /// when they create their consumers.
        /// </summary>
        public readonly ServiceProviderDescription ServiceDescription;

        public IdentityOAuthConsumer()
        {
            // Token requests and the access exchange use POST and user authorisation uses GET,
            // with each accepting the Authorization header. The version is V10a only when
            // identityOAuthUseVersion10a is "true"; a missing key converts to false, giving V10.
            ServiceDescription = new ServiceProviderDescription
                                {
                                    RequestTokenEndpoint =
                                            new MessageReceivingEndpoint(
                                                RequestTokenStr,
                                                HttpDeliveryMethods.PostRequest |
                                                HttpDeliveryMethods.AuthorizationHeaderRequest),
                                    UserAuthorizationEndpoint =
                                            new MessageReceivingEndpoint(
                                                UserAuthStr,
                                                HttpDeliveryMethods.GetRequest |
                                                HttpDeliveryMethods.AuthorizationHeaderRequest),
                                    AccessTokenEndpoint =
                                            new MessageReceivingEndpoint(
                                                AccessTokenStr,
                                                HttpDeliveryMethods.PostRequest |
                                                HttpDeliveryMethods.AuthorizationHeaderRequest),
                                    TamperProtectionElements = new[] { new HmacSha1SigningBindingElement() },
                                    ProtocolVersion = UseVersion10A ? ProtocolVersion.V10a : ProtocolVersion.V10,
                                };
        }
    }
}
