using Microsoft.Win32;
using System;
using System.Security.Permissions;

namespace NorleZa.JALRANIXHelpers
{
    /// <summary>
    /// This class updates registry keys for Token Manager team if NO ETFX installation is found
    /// </summary>
    public static class RegistryTokenMangerHelper
    {
        /// <summary>
        /// Update the registry for the token manager team in case
        /// ETFX is not installed
        /// </summary>
        /// <param name="key"></param>
        /// <param name="valueName"></param>
        /// <param name="value"></param>
        public static void UpdateRegKey(string key, string valueName, string value)
        {
            // Opens the key under HKEY_CURRENT_USER for writing, creating it when it is missing.
            using (RegistryKey currentUserKey = Registry.CurrentUser.CreateSubKey(key, RegistryKeyPermissionCheck.ReadWriteSubTree))
                currentUserKey.SetValue(valueName, value, RegistryValueKind.String);
        }

        /// <summary>
        /// Value retrieval against the registry
        /// </summary>
        /// <param name="key"></param>
        /// <param name="valueName"></param>
        /// <returns></returns>
        public static string GetRegKeyValue(string key, string valueName)
        {
            using (RegistryKey currentUserKey = Registry.CurrentUser.OpenSubKey(key, RegistryKeyPermissionCheck.ReadWriteSubTree))
            try
            {
                // A missing key and a missing value both end up here as a null dereference. Either
                // one gives an empty string instead of an exception.
                return currentUserKey.GetValue(valueName).ToString();
            }
            catch (NullReferenceException)
            {
                return string.Empty;
            }
        }

        /// <summary>
        /// Clear out all of the registry keys
        /// </summary>
        /// <param name="key"></param>
        /// <returns></returns>
        public static bool ClearRegKeys(string key)
        {
            try
            {
                using (RegistryKey currentUserKey = Registry.CurrentUser.OpenSubKey(key, RegistryKeyPermissionCheck.ReadWriteSubTree))
                {
                    // Only values directly under this key are deleted. Subkeys and their values are
                    // kept.
                    string[] nameValues = currentUserKey.GetValueNames();
                    foreach (string nameVal in nameValues)
                    {
                        currentUserKey.DeleteValue(nameVal);
                    }
                    return true;
                }
            }
            catch (Exception)
            {
                // Any failure, including a missing key, returns false. Values deleted before the
                // failure stay deleted.
                return false;
            }
        }
    }
}
