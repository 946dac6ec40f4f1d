/*
 * Hosts a web page in a fixed-size dialog and reports how that page ended. The constructor builds
 * a form-encoded POST body from the access token and user GUID stored in the registry plus the
 * given job, then navigates the browser to the configured landing page with it. Each later
 * navigation is checked: once the URL query contains "exitcode", the code is mapped to ExitCode, a
 * jobId in the query is copied to SelectedJobId for the download and job-cancelled cases, and the
 * dialog closes. Callers read ExitCode and SelectedJobId after the dialog returns.
 */
using ConsumerHelpers;
using System;
using System.Collections.Generic;
using System.Linq;
using System.Text;
using System.Windows.Forms;
using System.Web;
using NorleZa.JALRANIXHelpers;

namespace FabCloudAccess.Dialogs
{
    public partial class frmClientServices : Form
    {
        /// <summary>
        /// Same registry key path that frmSignOn reads and writes, so the user GUID it stores there
        /// is the one posted here.
        /// </summary>
        private const String CloudRegPath = "Software\\Autodesk\\Fabrication\\Cloud Services";

        /// <summary>
        /// Values the landing page reports through the exitcode query parameter: 1, 2 and 3 map to
        /// the last three members, and any other value gives Unkown.
        /// </summary>
        public enum DialogExitCode
        {
            Unkown,
            FileToDownload,
            UserCancelled,
            JobCancelled
        }

        /// <summary>
        /// Defaults to Unkown, the first member with value 0, until a navigation carries exitcode.
        /// </summary>
        public DialogExitCode ExitCode { get; set; }
        /// <summary>
        /// Stays null unless a closing navigation with exitcode 1 or 3 carries a non-empty jobId.
        /// </summary>
        public String SelectedJobId { get; set; }

        /// <summary>
        /// Posts the stored access token and user GUID, plus the job id and name, to the configured
        /// "landingPage" URL. With a null or empty job id or name, nothing is posted.
        /// </summary>
        public frmClientServices(String jobId, String jobName)
        {
            InitializeComponent();
            if (String.IsNullOrEmpty(jobId) || String.IsNullOrEmpty(jobName))
                return;

            Uri landingPage = new Uri(ConsumerHelpers.Config.CloudConfig.AppSetting("landingPage"));
            Dictionary<String, String> lstPostValues = new Dictionary<String, String>();
            lstPostValues.Add("ads-fab-token", RegistryTokenMangerHelper.GetRegKeyValue(CloudRegPath, "AccessToken"));
            lstPostValues.Add("userGUID", RegistryTokenMangerHelper.GetRegKeyValue(CloudRegPath, "UserGUID"));
            // Only the job fields are URL-encoded here, so a name such as "A&B" is sent as "A%26B"
            // and cannot split the body; the token and GUID go in exactly as read from the
            // registry.
            lstPostValues.Add("jobId", System.Web.HttpUtility.UrlEncode(jobId));
            lstPostValues.Add("jobName", System.Web.HttpUtility.UrlEncode(jobName));

            byte[] postBytes;
            String postHeaders;
            CreatePostData(lstPostValues, out postBytes, out postHeaders);

            // Supplying post bytes makes Navigate send a POST, and "_self" loads the response into
            // this control.
            webBrowser1.Navigate(landingPage, "_self", postBytes, postHeaders);
        }

        /// <summary>
        /// Joins the pairs as key=value separated by &amp; in the dictionary's enumeration order,
        /// e.g. {jobId: 7, jobName: X} gives "jobId=7&amp;jobName=X"; values are used as given,
        /// with no encoding. An empty dictionary yields an empty body, and the header is set in
        /// every case.
        /// </summary>
        public void CreatePostData(Dictionary<String, String> lstPostValues, out byte[] postBytes, out String headers)
        {
            String postText = String.Empty;
            String key = String.Empty;
            String value = String.Empty;
            //Hack to get around the webbrowser control's limitation. To prevent the control from redircting
            //"Content Type" has to be passed as an parameter to "Navigate" and it has to be url encoded.
            //One of the way to get around it is to set the Content type in the header.
            headers = "Content-Type: application/x-www-form-urlencoded";
            if (lstPostValues.Count > 0)
            {
                int count = 0;
                foreach (KeyValuePair<String, String> postItem in lstPostValues)
                {
                    key = postItem.Key;
                    value = postItem.Value;
                    postText += key + "=" + value;
                    count++;
                    // The counter keeps a trailing & off the last pair.
                    if (count != lstPostValues.Count)
                    {
                        postText += "&";
                    }
                }
            }
            postBytes = System.Text.Encoding.UTF8.GetBytes(postText);
        }

        private void webBrowser1_Navigated(object sender, WebBrowserNavigatedEventArgs e)
        {
            Uri url = e.Url;
            bool closeForm = false;

            String queryUrl = url.Query;
            // Navigations without exitcode in the query leave the dialog open; any navigation with
            // it reaches Close below, whichever branch matches.
            if (!String.IsNullOrEmpty(queryUrl) && queryUrl.Contains("exitcode"))
            {
                // Tested in this order with substring matches, so the first code that matches
                // wins.
                if (url.Query.Contains("exitcode=1"))
                {
                    ExitCode = DialogExitCode.FileToDownload;
                    closeForm = true;
                }
                else if (url.Query.Contains("exitcode=2"))
                {
                    // closeForm stays false here, so no jobId is captured, although the form still
                    // closes.
                    ExitCode = DialogExitCode.UserCancelled;
                }
                else if (url.Query.Contains("exitcode=3"))
                {
                    ExitCode = DialogExitCode.JobCancelled;
                    closeForm = true;
                }
                else
                {
                    ExitCode = DialogExitCode.Unkown;
                }

                if (closeForm)
                {
                    if (url.Query.Contains("jobId"))
                    {
                        // ParseQueryString decodes the value, so an encoded job id comes back in
                        // plain form.
                        String jobId = HttpUtility.ParseQueryString(url.Query).Get("jobId");
                        if (!String.IsNullOrEmpty(jobId))
                        {
                            SelectedJobId = jobId;
                        }
                    }
                }

                this.Close();
            }
        }

        private void reloadItem_Click(object sender, EventArgs e)
        {
            // Completely reloads without using the browser cache.
            webBrowser1.Refresh(WebBrowserRefreshOption.Completely);
        }
    }
}
