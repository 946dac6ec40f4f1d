// Stand-in for the DotNetOpenAuth library (not served by the package registry here): only the members the parts call.
using System;
using System.Collections.Generic;
using DotNetOpenAuth.OpenId.ChannelElements;
using DotNetOpenAuth.OpenId.Messages;

namespace DotNetOpenAuth.OpenId.Messages
{
    public interface IOpenIdMessageExtension
    {
        string TypeUri { get; }
    }

    public interface IProtocolMessageWithExtensions
    {
        IList<IOpenIdMessageExtension> Extensions { get; }
    }
}

namespace DotNetOpenAuth.OpenId.ChannelElements
{
    /// <summary>Turns the data sent under a type URI into an extension, or gives null.</summary>
    public interface IOpenIdExtensionFactory
    {
        IOpenIdMessageExtension Create(string typeUri, IDictionary<string, string> data, IProtocolMessageWithExtensions baseMessage, bool isProviderRole);
    }

    /// <summary>The factories of one party, asked in turn for each incoming extension.</summary>
    public class ExtensionFactoryList : List<IOpenIdExtensionFactory>
    {
        public IOpenIdMessageExtension Create(string typeUri, IDictionary<string, string> data, IProtocolMessageWithExtensions baseMessage, bool isProviderRole)
        {
            foreach (var factory in this)
            {
                var extension = factory.Create(typeUri, data, baseMessage, isProviderRole);
                if (extension != null) return extension;
            }
            return null;
        }
    }
}

namespace DotNetOpenAuth.OpenId.Extensions
{
    public abstract class ExtensionBase : IOpenIdMessageExtension
    {
        protected ExtensionBase(Version version, string typeUri, IEnumerable<string> additionalSupportedTypeUris)
        {
            Version = version;
            TypeUri = typeUri;
            AdditionalSupportedTypeUris = additionalSupportedTypeUris;
        }

        public Version Version { get; private set; }
        public string TypeUri { get; private set; }
        public IEnumerable<string> AdditionalSupportedTypeUris { get; private set; }
    }
}

namespace DotNetOpenAuth.OpenId.RelyingParty
{
    public class OpenIdRelyingParty
    {
        public OpenIdRelyingParty()
        {
            ExtensionFactories = new ExtensionFactoryList();
        }

        public ExtensionFactoryList ExtensionFactories { get; private set; }
    }

    public interface IAuthenticationResponse
    {
    }
}

namespace DotNetOpenAuth.OpenId.Provider
{
    public class OpenIdProvider
    {
        public OpenIdProvider()
        {
            ExtensionFactories = new ExtensionFactoryList();
        }

        public ExtensionFactoryList ExtensionFactories { get; private set; }
    }
}
