/*
 * Collects helpers for a Windows Forms program. Named settings are stored as one small text file
 * per key, either under G.ROOTDIR\PARAMETERS or under the current enquete's PARAMETERS folder,
 * with typed wrappers for text, numbers and flags. GetMAP turns a file name plus a MAP kind into a
 * full path, creating some folders on the way, and GetText, WriteText and CreateDirectory route
 * through it. GetMAP takes the enquete folder from the CURRENTENQDIR setting, which PushLocal and
 * PopLocal swap. Further helpers list files and folders, parse one quoted CSV line, log to
 * LOG.TXT, fetch a URL and show message or input boxes.
 */
using System;
using System.Windows.Forms;
using System.IO;
using System.Xml.Serialization;
using System.Collections.Generic;
using System.Linq;
using Newtonsoft.Json;
using Newtonsoft.Json.Linq;

namespace CU
{
    public class UtilityClass
    {
        /// <summary>
        /// Saves CURRENTENQDIR into CURRENTENQDIR_SAVED and switches to NewLocalMAP. Only one level
        /// is kept, so a second push before PopLocal returns false and changes nothing. Example:
        /// with current "A", PushLocal("B") stores "A" and selects "B".
        /// </summary>
        public bool PushLocal(string NewLocalMAP)
        {

            string A = GetT("CURRENTENQDIR_SAVED");
            if (A != "")
            {

                return false;
            }
            string CURRENT = GetT("CURRENTENQDIR");
            SetT("CURRENTENQDIR_SAVED", CURRENT);
            SetT("CURRENTENQDIR", NewLocalMAP);
            return true;
        }
        /// <summary>
        /// Restores the saved folder and empties the slot, which allows the next PushLocal; with
        /// nothing saved it returns false.
        /// </summary>
        public bool PopLocal()
        {

            string A = GetT("CURRENTENQDIR_SAVED");
            if (A == "")
            {

                return false;
            }
            SetT("CURRENTENQDIR", A);
            SetT("CURRENTENQDIR_SAVED", "");
            return true;
        }

        /// <summary>
        /// Chooses the base folder that GetMAP puts in front of a file name; IDLE keeps the name as
        /// given.
        /// </summary>
        public enum MAP {ENQUETEMAP,INTERNALMAP,TEMP,ENQUETEPARAMETERS,GLOBALPARAMETERS,LSDBrootMAP, IDLE }
        /// <summary>
        /// Builds the path for the chosen MAP kind. ENQUETEMAP and ENQUETEPARAMETERS need
        /// CURRENTENQDIR, and TEMP and GLOBALPARAMETERS need G.ROOTDIR; when the needed value is
        /// empty, an alert is shown and "" returned. TEMP, ENQUETEPARAMETERS and GLOBALPARAMETERS
        /// create their folder first, so callers can write straight away. Example: CURRENTENQDIR
        /// "E1" with ENQUETEPARAMETERS turns "p.txt" into G.ROOTDIR\ENQUETES\E1\PARAMETERS\p.txt.
        /// </summary>
        public string GetMAP(string FN,MAP MYMAP)
        {
          
            string START_PATH="";
            if (MYMAP==MAP.INTERNALMAP)
            {
                START_PATH = AppDomain.CurrentDomain.BaseDirectory + @"\" + FN;
            }
            if (MYMAP==MAP.ENQUETEMAP)
            {
                START_PATH = GetT("CURRENTENQDIR");
                if (START_PATH == "")
                {
                    ShowAlert("CURRENTENQDIR is niet ingevuld");
                    return "";
                }
                START_PATH = G.ROOTDIR + @"\ENQUETES\" + START_PATH + @"\" + FN;
            }
            if (MYMAP==MAP.TEMP)
            {
                START_PATH = G.ROOTDIR;
                if (START_PATH == "")
                {
                    ShowAlert("LSDBroot bestaat niet");
                    return "";
                }
                START_PATH = G.ROOTDIR + @"\" + @"temp";
                if (!DirectoryExists(START_PATH)) CreateDirectory(START_PATH);
                START_PATH = START_PATH + @"\" + FN;
            }
            if (MYMAP == MAP.ENQUETEPARAMETERS)
            {
                START_PATH = GetT("CURRENTENQDIR");
                if (START_PATH == "")
                {
                    ShowAlert("CURRENTENQDIR is niet ingevuld");
                    return "";
                }
                START_PATH = G.ROOTDIR + @"\ENQUETES\" + START_PATH + @"\" + @"PARAMETERS";
                if (!DirectoryExists(START_PATH)) CreateDirectory(START_PATH);
                START_PATH = START_PATH + @"\" + FN;
            }
            if (MYMAP == MAP.GLOBALPARAMETERS)
            {
                if (G.ROOTDIR == "")
                {
                    ShowAlert("ROOTDIR niet ingevuld");
                    return "";
                }
                START_PATH = G.ROOTDIR + @"\" + @"PARAMETERS";
                if (!DirectoryExists(START_PATH)) CreateDirectory(START_PATH);
                START_PATH = START_PATH + @"\" + FN;
            }
            if (MYMAP == MAP.LSDBrootMAP)
            {
                START_PATH =G.ROOTDIR + @"\" + FN;
               
            }
            if (MYMAP==MAP.IDLE)
            {
                START_PATH = FN;
            }

            return START_PATH;
        }
        /// <summary>
        /// With no FN, asks the user to pick a file in a dialog and returns its whole text;
        /// otherwise it reads the path that GetMAP gives. A read failure or a cancelled dialog
        /// returns "", which a caller cannot tell apart from an empty file. STIL suppresses the
        /// error box.
        /// </summary>
        public string GetText(string FN = "", string PROMPT = "", string FILEEXT = "", bool STIL = false, MAP MYMAP = MAP.IDLE)
        {
            string s, OLDPATH;

            if (FN == "")
            {
               
                OpenFileDialog myFile = new OpenFileDialog();
                myFile.Title = PROMPT;
                // The dialog opens in the folder of the last file picked here or in SelectFile,
                // which is kept as the OLDPATH setting.
                OLDPATH = GetT("OLDPATH");
                if (OLDPATH == "")
                {
                    myFile.InitialDirectory = @"C:\\";
                }
                else
                {
                    myFile.InitialDirectory = OLDPATH;
                }
                if (myFile.ShowDialog() == DialogResult.OK) 
                {

                    try
                    {
                        StreamReader reader = new StreamReader(myFile.FileName);
   
                        OLDPATH = Path.GetDirectoryName(myFile.FileName);
                        SetT("OLDPATH", OLDPATH);
                        s = reader.ReadToEnd(); // Read The File.
                        reader.Close();
                        return s;
                    }
                    catch (Exception ex)
                    {
                        if (!STIL)
                            MessageBox.Show("Error: Could not read file from disk. Original error: " + ex.Message);
                        return "";
                    }
                }
                return "";
           }
            else
            {
                string START_PATH;
                // An empty path from GetMAP makes the StreamReader constructor throw, so that case
                // ends in the catch below.
                START_PATH = GetMAP(FN, MYMAP);
                
                try
                {
                    StreamReader reader = new StreamReader(START_PATH);

                    s = reader.ReadToEnd(); // Read It.
                    reader.Close();
                    
                    return s;
                }
                catch (Exception ex)
                {
                    if (!STIL)
                        MessageBox.Show("Error: Could not read file from disk. Original error: " + ex.Message);
                   
                    return "";
                }

            }

        }

        /// <summary>
        /// Shows the same dialog as GetText but returns only the chosen path, or "" on cancel, and
        /// also updates OLDPATH.
        /// </summary>
        public string SelectFile(string PROMPT = "",  string FILEEXT = "")
        {
            string OLDPATH;

                OpenFileDialog myFile = new OpenFileDialog();
                myFile.Title = PROMPT;
                OLDPATH = GetT("OLDPATH");
                if (OLDPATH == "")
                {
                    myFile.InitialDirectory = @"C:\\";
                }
                else
                {
                    myFile.InitialDirectory = OLDPATH;
                }
                if (myFile.ShowDialog() == DialogResult.OK) // Test result.
                {
                    
                        OLDPATH = Path.GetDirectoryName(myFile.FileName);
                        SetT("OLDPATH", OLDPATH);
                        
                       

                    return myFile.FileName;
                }
                return "";

        }
        /// <summary>
        /// Creates or overwrites the file at the GetMAP path; INTERNALMAP, the program's own
        /// folder, is refused. On an error, a message box showing FN is displayed and the method
        /// returns false.
        /// </summary>
        public bool WriteText(string FN, string DATA, MAP MYMAP = MAP.IDLE)
        {
            
            if (MYMAP==MAP.INTERNALMAP)
            {
                ShowAlert("u mag in INTERNALMAP niet schijven");
                return false;
            }
            string START_PATH;
            START_PATH = GetMAP(FN, MYMAP);
                       
 
            try
            {
                using (StreamWriter writer = new StreamWriter(START_PATH))
                {
                    writer.Write(DATA);
                }
                return true;

            }
             catch (Exception ex )
             {
              
                    MessageBox.Show("Error: Could not read file from disk. Original error: " + ex.Message+" "+FN);
                    return false;
                
               


            }

        }
        
        public bool DirectoryExists(string Path)
        {
            return (Directory.Exists(Path));

        }
        /// <summary>
        /// Path goes through GetMAP first. With the default IDLE it is used as is, which is how
        /// GetMAP and WriteTextS call it. Directory.CreateDirectory also makes any missing parent
        /// folders.
        /// </summary>
        public bool CreateDirectory(string Path, MAP MYMAP = MAP.IDLE)
        {
            string A;
            A = GetMAP(Path, MYMAP);


            if (!Directory.Exists(A))
            {
                Directory.CreateDirectory(A);


            }
            return true;

        }
        /// <summary>
        /// Overwrites TARGETFN if it already exists.
        /// </summary>
        public void CopyFile(string FNIN, string TARGETFN)
        {
            File.Copy(FNIN, TARGETFN,true);

        }
     

        /// <summary>
        /// Stores a setting as a file named after KEY. Local settings go to
        /// G.ROOTDIR\ENQUETES\&lt;G.P.CURRENTENQDIR&gt;\PARAMETERS and global ones to
        /// G.ROOTDIR\PARAMETERS, with each folder made on demand. A local write with no current
        /// enquete only shows an alert and stores nothing.
        /// </summary>
        private void WriteTextS(string KEY, string DATA, bool IsLocal)
        {
            string A;

            if (IsLocal)
            {
                if (G.P.CURRENTENQDIR=="")
                {
                    ShowAlert("ENQUETEDIR is leeg");
                    return;
                }
                A = G.ROOTDIR + @"\ENQUETES\" + G.P.CURRENTENQDIR + @"\" + @"PARAMETERS\" +  KEY;
                if (!DirectoryExists(G.ROOTDIR + @"\ENQUETES\" + G.P.CURRENTENQDIR + @"\" + @"PARAMETERS")) CreateDirectory(G.ROOTDIR + @"\ENQUETES\" + G.P.CURRENTENQDIR + @"\" + @"PARAMETERS");
            }
            else
            {
                
                if (!DirectoryExists(G.ROOTDIR  + @"\"+ @"PARAMETERS")) CreateDirectory(G.ROOTDIR  + @"\"+ @"PARAMETERS");
                A = G.ROOTDIR + @"\" + @"PARAMETERS" + @"\" + KEY;
            }
            // The full path is passed with the default IDLE map, so GetMAP leaves it unchanged.
            WriteText(A, DATA);


            

        }
        /// <summary>
        /// Reads silently, the counterpart of WriteTextS: a missing file, or a local key with no
        /// current enquete, gives "", which is how an unset setting reads. The local PARAMETERS
        /// folder is created even on a read.
        /// </summary>
        private string ReadTextS(string KEY, bool IsLocal)
        {
            string A;

            if (IsLocal)
            {
                if (G.P.CURRENTENQDIR == "") return "";
                A = G.ROOTDIR + @"\ENQUETES\" + G.P.CURRENTENQDIR + @"\" + @"PARAMETERS\" + KEY;

                if (!DirectoryExists(G.ROOTDIR + @"\ENQUETES\" + G.P.CURRENTENQDIR + @"\" + @"PARAMETERS")) CreateDirectory(G.ROOTDIR + @"\ENQUETES\" + G.P.CURRENTENQDIR + @"\" + @"PARAMETERS");
            }
            else
            {
                A = G.ROOTDIR + @"\" + @"PARAMETERS" + @"\" + KEY;
            }
            A = GetText(A,"","",true);

            return A;

        }
        /// <summary>
        /// Adds the files of MAP, then, if AllSubmaps is set, recurses into each subfolder in turn,
        /// so a folder's own files come before those of its subfolders. MAP must exist, since
        /// Directory.GetFiles throws otherwise and GetFiles does not check first.
        /// </summary>
        private void GetFiles1(ref List<string> ARIN, string MAP, bool AllSubmaps)
        {
            string[] A;
            A = Directory.GetFiles(MAP);
            foreach (string v in A)
            {
                ARIN.Add(v);
            }


            if (!AllSubmaps)
            {
                return;
            }
            A = Directory.GetDirectories(MAP);
            foreach (string v in A)
            {
                GetFiles1(ref ARIN, v, true);
            }
        }
        public List<string> GetFiles(string MAP, bool AllSubmaps)
        {
            List<string> ar = new List<string>();
            GetFiles1(ref ar, MAP, AllSubmaps);
            return ar;
            
        }
        /// <summary>
        /// All direct subfolders are added before any recursion, so a root holding X and Y, where X
        /// holds X1, yields X, Y, X\X1.
        /// </summary>
        private void GetDirectories1(ref List<string> ARIN,string MAP, bool AllSubmaps)
        {
            string[] A;
            A = Directory.GetDirectories(MAP);
            foreach (string v in A)
            {
                ARIN.Add(v);
            }

           
            if (!AllSubmaps)
            {
                return ;
            }

            foreach (string v in A)
            {
                GetDirectories1(ref ARIN, v, true);
            }
           

        }
        /// <summary>
        /// A missing MAP shows an alert and returns an empty list rather than letting
        /// Directory.GetDirectories throw.
        /// </summary>
        public List<string> GetDirectories(string MAP,bool AllSubmaps)
        {
            List<string> ar = new List<string>();

            if (!DirectoryExists(MAP))
            {
                ShowAlert("map: " + MAP+ " bestaat niet");
                return ar;
            }

            GetDirectories1(ref ar,MAP, AllSubmaps);
            return ar;
        }

        /// <summary>
        /// Both path parts come from FileInfo, which needs no existing file: C:\d\t.xml gives C:\d
        /// here and t.xml from GetNAMEofFile.
        /// </summary>
        public string GetMAPofFile(string FN)
        {
            FileInfo FI;
            FI = new FileInfo(FN);
            return FI.DirectoryName;

        }
        public string GetNAMEofFile(string FN)
        {
            FileInfo FI;
            FI = new FileInfo(FN);
            return FI.Name;

        }


        /// <summary>
        /// SetT/GetT store text as is, and the typed pairs below convert to and from text. IsLocal
        /// picks the enquete PARAMETERS folder instead of the global one.
        /// </summary>
        public void SetT(string key, string DATA, bool IsLocal = false)
        {
            WriteTextS(key, DATA, IsLocal);
        }
        public string GetT(string key, bool IsLocal = false)
        {
            return ReadTextS(key, IsLocal);
        }
        public void SetI(string key, int DATA, bool IsLocal = false)
        {
            WriteTextS(key, DATA.ToString(), IsLocal);
        }
        /// <summary>
        /// An unset key, or text that is not a whole number, reads as 0.
        /// </summary>
        public int GetI(string key, bool IsLocal = false)
        {
            string A;
            A = ReadTextS(key, IsLocal);
            if (A == "")
                return 0;
            try
            {
                return int.Parse(A);
            }
            catch (FormatException)
            {
                return 0;

            }

        }
        /// <summary>
        /// Writes "True" or "False", which GetB's bool.Parse accepts in any letter case.
        /// </summary>
        public void SetB(string key, bool DATA, bool IsLocal = false)
        {
            WriteTextS(key, DATA.ToString(), IsLocal);
        }
        /// <summary>
        /// Any value that bool.Parse rejects, including the "" of an unset key, reads as false.
        /// </summary>
        public bool GetB(string key, bool IsLocal = false)
        {
            try
            {
                return bool.Parse(ReadTextS(key, IsLocal));
            }
            catch
            {
                return false;
            }

        }
       
        /// <summary>
        /// Fetches MYCOMMAND with an HTTP GET through WebClient and returns the response body;
        /// network errors are not caught here.
        /// </summary>
        public string SEND_COMMAND(string MYCOMMAND)
        {
            string T = "";
            using (System.Net.WebClient WC = new System.Net.WebClient())
                T = WC.DownloadString(MYCOMMAND);
            return T;
        }
        /// <summary>
        /// Starts LOG.TXT afresh: appending is off, so the previous log is replaced by a single
        /// START line.
        /// </summary>
        public void LOG_Open()
        {
            LOG_Do("START", false);
        }
        /// <summary>
        /// Each entry is one line with the current time appended; the file sits in the program's
        /// base folder and is opened and closed on every call.
        /// </summary>
        public void LOG_Do(string info, bool DoAppend = true)
        {
            string TE;
            TE = AppDomain.CurrentDomain.BaseDirectory + @"\" + "LOG.TXT";
            System.IO.StreamWriter file = new System.IO.StreamWriter(TE, DoAppend);
          
             file.WriteLine(info+" Tim="+DateTime.Now);
            

            file.Close();
            
        }
        /// <summary>
        /// Writes Data to a file named Label in G.ROOTDIR\temp, through GetMAP's TEMP case.
        /// </summary>
        public void DumpData(string Data, string Label)
        {
            WriteText(Label, Data, MAP.TEMP);

        }
        /// <summary>
        /// Gives a twelve-digit stamp from year to second, which sorts in time order as plain text
        /// within one century.
        /// </summary>
        public string GetNOW()
        {
            return DateTime.Now.ToString("yyMMddHHmmss");

        }

        private void TEST1_1(List<string> L)
        {
            L[0]="XXX";
        }

        /// <summary>
        /// Shows that a list passed to a method is shared, not copied: the alerts read "voor AAA
        /// BBB" and then "na XXX BBB".
        /// </summary>
        public void TEST1()
        {
            List<string> L = new List<string>();
            L.Add("AAA"); L.Add("BBB");
            ShowAlert("voor " + L[0]+" "+L[1]);
            TEST1_1(L);
            ShowAlert("na " + L[0] + " " + L[1]);
        }
        /// <summary>
        /// Splits one CSV line in which every field is enclosed in double quotes. SOS means the
        /// parser is inside a field, and JUBEL means the last character inside it was a quote. For
        /// "a","b""c" the result is a and b"c.
        /// </summary>
        public List<string> ConvertDelimitedCSVLINE(string TLINE)
        {
            List<String> LI = new List<string>();
            

            string x;
            string S;
            int ll;
            bool SOS = false;
            
            bool JUBEL = false;
            S = "";
            ll = TLINE.Length;
           
            for (int a=0;a<ll;a++)
            {
                x = TLINE.Substring(a, 1);
                // Outside a field, only a quote that opens one is used. A comma that does not
                // directly follow a closing quote, or a CR/LF, stops the parse with an alert and
                // returns the fields read so far. Other characters, such as spaces, are skipped.
                if (!SOS)
                {
                    if (x == "\"") 
                    {
                        SOS = true;
                        JUBEL = false;
                        S = "";
                        continue;
                    }
                    if (x == ",")
                    {
                        G.U.ShowAlert("csv parse error , gevonden");
                        return LI;
                    }

                    if (x == "\r" || x == "\n")
                    {
                        G.U.ShowAlert("csv parse error CR/lf gevonden");
                        return LI;
                    }
                    
                    continue;
                }

                //sos true
                if (x != "\"")
                {
                    // A quote followed by anything but another quote closes the field, and the
                    // field is stored. Only a comma may come next; a CR/LF or any other character
                    // stops the parse.
                    if (JUBEL)
                    {
                        LI.Add(S);
                        S = "";
                        JUBEL = false;
                        SOS = false;
                        if (x == ",") continue;
                        if (x=="\r"|| x=="\n")
                        {
                            G.U.ShowAlert("csv parse error CR/LF gevonden");
                            return LI;
                        }
                        G.U.ShowAlert("csv parse error 1");
                        return LI;

                    }
                    S = S + x;
                    continue;
                }

                // A second quote right after a first is an escaped quote and adds one quote
                // character to the field.
                if (JUBEL)   {S = S + x;JUBEL = false;continue;}

                JUBEL = true;
               
            }
            // A quote as the last character closes the final field, so a line ending in "" yields
            // an empty last field.
            if (JUBEL)
            {
                LI.Add(S);
                JUBEL = false;
                S = "";
            }

            // Text left in S means the last field never got its closing quote. The alert is shown,
            // but the fields read so far are still returned, without that partial one.
            if (S != "")
            {
                G.U.ShowAlert("CSV end error TOUT not empty");
                
            }
            return LI;
        }
        public void ShowAlert(string mes)
        {
            MessageBox.Show(mes);
        }
        /// <summary>
        /// Returns the typed text, or "" when the user cancels.
        /// </summary>
        public string GetInputBox(string DEFAULT,string MES)
        {
            return Microsoft.VisualBasic.Interaction.InputBox(MES, "",DEFAULT);
        }
    }
}
