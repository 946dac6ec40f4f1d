/*
 * Tests the sign-in helper against the services named in the settings of the test output folder.
 * Many tests first overwrite the shared registry key of stored sign-in values, either through
 * Cloud.Store or through a full Cloud.SignIn, and then check sign-in state, token lifetime,
 * refresh and revocation, service authorisation, entitlements and the cloud-services dialog's exit
 * code. Dialog tests run on the one shared UI thread through Cloud.Sta. There Cloud.WhileOpen
 * drives the modal forms from a 100 ms timer, and Cloud.Loaded reports the page loads that the
 * browser control does not report itself.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Reflection;
using ConsumerHelpers.Config;
using FabCloudAccess.Dialogs;
using FabCloudAccess.Helpers;
using Xunit;

namespace FabCloudAccess.Tests
{
    public class AuthHelperTests
    {
        [Fact]
        public void Initialise_ReadsTheSettingsInTheGivenFolder()
        {
            // Cloud.Server sets this path as a side effect, so it is cleared first. Otherwise a
            // path left behind by an earlier test would let the assertion pass even if Initialise
            // never set it.
            CloudConfigHelper.configPath = null;
            new AuthHelper().Initialise(Cloud.Dir);
            // The ELB address setting is also the fallback endpoint that ProcessHelperTests
            // reaches when the landing page's health check fails.
            Assert.EndsWith("/nest-elb/", CloudConfig.AppSetting("elbAddress"));
        }

        [Fact]
        public void ShowLoginDialog_SignsInAndStoresTheUser()
        {
            // Cloud.SignIn empties the stored values, logs out, approves the dialog's request
            // token as user fabuser with password fabpass, and then reports the page the approval
            // leads to.
            AuthHelper auth = Cloud.SignIn();
            Assert.True(auth.IsLoginComplete());
            Assert.Equal("fabuser", auth.GetCurrentLoggedInUser());
            Assert.Equal(Cloud.UserGuid, auth.GetCurrentLoggedInUserId());
            // The token and session handle are read straight from the registry key, so these
            // checks show the sign-in was persisted and not only held by the helper.
            Assert.False(string.IsNullOrEmpty(Cloud.Stored("AccessToken")));
            Assert.False(string.IsNullOrEmpty(Cloud.Stored("SessionHandle")));
        }

        [Fact]
        public void ShowLoginDialog_OverAParentWindow_SignsIn()
        {
            // withParent creates a host form on the UI thread and passes its window handle to the
            // ShowLoginDialog overload that takes a long.
            Assert.True(Cloud.SignIn(withParent: true).IsLoginComplete());
        }

        [Fact]
        public void IsLoginComplete_IsFalseWhenTheDialogClosesWithoutSignIn()
        {
            // With a wrong password the authorize request throws a WebException. Cloud.SignIn then
            // closes the dialog without loading any page, so sign-in never completes.
            AuthHelper auth = Cloud.SignIn(password: "wrong");
            Assert.False(auth.IsLoginComplete());
            // The key was emptied before the dialog opened, so the user id reads as an empty
            // string, not null.
            Assert.Equal("", auth.GetCurrentLoggedInUserId());
        }

        [Fact]
        public void ShowLoginDialog_RefusedAuthorizationRequest_IsReported()
        {
            string caption = null;
            Cloud.Sta(() =>
            {
                // The dialog is built over a storage consumer with an unrecognised key, so its
                // authorization request is refused; the test expects that refusal to surface as a
                // message box.
                var dialog = new frmSignOn(new ConsumerHelpers.Storage.DesktopStorageConsumer("unknown-key", "x"));
                Cloud.WhileOpen(() => dialog.ShowDialog(), forms =>
                {
                    // The step waits until the dialog is open and its progressBox is hidden, the
                    // same point at which Cloud.SignIn takes the request token. Returning false
                    // keeps the timer ticking.
                    if (!forms.Contains(dialog) || ((System.Windows.Forms.Control)Cloud.Field(dialog, "progressBox")).Visible) return false;
                    var box = forms.FirstOrDefault(f => f.GetType().Name == "MessageBoxForm");
                    // If no message box is open, caption stays null and the final assertion fails.
                    caption = box?.Text;
                    box?.Close();
                    // Closing the dialog ends ShowDialog, and returning true stops the timer, so
                    // Cloud.Sta can return.
                    dialog.Close();
                    return true;
                });
            });
            Assert.Equal("Sign in failed", caption);
        }

        [Fact]
        public void LogOut_ClearsTheStoredUser()
        {
            AuthHelper auth = Cloud.SignIn();
            Assert.True(auth.LogOut());
            Assert.Equal("", auth.GetCurrentLoggedInUser());
            // After LogOut the token counts as expired, not just the user name cleared.
            Assert.True(auth.IsTokenExpired());
        }

        [Fact]
        public void TokenLifetime_AfterSignIn_IsTheIssuedHour()
        {
            AuthHelper auth = Cloud.SignIn();
            Assert.False(auth.IsTokenExpired());
            // The range allows up to 100 seconds to pass between sign-in and this check; the token
            // is issued for 3600 seconds, as the refresh test confirms.
            Assert.InRange(auth.GetTimeTillExpiry(), 3500, 3600);
        }

        [Fact]
        public void TokenLifetime_PastOrMissingExpiry_IsExpired()
        {
            var auth = new AuthHelper();
            // Store clears the key first, so only these two values exist. Two hours have passed
            // (7200 s), which exceeds the 3600 s lifetime, so the token is expired and the time
            // left is clamped to 0 instead of going to -3600.
            Cloud.Store("TokenExpires", "3600", "TokenIssued", DateTime.UtcNow.AddHours(-2).ToString());
            Assert.True(auth.CheckTokenExpired());
            Assert.Equal(0, auth.GetTimeTillExpiry());
            // Store replaces every value, so this leaves a fresh issue time with no TokenExpires
            // at all; a missing lifetime is also treated as expired with 0 left.
            Cloud.Store("TokenIssued", DateTime.UtcNow.ToString());
            Assert.True(auth.CheckTokenExpired());
            Assert.Equal(0, auth.GetTimeTillExpiry());
        }

        [Fact]
        public void TokenLifetime_ExpiryWithoutIssueTime_ThrowsInCheckButNotInTimeLeft()
        {
            var auth = new AuthHelper();
            // Only the lifetime is stored; GetTimeTillExpiry tolerates the missing issue time and
            // returns 0, while CheckTokenExpired throws.
            Cloud.Store("TokenExpires", "3600");
            Assert.Equal(0, auth.GetTimeTillExpiry());
            Assert.ThrowsAny<Exception>(() => auth.CheckTokenExpired());
        }

        [Fact]
        public void RefreshToken_StoresTheNewTokenAndKeepsTheUser()
        {
            AuthHelper auth = Cloud.SignIn();
            // Both values are captured before the refresh so the test can show that the token
            // changes while the session handle stays the same.
            string token = Cloud.Stored("AccessToken"), handle = Cloud.Stored("SessionHandle");
            Assert.True(auth.RefreshToken());
            Assert.NotEqual(token, Cloud.Stored("AccessToken"));
            // Sign-in alone is not checked for a stored Secret; the refresh must write one.
            Assert.False(string.IsNullOrEmpty(Cloud.Stored("Secret")));
            Assert.Equal(handle, Cloud.Stored("SessionHandle"));
            Assert.Equal(Cloud.UserGuid, auth.GetCurrentLoggedInUserId());
            Assert.Equal("3600", Cloud.Stored("TokenExpires"));
            Assert.False(auth.IsTokenExpired());
        }

        [Fact]
        public void InvalidateToken_RevokesTheSessionButLeavesTheRegistry()
        {
            AuthHelper auth = Cloud.SignIn();
            string token = Cloud.Stored("AccessToken");
            // InvalidateToken ends the session at the server but leaves the registry untouched.
            // Because of that, the refresh that follows fails and does not overwrite the stored
            // token.
            Assert.True(auth.InvalidateToken());
            Assert.Equal(token, Cloud.Stored("AccessToken"));
            Assert.False(auth.RefreshToken());
            Assert.Equal(token, Cloud.Stored("AccessToken"));
            // The authorisation check goes to the server, so the revoked session fails it even
            // though a token is still stored.
            Assert.False(auth.IsUserAuthorisedForService("cloudnest", "FABCAM", "399-12345678"));
        }

        [Fact]
        public void IsUserAuthorisedForService_MatchesServiceProductLineAndSerial()
        {
            AuthHelper auth = Cloud.SignIn();
            // Surrounding spaces and case are ignored in the service name. Only the product line
            // and serial pair granted to fabuser matches; an unknown or empty serial does not.
            Assert.True(auth.IsUserAuthorisedForService(" CloudNest ", "FABCAM", "399-12345678"));
            Assert.False(auth.IsUserAuthorisedForService("cloudnest", "FABCAM", "399-00000000"));
            Assert.False(auth.IsUserAuthorisedForService("cloudnest", "FABCAM", ""));
        }

        [Fact]
        public void Entitlements_ListTheUsersServicesAndContracts()
        {
            AuthHelper auth = Cloud.SignIn();
            List<Entitlement> list = auth.GetUserEntitlements().Result.EntitlementList;
            // The entitlements come back in this order, so the comparison is order-sensitive.
            Assert.Equal(new[] { "cloudnest", "storage" }, list.Select(e => e.Service));
            // Called only for its side effect of filling the cache that the private lookup below
            // reads.
            auth.GetContractEntitlements();
            // The contract lookup the cached entitlements serve: the name after the last colon.
            MethodInfo has = typeof(AuthHelper).GetMethod("UserHasServiceEntitlement", BindingFlags.Instance | BindingFlags.NonPublic);
            // The private method is reached by reflection; "CloudNest" matches the cached contract
            // regardless of case.
            Assert.True((bool)has.Invoke(auth, new object[] { "CloudNest" }));
            Assert.False((bool)has.Invoke(auth, new object[] { "fabrication" }));
        }

        [Fact]
        public void Entitlements_WithoutAStoredUser_AreNull()
        {
            // With no pairs, Store just empties the key, leaving no user, token or GUID.
            Cloud.Store();
            var auth = new AuthHelper();
            auth.Initialise(Cloud.Dir);
            // With no stored user the call returns null, not an empty list.
            Assert.Null(auth.GetUserEntitlements());
            Assert.False(auth.IsUserAuthorisedForService("cloudnest", "FABCAM", "399-12345678"));
        }

        [Fact]
        public void ShowCloudServicesDialog_ReturnsTheChosenJob()
        {
            Cloud.Store("AccessToken", "t", "UserGUID", Cloud.UserGuid);
            var auth = new AuthHelper();
            auth.Initialise(Cloud.Dir);
            // Before any dialog has run, the exit code is 0 and the job id is empty.
            Assert.Equal(0, auth.GetCloudServicesExitCode(out string none));
            Assert.Equal("", none);
            Cloud.Sta(() => Cloud.WhileOpen(() => auth.ShowCloudServicesDialog("7", "Job 7"), forms =>
                Load<frmClientServices>(forms, "/nest/?exitcode=1&jobId=42")));
            Assert.Equal(1, auth.GetCloudServicesExitCode(out string id));
            Assert.Equal("42", id);
        }

        [Fact]
        public void ShowCloudServicesDialog_OverAParentWindow_ReturnsTheExitCode()
        {
            var auth = new AuthHelper();
            auth.Initialise(Cloud.Dir);
            Cloud.Sta(() =>
            {
                // The host form is disposed once the modal dialog closes; its handle is passed as
                // a long to the overload that also takes a service name.
                using (var host = new System.Windows.Forms.Form())
                    Cloud.WhileOpen(() => auth.ShowCloudServicesDialog(host.Handle.ToInt64(), "nesting", "7", "Job 7"), forms =>
                        Load<frmClientServices>(forms, "/nest/?exitcode=3&jobId=7"));
            });
            Assert.Equal(3, auth.GetCloudServicesExitCode(out string id));
            Assert.Equal("7", id);
        }

        [Fact]
        public void CloudServicesDialog_CancelClosesWithoutChoosingAJob()
        {
            var auth = new AuthHelper();
            auth.Initialise(Cloud.Dir);
            Cloud.Sta(() => Cloud.WhileOpen(() => auth.ShowCloudServicesDialog("7", "Job 7"), forms =>
                Load<frmClientServices>(forms, "/nest/?exitcode=2&jobId=7")));
            Assert.Equal(2, auth.GetCloudServicesExitCode(out string id));
            // Exit code 2 discards the job id in the query, so the id comes back empty even though
            // jobId=7 was sent.
            Assert.Equal("", id);
        }

        [Fact]
        public void CloudServicesDialog_WithoutAJob_StillClosesThroughItsPage()
        {
            var auth = new AuthHelper();
            auth.Initialise(Cloud.Dir);
            Cloud.Sta(() => Cloud.WhileOpen(() => auth.ShowCloudServicesDialog("", ""), forms =>
            {
                System.Windows.Forms.Form dialog = forms.FirstOrDefault(f => f is frmClientServices);
                if (dialog == null) return false;
                // With an empty job the form may have no browser field set. In that case the
                // dialog is closed directly; otherwise the exitcode=2 page is reported. Either
                // path must leave exit code 2.
                if (Cloud.Field(dialog, "webBrowser1") == null) dialog.Close();
                else Load<frmClientServices>(forms, "/nest/?exitcode=2");
                return true;
            }));
            Assert.Equal(2, auth.GetCloudServicesExitCode(out string id));
        }

        [Fact]
        public void CreatePostData_JoinsThePairsAsAForm()
        {
            byte[] body = null, none = null;
            string headers = null;
            Cloud.Sta(() =>
            {
                // Neither constructor argument is needed to build the post data.
                var form = new frmClientServices(null, null);
                form.CreatePostData(new Dictionary<string, string> { { "jobId", "7" }, { "jobName", "Job+7" } }, out body, out headers);
                form.CreatePostData(new Dictionary<string, string>(), out none, out string _);
            });
            // The values are joined as name=value pairs with & and are not encoded further, so the
            // + in "Job+7" survives as it was given.
            Assert.Equal("jobId=7&jobName=Job+7", System.Text.Encoding.UTF8.GetString(body));
            Assert.Equal("Content-Type: application/x-www-form-urlencoded", headers);
            // An empty dictionary gives an empty body array rather than null.
            Assert.Empty(none);
        }

        private static bool Load<T>(System.Windows.Forms.Form[] forms, string page)
        {
            // Returning false while no form of type T is open keeps the WhileOpen timer ticking
            // until the dialog appears.
            System.Windows.Forms.Form dialog = forms.FirstOrDefault(f => f is T);
            if (dialog == null) return false;
            // The page is reported as a full URL on the server named in the settings, which is
            // what the form's navigation handler receives.
            Cloud.Loaded(dialog, Cloud.Server + page);
            return true;
        }
    }
}
