using System;

namespace editor
{
    /// <summary>
    /// One piece of text found by Analizer: its type name, its start and its length.
    /// </summary>
    public class Token
    {
        public String type;
        public int position;
        public int longueur;

        public Token(String type, int position, int longueur)
        {
            this.type = type;
            this.position = position;
            this.longueur = longueur;
        }
    }
}
