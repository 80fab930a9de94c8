// Stand-in for the web browser engine that Mono's WinForms WebBrowser loads when
// MONO_BROWSER_ENGINE=webkit: assembly mono-webkit, class Mono.WebKit.WebBrowser, an IWebBrowser.
// It renders nothing; all it does is Engine's (stubs/mono-webkit-engine/Engine.vb). This shim is C#
// because Visual Basic cannot declare an event whose delegate returns a value, as
// IWebBrowser.CreateNewWindow's does (BC31084), and so cannot implement IWebBrowser.
namespace Mono.WebKit
{
    public class WebBrowser : Engine, Mono.WebBrowser.IWebBrowser
    {
        // No page opens a window of its own here, so nobody is told of one.
        public event Mono.WebBrowser.CreateNewWindowEventHandler CreateNewWindow { add { } remove { } }
    }
}
