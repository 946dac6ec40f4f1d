using System;
using System.Runtime.CompilerServices;
using ConsumerHelpers.Config;

namespace System.Runtime.CompilerServices
{
    [AttributeUsage(AttributeTargets.Method)]
    internal sealed class ModuleInitializerAttribute : Attribute { }
}

namespace ConsumerHelpers.Tests
{
    /// <summary>Points CloudConfig at the FabCloud.config copied beside the tests before any test runs
    /// (NorleZa.Tests compiles this file too).</summary>
    internal static class Settings
    {
        [ModuleInitializer]
        internal static void Use()
        {
            CloudConfigHelper.configPath = AppDomain.CurrentDomain.BaseDirectory;
        }
    }
}
