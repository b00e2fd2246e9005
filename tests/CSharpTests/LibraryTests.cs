/*
 * Checks the argument splitting and delimiter helpers, including empty results past the last
 * argument, an unclosed quote and null text.
 */
using Pmcc;
using Xunit;

namespace CSharpTests
{
    public class LibraryTests
    {
        readonly Library library = new Library();

        [Fact]
        public void ArgumentsAndTheTextLeftAndRightOfADelimiter()
        {
            // The quotes stop runs of spaces from being collapsed, so the quoted argument keeps
            // its two spaces while the extra space after !say is trimmed away.
            string text = "!say  \"two  words\" next";
            Assert.Equal("!say", library.ExtractArgument(text, 1));
            Assert.Equal("two  words", library.ExtractArgument(text, 2));
            Assert.Equal("next", library.ExtractArgument(text, 3));
            Assert.Equal("", library.ExtractArgument(text, 4));
            // With no quote in the text, the four spaces collapse to one before splitting.
            Assert.Equal("b", library.ExtractArgument("a    b", 2));
            Assert.Equal("", library.ExtractArgument("!say \"open", 2));

            text = "!query host:27015 Quake3";
            Assert.Equal("host:27015 Quake3", library.RightOf(text, " ", false, false));
            Assert.Equal("Quake3", library.RightOf(text, " ", false, true));
            Assert.Equal("!query", library.LeftOf(text, " ", false, false));
            Assert.Equal("!query host:27015", library.LeftOf(text, " ", false, true));
            // Only the case-insensitive search finds the delimiter; the case-sensitive one misses
            // it and returns the whole text.
            Assert.Equal(" Sunny.", library.RightOf("From YAHOO! Sunny.", "Yahoo!", true, false));
            Assert.Equal("From YAHOO! Sunny.", library.RightOf("From YAHOO! Sunny.", "Yahoo!", false, false));
            Assert.Equal("host", library.LeftOf("host", ":", false, false));
            Assert.Equal("", library.RightOf(null, ":", false, false));
        }
    }
}
