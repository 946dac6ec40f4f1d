using System.IO;
using System.Linq;
using System.Web;
using NorleZa.JALRANIXHelpers;

namespace WebUse
{
    /// <summary>
    /// A web app's use of NitrogenHelper. With token and secret (the user's, from the web sign-in):
    /// POST uploads the posted files to folder, GET returns file in folder. With user instead:
    /// the same two-legged. Replies with the new file id or the file's bytes.
    /// </summary>
    public class StorageHandler : IHttpHandler
    {
        public bool IsReusable { get { return false; } }

        public void ProcessRequest(HttpContext context)
        {
            HttpRequest request = context.Request;
            string folder = request["folder"], user = request["user"], token = request["token"];
            var helper = user == null ? new NitrogenHelper(token, request["secret"], false) : new NitrogenHelper(null, null, true);
            string fileId;
            if (request.HttpMethod == "POST")
            {
                bool uploaded;
                if (user == null)
                {
                    uploaded = helper.UploadFile(request["name"], request, out fileId, folder);
                }
                else
                {
                    // Two-legged uploads take local files, so the posted file is saved first.
                    HttpPostedFile posted = request.Files[0];
                    string dir = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName());
                    Directory.CreateDirectory(dir);
                    string path = Path.Combine(dir, Path.GetFileName(posted.FileName));
                    posted.SaveAs(path);
                    uploaded = helper.UploadFile2Legged(folder, user, new[] { path }, out fileId);
                    Directory.Delete(dir, true);
                }
                context.Response.StatusCode = uploaded ? 201 : 502;
                context.Response.Write(fileId);
            }
            else
            {
                byte[] data = user == null ? helper.DownloadFile(folder, request["file"], token) : helper.DownloadFile2Legged(folder, request["file"], user);
                context.Response.ContentType = "application/octet-stream";
                context.Response.BinaryWrite(data);
            }
        }
    }
}
