/*
 * Defines a custom OpenID extension with one Mode message part, plus the factory DotNetOpenAuth
 * consults when it parses messages. Register adds the factory to a relying party or a provider.
 * After that, Create returns an empty RegisterRequest for messages declaring this type URI and
 * null for any other URI, so other factories can handle those.
 */
using System;
using ConsumerHelpers.Utils;
using DotNetOpenAuth.Messaging;
using DotNetOpenAuth.OpenId.ChannelElements;
using DotNetOpenAuth.OpenId.Extensions;
using DotNetOpenAuth.OpenId.Messages;
using DotNetOpenAuth.OpenId.Provider;
using DotNetOpenAuth.OpenId.RelyingParty;

namespace ConsumerHelpers.OpenId.Extensions
{
    [Serializable]
    public class RegisterRequest: ExtensionBase
    {
        /// <summary>
        /// Passes version 1.0, the type URI and no additional type URIs to ExtensionBase.
        /// </summary>
        public RegisterRequest() : base(RegisterRequestFactory.Version, RegisterRequestFactory.CustomExtensionTypeUri, new string[0])
        {
        }

        /// <summary>
        /// Gets/set the register mode
        /// </summary>
        [MessagePart]
        public string Mode { get; set; }
    }

    public class RegisterRequestFactory:IOpenIdExtensionFactory
    {
        internal static readonly Version Version = new Version(1, 0);
        /// <summary>
        /// Matched by exact, case-sensitive string equality in Create.
        /// </summary>
        internal const string CustomExtensionTypeUri = "http://autodesk.com/openid/ext/register/1.0";       

        /// <summary>
        /// Add to relying party
        /// </summary>
        /// <param name="relyingParty"></param>
        public static void Register(OpenIdRelyingParty relyingParty)
        {
            // Each call adds another factory instance, so calling it twice registers two
            // factories.
            if (relyingParty == null) throw new ArgumentNullException("relyingParty");
            relyingParty.ExtensionFactories.Add(new RegisterRequestFactory());
        }

        /// <summary>
        /// Add to provider
        /// </summary>
        /// <param name="provider"></param>
        public static void Register(OpenIdProvider provider)
        {
            if (provider == null) throw new ArgumentNullException("provider");
            provider.ExtensionFactories.Add(new RegisterRequestFactory());
        }

        public IOpenIdMessageExtension Create(string typeUri, System.Collections.Generic.IDictionary<string, string> data, IProtocolMessageWithExtensions baseMessage, bool isProviderRole)
        {
            // The data dictionary is not read here; the returned instance starts with Mode unset.
            if (typeUri == CustomExtensionTypeUri) return new RegisterRequest();
            return null;
        }
    }
}
