// Stands in for CefSharp.WinForms.ChromiumWebBrowser, the Chromium browser control. There is no
// engine: the control shows the address it was asked to load, becomes "initialised" when its
// window is created, keeps the objects registered for scripts, and answers every script call at
// once as not available, so nothing waits for a page that will never run.
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Threading.Tasks;
using System.Windows.Forms;

namespace CefSharp.WinForms
{
    /// <summary>
    /// The browser is made at most once, in OnHandleCreated, which raises
    /// IsBrowserInitializedChanged only then, so registering script objects fails once the handle
    /// exists. Unlike the real control, ShowDevTools opens nothing, and RegisterAsyncJsObject
    /// registers exactly as RegisterJsObject does, with no separate asynchronous binding.
    /// </summary>
    public class ChromiumWebBrowser : Control, IWebBrowser
    {
        private readonly Dictionary<string, object> _jsObjects = new Dictionary<string, object>();
        private readonly Label _label;
        private Browser _browser;
        private string _address;

        public event EventHandler<IsBrowserInitializedChangedEventArgs> IsBrowserInitializedChanged;

        public ChromiumWebBrowser(string address)
        {
            _label = new Label { Dock = DockStyle.Fill, TextAlign = ContentAlignment.MiddleCenter, BackColor = Color.White };
            Controls.Add(_label);
            Load(address);
        }

        public string Address => _address;
        public bool IsBrowserInitialized => _browser != null;
        public IContextMenuHandler MenuHandler { get; set; }
        public IRequestHandler RequestHandler { get; set; }

        /// <summary>The objects registered for the page's scripts, by name.</summary>
        public IReadOnlyDictionary<string, object> JavascriptObjects => _jsObjects;

        public void Load(string url)
        {
            _address = url;
            _label.Text = url + Environment.NewLine + "(no browser engine on this machine)";
            _browser?.SetUrl(url);
        }

        public void RegisterJsObject(string name, object objectToBind, bool camelCaseJavascriptNames = true)
        {
            if (IsBrowserInitialized) throw new InvalidOperationException("Objects must be registered before the browser is created.");
            _jsObjects.Add(name, objectToBind);
        }

        public void RegisterAsyncJsObject(string name, object objectToBind, bool camelCaseJavascriptNames = true)
        {
            RegisterJsObject(name, objectToBind, camelCaseJavascriptNames);
        }

        public Task<JavascriptResponse> EvaluateScriptAsync(string script)
        {
            return Task.FromResult(new JavascriptResponse { Success = false, Message = "Script execution is not available: no browser engine." });
        }

        public void ShowDevTools() { }

        public IBrowser GetBrowser()
        {
            if (_browser == null) throw new InvalidOperationException("The browser has not been initialised yet.");
            return _browser;
        }

        protected override void OnHandleCreated(EventArgs e)
        {
            base.OnHandleCreated(e);
            if (_browser == null)
            {
                _browser = new Browser(_address);
                IsBrowserInitializedChanged?.Invoke(this, new IsBrowserInitializedChangedEventArgs(true));
            }
        }

        protected override void Dispose(bool disposing)
        {
            if (disposing) _browser?.Dispose();
            base.Dispose(disposing);
        }

        private sealed class Browser : IBrowser, IFrame
        {
            private static int _next;
            public Browser(string url) { Url = url; Identifier = ++_next; }
            public int Identifier { get; }
            public bool IsDisposed { get; private set; }
            public IFrame MainFrame => this;
            public string Url { get; private set; }
            public void LoadUrl(string url) => Url = url;
            internal void SetUrl(string url) => Url = url;
            public void Dispose() => IsDisposed = true;
        }
    }
}
