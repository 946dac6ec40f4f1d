/*
 * Builds site-relative URLs of PNG icons for file types, in the form
 * /Content/images/fileIcons/{icon type in lower case}/{extension}.png. One overload works from the
 * extension alone. The other also maps the URL to a disk path and substitutes the misc icon when
 * no such file exists, remembering each answer in a process-wide cache.
 */
using System;
using System.Web;
using System.IO;
using System.Collections.Generic;
using System.Collections.Concurrent;

namespace ConsumerHelpers.Utils
{
  
    public static class FileTypeIcons
    {
        public static readonly string NoFileIcon = "misc";

        /// <summary>
        /// Cache of file existence checks, kept for the life of the process and shared across
        /// requests, so it is a concurrent dictionary.
        /// </summary>
        static ConcurrentDictionary<string, bool> _pathIsToValidFile = new ConcurrentDictionary<string, bool>();

        /// <summary>
        /// Only the text after the last dot counts, so "Report.Final.PDF" gives "pdf". A name with
        /// no dot gets the misc icon, and this overload never checks that the icon exists.
        /// </summary>
        public static string GetUrlForFileTypeIcon(string fileNameWithExtension, FileIconType iconType)
        {
            if (fileNameWithExtension.IndexOf('.') < 0)
            {
                // default to misc if there's no file extension
                return _GetPathToIcon(NoFileIcon, iconType);
            }

            string fileExtension =
                fileNameWithExtension.Substring(fileNameWithExtension.LastIndexOf('.') + 1);

            return _GetPathToIcon(fileExtension.ToLower(), iconType);
        }

        public static string GetUrlForFileTypeIcon(
            HttpContextBase context,
            string fileNameWithExtension,
            FileIconType iconType)
        {
            // This overload has no dot check: with no dot, LastIndexOf is -1, so the whole
            // lower-cased name is taken as the extension and the existence check decides whether
            // misc replaces it.
            string fileExtension =
                fileNameWithExtension.Substring(fileNameWithExtension.LastIndexOf('.') + 1);

            string pathToIcon = _GetPathToIcon(fileExtension.ToLower(), iconType);

            // validate that we don't return a file that doesn't exist
            if (!_IsValidPath(context, pathToIcon))
            {
                pathToIcon = _GetPathToIcon(NoFileIcon, iconType);
            }

            return pathToIcon;
        }

        /// <summary>
        /// Keyed by virtual path. Every result, false included, is kept for the life of the
        /// process, so an icon file added later is not seen until restart. Two requests racing on
        /// one path both check the disk and store the same answer.
        /// </summary>
        private static bool _IsValidPath(HttpContextBase context, string path)
        {
            bool pathIsValid;
            if (_pathIsToValidFile.TryGetValue(path, out pathIsValid)) {
                // we've already seen this file name
                return pathIsValid;
            }

            string pathToIcon = _GetPhysicalPathToIcon(context, path);

            pathIsValid = File.Exists(pathToIcon);
            _pathIsToValidFile[path] = pathIsValid;
            return pathIsValid;
        }

        private static string _GetPathToIcon(string iconName, FileIconType iconType)
        {
            return "/Content/images/fileIcons/" + iconType.ToString().ToLower() + "/" + iconName + ".png";
        }

        private static string _GetServerUrl(HttpContextBase context)
        {
            return string.Format("{0}://{1}:{2}",
                context.Request.Url.Scheme,
                context.Request.Url.Host,
                context.Request.Url.Port);
        }

        private static string _GetPhysicalPathToIcon(HttpContextBase context, string iconPath)
        {
            return context.Server.MapPath(iconPath);
        }
    }
}
