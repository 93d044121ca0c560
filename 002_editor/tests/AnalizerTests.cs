/*
 * Checks how Analizer splits a range of text into tokens. A longer pattern match beats a shorter
 * one unless returnFirst is set, characters no pattern matches become one-character "_default"
 * tokens, blanks and line breaks give no token, and nothing outside the given range is read.
 */
using System;
using System.Collections.Generic;
using Xunit;

namespace editor.Tests
{
    public class AnalizerTests
    {
        /// <summary>
        /// Runs one analysis, then drains NextToken until it returns null, so each token shows as
        /// "type@position+length" in the order it was given.
        /// </summary>
        private static List<string> Tokens(Analizer analizer, string text, int position, int last)
        {
            analizer.Analize(ref text, position, last);
            List<string> found = new List<string>();
            Token token;
            while ((token = analizer.NextToken()) != null)
                found.Add(token.type + "@" + token.position + "+" + token.longueur);
            return found;
        }

        [Fact]
        public void LongestMatchWinsUnlessReturnFirstIsSet()
        {
            Analizer analizer = new Analizer();
            analizer._elementLanguage["short"] = "^ab";
            analizer._elementLanguage["long"] = "^abcd";
            Assert.Equal(new[] { "long@0+4" }, Tokens(analizer, "abcd", 0, 4));
            analizer.returnFirst = true;
            Assert.Equal(new[] { "short@0+2", "_default@2+1", "_default@3+1" }, Tokens(analizer, "abcd", 0, 4));
        }

        [Fact]
        public void UnmatchedCharactersAreDefaultTokensAndBlanksMakeNone()
        {
            Analizer analizer = new Analizer();
            analizer._elementLanguage["number"] = "^[0-9]+";
            Assert.Equal(new[] { "number@0+2", "_default@4+1", "number@7+1" }, Tokens(analizer, "12 \tx\r\n3", 0, 8));
        }

        [Fact]
        public void OnlyTheRangeFromPositionToLastIsRead()
        {
            Analizer analizer = new Analizer();
            analizer._elementLanguage["number"] = "^[0-9]+";
            // With position 2 and last 4 only "23" is read, so last is where reading stops, not a
            // length.
            Assert.Equal(new[] { "number@2+2" }, Tokens(analizer, "1 2345", 2, 4));
        }
    }
}
