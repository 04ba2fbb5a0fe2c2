// Stand-in for the mshtml interop assembly: the HTML document interfaces of Internet Explorer's engine,
// only the members 016 (LoginBrowser restyling) and 028 (IECommands) call. Mono's WebBrowser has no
// engine, so no document object implements them here; the callers type-test for them and skip.
using System.Runtime.CompilerServices;

namespace mshtml
{
    public interface IHTMLStyle
    {
        object color { get; set; }
        object backgroundColor { get; set; }
        object height { get; set; }
        object paddingTop { get; set; }
        object paddingBottom { get; set; }
        object paddingLeft { get; set; }
        object paddingRight { get; set; }
        object marginBottom { get; set; }
        string display { get; set; }
        bool textDecorationUnderline { get; set; }
    }

    public interface IHTMLElement
    {
        string className { get; set; }
        string tagName { get; }
        IHTMLStyle style { get; }
        object getAttribute(string strAttributeName, int lFlags = 0);
    }

    public interface IHTMLElementCollection
    {
        int length { get; set; }
        [IndexerName("item")]
        object this[object name] { get; }
    }

    public interface IHTMLDocument2
    {
        string designMode { get; set; }
        bool execCommand(string cmdID, bool showUI = false, object value = null);
    }

    public interface IHTMLDocument3
    {
        IHTMLElement getElementById(string v);
        IHTMLElementCollection getElementsByTagName(string v);
    }

    /// <summary>The document coclass interface.</summary>
    public interface HTMLDocument : IHTMLDocument2, IHTMLDocument3
    {
    }
}
