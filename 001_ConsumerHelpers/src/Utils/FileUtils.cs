/*
 * Looks up a MIME type through the "Content Type" value of the lower-cased extension's key under
 * HKEY_CLASSES_ROOT, and falls back to application/octet-stream when nothing is registered.
 */
using System;
using System.IO;
using Microsoft.Win32;
namespace ConsumerHelpers.Utils
{
    public class FileUtils
    {
        public static String GetContentType(String fileName)
        {
            String contentType = "application/octet-stream";
            String ext = Path.GetExtension(fileName).ToLower();
            using (RegistryKey rk = Registry.ClassesRoot.OpenSubKey(ext))
            {
                if (rk != null && rk.GetValue("Content Type") != null)
                {
                    contentType = rk.GetValue("Content Type").ToString();
                }
            }
            return contentType;
        }
    }
}
