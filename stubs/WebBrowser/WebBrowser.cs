// Stand-in for the page engine behind Mono's System.Windows.Forms.WebBrowser (a renderer, which is not
// rebuilt here): Debian's Mono packages none, so the control falls back to a null engine that loads
// nothing and raises no page events. This one reads each page, an http or https address through
// System.Net and a file from disk, and raises the load events an engine raises (started, committed,
// finished), so the control raises Navigating, Navigated and DocumentCompleted. It keeps its own list
// of the addresses gone to for Back, Forward and Reload. It draws nothing and runs no script, so no
// page ever opens a popup. Only what the control calls on the browser's paths does any work.
using System;
using System.Collections.Generic;
using System.IO;
using System.Net;
using Mono.WebBrowser;
using Mono.WebBrowser.DOM;

#pragma warning disable 0067 // the events of a page nobody draws or scripts never come

namespace Mono.WebKit
{
    public class WebBrowser : IWebBrowser, INavigation
    {
        readonly List<Uri> visited = new List<Uri>();
        int current = -1;
        Document document;

        public bool Load(IntPtr handle, int width, int height) => true;
        public bool Initialized => true;
        public IDocument Document => document;
        public INavigation Navigation => this;
        public IWindow Window => null;
        public bool Offline { get; set; }

        // Nothing is drawn, so there is nothing to size, show or focus
        public void Shutdown() { }
        public void FocusIn(FocusOption focus) { }
        public void FocusOut() { }
        public void Activate() { }
        public void Deactivate() { }
        public void Resize(int width, int height) { }
        public void Render(byte[] data) => throw new NotSupportedException();
        public void Render(string html) => throw new NotSupportedException();
        public void Render(string html, string uri, string contentType) => throw new NotSupportedException();
        public void ExecuteScript(string script) => throw new NotSupportedException();

        public event NodeEventHandler KeyDown, KeyPress, KeyUp, MouseClick, MouseDoubleClick, MouseDown, MouseEnter, MouseLeave, MouseMove, MouseUp;
        public event EventHandler Focus;
        public event CreateNewWindowEventHandler CreateNewWindow;
        public event AlertEventHandler Alert;
        public event LoadStartedEventHandler LoadStarted;
        public event LoadCommitedEventHandler LoadCommited;
        public event ProgressChangedEventHandler ProgressChanged;
        public event LoadFinishedEventHandler LoadFinished;
        public event StatusChangedEventHandler StatusChanged;
        public event SecurityChangedEventHandler SecurityChanged;
        public event ContextMenuEventHandler ContextMenuShown;
        public event NavigationRequestedEventHandler NavigationRequested;

        // An address without a scheme is a web address, as a browser's address bar takes it
        public void Go(string url) => Go(url, LoadFlags.None);

        public void Go(string url, LoadFlags flags)
        {
            Uri address;
            if (!Uri.TryCreate(url, UriKind.Absolute, out address) || !(address.IsFile || address.Scheme == Uri.UriSchemeHttp || address.Scheme == Uri.UriSchemeHttps))
                if (!Uri.TryCreate("http://" + url, UriKind.Absolute, out address)) return;
            visited.RemoveRange(current + 1, visited.Count - current - 1);
            visited.Add(address);
            document = null;
            Show(visited.Count - 1);
        }

        public bool CanGoBack => current > 0;
        public bool CanGoForward => current < visited.Count - 1;
        public int HistoryCount => visited.Count;

        public bool Back()
        {
            if (!CanGoBack) return false;
            Show(current - 1);
            return true;
        }

        public bool Forward()
        {
            if (!CanGoForward) return false;
            Show(current + 1);
            return true;
        }

        public void Reload() => Reload(ReloadOption.None);

        public void Reload(ReloadOption option)
        {
            if (current >= 0) Show(current);
        }

        // A page is read whole within Go, so none is ever left loading
        public void Stop() { }

        public void Home() => throw new NotSupportedException();
        public void Go(int index) => throw new NotSupportedException();
        public void Go(int index, bool relative) => throw new NotSupportedException();

        // Loads the address gone to at that place in the list; one that cannot be read is an empty page.
        // Back, Forward and Reload to a page read again unchanged keep its document, and so what was
        // entered in its fields, as a browser does (Mono's control reloads whenever its form is disabled
        // and enabled again, as it is while a dialog shows).
        void Show(int index)
        {
            current = index;
            string address = visited[index].AbsoluteUri;
            LoadStarted?.Invoke(this, new LoadStartedEventArgs(address, ""));
            string text = Read(visited[index]);
            if (document == null || document.Url != address || document.DocumentElement.OuterHTML != text) document = new Document(address, text);
            LoadCommited?.Invoke(this, new LoadCommitedEventArgs(address));
            LoadFinished?.Invoke(this, new LoadFinishedEventArgs(address));
        }

        static string Read(Uri address)
        {
            try
            {
                if (address.IsFile) return File.ReadAllText(address.LocalPath);
                using (var client = new WebClient()) return client.DownloadString(address);
            }
            catch (System.Exception e) when (e is WebException || e is IOException || e is UnauthorizedAccessException)
            {
                return "";
            }
        }
    }
}
