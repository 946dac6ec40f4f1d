// Stand-in for the model add-in that ProcessHelper.GlueIt loads: the class (named as addinType
// there) and the two methods it calls, recording what they are given in calls.txt beside this
// assembly (one line per call). Install: the manifest that GlueIt looks for (xmlFileName under
// pathToAddin in the user's application-data folder; Mono on Linux: $XDG_CONFIG_HOME or ~/.config),
//   <Addins><AddIn><Assembly>/full/path/GlueItAddin.dll</Assembly>
//   <FullClassName>(addinType)</FullClassName></AddIn></Addins>
using System;
using System.IO;

namespace BIM360GlueFabricationAddin
{
    public class GlueFabricationAddin
    {
        private string _user;

        public static string CallsFile
        {
            get { return Path.Combine(Path.GetDirectoryName(typeof(GlueFabricationAddin).Assembly.Location), "calls.txt"); }
        }

        public void SetUserInfo(string userName, string consumerKey, string consumerSecret, string accessToken, string tokenSecret)
        {
            _user = userName;
            File.AppendAllText(CallsFile, string.Join("\t", "SetUserInfo", userName, consumerKey, consumerSecret, accessToken, tokenSecret) + Environment.NewLine);
        }

        public void GlueIt(string modelPath)
        {
            if (!File.Exists(modelPath))
                throw new FileNotFoundException("No model at " + modelPath, modelPath);
            File.AppendAllText(CallsFile, string.Join("\t", "GlueIt", modelPath, _user, new FileInfo(modelPath).Length.ToString()) + Environment.NewLine);
        }
    }
}
