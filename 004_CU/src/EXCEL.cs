using System;
using System.Collections.Generic;
using System.Xml;
using System.Diagnostics;

namespace CU
{
    public class EXCEL
    {
        XmlDocument SharedStringsSOURCE = new XmlDocument();
        private XmlElement SharedStrings_sst;

        XmlDocument sheetSOURCE = new XmlDocument();
        private XmlElement sheetROOT;
        private XmlElement sheetROWS;
        
        public bool GetSheet(String FN, int SheetNR)
        {
            // al de excel files hebben twee bestanden
            //1. de data bestanden met de data van alle sheets
            //2. de sheets : sheets 1 .. aantal sheets

            //de data moet hier geladen worden

            String CMDFILE = G.U.GetMAP(FN, UtilityClass.MAP.TEMP);
            G.U.WriteText("ZIPCOMMAND.txt", CMDFILE, UtilityClass.MAP.TEMP);
            string appFile = AppDomain.CurrentDomain.BaseDirectory + "/LSDBZIP.exe";
            ProcessStartInfo pi = new ProcessStartInfo(appFile);
            System.Diagnostics.Process zip = new Process();
            zip.StartInfo = pi;
            zip.Start();
            zip.WaitForExit();
            zip.Dispose();

            string TEMPDIR = G.U.GetMAP("ZIP", UtilityClass.MAP.TEMP);

            if (!(G.U.DirectoryExists(TEMPDIR))) { return false; }

            string fnSharedStrings = TEMPDIR + "\\xl\\sharedStrings.xml";
            string fnsheet = TEMPDIR + "\\xl\\worksheets\\sheet" + SheetNR.ToString() + ".xml";


            SharedStringsSOURCE.Load(fnSharedStrings);
            SharedStrings_sst = SharedStringsSOURCE.DocumentElement;


            sheetSOURCE.Load(fnsheet);
            sheetROOT = sheetSOURCE.DocumentElement;

            foreach (XmlElement CH in sheetROOT.ChildNodes)
            {
                if (CH.Name == "sheetData")
                {
                    sheetROWS = CH;
                }
            }


            int rowCNT = sheetROWS.ChildNodes.Count;

            return true;

        }// GetSheet

        private String GetValue(XmlElement COL)
        {

            // This function returns the value of the string in this 
            // cell. 
            
            //0 node c
            // <c r="A1" t="s">
            // <v>1</v>

            //old
            //         <c r="A4" t="s">
            //    <v>3</v>
            //</c>

            //nieuw
            //<c r="A8" s="49" t="s">
            //    <v>99</v>
            //</c>
            //<c r="B8" s="50" t="s">
            //    <v>290</v>
            //</c>
            //<c r="C8" s="51">
            //    <f>B8</f>
            //    <v>290</v>
            //</c>


            if (COL.ChildNodes.Count == 0) { return "###LEEG"; }

            // a formula cell holds <f> before its computed <v>
            XmlElement Value = COL["v"] ?? (XmlElement)COL.ChildNodes.Item(0);

            if (COL.HasAttribute("t"))
            {


                // first examine to determine whether the value exist

                string T=COL.GetAttribute("t");


                if (T != "s")
                {
                    return Value.InnerText;
                }


                // the value of t is the key to the value of the string in
                // the shared string table and therefore is a s
                // since this is an id (number) and not an s or not-a-number


                T = Value.InnerText;

                int KEY = int.Parse(T);




                // Get the inner text of the value element

                Value = (XmlElement)SharedStrings_sst.ChildNodes.Item(KEY);

                // and locate the path to the value of the string
                // (a text with mixed formatting has one <r> run per part; <rPh> is a phonetic reading)

               T = "";
               foreach (XmlNode RUN in Value.ChildNodes) { if (RUN.LocalName != "rPh") T += RUN.InnerText; }

               return T;


            }
            else
            {
                return Value.InnerText;
            }




        }// GetValue

        public CU_SD GetIKDICfromsheet(SortedList<int, string> KEYS)
        {

            CU_SD IKDIC = new CU_SD();

            IKDIC.LOAD(G.U.GetMAP("USERSEXCEL.xml", UtilityClass.MAP.GLOBALPARAMETERS), true, "");

            foreach (XmlElement row in sheetROWS.ChildNodes)
            {


                SortedList<string, string> R = new SortedList<string, string>();
                int CNTCOL = 0;
                string ALLCELLS = "";

                foreach (XmlElement COL in row.ChildNodes)
                {

                    //verwerk elke k(olom

                    // an empty cell is left out of the file: the column comes from the reference, e.g. C8
                    if (COL.HasAttribute("r"))
                    {
                        CNTCOL = 0;
                        foreach (char L in COL.GetAttribute("r")) { if (char.IsLetter(L)) CNTCOL = CNTCOL * 26 + L - 'A' + 1; }
                        CNTCOL--;
                    }

                    if (KEYS.ContainsKey(CNTCOL))
                    {
                        //verwerken
                        string CELL = GetValue(COL);

                        if (CELL!="")
                        {
                            R[KEYS[CNTCOL]] = GetValue(COL);
                            ALLCELLS += CELL;
                        }
                    }

                    CNTCOL++;
                }//foreach (XmlElement COL in row.ChildNodes)

                if (ALLCELLS!="")
                {
                    IKDIC.ADDROW();
                    foreach (String KEY in R.Keys) {  IKDIC.D(KEY, R[KEY]);  }

                }

            }

            IKDIC.SAVE(false);


            return IKDIC;
            
        }
    }// class EXCEL
}
