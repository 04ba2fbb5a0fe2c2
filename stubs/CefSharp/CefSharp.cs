// Stands in for CefSharp.dll (CefSharp core: Cef, CefSettings, the browser interfaces and handlers).
// There is no browser engine here: Cef.Initialize only records its settings, and the browsers
// (CefSharp.WinForms.ChromiumWebBrowser) show the address they were given and answer every script
// call as "not available".
using System;
using System.Collections.Generic;
using System.Threading.Tasks;

namespace CefSharp
{
    public enum LogSeverity { Default = 0, Verbose = 1, Info = 2, Warning = 3, Error = 4, Disable = 99 }

    /// <summary>Settings handed to Cef.Initialize.</summary>
    public class CefSettings
    {
        public IDictionary<string, string> CefCommandLineArgs { get; } = new Dictionary<string, string>();
        public LogSeverity LogSeverity { get; set; } = LogSeverity.Default;
    }

    /// <summary>The process-wide engine state.</summary>
    public static class Cef
    {
        public static bool IsInitialized { get; private set; }
        public static CefSettings Settings { get; private set; }

        public static bool Initialize(CefSettings settings)
        {
            if (IsInitialized) return false;
            Settings = settings ?? new CefSettings();
            IsInitialized = true;
            return true;
        }
    }

    /// <summary>The outcome of a script run in a page.</summary>
    public class JavascriptResponse
    {
        public bool Success { get; set; }
        public string Message { get; set; }
        public object Result { get; set; }
    }

    public class IsBrowserInitializedChangedEventArgs : EventArgs
    {
        public IsBrowserInitializedChangedEventArgs(bool isBrowserInitialized) { IsBrowserInitialized = isBrowserInitialized; }
        public bool IsBrowserInitialized { get; }
    }

    /// <summary>A browser instance (what a control's GetBrowser returns).</summary>
    public interface IBrowser : IDisposable
    {
        int Identifier { get; }
        bool IsDisposed { get; }
        IFrame MainFrame { get; }
    }

    public interface IFrame
    {
        string Url { get; }
        void LoadUrl(string url);
    }

    /// <summary>A browser control.</summary>
    public interface IWebBrowser : IDisposable
    {
        string Address { get; }
        bool IsBrowserInitialized { get; }
        IContextMenuHandler MenuHandler { get; set; }
        IRequestHandler RequestHandler { get; set; }
        void Load(string url);
        Task<JavascriptResponse> EvaluateScriptAsync(string script);
    }

    public interface IMenuModel
    {
        int Count { get; }
        bool Clear();
    }

    public interface IContextMenuParams { }
    public interface IRunContextMenuCallback : IDisposable { void Cancel(); }

    public enum CefMenuCommand { NotFound = -1, Back = 100, Forward = 101, Reload = 102, Copy = 111, Paste = 112 }

    [Flags]
    public enum CefEventFlags { None = 0, ShiftDown = 2, ControlDown = 4, AltDown = 8, LeftMouseButton = 16 }

    /// <summary>Shapes the page's context menu.</summary>
    public interface IContextMenuHandler
    {
        void OnBeforeContextMenu(IWebBrowser browserControl, IBrowser browser, IFrame frame, IContextMenuParams parameters, IMenuModel model);
        bool OnContextMenuCommand(IWebBrowser browserControl, IBrowser browser, IFrame frame, IContextMenuParams parameters, CefMenuCommand commandId, CefEventFlags eventFlags);
        void OnContextMenuDismissed(IWebBrowser browserControl, IBrowser browser, IFrame frame);
        bool RunContextMenu(IWebBrowser browserControl, IBrowser browser, IFrame frame, IContextMenuParams parameters, IMenuModel model, IRunContextMenuCallback callback);
    }

    /// <summary>Sees the page's requests. No page loads here, so nothing calls it.</summary>
    public interface IRequestHandler { }
}
