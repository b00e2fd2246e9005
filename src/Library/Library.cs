using System;
using System.Net;
using System.Web.Services.Protocols;

namespace Pmcc
{
    /// <summary>
    /// Text helpers shared by the plugins' command handlers.
    /// </summary>
    public class Library
    {
        /// <summary>
        /// Returns the argument at the 1-based position, with a quoted argument counted as one. Past
        /// the last argument the result is empty.
        /// </summary>
        public string ExtractArgument(string text, int argument)
        {
            if (string.IsNullOrEmpty(text))
                return "";
            int pos = 0;
            string result = string.Empty;
            // Runs of spaces are collapsed only when there are no quotes, so spacing inside a
            // quoted argument is kept.
            if (text.IndexOf('"') == -1)
            {
                while (text.IndexOf("  ", StringComparison.Ordinal) != -1)
                    text = text.Replace("  ", " ");
            }
            // Each pass strips one argument off text, so after the loop result holds the requested one.
            while (pos != argument)
            {
                pos++;
                result = ExtractArg(ref text);
                text = text.Trim();
            }
            return result;
        }

        /// <summary>
        /// Removes the first argument from text and returns it. An unclosed quote leaves text as it
        /// is and returns empty, so later arguments are empty too.
        /// </summary>
        private static string ExtractArg(ref string text)
        {
            string result;
            text = text.Trim();
            if (text.StartsWith("\""))
            {
                int pos = text.IndexOf('"', 1) + 1;
                if (pos == 0)
                    return string.Empty;
                result = text.Substring(1, pos - 2);
                text = text.Substring(pos);
            }
            else
            {
                // The argument runs up to the first space or double quote, or to the end.
                int pos = text.Length + 1;
                int posspace = text.IndexOf(' ') + 1;
                int posquote = text.IndexOf('"') + 1;
                if (posspace > 0 && posspace < pos) pos = posspace;
                if (posquote > 0 && posquote < pos) pos = posquote;
                result = text.Substring(0, pos - 1);
                text = pos > text.Length ? string.Empty : text.Substring(pos - 1);
            }
            result = result.Trim();
            if (result.Length == 0)
                return string.Empty;
            text = text.Trim();
            return result;
        }

        /// <summary>
        /// The text left of the first (or, with last, the last) occurrence of delim. Where delim is
        /// missing the whole text is returned; null gives an empty string.
        /// </summary>
        public string LeftOf(string text, string delim, bool ignoreCase, bool last)
        {
            int pos = Find(text, delim, ignoreCase, last);
            return pos < 0 ? text ?? "" : text.Substring(0, pos);
        }

        /// <summary>
        /// The text right of the first (or, with last, the last) occurrence of delim. Where delim is
        /// missing the whole text is returned; null gives an empty string.
        /// </summary>
        public string RightOf(string text, string delim, bool ignoreCase, bool last)
        {
            int pos = Find(text, delim, ignoreCase, last);
            return pos < 0 ? text ?? "" : text.Substring(pos + delim.Length);
        }

        private static int Find(string text, string delim, bool ignoreCase, bool last)
        {
            if (string.IsNullOrEmpty(text))
                return -1;
            StringComparison comparison = ignoreCase ? StringComparison.OrdinalIgnoreCase : StringComparison.Ordinal;
            return last ? text.LastIndexOf(delim, comparison) : text.IndexOf(delim, comparison);
        }
    }
}

namespace Nornedor
{
    /// <summary>
    /// The shared text helpers, and what the plugins' SOAP clients need.
    /// </summary>
    public class Library : Pmcc.Library
    {
        /// <summary>
        /// An empty proxy: the service's requests go straight to its own Url, whatever proxy the
        /// machine's settings name.
        /// </summary>
        public IWebProxy GetDummyProxy(HttpWebClientProtocol service)
        {
            return new WebProxy();
        }
    }
}
