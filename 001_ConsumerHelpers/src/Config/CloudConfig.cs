/*
 * Reads app settings from one source picked once, when CloudConfig is first used: CustomConfig
 * over FabCloud.config in CloudConfigHelper.configPath if that file exists, otherwise
 * ConfigurationManager.AppSettings, which is also used when the path is empty.
 */
using System.Configuration;
using System.IO;
using ConsumerHelpers.Utils;

namespace ConsumerHelpers.Config
{
    public static class CloudConfig
    {

        private static readonly CustomConfig CConfig;
        /// <summary>
        /// Set only by the static constructor; true means CConfig stays null and AppSetting reads
        /// ConfigurationManager instead.
        /// </summary>
        private static readonly bool isNonCustom = false;

        public static string AppSetting(string key)
        {
            string value = string.Empty;
            if (!isNonCustom)
            {
                value = CConfig.AppSetting(key);
            }
            else
            {
                value = ConfigurationManager.AppSettings[key];
            }
            return value;
        }

        static CloudConfig()
        {
            if (!string.IsNullOrEmpty(CloudConfigHelper.configPath))
            {
                var configFileName = CloudConfigHelper.configPath + "/FabCloud.config";
                if (File.Exists(configFileName))
                {
                    CConfig = new CustomConfig(configFileName);
                }
                else
                {
                    isNonCustom = true;
                }
            }
            else
            {
                isNonCustom = true;
            }
        }
    }
    
    public static class CloudConfigHelper
    {
        /// <summary>
        /// Must be assigned before CloudConfig is first used, because the static constructor reads
        /// it a single time.
        /// </summary>
        public static string configPath = string.Empty;
    }
}
