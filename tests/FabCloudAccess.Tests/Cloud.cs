using System;
using System.Linq;
using System.Net;
using System.Reflection;
using System.Threading;
using System.Windows.Forms;
using ConsumerHelpers.Config;
using FabCloudAccess.Helpers;
using Microsoft.Win32;
using Xunit;

// The dialogs, the registry and the stand-in's health switch are shared: one test at a time.
[assembly: CollectionBehavior(DisableTestParallelization = true)]

namespace FabCloudAccess.Tests
{
    /// <summary>What the tests share: the settings folder, the stored sign-in, the UI thread and the
    /// page loads Mono's engine-less WebBrowser never reports.</summary>
    internal static class Cloud
    {
        internal const string Key = "Software\\Autodesk\\Fabrication\\Cloud Services";
        internal static readonly string Dir = AppDomain.CurrentDomain.BaseDirectory;
        /// <summary>The stand-in services, as the settings name them.</summary>
        internal static string Server
        {
            get { CloudConfigHelper.configPath = Dir; return new Uri(CloudConfig.AppSetting("landingPage")).GetLeftPart(UriPartial.Authority); }
        }
        internal const string UserGuid = "5c1b7e0a-2f6d-4e8b-9a31-7d2c4f8e6b10";

        /// <summary>Replaces the stored sign-in values with the given name/value pairs.</summary>
        internal static void Store(params string[] pairs)
        {
            using (RegistryKey key = Registry.CurrentUser.CreateSubKey(Key))
            {
                foreach (string name in key.GetValueNames()) key.DeleteValue(name);
                for (int i = 0; i < pairs.Length; i += 2) key.SetValue(pairs[i], pairs[i + 1]);
            }
        }

        internal static string Stored(string name)
        {
            using (RegistryKey key = Registry.CurrentUser.CreateSubKey(Key))
                return (string)key.GetValue(name);
        }

        private static Control _ui;

        /// <summary>Runs the action on the one UI thread all the tests share (Mono's WinForms posts
        /// worker completions to the first thread that made a control) and rethrows what it throws.</summary>
        internal static void Sta(Action action)
        {
            lock (Key)
                if (_ui == null)
                {
                    var ready = new ManualResetEvent(false);
                    var thread = new Thread(() => { _ui = new Control(); _ui.CreateControl(); ready.Set(); Application.Run(); }) { IsBackground = true };
                    thread.SetApartmentState(ApartmentState.STA);
                    thread.Start();
                    ready.WaitOne();
                }
            Exception error = null;
            var done = new ManualResetEvent(false);
            _ui.BeginInvoke((Action)(() => { try { action(); } catch (Exception e) { error = e; } finally { done.Set(); } }));
            Assert.True(done.WaitOne(60000), "UI thread timed out");
            if (error != null) throw new Exception("on the UI thread", error);
        }

        /// <summary>While <paramref name="modal"/> runs, calls <paramref name="step"/> on the UI thread
        /// every 100 ms with the open forms until it returns true.</summary>
        internal static void WhileOpen(Action modal, Func<Form[], bool> step)
        {
            using (var timer = new System.Windows.Forms.Timer { Interval = 100 })
            {
                timer.Tick += (s, e) => { if (step(Application.OpenForms.Cast<Form>().ToArray())) timer.Stop(); };
                timer.Start();
                modal();
            }
        }

        /// <summary>The caption of the message box <paramref name="action"/> shows, closing it.</summary>
        internal static string MessageBoxCaption(Action action)
        {
            string caption = null;
            Sta(() => WhileOpen(action, forms =>
            {
                Form box = forms.FirstOrDefault(f => f.GetType().Name == "MessageBoxForm");
                if (box == null) return false;
                caption = box.Text;
                box.Close();
                return true;
            }));
            return caption;
        }

        internal static object Field(object target, string name) =>
            target.GetType().GetField(name, BindingFlags.Instance | BindingFlags.NonPublic).GetValue(target);

        /// <summary>Reports a page load to the dialog's browser as its engine would: the browser's Url
        /// becomes the page and its Navigated event runs the form's handler.</summary>
        internal static void Loaded(Form dialog, string url)
        {
            var browser = (WebBrowser)Field(dialog, "webBrowser1");
            MethodInfo committed = typeof(WebBrowser).GetMethod("OnWebHostLoadCommited", BindingFlags.Instance | BindingFlags.NonPublic);
            committed.Invoke(browser, new[] { null, Activator.CreateInstance(committed.GetParameters()[1].ParameterType, url) });
        }

        /// <summary>Signs in through the sign-on dialog as a user would: once the dialog has its request
        /// token, approves it at the sign-in stand-in and loads the page the approval leads to.</summary>
        internal static AuthHelper SignIn(bool withParent = false, string password = "fabpass")
        {
            Store();
            var auth = new AuthHelper();
            auth.Initialise(Dir);
            auth.LogOut();
            Sta(() =>
            {
                var host = new Form();
                WhileOpen(() => { if (withParent) auth.ShowLoginDialog(host.Handle.ToInt64()); else auth.ShowLoginDialog(); }, forms =>
                {
                    Form dialog = forms.FirstOrDefault(f => f is Dialogs.frmSignOn);
                    if (dialog == null || ((Control)Field(dialog, "progressBox")).Visible) return false;
                    var request = (HttpWebRequest)WebRequest.Create(Server + "/OAuth/Authorize?allow=1&user=fabuser&password=" + password +
                                                                    "&oauth_token=" + Field(dialog, "requestToken"));
                    try
                    {
                        using (var response = request.GetResponse()) Loaded(dialog, response.ResponseUri.ToString());
                    }
                    catch (WebException)
                    {
                        dialog.Close();
                    }
                    return true;
                });
                host.Dispose();
            });
            return auth;
        }

        /// <summary>Makes the nesting stand-in's health check at /{prefix}/ answer the status.</summary>
        internal static void Health(string prefix, int status)
        {
            Hook("/nest-test/health/" + prefix + "/" + status);
        }

        /// <summary>Sets a test hook of the nesting stand-in.</summary>
        internal static void Hook(string path)
        {
            var request = WebRequest.Create(Server + path);
            request.Method = "PUT";
            request.ContentLength = 0;
            request.GetResponse().Close();
        }
    }
}
