/*
 * Keeps a table of string rows in one XML file. The root holds a single V element whose attributes
 * N1, N2, … name the columns, and R elements whose N-attributes hold each row's values. LOAD fills
 * the column list V, the name-to-attribute map K2X and the row list C. RELOADKEY then indexes rows
 * by the MAINKEY column so that SELECTKEYEDROW can find them. D reads and writes the current row,
 * and SAVE stamps MDATE, writes the file and a history copy.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Xml;

namespace CU
{
    public class CU_SD
    {
        private XmlDocument SOURCE = new XmlDocument();
        /// <summary>
        /// Row elements in document order; an index into this list is the row number used by
        /// SELECTROW and KEY2INDEX.
        /// </summary>
        private List<XmlElement> C = new List<XmlElement>();
        public List<string> V = new List<string>();
        private string FN;
        private XmlElement ROOT;
        /// <summary>
        /// Maps a column name to its attribute name, for example "AGE" → "N3"; if a name appears
        /// twice in V, the later attribute wins.
        /// </summary>
        public SortedList<string, string> K2X = new SortedList<string, string> { };
        private string MAINKEY = "";
        public string MDATE;
        /// <summary>
        /// The row that D reads and writes; it stays null until a row is selected or added.
        /// </summary>
        private XmlElement CURRENTROW;
        /// <summary>
        /// The V element; D adds new column attributes to it.
        /// </summary>
        private XmlElement VXML;
        /// <summary>
        /// Maps a main-key value to an index in C. Only RELOADKEY and SELECTKEYEDROW fill it, so
        /// ADDROW and writing the key through D do not update it.
        /// </summary>
        public SortedList<string, int> KEY2INDEX = new SortedList<string, int> { };
        public bool LOAD(string FN_, bool ForceEmpty = false, string MAINKEY_ = "")
        {
            FN = FN_;
            MAINKEY = MAINKEY_;
            C.Clear(); V.Clear(); K2X.Clear(); KEY2INDEX.Clear();
            
            // A missing file, or ForceEmpty, gives an empty in-memory document holding only the V
            // element; nothing is written until SAVE.
            if ((!System.IO.File.Exists(FN)) | ForceEmpty)
            {
                string M = @"<?xml version=""1.0""?><!DOCTYPE XML[]><XML></XML>";
                SOURCE.LoadXml(M);
                ROOT = SOURCE.DocumentElement;
                XmlElement X = SOURCE.CreateElement("V");
                ROOT.AppendChild(X);
                VXML = X;
                return true;
            }

            // With no resolver, the DOCTYPE in the file does not pull in any outside resources.
            SOURCE.XmlResolver = null;
            SOURCE.Load(FN);
            ROOT = SOURCE.DocumentElement;

            if (ROOT.HasAttribute("MDATE"))
                MDATE = ROOT.GetAttribute("MDATE");

            int LL = 0;
            string A, NW, NW2;
            foreach (XmlElement a in ROOT.ChildNodes)
            {
                if (a.Name == "V")
                {
                    LL = 0;

                    foreach (XmlAttribute v in a.Attributes)
                    {
                        // Attributes must be named N1, N2, … in order, because D appends new
                        // columns as "N" + count. A gap or a reordering shows an alert and returns
                        // false, leaving V and K2X partly filled.
                        LL++;
                        NW = "N" + LL;
                        A = v.Name;
                        if (A != NW)
                        {
                            G.U.ShowAlert(" veld fout in SD");
                            return false;
                        }
                        NW2 = v.Value;
                        V.Add(NW2);
                        K2X[NW2] = NW;
                    }
                    VXML = a;
                }
                if (a.Name == "R")
                {
                    C.Add(a);
                }
            }
            return true;
        }
        /// <summary>
        /// Rebuilds KEY2INDEX by reading MAINKEY from every row. Empty keys are skipped, and on a
        /// duplicate the later row wins. Because it selects each row in turn, the last row is left
        /// selected.
        /// </summary>
        public bool RELOADKEY()
        {
            KEY2INDEX.Clear();
            int RA = ROWS();
            string S;
            for (int a = 0; a < RA; a++)
            {
                SELECTROW(a);
                S = D(MAINKEY);
                if (S != "")
                    KEY2INDEX[S] = a;


            }

            return true;
        }
        /// <summary>
        /// Empties the document and all lists in memory but keeps FN and MAINKEY, so a following
        /// SAVE overwrites the file with an empty table.
        /// </summary>
        public bool CLEAR()
        {
            if (FN == "") return false;
            string M = @"<?xml version=""1.0""?><!DOCTYPE XML[]><XML></XML>";
            SOURCE.LoadXml(M);
            ROOT = SOURCE.DocumentElement;
            C.Clear(); V.Clear(); K2X.Clear(); KEY2INDEX.Clear();
            XmlElement X = SOURCE.CreateElement("V");
            ROOT.AppendChild(X);
            VXML = X;
            return true;
        }
        public bool SAVE(bool DONOTADDTOHISTORY = false)
        {
            if (FN == "") return false;
            MDATE = G.U.GetNOW();
            ROOT.SetAttribute("MDATE", MDATE);
            SOURCE.Save(FN);
            if (DONOTADDTOHISTORY)
                return true;
            string MYPATH = G.U.GetMAPofFile(FN);
            MYPATH = MYPATH + @"\HISTORY";
            if (!G.U.DirectoryExists(MYPATH))
                G.U.CreateDirectory(MYPATH);
            MYPATH = MYPATH + @"\" + MDATE + "_" + G.U.GetNAMEofFile(FN);
            SOURCE.Save(MYPATH);
            return true;
        }

        public int ROWS()
        {
            // Counts every root child but one, on the view that one child is V and the rest are R
            // rows: V plus three R elements gives 3.
            return (ROOT.ChildNodes.Count - 1);
        }
        /// <summary>
        /// The new row becomes current, but KEY2INDEX is not updated.
        /// </summary>
        public void ADDROW()
        {
            XmlElement X = SOURCE.CreateElement("R");
            ROOT.AppendChild(X);
            CURRENTROW = X;
            C.Add(X);
            return;
        }

        /// <summary>
        /// An index past the end returns false and keeps the previous row selected.
        /// </summary>
        public bool SELECTROW(int INDEX)
        {
            if (INDEX >= C.Count) return false;
            CURRENTROW = C[INDEX];
            return true;

        }
        /// <summary>
        /// An unknown key with FORCENEW appends a row, writes KEY into the MAINKEY column and
        /// indexes the new row as the last entry in C.
        /// </summary>
        public bool SELECTKEYEDROW(string KEY, bool FORCENEW = false)
        {

            if (!KEY2INDEX.ContainsKey(KEY))
            {
                if (!FORCENEW) return false;
                ADDROW();
                D(MAINKEY, KEY);
                KEY2INDEX[KEY] = C.Count - 1;
                return true;
            }
            int R = KEY2INDEX[KEY];
            if (R >= C.Count) return false;

            CURRENTROW = C[R];
            return true;

        }

        public string D(string KEY)
        {
            // An unknown column name and a column the current row never set both read as "".
            if (!K2X.ContainsKey(KEY)) return "";
            string REF = K2X[KEY];
            if (CURRENTROW.HasAttribute(REF))
                REF = CURRENTROW.GetAttribute(REF);
            else

                REF = "";
            return REF;
        }
        public void D(string KEY, string VAL)
        {
            // An unknown column is appended: with two columns, "AGE" becomes N3 and the V element
            // gets N3="AGE". The value is then set on the current row.
            if (!K2X.ContainsKey(KEY))
            {
                V.Add(KEY);
                K2X[KEY] = "N" + V.Count;
                VXML.SetAttribute("N" + V.Count, KEY);
            }
            string REF = K2X[KEY];
                CURRENTROW.SetAttribute(REF, VAL);
        }




    }
}
