/*
 * Reads a whitespace-separated exchange file into a few fields and writes it back in a sectioned
 * layout. The constructor creates the file empty if it is missing and strips everything after each
 * '!'. It then walks the tokens in a fixed order: three header values, a count followed by that
 * many input values, LUN, debug and a file path, checking that every skipped token exists.
 * ecrireFichier rebuilds the whole text from the fields and overwrites the same file, and the
 * tokens the reader skips line up with the layout it writes.
 */
using System;
using System.Collections.Generic;
using System.IO.MemoryMappedFiles;
using System.IO;
using System.Text.RegularExpressions;

namespace editor
{
    public class EchangeTRNSYS
    {
        private int _typeNumber;
         /// <summary>
         /// Setters are public but getters are private, so callers can only assign these values and
         /// only ecrireFichier reads them.
         /// </summary>
         public int typeNumber
        {
            private get { return _typeNumber; }
            set { _typeNumber = value; }
         }

      private int _unitNumber;
      public int unitNumber
      {
          private get { return _unitNumber; }
          set { _unitNumber = value; }
      }

      private string _typeName;
      public string typeName
      {
          private get { return _typeName; }
          set { _typeName = value; }
      }

        private int nbCycleInput = 1;
        /// <summary>
        /// The number of input values; it is written both as the cycle repetition and as the
        /// variable count of the INPUTS section.
        /// </summary>
        public int nbRepetition { get { return inputs.Count; } }

       private List<double> _inputs = new List<double>();

       public List<double> inputs { get { return _inputs; } }

       private int nbCycleParameters;
       /// <summary>
       /// Written as the PARAMETERS variable count, matching the four values that follow it there:
       /// LUN, debug, nbOut and nbIn.
       /// </summary>
       private int nbVariablesParameters = 4;
       private int LUN;
       private int debug;

        private int _nbOut;
        /// <summary>
        /// The reader skips the nout value, so this holds only what a caller assigns before
        /// ecrireFichier; if nothing is assigned it is written as 0.
        /// </summary>
        public int nbOut
        {
            private get { return _nbOut; }
            set { _nbOut = value; }
        }
       private int nbIn { get { return _inputs.Count; } }

       private int nbCycleDerivatives;
       private int nbVariablesDerivatives;

       private int nbFiles = 1;

       public string pathExternalFiles;

       private int specialCards;

       private int comments;

       /// <summary>
       /// Path of the file, kept from the constructor so that ecrireFichier overwrites the file it
       /// was read from.
       /// </summary>
       string echange;

        /// <summary>
        /// Throws "Bad file format" as soon as an expected token is absent, so a freshly created
        /// empty file fails at the first token; a non-numeric token where a number is expected
        /// makes Convert throw its own FormatException.
        /// </summary>
        public EchangeTRNSYS(String fichier)
        {
            String text = "";
            FileStream fs;
            StreamReader sr;
            try
            {
                echange = fichier;
                if (!File.Exists(fichier))
                {
                    // Create file 
                    fs = File.Create(fichier);
                    fs.Close();
                }

                sr = new StreamReader(fichier);

                text = sr.ReadToEnd();

                sr.Close();
            }
            catch (Exception e)
            {
                throw new Exception(e.Message);
            }

            // '.' stops before '\n' but consumes '\r', so "1 2 NAME ! note\r\n" becomes "1 2 NAME
            // \n"; since tokens are split on any whitespace, either line break serves.
            string findComment = @"(!.*)";
            text = Regex.Replace(text, findComment, "");

            string findBlankLines = @"(\r\n)+";
            text = Regex.Replace(text, findBlankLines, "\r\n");
           
            // Every run of characters other than space, tab, CR and LF is one token, and NextMatch
            // below steps through them in order.
            string elem = @"[^ \t\n\r]+";
            Regex r = new Regex(elem);
            Match maTch = r.Match(text);

            if (maTch.Success)
                typeNumber = Convert.ToInt32(maTch.ToString());
            else
                throw new Exception("Bad file format");

            maTch = maTch.NextMatch();
            if (maTch.Success)
                unitNumber = Convert.ToInt32(maTch.ToString());
            else
                throw new Exception("Bad file format");


            maTch = maTch.NextMatch();
            if (maTch.Success)
                typeName = maTch.ToString();
            else
                throw new Exception("Bad file format");


            // In the layout ecrireFichier writes, the five tokens skipped here are the INPUTS
            // keyword, the cycle count, the cycle repetition and the two zeros.
            maTch = maTch.NextMatch();
            if (!maTch.Success)
                throw new Exception("Bad file format");

            maTch = maTch.NextMatch();
            if (!maTch.Success)
                throw new Exception("Bad file format");

            maTch = maTch.NextMatch();
            if (!maTch.Success)
                throw new Exception("Bad file format");

            maTch = maTch.NextMatch();
            if (!maTch.Success)
                throw new Exception("Bad file format");

            maTch = maTch.NextMatch();
            if (!maTch.Success)
                throw new Exception("Bad file format");

           
            // The count of input values that follow; zero or a negative count reads none. Example:
            // "2 1.5 3" adds 1.5 and 3 to inputs.
            int nbVar = 0;
            maTch = maTch.NextMatch();
            if (maTch.Success)
                nbVar = Convert.ToInt32(maTch.ToString());
            else
                throw new Exception("Bad file format");
            while(nbVar-- > 0)
            {
                maTch = maTch.NextMatch();
                // Values are parsed with the current culture, the same culture ecrireFichier
                // formats them with.
                if (maTch.Success)
                    inputs.Add(Convert.ToDouble(maTch.ToString()));
                else
                    throw new Exception("Bad file format");
            }



            // Skipped here: the PARAMETERS keyword, its cycle count and its variable count.
            maTch = maTch.NextMatch();
            if (!maTch.Success)
                throw new Exception("Bad file format");

            maTch = maTch.NextMatch();
            if (!maTch.Success)
                throw new Exception("Bad file format");

            maTch = maTch.NextMatch();
            if (!maTch.Success)
                throw new Exception("Bad file format");


            maTch = maTch.NextMatch();
            if (maTch.Success)
                LUN = Convert.ToInt32(maTch.ToString());
            else
                throw new Exception("Bad file format");

            maTch = maTch.NextMatch();
            if (maTch.Success)
                debug = Convert.ToInt32(maTch.ToString());
            else
                throw new Exception("Bad file format");


            // Seven tokens are skipped: nout, nin, the DERIVATIVES keyword with its two counts,
            // and the EXTERNAL_FILES keyword with its file count.
            maTch = maTch.NextMatch();
            if (!maTch.Success)
                throw new Exception("Bad file format");
            
            maTch = maTch.NextMatch();
            if (!maTch.Success)
                throw new Exception("Bad file format");

            maTch = maTch.NextMatch();
            if (!maTch.Success)
                throw new Exception("Bad file format");

            maTch = maTch.NextMatch();
            if (!maTch.Success)
                throw new Exception("Bad file format");

            maTch = maTch.NextMatch();
            if (!maTch.Success)
                throw new Exception("Bad file format");

            maTch = maTch.NextMatch();
            if (!maTch.Success)
                throw new Exception("Bad file format");

            maTch = maTch.NextMatch();
            if (!maTch.Success)
                throw new Exception("Bad file format");


            maTch = maTch.NextMatch();
            if (maTch.Success)
            {
                // The path is searched from this token's offset onward. It may start with a drive,
                // must contain a backslash and end in an extension of one to three lowercase letters.
                string elemFile = @"([a-zA-Z]:)?(\\)+([a-zA-Z_ 0-9()-\[\]]+\\)*([a-zA-Z_ 0-9()-\[\]])+\.[a-z]{1,3}";
                Regex rPath = new Regex(elemFile);
                // Match with a start offset returns the first path found at or after that offset,
                // which need not begin at the current token.
                Match mTch = rPath.Match(text, maTch.Index);
                if (mTch.Success)
                    pathExternalFiles = mTch.ToString();
                else
                    throw new Exception("Bad file format");
            }
            else
                throw new Exception("Bad file format");

            // The SPECIAL_CARDS and COMMENTS keywords with their values must be present, though
            // none of them is stored.
            maTch = maTch.NextMatch();
            if (!maTch.Success)
                throw new Exception("Bad file format");

            maTch = maTch.NextMatch();
            if (!maTch.Success)
                throw new Exception("Bad file format");

            maTch = maTch.NextMatch();
            if (!maTch.Success)
                throw new Exception("Bad file format");

            maTch = maTch.NextMatch();
            if (!maTch.Success)
                throw new Exception("Bad file format");
        }

        /// <summary>
        /// Builds the whole file in memory and writes it in one go; text after each '!' is
        /// commentary that the constructor strips again on reading. Input values are numbered from
        /// 1 in their comments.
        /// </summary>
        public void ecrireFichier()
        {
            string file = "!File generated by W-Language editor\r\n!Copyright GARTARA 2009\r\n\r\n";

            file += typeNumber + " " + unitNumber + " " + typeName + " ! [TypeNumber UnitNumber TypeName]\r\n\r\n";

            file += "INPUTS\r\n" + nbCycleInput + "        ! [Number of Cycles]\r\n";
            file += nbRepetition+" 0 0    " + "! [CycleRepetition FirstVar LastVar]\r\n";
            file += nbRepetition + "        ! [Number of variables]\r\n";
            int cpt = 1;
            foreach (double elem in inputs)
            {
                file += elem + "     ! Input-" + (cpt++) + "|-|-Inf|+Inf\r\n";
            }

            file += "\r\n";
            file += "PARAMETERS\r\n" +
nbCycleParameters + "         ! [Number of cycles]\r\n" +
nbVariablesParameters + "         ! [Number of variables]\r\n" +
LUN + "         ! Logical unit|-|30|+Inf\r\n" +
debug + "         ! Debug|-|0|1|\r\n" +
nbOut + "         ! nout|-|-Inf|+Inf\r\n" +
nbIn + "         ! nin|-|-Inf|+Inf\r\n\r\n" +
                    "DERIVATIVES\r\n" +
  nbCycleDerivatives + "      ! [Number of cycles]\r\n" +
  nbVariablesDerivatives + "      ! [Number of variables]\r\n\r\n" +
                    "EXTERNAL_FILES\r\n" +
nbFiles + "\r\n"
+ pathExternalFiles + "   ! Program file\r\n\r\n" +
"SPECIAL_CARDS\r\n" +
specialCards + "\r\n\r\n" +
"COMMENTS\r\n" +
comments;


            // StreamWriter on a path replaces any existing content of the file.
            StreamWriter sw = new StreamWriter(echange);
            sw.Write(file);

            sw.Close();
        }
    }
}
