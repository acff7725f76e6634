/*
 * Downloads a fixed HTML page and turns it into a sorted list of entries keyed by lower-cased
 * name. Lines ending in ")<br>" or ")?<br>" carry a name and a year in parentheses, and runs of
 * "<a href" lines after them carry links. GetBirthyearList reads the stream once, top to bottom,
 * and each private helper parses one such line.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Net;
using System.IO;
using System.Web;

namespace BirthYear
{
    public class clsBirthYear
    {
        const string cNameEnd = ")<br>";
        const string cNameEndQ = ")?<br>";
        const string cUrlStart = "<a href";

        public clsBirthYear()
        {

        }


        public static SortedList<string, clsByEntry> GetBirthyearList()
        {
            SortedList<string, clsByEntry> tmpList = new SortedList<string, clsByEntry>();

            WebRequest request = WebRequest.Create("http://www.birthyears.example/BY.html");
            using (WebResponse response = request.GetResponse())
            using (Stream responseStream = response.GetResponseStream())
            using (StreamReader reader = new StreamReader(responseStream))
            {
                string Record = reader.ReadLine();

                // Skips leading lines until the first name line; everything before it is ignored.
                while (!(Record.EndsWith(cNameEnd) || Record.EndsWith(cNameEndQ)))
                {
                    Record = reader.ReadLine();
                }

                while (Record != null)
                {
                    clsByEntry tmpEntry = new clsByEntry();

                    // Name lines before the links all feed one entry: each overwrites Name and adds
                    // its birth year, so the last line's name is the one kept. Other lines there,
                    // such as a blank line, are skipped.
                    while (Record != null && !Record.Contains(cUrlStart))
                    {
                        if (Record.EndsWith(cNameEnd) || Record.EndsWith(cNameEndQ))
                        {
                            tmpEntry.Name = GetName(Record);
                            tmpEntry.BirthYears.Add(GetBY(Record));
                        }

                        Record = reader.ReadLine();
                    }
                    // Each consecutive link line adds one URL, which may be empty, as GetURL
                    // shows.
                    while (Record != null && Record.Contains(cUrlStart))
                    {
                        tmpEntry.URL.Add(GetURL(Record));

                        Record = reader.ReadLine();
                    }

                    // Keys are lower-cased, so "Ann" and "ann" collide; the first entry read keeps
                    // the key and later ones are dropped.
                    if (!tmpList.ContainsKey(tmpEntry.Name.ToLower()))
                    {
                        tmpList.Add(tmpEntry.Name.ToLower(), tmpEntry);
                    }

                    // Skips any lines between the links and the next name line, so each outer pass
                    // starts on a name line or at the end of the stream.
                    while (Record != null && !(Record.EndsWith(cNameEnd) || Record.EndsWith(cNameEndQ)))
                    {
                        Record = reader.ReadLine();
                    }
                }
            }

            return tmpList;
        }

        static private string GetName(String Record)
        {
            String tmpName = String.Empty;
            char[] chrArray = new char[] { '(' };

            try
            {

                // For "John Smith (1950)<br>", the text before the first '(' is "John Smith" after
                // trimming.
                tmpName = Record.Split(chrArray)[0];
                tmpName = tmpName.Trim();
            }
            catch (Exception ex)
            {
                throw new Exception("BirthYear.GetName", ex);
            }

            return tmpName;
        }

        static private string GetBY(String Record)
        {
            String tmpBY = String.Empty;
            char[] chrArray = new char[] { '(' };
            char[] chrArray2 = new char[] { ')' };


            try
            {
                // Takes the text between the first '(' and the next ')': "Ann (1950)?<br>" gives
                // "1950", then " ?" is appended to make "1950 ?". A line without '(' makes index 1
                // throw, which is wrapped below.
                tmpBY = Record.Split(chrArray)[1].Split(chrArray2)[0];

                if (Record.Contains(")?"))
                {
                    tmpBY += " ?";
                }
            }
            catch (Exception ex)
            {
                throw new Exception("BirthYear.GetBY", ex);
            }

            return tmpBY;
        }

        static private String GetURL(String Record)
        {
            String tmpURL = String.Empty;
            char[] chrArray = new char[] { '"' };
            String[] Array;

            try
            {
                Array = Record.Split(chrArray);

                // Only a line with exactly two double quotes yields a URL: <a href="a&amp;b">x</a>
                // splits into three parts, and the middle part decodes to "a&b". Any other line
                // returns the empty string.
                if (Array.Length == 3)
                {
                    tmpURL = HttpUtility.HtmlDecode(Array[1]);
                }
            }
            catch (Exception ex)
            {
                throw new Exception("BirthYear.GetURL", ex);
            }

            return tmpURL;
        }
    }

    /// <summary>
    /// Holds one record: a name, the years read from its name lines, and the links that followed
    /// them.
    /// </summary>
    public class clsByEntry
    {
        public string Name;
        public List<string> BirthYears;
        public List<string> URL;

        public clsByEntry()
        {
            BirthYears = new List<string>();
            URL = new List<string>();
        }
    }
}
