// Stand-in for the web view's core library (Microsoft.Web.WebView2.Core): no browser engine
// runs under Mono, so nothing is fetched or rendered. It keeps the address, the history, the
// page and the settings, and raises the events that the screens handle. Its internal members
// play the page's side: a message the page posts, a permission or a new window it asks for.
using System;
using System.Collections.Generic;
using System.Text.RegularExpressions;
using System.Threading.Tasks;

namespace Microsoft.Web.WebView2.Core
{
    public class CoreWebView2EnvironmentOptions
    {
        public CoreWebView2EnvironmentOptions(string additionalBrowserArguments) { }
    }

    public class CoreWebView2Environment
    {
        public static Task<CoreWebView2Environment> CreateAsync(string browserExecutableFolder, string userDataFolder, CoreWebView2EnvironmentOptions options)
            => Task.FromResult(new CoreWebView2Environment());
    }

    public class CoreWebView2InitializationCompletedEventArgs : EventArgs
    {
        public bool IsSuccess => InitializationException == null;
        public Exception InitializationException { get; internal set; }
    }

    public class CoreWebView2Settings
    {
        public bool IsScriptEnabled { get; set; } = true;
        public bool AreDefaultContextMenusEnabled { get; set; } = true;
        public bool AreDevToolsEnabled { get; set; } = true;
        public bool AreBrowserAcceleratorKeysEnabled { get; set; } = true;
        public bool AreHostObjectsAllowed { get; set; } = true;
    }

    public enum CoreWebView2WebResourceContext { All }

    public enum CoreWebView2PermissionKind { UnknownPermission, Microphone, Camera, Geolocation, Notifications }

    public enum CoreWebView2PermissionState { Default, Allow }

    public class CoreWebView2NavigationStartingEventArgs : EventArgs
    {
        public string Uri { get; internal set; }
    }

    public class CoreWebView2HttpRequestHeaders
    {
        readonly Dictionary<string, string> headers = new Dictionary<string, string>(StringComparer.OrdinalIgnoreCase);
        public void SetHeader(string name, string value) => headers[name] = value;
        public string GetHeader(string name) => headers.TryGetValue(name, out string value) ? value : null;
    }

    public class CoreWebView2WebResourceRequest
    {
        public string Uri { get; internal set; }
        public CoreWebView2HttpRequestHeaders Headers { get; } = new CoreWebView2HttpRequestHeaders();
    }

    public class CoreWebView2WebResourceRequestedEventArgs : EventArgs
    {
        public CoreWebView2WebResourceRequest Request { get; internal set; }
    }

    public class CoreWebView2WebMessageReceivedEventArgs : EventArgs
    {
        internal string Message;
        public string TryGetWebMessageAsString() => Message;
    }

    public class CoreWebView2PermissionRequestedEventArgs : EventArgs
    {
        public CoreWebView2PermissionKind PermissionKind { get; internal set; }
        public CoreWebView2PermissionState State { get; set; }
    }

    public class CoreWebView2NewWindowRequestedEventArgs : EventArgs
    {
        public string Uri { get; internal set; }
        public bool Handled { get; set; }
    }

    public class CoreWebView2
    {
        readonly List<string> filters = new List<string>();
        readonly Stack<string> history = new Stack<string>();

        internal CoreWebView2() { }

        public CoreWebView2Settings Settings { get; } = new CoreWebView2Settings();
        public string Source { get; private set; } = "about:blank";
        // The markup of the page shown by NavigateToString, or null after Navigate.
        internal string Page { get; private set; }

        public event EventHandler<CoreWebView2NavigationStartingEventArgs> NavigationStarting;
        public event EventHandler<CoreWebView2WebResourceRequestedEventArgs> WebResourceRequested;
        public event EventHandler<CoreWebView2WebMessageReceivedEventArgs> WebMessageReceived;
        public event EventHandler<CoreWebView2PermissionRequestedEventArgs> PermissionRequested;
        public event EventHandler<CoreWebView2NewWindowRequestedEventArgs> NewWindowRequested;

        public void AddWebResourceRequestedFilter(string uri, CoreWebView2WebResourceContext resourceContext) => filters.Add(uri);

        public void Navigate(string uri)
        {
            NavigationStarting?.Invoke(this, new CoreWebView2NavigationStartingEventArgs { Uri = uri });
            if (filters.Exists(filter => Regex.IsMatch(uri, "^" + Regex.Escape(filter).Replace(@"\*", ".*") + "$")))
            {
                WebResourceRequested?.Invoke(this, new CoreWebView2WebResourceRequestedEventArgs { Request = new CoreWebView2WebResourceRequest { Uri = uri } });
            }
            history.Push(Source);
            Source = uri;
            Page = null;
        }

        public void NavigateToString(string htmlContent)
        {
            history.Push(Source);
            Source = "about:blank";
            Page = htmlContent;
        }

        public void GoBack()
        {
            if (history.Count > 0)
            {
                Source = history.Pop();
            }
        }

        internal void PostMessageFromPage(string message)
            => WebMessageReceived?.Invoke(this, new CoreWebView2WebMessageReceivedEventArgs { Message = message });

        internal CoreWebView2PermissionState RequestPermission(CoreWebView2PermissionKind kind)
        {
            var args = new CoreWebView2PermissionRequestedEventArgs { PermissionKind = kind };
            PermissionRequested?.Invoke(this, args);
            return args.State;
        }

        internal bool RequestNewWindow(string uri)
        {
            var args = new CoreWebView2NewWindowRequestedEventArgs { Uri = uri };
            NewWindowRequested?.Invoke(this, args);
            return args.Handled;
        }
    }
}
