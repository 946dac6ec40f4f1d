using System;
using System.Configuration;
using System.Text;
using System.Security.Cryptography;
using System.IO;

namespace ConsumerHelpers.Utils
{
    public class CustomConfig
    {
        private string configfile;
        Configuration cf;

        /// <summary>
        /// A missing or malformed file raises ConfigurationErrorsException, which is swallowed; cf
        /// then stays null and every AppSetting call returns an empty string.
        /// </summary>
        public CustomConfig(string config)
        {
            try
            {
                configfile = config;
                ExeConfigurationFileMap configFileMap = new ExeConfigurationFileMap();
                configFileMap.ExeConfigFilename = configfile;
                cf = System.Configuration.ConfigurationManager.OpenMappedExeConfiguration(configFileMap,ConfigurationUserLevel.None);

            }
            catch (ConfigurationErrorsException e)
            {

            }
        }
    

        /// <summary>
        /// An empty or absent key returns an empty string. A null key throws inside the try and
        /// also returns an empty string, because encrypted has not been set yet.
        /// </summary>
        public String AppSetting(String key)
        {
            String retv = "";
            String encrypted = "";
            try
            {
                if ((cf != null) && (key.Length > 0))
                {
                    KeyValueConfigurationElement set = cf.AppSettings.Settings[key];
                    if (set != null)
                    {
                        encrypted = set.Value;

                        byte[] ciphered = Convert.FromBase64String(encrypted);
                        string argS1 = "YOUR_PASSWORD_HERE";
                        string argS2 = "YOUR_SALT_HERE";
                        byte[] bol = GetBytes(Obfuscate(argS2));
                        // Uses the Rfc2898DeriveBytes defaults (HMAC-SHA1, 1000 iterations). The
                        // two GetBytes calls continue one output stream, so the first 32 bytes
                        // form the key and the next 16 form the IV.
                        Rfc2898DeriveBytes o = new Rfc2898DeriveBytes(Obfuscate(argS1), bol);
                        byte[] passwordBytes = o.GetBytes(32);
                        byte[] initVectorBytes = o.GetBytes(16);
                        o.Dispose();
                        byte[] textBytes = Decrypt(ciphered, passwordBytes, initVectorBytes);
                        retv = GetString(textBytes);
                        // Decrypt reports failure as an empty array, which lands here and falls
                        // back to the stored text.
                        if ((retv.Length == 0) && (encrypted.Length > 0))
                            retv = encrypted;

                    }
                }
            }

            catch (Exception e)
            {
                retv = encrypted;
            }
            return retv;
        }
        private byte[] GetBytes(string str)
        {
            byte[] bytes = new byte[str.Length * sizeof(char)];
            Buffer.BlockCopy(str.ToCharArray(), 0, bytes, 0, bytes.Length);
            return bytes;
        }

        private string GetString(byte[] bytes)
        {
            // An odd byte count makes BlockCopy throw, because the char array holds one byte
            // fewer; AppSetting's catch then returns the raw value.
            char[] chars = new char[bytes.Length / sizeof(char)];
            Buffer.BlockCopy(bytes, 0, chars, 0, bytes.Length);
            return new string(chars);
        }
        /// <summary>
        /// Mirrors each letter and digit within its range and swaps space with percent. For
        /// example, 'B' (66) becomes 90 - 66 + 65 = 89, which is 'Y', and '3' becomes '6'. Other
        /// bytes pass through, including the zero high bytes of ASCII chars, and applying the
        /// method twice restores the input.
        /// </summary>
        private string Obfuscate(string s)
        {
            byte[] bytes = GetBytes(s);
            int AInt = Convert.ToInt32('A');
            int ZInt = Convert.ToInt32('Z');
            int aInt = Convert.ToInt32('a');
            int zInt = Convert.ToInt32('z');
            int _0Int = Convert.ToInt32('0');
            int _9Int = Convert.ToInt32('9');

            for (int i = 0; i < bytes.Length; i++)
            {
                byte ch = bytes[i];
                int chInt = Convert.ToInt32(ch);
                if ((ch >= 65) && (ch <= 90))
                {
                    // A to Z
                    ch = Convert.ToByte(ZInt - chInt + AInt);
                }
                else if ((ch >= 97) && (ch <= 122))
                {
                    // a to z
                    ch = Convert.ToByte(zInt - chInt + aInt);
                }
                else if ((ch >= 48) && (ch <= 57))
                {
                    // 0 to 9
                    ch = Convert.ToByte(_9Int - chInt + _0Int);
                }
                else if (ch == 32)
                {
                    // ' ' (space)
                    ch = 37;
                }
                else if (ch == 37)
                {
                    // % (percent)
                    ch = 32;
                }
                bytes[i] = ch;
            }
            return GetString(bytes);
        }
        private byte[] Decrypt(byte[] cipherData, byte[] Key, byte[] IV)
        {
            MemoryStream ms = new MemoryStream();
            try
            {
                Rijndael alg = Rijndael.Create();
                alg.Key = Key;
                alg.IV = IV;
                CryptoStream cs = new CryptoStream(ms, alg.CreateDecryptor(), CryptoStreamMode.Write);
                cs.Write(cipherData, 0, cipherData.Length);
                // Closing the CryptoStream flushes the final block and strips padding. A wrong key
                // or corrupt data throws here, and the catch turns that into an empty result.
                cs.Close();                
            }
            catch
            {
                return new byte[0];
            }
            byte[] decryptedData = ms.ToArray();
            return decryptedData;
        }
    }
}
