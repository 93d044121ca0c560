/*
 * Splits a range of text into tokens. At each non-whitespace position every pattern in
 * _elementLanguage is tried, and the longest match length becomes one token named after its
 * pattern; a character that no pattern matches becomes a one-character "_default" token. Analize
 * rebuilds the list and rewinds the cursor, and NextToken then hands the tokens out in order until
 * it returns null.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Text.RegularExpressions;

namespace editor
{
    public class Analizer
    {
        private List<Token> _mylist;
        private int _currentElem;

        /// <summary>
        /// When true, the first pattern that matches at a position is kept instead of the longest
        /// one.
        /// </summary>
        public bool returnFirst = false;

        public Dictionary<String, String> _elementLanguage;

        public Analizer()
        {
            _mylist = new List<Token>();
            _elementLanguage = new Dictionary<String, String>();
        }

        public Token NextToken()
        {
            if (_currentElem < _mylist.Count)
            {
                return _mylist[_currentElem++];
            }
            else
                return null;
        }


        /// <summary>
        /// last is exclusive, and whitespace yields no token. Example with one pattern [a-z]+ on
        /// "ab c": a token of length 2 at 0, then a token of length 1 at 3.
        /// </summary>
        public void Analize(ref String text, int position, int last)
        {
            _currentElem = 0;
            _mylist.Clear();

            int pos = position;
            string elemType="";

        while (pos < last)
        {

            if (text[pos] == ' ' || text[pos] == '\n' || text[pos] == '\r' || text[pos] == '\t')
            {
                pos++;
                continue;
            }

            Int32 longueurMatch = 0;
            foreach (KeyValuePair<string, string> pair in _elementLanguage)
            {
                Regex r = new Regex(pair.Value, RegexOptions.IgnoreCase | RegexOptions.Singleline);
                Match maTch = r.Match(text, pos, last - pos);
                // Only a strictly longer match replaces the kept one, so on equal lengths the
                // entry met first in the dictionary's enumeration wins.
                if (maTch.Success)
                    if (longueurMatch < maTch.Value.Length)
                    {
                        longueurMatch = maTch.Value.Length;
                        elemType = pair.Key;
                        if (returnFirst)
                            break;
                    }
            }

            if (longueurMatch == 0)
            {
                _mylist.Add(new Token("_default",pos, 1));
                pos++;
            }
            else
            {
                _mylist.Add(new Token(elemType, pos, longueurMatch));
                pos += longueurMatch;
            }
        }
        }
    }
}
