using System;
using System.Collections.Generic;
using System.Configuration;
using System.IO;
using System.Linq;
using System.Net;
using System.Net.Sockets;
using System.Reflection;
using System.Threading;
using System.Windows.Forms;
using PdfSharp.Drawing;
using PdfSharp.Pdf;
using Xunit;

[assembly: CollectionBehavior(DisableTestParallelization = true)]

namespace StructuresPayItemStandardBuilder.Tests
{
    /// <summary>Runs WinForms work on a thread of its own and drives the program's private handlers.</summary>
    static class Ui
    {
        static readonly List<Exception> Errors = new List<Exception>();

        public static void Run(Action action)
        {
            Errors.Clear();
            Exception error = null;
            var thread = new Thread(() =>
            {
                try { action(); }
                catch (Exception e) { error = e; }
                finally
                {
                    foreach (Form f in Application.OpenForms.Cast<Form>().ToList())
                        f.Dispose();
                }
            });
            thread.IsBackground = true;
            thread.SetApartmentState(ApartmentState.STA);
            thread.Start();
            Assert.True(thread.Join(120000), "the UI work did not end");
            if (error == null && Errors.Count > 0)
                error = Errors[0];
            if (error != null)
                throw new Exception("UI work failed: " + error.Message, error);
        }

        public static void Click(object form, string handler)
        {
            Call(form, handler, null, EventArgs.Empty);
        }

        public static object Call(object target, string method, params object[] args)
        {
            var m = target.GetType().GetMethod(method, BindingFlags.Instance | BindingFlags.NonPublic | BindingFlags.Public);
            try { return m.Invoke(target, args); }
            catch (TargetInvocationException e) { throw e.InnerException; }
        }

        public static T Get<T>(object target, string field)
        {
            var f = target.GetType().GetField(field, BindingFlags.Instance | BindingFlags.NonPublic | BindingFlags.Public);
            return (T)f.GetValue(target);
        }

        /// <summary>
        /// When a form that <paramref name="match"/> accepts opens (a modal dialog the handler shows), runs
        /// <paramref name="answer"/> on it. A dialog still open after 20 s is closed so that no test hangs.
        /// </summary>
        public static void WhenOpen(Func<Form, bool> match, Action<Form> answer)
        {
            var timer = new System.Windows.Forms.Timer { Interval = 100 };
            int ticks = 0;
            timer.Tick += (s, e) =>
            {
                var form = Application.OpenForms.Cast<Form>().FirstOrDefault(match);
                if (form == null && ++ticks < 200)
                    return;
                timer.Stop();
                timer.Dispose();
                if (form == null)
                    return;
                try { answer(form); }
                catch (Exception ex)
                {
                    Errors.Add(ex);
                    if (form.Modal)
                        form.DialogResult = DialogResult.Abort;
                }
            };
            timer.Start();
        }

        /// <summary>Answers the next message box with OK and hands back its text.</summary>
        public static Func<string> AnswerMessageBox()
        {
            string text = null;
            WhenOpen(f => f.GetType().FullName.Contains("MessageBox"), f =>
            {
                var field = f.GetType().GetFields(BindingFlags.Instance | BindingFlags.NonPublic)
                    .FirstOrDefault(x => x.FieldType == typeof(string) && x.Name.ToLower().Contains("text"));
                text = field != null ? (string)field.GetValue(f) : f.Text;
                f.DialogResult = DialogResult.OK;
            });
            return () => text;
        }

        /// <summary>
        /// Types a file name into the open-file dialog that a handler shows and presses Open. Mono's dialog starts in
        /// the folder it last showed (kept per user), so it is first moved to the file's folder.
        /// </summary>
        public static void AnswerOpenFileDialog(string fileName)
        {
            WhenOpen(f => f.GetType().FullName.Contains("DialogForm") && f.AcceptButton != null, f =>
            {
                const BindingFlags flags = BindingFlags.Instance | BindingFlags.NonPublic;
                var dialog = f.GetType().GetField("owner", flags).GetValue(f);
                var view = typeof(FileDialog).GetField("mwfFileView", flags).GetValue(dialog);
                view.GetType().GetMethod("ChangeDirectory", new[] { typeof(object), typeof(string) })
                    .Invoke(view, new object[] { null, Path.GetDirectoryName(fileName) });
                var box = Controls(f).OfType<ComboBox>().First(c => c.GetType() == typeof(ComboBox) && c.DropDownStyle == ComboBoxStyle.DropDown);
                box.Text = fileName;
                ((Button)f.AcceptButton).PerformClick();
            });
        }

        public static IEnumerable<Control> Controls(Control parent)
        {
            foreach (Control c in parent.Controls)
            {
                yield return c;
                foreach (Control k in Controls(c))
                    yield return k;
            }
        }

        public static IEnumerable<TreeNode> AllNodes(TreeNodeCollection nodes)
        {
            foreach (TreeNode n in nodes)
            {
                yield return n;
                foreach (TreeNode k in AllNodes(n.Nodes))
                    yield return k;
            }
        }
    }

    /// <summary>The program's settings (Properties.Settings is internal), changed in memory for a test.</summary>
    static class AppSettings
    {
        public const string StandardsHost = "https://standards.example";

        public static ApplicationSettingsBase Default
        {
            get
            {
                var type = typeof(MainForm).Assembly.GetType("StructuresPayItemStandardBuilder.Properties.Settings");
                return (ApplicationSettingsBase)type.GetProperty("Default").GetValue(null);
            }
        }

        static readonly Dictionary<string, object> original = new Dictionary<string, object>();

        public static void Set(string name, object value)
        {
            if (!original.ContainsKey(name))
                original[name] = Default[name];
            Default[name] = value;
        }

        public static string Original(string name)
        {
            return original.ContainsKey(name) ? (string)original[name] : (string)Default[name];
        }

        /// <summary>Points the standards URLs (uri list and crosswalk) and the help page at the given server.</summary>
        public static void PointAt(StandardsServer server)
        {
            Set("uri", Original("uri").Replace(StandardsHost, server.BaseUrl));
            Set("autoIncludeFrontPDFFilename", Original("autoIncludeFrontPDFFilename").Replace(StandardsHost, server.BaseUrl));
            Set("HelpFilePath", server.BaseUrl + "/help.shtm");
        }
    }

    /// <summary>A small HTTP server on 127.0.0.1 serving the PDFs a test makes; it records each request.</summary>
    sealed class StandardsServer : IDisposable
    {
        readonly HttpListener listener = new HttpListener();
        readonly Dictionary<string, byte[]> files = new Dictionary<string, byte[]>();
        public readonly List<string> Requests = new List<string>();
        public readonly string BaseUrl;

        public StandardsServer()
        {
            var probe = new TcpListener(IPAddress.Loopback, 0);
            probe.Start();
            int port = ((IPEndPoint)probe.LocalEndpoint).Port;
            probe.Stop();
            BaseUrl = "http://127.0.0.1:" + port;
            listener.Prefixes.Add(BaseUrl + "/");
            listener.Start();
            new Thread(Serve) { IsBackground = true }.Start();
        }

        /// <summary>Serves a PDF under a path of the standards site (the path of the settings' URLs).</summary>
        public void Add(string path, byte[] content)
        {
            lock (files) files[path] = content;
        }

        void Serve()
        {
            while (listener.IsListening)
            {
                HttpListenerContext ctx;
                try { ctx = listener.GetContext(); }
                catch { return; }
                string path = ctx.Request.Url.AbsolutePath;
                byte[] body;
                lock (files)
                {
                    Requests.Add(path);
                    files.TryGetValue(path, out body);
                }
                ctx.Response.StatusCode = body == null ? 404 : 200;
                if (body != null)
                {
                    ctx.Response.ContentType = "application/pdf";
                    ctx.Response.ContentLength64 = body.Length;
                    ctx.Response.OutputStream.Write(body, 0, body.Length);
                }
                ctx.Response.Close();
            }
        }

        public void Dispose()
        {
            listener.Close();
        }
    }

    static class Data
    {
        /// <summary>Standards folder of the settings' URL for fiscal year 2022-23 (letting July 2022).</summary>
        public const string Fy2022Folder = "/sitefinity/docs/default-source/design/standardplans/2023/idx/";
        public const string CrosswalkPath = "/sitefinity/docs/default-source/design/standardplans/2019/crosswalk.pdf";

        /// <summary>A PDF of the given number of pages, each as wide as <paramref name="width"/> points (to tell them apart).</summary>
        public static byte[] Pdf(double width, int pages = 1)
        {
            var doc = new PdfDocument();
            for (int i = 0; i < pages; i++)
            {
                var page = doc.AddPage();
                page.Width = XUnit.FromPoint(width);
                page.Height = XUnit.FromPoint(300);
            }
            using (var ms = new MemoryStream())
            {
                doc.Save(ms, false);
                return ms.ToArray();
            }
        }

        public static double[] PageWidths(string pdfFile)
        {
            using (var doc = PdfSharp.Pdf.IO.PdfReader.Open(pdfFile, PdfSharp.Pdf.IO.PdfDocumentOpenMode.Import))
                return doc.Pages.Cast<PdfPage>().Select(p => Math.Round(p.Width.Point)).ToArray();
        }

        public static string TempDir()
        {
            var dir = Path.Combine(Path.GetTempPath(), "spisb-" + Guid.NewGuid().ToString("N"));
            Directory.CreateDirectory(dir);
            return dir;
        }

        /// <summary>
        /// A pay-item export: bridge B-0101 with substructure concrete (B10-101 with B10-102) and piling (B40-401),
        /// bridge B-0202 with railing (B50-501 with B50-502), an item without a bridge but with a standard, an item
        /// without a bridge or standard, a bridge item without a standard, and records lacking a number or description.
        /// </summary>
        public static string PayItemFile(string dir)
        {
            string file = Path.Combine(dir, "payitems.xml");
            File.WriteAllText(file,
@"<?xml version=""1.0"" encoding=""utf-8""?>
<Proposal>
  <HeaderInfo><PCN>PCN-4711</PCN></HeaderInfo>
  <ProposalSectionsItems><EIITEM>0400-001-001</EIITEM><IDESCR>Class II Concrete, Substructure   </IDESCR><BRDGID>B-0101</BRDGID></ProposalSectionsItems>
  <ProposalSectionsItems><EIITEM>0455-034-001</EIITEM><IDESCR>Prestressed Concrete Piling</IDESCR><BRDGID>B-0101</BRDGID></ProposalSectionsItems>
  <ProposalSectionsItems><EIITEM>0999-001-001</EIITEM><IDESCR>Mobilization</IDESCR><BRDGID>B-0101</BRDGID></ProposalSectionsItems>
  <ProposalSectionsItems><EIITEM>0521-001-001</EIITEM><IDESCR>Concrete Traffic Railing, Bridge</IDESCR><BRDGID>B-0202</BRDGID></ProposalSectionsItems>
  <ProposalSectionsItems><EIITEM>0521-001-002</EIITEM><IDESCR>Pedestrian Railing, Bridge</IDESCR><BRDGID> </BRDGID></ProposalSectionsItems>
  <ProposalSectionsItems><EIITEM>0998-001-001</EIITEM><IDESCR>Maintenance of Traffic</IDESCR></ProposalSectionsItems>
  <ProposalSectionsItems><EIITEM>0400-001-002</EIITEM><BRDGID>B-0101</BRDGID></ProposalSectionsItems>
  <ProposalSectionsItems><EIITEM></EIITEM><IDESCR>No number</IDESCR><BRDGID>B-0101</BRDGID></ProposalSectionsItems>
</Proposal>");
            return file;
        }

        /// <summary>Serves every standard of the shipped workbook for FY 2022-23 and the crosswalk; widths 101, 102, ... name them.</summary>
        public static readonly Dictionary<string, double> Widths = new Dictionary<string, double>
        {
            { "B10-101", 101 }, { "B10-102", 102 }, { "B40-401", 401 }, { "B50-501", 501 }, { "B50-502", 502 },
            { "B50-503", 503 }, { "B20-201", 201 }, { "crosswalk", 999 },
        };

        public static void ServeStandards(StandardsServer server)
        {
            foreach (var kv in Widths)
            {
                if (kv.Key == "crosswalk")
                    server.Add(CrosswalkPath, Pdf(kv.Value));
                else
                    server.Add(Fy2022Folder + kv.Key + ".pdf", Pdf(kv.Value, kv.Key == "B10-101" ? 2 : 1));
            }
        }
    }
}
