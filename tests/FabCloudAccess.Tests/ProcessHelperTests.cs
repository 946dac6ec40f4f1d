/*
 * Tests ProcessHelper's cloud nesting job calls and its add-in launch against the services in the
 * test settings. Each test gets a new temporary work folder and a stored sign-in for fabuser. Some
 * tests switch the server's health checks and connection dropping, and these switches outlive the
 * test, so Dispose puts them back before deleting the folder. Submit writes a small job file whose
 * text the download test compares.
 */
using System;
using System.IO;
using BIM360GlueFabricationAddin;
using FabCloudAccess.Helpers;
using Xunit;

namespace FabCloudAccess.Tests
{
    public class ProcessHelperTests : IDisposable
    {
        private readonly ProcessHelper _process = new ProcessHelper();
        /// <summary>
        /// The "N" format gives a GUID without hyphens, so each test instance gets its own folder.
        /// </summary>
        private readonly string _work = Path.Combine(Path.GetTempPath(), "fabcloud-tests-" + Guid.NewGuid().ToString("N"));

        public ProcessHelperTests()
        {
            Directory.CreateDirectory(_work);
            // Initialise points the configuration at the test output folder, which is where the
            // service addresses the calls below use come from.
            new AuthHelper().Initialise(Cloud.Dir);
            // The token contains '/' and '+', and the GlueIt test checks that it reaches the
            // add-in unchanged.
            Cloud.Store("UserName", "fabuser", "UserGUID", Cloud.UserGuid, "AccessToken", "token/+1", "Secret", "s");
        }

        public void Dispose()
        {
            // Both health checks go back to 200 and dropping goes off, even if the test failed, so
            // later tests reach a healthy server.
            Cloud.Health("nest", 200);
            Cloud.Health("nest-elb", 200);
            Cloud.Hook("/nest-test/drop/false");
            Directory.Delete(_work, true);
        }

        private string Submit(string name = "part.nsj")
        {
            string path = Path.Combine(_work, name);
            // The file text includes the name so a downloaded result can be matched to the job
            // that produced it.
            File.WriteAllText(path, "nest job " + name);
            // The service's message becomes the assertion text when submission fails.
            Assert.True(_process.SubmitCloudNestJob(path, out string id, out string message), message);
            return id;
        }

        [Fact]
        public void CloudNestJob_SubmitFollowDownloadAndDelete()
        {
            string id = Submit();
            Assert.Equal(2, _process.GetJobState(id, out string message));
            // Successive polls of the same job return 2 and then 3, and after these two polls the
            // download succeeds.
            Assert.Equal(3, _process.GetJobState(id, out message));
            Assert.True(_process.DownloadCloudNest(_work, id, out message));
            Assert.Equal("File downloaded successfully", message);
            // The result is saved in the target folder as the job id plus ".nsj", with the
            // submitted text.
            Assert.Equal("nest job part.nsj", File.ReadAllText(Path.Combine(_work, id + ".nsj")));
            Assert.False(_process.CancelCloudNest(id, out message));
            Assert.Equal("The Cloud Nest job has already finished processing.", message);
            Assert.True(_process.MarkCloudNestForDelete(id, out message));
            Assert.Equal(0, _process.GetJobState(id, out message));
            // Once marked for delete the job is gone: the state is 0 and the message names the id.
            Assert.Equal("No nest job " + id + " was found.", message);
        }

        [Fact]
        public void CancelCloudNest_StopsARunningJob()
        {
            // An upper-case ".ESJ" extension is accepted, and the job is cancelled before it has
            // ever been polled.
            string id = Submit("part.ESJ");
            Assert.True(_process.CancelCloudNest(id, out string message));
            Assert.Equal("The nest job was cancelled.", message);
            Assert.Equal(4, _process.GetJobState(id, out message));
            Assert.False(_process.DownloadCloudNest(_work, id, out message));
            Assert.Equal("The nest job has not finished.", message);
        }

        [Fact]
        public void EndPoint_UnhealthyLandingPage_FallsBackToTheElb()
        {
            // Only the landing page is unhealthy here; submission and polling still work through
            // the ELB address.
            Cloud.Health("nest", 500);
            string id = Submit();
            Assert.Equal(2, _process.GetJobState(id, out string message));
        }

        [Theory]
        [InlineData(401, "You are not authorized to use this service.\nPlease contact your system administrator.")]
        [InlineData(404, "The service is currently unavailable.\nPlease try again later.")]
        [InlineData(400, "The service could not process the request.")]
        [InlineData(500, "The service has encountered an unexpected error.\nPlease try again later.")]
        [InlineData(503, "The service has encountered an unexpected error.")]
        public void EndPoint_NoneHealthy_GivesTheMessageOfTheElbStatus(int status, string expected)
        {
            // The landing page answers 404, so each outcome depends on the ELB status alone; 503
            // gives the error text without the retry line that 500 adds.
            Cloud.Health("nest", 404);
            Cloud.Health("nest-elb", status);
            // x.nsj is never written, yet the message is the endpoint one, so the failed health
            // check is what gets reported.
            Assert.False(_process.SubmitCloudNestJob(Path.Combine(_work, "x.nsj"), out string id, out string message));
            Assert.Equal(expected, message);
            // State polling fails the same way, returning 0 with the same message for any id.
            Assert.Equal(0, _process.GetJobState("1", out message));
            Assert.Equal(expected, message);
        }

        [Fact]
        public void CloudNestCalls_ConnectionLostAfterTheHealthCheck_GiveTheUnavailableMessage()
        {
            // The job is submitted while the connection still works, so the later calls have a
            // real id to use.
            string id = Submit(), message, expected = "The service is currently unavailable.\nPlease try again later.";
            // With dropping on, every call below gets the unavailable message.
            Cloud.Hook("/nest-test/drop/true");
            Assert.False(_process.SubmitCloudNestJob(Path.Combine(_work, "part.nsj"), out string none, out message));
            Assert.Equal(expected, message);
            Assert.Equal(0, _process.GetJobState(id, out message));
            Assert.Equal(expected, message);
            Assert.False(_process.DownloadCloudNest(_work, id, out message));
            Assert.Equal(expected, message);
            Assert.False(_process.CancelCloudNest(id, out message));
            Assert.Equal(expected, message);
            Assert.False(_process.MarkCloudNestForDelete(id, out message));
            Assert.Equal(expected, message);
        }

        [Fact]
        public void SubmitCloudNestJob_RefusedFilesAndTokens()
        {
            string path = Path.Combine(_work, "part.txt");
            File.WriteAllText(path, "x");
            Assert.False(_process.SubmitCloudNestJob(path, out string id, out string message));
            // A .txt file is refused with an empty message.
            Assert.Equal("", message);
            // The key now holds only the user GUID, so no token is sent with the submission.
            Cloud.Store("UserGUID", Cloud.UserGuid);
            File.WriteAllText(path = Path.Combine(_work, "part.nsj"), "x");
            Assert.False(_process.SubmitCloudNestJob(path, out id, out message));
            Assert.Equal("No access token was sent.", message);
        }

        [Fact]
        public void GlueIt_PassesTheUserAndTheModelToTheAddin()
        {
            string model = Path.Combine(_work, "model.ipt");
            File.WriteAllText(model, "model");
            // Deleting the calls file first means every line read back comes from this run.
            File.Delete(GlueFabricationAddin.CallsFile);
            // A null caption means GlueIt showed no message box.
            Assert.Null(Cloud.MessageBoxCaption(() => InstallManifest(typeof(GlueFabricationAddin).Assembly.Location, () => _process.GlueIt(model))));
            string[] calls = File.ReadAllLines(GlueFabricationAddin.CallsFile);
            // The add-in receives the user name, the consumer key and secret from the settings,
            // and the stored token and secret, separated by tabs.
            Assert.Equal("SetUserInfo\tfabuser\tfab-consumer-key\tfab-consumer-secret\ttoken/+1\ts", calls[0]);
            Assert.Equal("GlueIt\t" + model + "\tfabuser\t5", calls[1]);
        }

        [Fact]
        public void GlueIt_MissingManifestOrAssembly_IsReported()
        {
            // With no manifest, and then with a manifest naming a DLL that does not exist, GlueIt
            // reports by message box caption.
            Assert.Equal("Addin not found", Cloud.MessageBoxCaption(() => InstallManifest(null, () => _process.GlueIt("m"))));
            Assert.Equal("Assembly not Found", Cloud.MessageBoxCaption(() =>
                InstallManifest(Path.Combine(_work, "missing.dll"), () => _process.GlueIt("m"))));
        }

        /// <summary>Runs the action with the add-in manifest naming the assembly (none when null) in
        /// the user's application-data folder (the code's Windows path maps there under MONO_IOMAP=all).</summary>
        private void InstallManifest(string assembly, Action action)
        {
            // The old value is kept so the finally block can restore it, since the process
            // environment is shared by later tests.
            string old = Environment.GetEnvironmentVariable("XDG_CONFIG_HOME");
            string folder = Path.Combine(_work, "appdata", "Autodesk", "Fabrication", "Addins", "2015");
            Directory.CreateDirectory(folder);
            // The folder is created even when assembly is null, so GlueIt finds the add-ins folder
            // but no manifest in it.
            if (assembly != null)
                File.WriteAllText(Path.Combine(folder, "BIM360GlueFabrication2015Addin.addin"),
                    "<Addins><AddIn><Assembly>" + assembly + "</Assembly><FullClassName>BIM360GlueFabricationAddin.GlueFabricationAddin</FullClassName></AddIn></Addins>");
            Environment.SetEnvironmentVariable("XDG_CONFIG_HOME", Path.Combine(_work, "appdata"));
            try { action(); }
            finally { Environment.SetEnvironmentVariable("XDG_CONFIG_HOME", old); }
        }
    }
}
