/*
 * Runs one named cloud call from the command line and prints its result. Each call builds a fresh
 * AuthHelper, initialised from StorageConfigDir, and a ProcessHelper. The name picks a case;
 * arguments come positionally from a, and a trailing "parent" makes the dialog calls open over a
 * hidden Form's window handle. It returns true when the name matched a case and false otherwise.
 */
using System;
using System.Windows.Forms;
using FabCloudAccess.Helpers;

namespace HostExample
{
    internal static partial class Program
    {
        /// <summary>
        /// Part 002 as the host uses it: AuthHelper.Initialise(configPath) first, then the call named.
        /// The dialog calls take a last argument "parent" to open over a host window.
        /// </summary>
        private static bool RunCloudCall(string name, string[] a)
        {
            var auth = new AuthHelper();
            // Initialise runs before any call below, on every invocation.
            auth.Initialise(StorageConfigDir());
            var process = new ProcessHelper();
            // Only the last argument is checked, so positional arguments such as a[0] and a[1]
            // keep their indices when "parent" is appended.
            bool parent = a.Length > 0 && a[a.Length - 1] == "parent";
            string id, message;
            bool done;
            switch (name)
            {
                case "ShowLoginDialog":
                    if (parent)
                        using (var host = new Form()) auth.ShowLoginDialog(host.Handle.ToInt64());
                    else
                        auth.ShowLoginDialog();
                    Console.WriteLine("login complete: " + auth.IsLoginComplete());
                    return true;
                case "GetCurrentLoggedInUser":
                    Console.WriteLine(auth.GetCurrentLoggedInUser() + " " + auth.GetCurrentLoggedInUserId());
                    return true;
                case "LogOut":
                    Console.WriteLine("logged out: " + auth.LogOut());
                    return true;
                case "IsTokenExpired":
                    Console.WriteLine("expired: " + auth.IsTokenExpired() + ", seconds left: " + auth.GetTimeTillExpiry());
                    return true;
                case "RefreshToken":
                    Console.WriteLine("refreshed: " + auth.RefreshToken());
                    return true;
                case "InvalidateToken":
                    Console.WriteLine("invalidated: " + auth.InvalidateToken());
                    return true;
                case "IsUserAuthorisedForService":
                    // Needs three arguments; fewer throws IndexOutOfRangeException.
                    Console.WriteLine("authorised: " + auth.IsUserAuthorisedForService(a[0], a[1], a[2]));
                    return true;
                case "GetContractEntitlements":
                    auth.GetContractEntitlements();
                    Console.WriteLine("contract entitlements fetched");
                    return true;
                case "GetUserEntitlements":
                {
                    UserEntitlementResult result = auth.GetUserEntitlements();
                    // Each level of the result can be null, and any null prints "no entitlements".
                    if (result == null || result.Result == null || result.Result.EntitlementList == null)
                        Console.WriteLine("no entitlements");
                    else
                        foreach (Entitlement e in result.Result.EntitlementList)
                            Console.WriteLine(e.Service + " " + e.Name + " " + e.Type + " " + e.UserType);
                    return true;
                }
                case "ShowCloudServicesDialog":
                    if (parent)
                        using (var host = new Form()) auth.ShowCloudServicesDialog(host.Handle.ToInt64(), "nesting", a[0], a[1]);
                    else
                        auth.ShowCloudServicesDialog(a[0], a[1]);
                    // The exit code and the selected job id are read after the dialog has closed.
                    int code = auth.GetCloudServicesExitCode(out id);
                    Console.WriteLine("exit code: " + code + ", selected job: " + id);
                    return true;
                case "SubmitCloudNestJob":
                    // The job id and message are printed whether or not the submission succeeded.
                    done = process.SubmitCloudNestJob(a[0], out id, out message);
                    Console.WriteLine(done + " " + id + " " + message);
                    return true;
                case "GetJobState":
                    Console.WriteLine(process.GetJobState(a[0], out message) + " " + message);
                    return true;
                case "DownloadCloudNest":
                    Console.WriteLine(process.DownloadCloudNest(a[0], a[1], out message) + " " + message);
                    return true;
                case "CancelCloudNest":
                    Console.WriteLine(process.CancelCloudNest(a[0], out message) + " " + message);
                    return true;
                case "MarkCloudNestForDelete":
                    Console.WriteLine(process.MarkCloudNestForDelete(a[0], out message) + " " + message);
                    return true;
                case "GlueIt":
                    process.GlueIt(a[0]);
                    return true;
            }
            // Reached only when the name matched no case.
            return false;
        }
    }
}
