/*
 * Runs an OAuth sign-in inside an embedded browser and records the resulting identity. On Load the
 * form gets the authorization URL from the storage consumer: for OAuth 1.0a directly on the UI
 * thread, otherwise on a background worker that hands the URL to the browser through Invoke. Each
 * completed navigation is inspected, and a URL containing "Allow" ends the flow. When the
 * consumer's token is expired, the request token is exchanged and the user details are saved to
 * the registry; otherwise they are loaded from it. IsLoggedIn is then set and the form closes,
 * while other pages resize the window for registration, password recovery or the standard layout.
 */
using System;
using System.ComponentModel;
using System.Collections.ObjectModel;
using System.Windows.Forms;
using ConsumerHelpers;
using DotNetOpenAuth.OAuth.Messages;
using FabCloudAccess.Properties;
using System.Reflection;
using System.Net.Http;
using Newtonsoft.Json;
using ConsumerHelpers.Storage.Response;
using ConsumerHelpers.Storage;
using ConsumerHelpers.Config;
using NorleZa.JALRANIXHelpers;

namespace FabCloudAccess.Dialogs
{
    public partial class frmSignOn : Form
    {
        /// <summary>
        /// Same registry key path as frmClientServices, which reads the AccessToken and UserGUID
        /// values from it.
        /// </summary>
        private const string CloudRegPath = "Software\\Autodesk\\Fabrication\\Cloud Services";

        private string _nitrogenAccessToken = string.Empty;
        private string _nitrogenAccessTokenSecret = string.Empty;
        /// <summary>
        /// A named delegate is needed because the built-in Func types cannot declare an out
        /// parameter.
        /// </summary>
        internal delegate Uri FetchUri(out string requestToken);

        private string _userName = string.Empty;
        private string _userGuid = string.Empty;
        private string _sessionHandle = string.Empty;
        private string _authorisationExpires = string.Empty;
        private string _expires = string.Empty;
        private DesktopStorageConsumer _storageConsumer;
        /// <summary>
        /// Outer size captured in Load, before any resizing, so ResizeNormal can restore it.
        /// </summary>
        private int _formStandardWidth;
        private int _formStandardHeight;
        public bool IsLoggedIn { get; set; }
        public String MyServiceId = "@default";
        public String User = "@me";
        public ObservableCollection<StorageItem> StorageItemCollection { get; set; }
        private BackgroundWorker _processWorker;

        private Uri _oxygenInitialURL;
        /// <summary>
        /// Set by the authorization request and consumed by ProcessUserAuthorization in
        /// webBrowser1_Navigated, so that request must have completed before the Allow page is
        /// handled.
        /// </summary>
        private string requestToken;

        public frmSignOn(DesktopStorageConsumer storageConsumer)
        {
            IsLoggedIn = false;
            _storageConsumer = storageConsumer;
            _processWorker = new BackgroundWorker();
            _processWorker.RunWorkerCompleted += _processWorker_RunWorkerCompleted;
            _processWorker.DoWork += _processWorker_DoWork;
            _oxygenInitialURL = null;
            InitializeComponent();
        }

        /// <summary>
        /// Runs on a worker thread so the authorization request does not block the UI. The browser
        /// may only be touched from its own thread, hence Invoke, which waits until the UI thread
        /// has set the URL. An exception thrown here is delivered as e.Error to RunWorkerCompleted.
        /// </summary>
        void _processWorker_DoWork(object sender, DoWorkEventArgs e)
        {
           _oxygenInitialURL = _storageConsumer.RequestUserAuthorization(null, out requestToken);
           this.Invoke(new MethodInvoker(() => 
            {
                webBrowser1.Url = _oxygenInitialURL;
                webBrowser1.Visible = true;
            }));
        }

        /// <summary>
        /// Raised on the thread that started the worker, which is the UI thread when started from
        /// Load, so progressBox is used directly. A failed authorization request is shown to the user.
        /// </summary>
        void _processWorker_RunWorkerCompleted(object sender, RunWorkerCompletedEventArgs e)
        {
            progressBox.Hide();
            if (e.Error != null)
                MessageBox.Show(e.Error.Message, "Sign in failed", MessageBoxButtons.OK, MessageBoxIcon.Error);
        }


        private void AskUserToLogin()
        {
            webBrowser1.Visible = true;
            MessageBox.Show("You need to login to authorize this application to access your Cloud Storage.");
        }

        private bool? AuthorizeRequestV10()
        {
            // Returns true as soon as the worker starts, and the URL arrives later through the
            // worker. RunWorkerAsync throws if the worker is still busy, so this runs once per
            // attempt.
            _processWorker.RunWorkerAsync();
            return true;
        }


        /// <summary>
        /// Same request as the worker makes, but synchronous on the calling thread; Load uses it
        /// for OAuth 1.0a.
        /// </summary>
        public void AuthorizeOAuthVerificationCode()
        {
            FetchUri fetcher = (out string token) =>
            {
                return _storageConsumer.RequestUserAuthorization(null, out token);
            };

            webBrowser1.Url = fetcher(out requestToken);
            webBrowser1.Visible = true;
        }

        private void webBrowser1_Navigated(object sender, WebBrowserNavigatedEventArgs e)
        {
            this.Cursor = System.Windows.Forms.Cursors.Arrow;
            // A URL containing Allow, matched case-sensitively anywhere in the absolute URI, marks
            // the end of the provider's flow.
            if (webBrowser1.Url.AbsoluteUri.IndexOf("Allow") > -1)
            {
                // For OAuth 1.0a nothing is exchanged here, and the form stays open on that page.
                if (_storageConsumer.ServiceDescription.ProtocolVersion == DotNetOpenAuth.OAuth.ProtocolVersion.V10a)
                {
                    return;
                }
                //Check to see if the current token is expired. 
                //If it is then the user has just logged and we need to re-verify the token
                if (_storageConsumer.isTokenExpired)
                {
                    // A null verifier completes the exchange using only the request token obtained
                    // when the flow started.
                    AuthorizedTokenResponse response = _storageConsumer.ProcessUserAuthorization(requestToken, null);
                    _nitrogenAccessToken = response.AccessToken;
                    _nitrogenAccessTokenSecret = _storageConsumer.getTokenSecret(_nitrogenAccessToken);

                    // Identity and expiry values come from extra fields of the token response; the
                    // authorization expiry is kept in memory and not written below.
                    _userName = response.ExtraData["x_oauth_user_name"];
                    _userGuid = response.ExtraData["x_oauth_user_guid"];
                    _sessionHandle = response.ExtraData["oauth_session_handle"];
                    _authorisationExpires = response.ExtraData["oauth_authorization_expires_in"];
                    _expires = response.ExtraData["oauth_expires_in"];

                    RegistryTokenMangerHelper.UpdateRegKey(CloudRegPath, "UserName", _userName);
                    RegistryTokenMangerHelper.UpdateRegKey(CloudRegPath, "UserGUID", _userGuid);
                    RegistryTokenMangerHelper.UpdateRegKey(CloudRegPath, "SessionHandle", _sessionHandle);
                    RegistryTokenMangerHelper.UpdateRegKey(CloudRegPath, "TokenExpires", _expires);
                    // The issue time is written as UTC in the current culture's default DateTime
                    // format.
                    RegistryTokenMangerHelper.UpdateRegKey(CloudRegPath, "TokenIssued", DateTime.UtcNow.ToString());
                }
                else
                {
                    _nitrogenAccessToken = RegistryTokenMangerHelper.GetRegKeyValue(CloudRegPath, "AccessToken");
                    _nitrogenAccessTokenSecret = RegistryTokenMangerHelper.GetRegKeyValue(CloudRegPath, "Secret");
                    _userName = RegistryTokenMangerHelper.GetRegKeyValue(CloudRegPath, "UserName");
                    _userGuid = RegistryTokenMangerHelper.GetRegKeyValue(CloudRegPath, "UserGUID");
                }

                // Callers check IsLoggedIn after the dialog closes; closing the window any other
                // way leaves it false.
                IsLoggedIn = true;
                this.Close();
            }
            else
            {
                // Other pages are sized by URL substring: register gives 600 wide by 750 high, the
                // two forgot pages give 650 by 300, and anything else restores the size from Load.
                if (webBrowser1.Url.AbsoluteUri.IndexOf("register") > -1)
                {
                    ResizeForRegister();
                }
                else
                {
                    if ((webBrowser1.Url.AbsoluteUri.IndexOf("ForgotCredentials") > -1) || (webBrowser1.Url.AbsoluteUri.IndexOf("ForgotPassword") > -1))
                    {
                        ResizeForPassword();
                    }
                    else
                    {
                        ResizeNormal();
                    }
                }
            }


        }

        private void webBrowser1_Navigating(object sender, WebBrowserNavigatingEventArgs e)
        {
        }

        private void ResizeNormal()
        {
            this.Hide();
            this.Height = _formStandardHeight;
            this.Width = _formStandardWidth;
            CenterToScreen();
            base.Show();
        }

        private void ResizeForRegister()
        {
            this.Hide();
            this.Height = 750;
            this.Width = 600;
            CenterToScreen();
            base.Show();
        }

        private void ResizeForPassword()
        {
            this.Hide();
            this.Height = 300;
            this.Width = 650;
            CenterToScreen();
            base.Show();
        }

        private void frmSignOn_Load(object sender, EventArgs e)
        {
            // Recorded before any navigation, so the standard size is the form's size as first
            // loaded.
            _formStandardHeight = this.Height;
            _formStandardWidth = this.Width;


            // The token field starts empty and is set only when the Allow page is reached, so on
            // first load a fresh authorization is started.
            if (string.IsNullOrEmpty(_nitrogenAccessToken))
            {
                if (_storageConsumer.ServiceDescription.ProtocolVersion == DotNetOpenAuth.OAuth.ProtocolVersion.V10a)
                {
                    AuthorizeOAuthVerificationCode();
                }
                else 
                {
                    AuthorizeRequestV10();
                }
            }
        }

        private void reloadItem_Click(object sender, EventArgs e)
        {
            this.webBrowser1.Refresh(WebBrowserRefreshOption.Completely);
        }

        private void back_Click(object sender, EventArgs e)
        {
            this.Hide();
            // GoBack raises Navigated again, which resizes the form for the page returned to.
            webBrowser1.GoBack();
            base.Show();
        }

        private void browserContextStrip_Opening(object sender, CancelEventArgs e)
        {
            // Back is enabled only while the browser has history to return to, re-checked each
            // time the menu opens.
            this.back.Enabled = webBrowser1.CanGoBack;
        }
    }
}
