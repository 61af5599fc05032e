// Page-engine stand-in, not a renderer: Mono's WebBrowser loads it with MONO_BROWSER_ENGINE=webkit.
// C#, not VB, because VB cannot implement IWebBrowser (CreateNewWindow's delegate returns a Boolean).
// It reads a page, shows its text (and an image page's image) in a Label, and answers the DOM
// members that System.Windows.Forms calls; everything else in IWebBrowser and INavigation is empty.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Drawing;
using System.IO;
using System.Linq;
using System.Net;
using System.Reflection;
using System.Runtime.Remoting.Messaging;
using System.Runtime.Remoting.Proxies;
using System.Windows.Forms;
using HtmlAgilityPack;
using Mono.WebBrowser;
using Mono.WebBrowser.DOM;

namespace Mono.WebKit
{
    public class WebBrowser : IWebBrowser, INavigation
    {
        Label view;
        IDocument document;

        public bool Load(IntPtr handle, int width, int height)
        {
            // A Label takes no focus, so the keys still reach the WebBrowser control.
            view = new Label { Dock = DockStyle.Fill, BackColor = Color.White, ImageAlign = ContentAlignment.TopLeft };
            Control.FromHandle(handle).Controls.Add(view);
            return true;
        }

        public IDocument Document { get { return document; } }
        public INavigation Navigation { get { return this; } }

        /// <summary>
        /// The whole page is read and parsed before Go returns, and LoadStarted, LoadCommited and
        /// LoadFinished are raised one after another within this call, whereas a real engine loads
        /// in the background and raises them as the load progresses.
        /// </summary>
        public void Go(string url)
        {
            LoadStarted?.Invoke(this, new LoadStartedEventArgs(url, ""));
            var uri = new Uri(url);
            string source;
            if (uri.IsFile)
                source = File.ReadAllText(uri.LocalPath);
            else
                using (var web = new WebClient())
                    source = web.DownloadString(uri);

            var page = new HtmlAgilityPack.HtmlDocument();
            page.LoadHtml(source);
            var nodes = page.DocumentNode.Descendants().ToList();
            bool text = uri.AbsolutePath.EndsWith(".txt", StringComparison.OrdinalIgnoreCase);
            view.Text = text ? source : HtmlEntity.DeEntitize((page.DocumentNode.SelectSingleNode("//body") ?? page.DocumentNode).InnerText);
            view.Image = nodes.Where(n => n.Name == "img")
                .Select(n => new Uri(uri, n.GetAttributeValue("src", "")))
                .Where(u => u.IsFile && File.Exists(u.LocalPath))
                .Select(u => Image.FromFile(u.LocalPath)).FirstOrDefault();

            var title = nodes.FirstOrDefault(n => n.Name == "title");
            document = Dom.Make<IDocument>(new Dictionary<string, object> {
                { "Url", url },
                { "Title", title == null ? "" : title.InnerText },
                { "DocumentElement", Element(source) },
                { "Links", Elements(nodes.Where(n => (n.Name == "a" || n.Name == "area") && n.Attributes["href"] != null)) },
                { "Images", Elements(nodes.Where(n => n.Name == "img")) },
            });
            LoadCommited?.Invoke(this, new LoadCommitedEventArgs(url));
            LoadFinished?.Invoke(this, new LoadFinishedEventArgs(url));
        }

        static IElement Element(string outerHtml)
        {
            return Dom.Make<IElement>(new Dictionary<string, object> { { "OuterHTML", outerHtml } });
        }

        static IElementCollection Elements(IEnumerable<HtmlNode> nodes)
        {
            return Dom.Make<IElementCollection>(null, nodes.Select(n => Element(n.OuterHtml)).ToList());
        }

        // Answers a DOM interface's members by name: a property from the table, a collection's
        // fresh enumerator from its list, and a default for anything else.
        class Dom : RealProxy
        {
            readonly Dictionary<string, object> members;
            readonly IList items;

            Dom(Type type, Dictionary<string, object> members, IList items) : base(type)
            {
                this.members = members ?? new Dictionary<string, object>();
                this.items = items;
            }

            public static T Make<T>(Dictionary<string, object> members, IList items = null)
            {
                return (T)new Dom(typeof(T), members, items).GetTransparentProxy();
            }

            public override IMessage Invoke(IMessage msg)
            {
                var call = (IMethodCallMessage)msg;
                var type = ((MethodInfo)call.MethodBase).ReturnType;
                object value = null;
                if (items != null && call.MethodName == "GetEnumerator")
                    value = items.GetEnumerator();
                else if (!members.TryGetValue(call.MethodName.Replace("get_", ""), out value) && type.IsValueType && type != typeof(void))
                    value = Activator.CreateInstance(type);
                return new ReturnMessage(value, null, 0, call.LogicalCallContext, call);
            }
        }

        public bool Initialized { get { return view != null; } }
        /// <summary>
        /// Window is always null in this stub, whereas a real engine gives the loaded page's
        /// window.
        /// </summary>
        public IWindow Window { get { return null; } }
        public bool Offline { get; set; }
        public void Activate() { }
        public void Deactivate() { }
        public void ExecuteScript(string script) { }
        public void FocusIn(FocusOption focus) { }
        public void FocusOut() { }
        public void Render(byte[] data) { }
        public void Render(string html) { }
        public void Render(string html, string uri, string contentType) { }
        public void Resize(int width, int height) { }
        public void Shutdown() { }

        /// <summary>
        /// No history is kept: Back and Forward always return false and HistoryCount is 0, whereas
        /// a real engine moves through the pages it has visited.
        /// </summary>
        public bool Back() { return false; }
        public bool Forward() { return false; }
        public void Go(int index) { }
        public void Go(int index, bool relative) { }
        /// <summary>
        /// The flags are ignored, and the page loads exactly as with Go(url).
        /// </summary>
        public void Go(string url, LoadFlags flags) { Go(url); }
        public void Home() { }
        public void Reload() { }
        public void Reload(ReloadOption option) { }
        public void Stop() { }
        public bool CanGoBack { get { return false; } }
        public bool CanGoForward { get { return false; } }
        public int HistoryCount { get { return 0; } }

        public event LoadStartedEventHandler LoadStarted;
        public event LoadCommitedEventHandler LoadCommited;
        public event LoadFinishedEventHandler LoadFinished;
#pragma warning disable 67
        public event AlertEventHandler Alert;
        public event ContextMenuEventHandler ContextMenuShown;
        public event CreateNewWindowEventHandler CreateNewWindow;
        public event EventHandler Focus;
        public event NodeEventHandler KeyDown, KeyPress, KeyUp;
        public event NodeEventHandler MouseClick, MouseDoubleClick, MouseDown, MouseEnter, MouseLeave, MouseMove, MouseUp;
        public event NavigationRequestedEventHandler NavigationRequested;
        public event ProgressChangedEventHandler ProgressChanged;
        public event SecurityChangedEventHandler SecurityChanged;
        public event StatusChangedEventHandler StatusChanged;
#pragma warning restore 67
    }
}
