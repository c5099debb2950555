/*
 * Exposes program settings as properties that read and write through G.U under a fixed key, text
 * values via GetT/SetT and flags via GetB/SetB. Nothing is cached, so each get reads again and
 * each set writes at once. Five properties pass an extra true argument to G.U. GetFULLNAMEinENQ
 * combines CURRENTENQDIR and BACKUPDATUM into a full file path under G.ROOTDIR.
 */
namespace CU
{
    public class PARAMETERClass
    {
        public string CSVDELIM
        {
            get
            {
                return G.U.GetT("CSVDELIM");
            }
            set
            {
                G.U.SetT("CSVDELIM", value);
            }
        }
        /// <summary>
        /// This value is stored under the key MAIN_PASSWORD. PASSWORD, ENQNAME, SERVERLINK, USER
        /// and ENQSID all add the MAIN_ prefix, while every other property's key equals its own
        /// name.
        /// </summary>
        public string PASSWORD
        {
            get
            {
                return G.U.GetT("MAIN_PASSWORD");
            }
            set
            {
                G.U.SetT("MAIN_PASSWORD", value);
            }
        }
        public string ENQNAME
        {
            get
            {
                return G.U.GetT("MAIN_ENQNAME");
            }
            set
            {
                G.U.SetT("MAIN_ENQNAME", value);
            }
        }
        public string SERVERLINK
        {
            get
            {
                return G.U.GetT("MAIN_SERVERLINK");
            }
            set
            {
                G.U.SetT("MAIN_SERVERLINK", value);
            }
        }
        public string USER
        {
            get
            {
                return G.U.GetT("MAIN_USER");
            }
            set
            {
                G.U.SetT("MAIN_USER", value);
            }
        }
        public string ENQSID
        {
            get
            {
                return G.U.GetT("MAIN_ENQSID");
            }
            set
            {
                G.U.SetT("MAIN_ENQSID", value);
            }
        }
        public string ENQUETELISTRAW
        {
            get
            {
                return G.U.GetT("ENQUETELISTRAW");
            }
            set
            {
                G.U.SetT("ENQUETELISTRAW", value);
            }
        }
        /// <summary>
        /// A flag, so it goes through GetB/SetB rather than the text accessors used above.
        /// </summary>
        public bool USERISOK
        {
            get
            {
                return G.U.GetB("USERISOK");
            }
            set
            {
                G.U.SetB("USERISOK", value);
            }
        }
        /// <summary>
        /// Names the current enquete folder; GetFULLNAMEinENQ returns "" while it is empty.
        /// </summary>
        public string CURRENTENQDIR
        {
            get
            {
                return G.U.GetT("CURRENTENQDIR");
            }
            set
            {
                G.U.SetT("CURRENTENQDIR", value);
            }
        }
        public string CURRENTENQDIRPREAMBLE
        {
            get
            {
                return G.U.GetT("CURRENTENQDIRPREAMBLE");
            }
            set
            {
                G.U.SetT("CURRENTENQDIRPREAMBLE", value);
            }
        }
        public string LANGUAGE
        {
            get
            {
                return G.U.GetT("LANGUAGE");
            }
            set
            {
                G.U.SetT("LANGUAGE", value);
            }
        }
        /// <summary>
        /// When non-empty, GetFULLNAMEinENQ builds paths under BACKUPS\&lt;this value&gt; instead
        /// of ENQUETES.
        /// </summary>
        public string BACKUPDATUM
        {
            get
            {
                return G.U.GetT("BACKUPDATUM");
            }
            set
            {
                G.U.SetT("BACKUPDATUM", value);
            }
        }
        public bool IS271
        {
            get
            {
                return G.U.GetB("IS271");
            }
            set
            {
                G.U.SetB("IS271", value);
            }
        }
        public bool EXPERIMENTAL
        {
            get
            {
                return G.U.GetB("EXPERIMENTAL");
            }
            set
            {
                G.U.SetB("EXPERIMENTAL", value);
            }
        }
        public bool DEVELOPER
        {
            get
            {
                return G.U.GetB("DEVELOPER");
            }
            set
            {
                G.U.SetB("DEVELOPER", value);
            }
        }
        public bool ADMIN
        {
            get
            {
                return G.U.GetB("ADMIN");
            }
            set
            {
                G.U.SetB("ADMIN", value);
            }
        }
        /// <summary>
        /// Unlike the flags above, this passes true as an extra argument to GetB and SetB; the four
        /// properties below do the same.
        /// </summary>
        public bool RESPONSESLOADED
        {
            get
            {
                return G.U.GetB("RESPONSESLOADED",true);
            }
            set
            {
                G.U.SetB("RESPONSESLOADED", value,true);
            }
        }
        public bool LABELCONVERTIONOK
        {
            get
            {
                return G.U.GetB("LABELCONVERTIONOK", true);
            }
            set
            {
                G.U.SetB("LABELCONVERTIONOK", value, true);
            }
        }
        /// <summary>
        /// A text value, read and written with the same extra true argument as the flags around it.
        /// </summary>
        public string PREV_RDBTOTAL_DATE
        {
            get
            {
                return G.U.GetT("PREV_RDBTOTAL_DATE", true);
            }
            set
            {
                G.U.SetT("PREV_RDBTOTAL_DATE", value, true);
            }
        }
        public bool GROEPENLOADED
        {
            get
            {
                return G.U.GetB("GROEPENLOADED", true);
            }
            set
            {
                G.U.SetB("GROEPENLOADED", value, true);
            }
        }
        public bool VRAGENLOADED
        {
            get
            {
                return G.U.GetB("VRAGENLOADED", true);
            }
            set
            {
                G.U.SetB("VRAGENLOADED", value, true);
            }
        }
        /// <summary>
        /// Example: CURRENTENQDIR "E1", BACKUPDATUM "" and FN "x.xml" give
        /// G.ROOTDIR\ENQUETES\E1\x.xml; with BACKUPDATUM "B", the result is
        /// G.ROOTDIR\BACKUPS\B\E1\x.xml.
        /// </summary>
        public string GetFULLNAMEinENQ(string FN)
        {
            if (CURRENTENQDIR == "") return "";
            string XX;

            // Read once into BD so that the test and the path use the same value, while
            // CURRENTENQDIR is read again at each use.
            string BD = this.BACKUPDATUM;

            if (BD == "")
                XX = G.ROOTDIR  + @"\ENQUETES\" + CURRENTENQDIR + @"\" + FN;

            else
                XX = G.ROOTDIR + @"\BACKUPS\" + BD + @"\" + CURRENTENQDIR + @"\" + FN;
            return XX;
        }
    }
}
