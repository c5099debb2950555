/*
 * Sets up and runs merge projects. Load lets the user pick or create a ###MERGE folder, choose the
 * surveys to merge and the items to reload, and stores both choices as settings before running
 * FAST_RELOAD.ReLoadALL and DoMerge. RELOAD repeats the reload and the merge from the stored
 * MERGEENQUETES list when the current folder is a merge folder. DoMerge empties the merge folder's
 * RDBTOTAL.XML and refills it with one row per key value, copying every column of each chosen
 * survey under that survey's label. It then writes LABELS.txt from the resulting columns.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using CU;
using MAP = CU.UtilityClass.MAP;

namespace CUTSK
{
    public class MERGE
    {
        public static MERGE M = new MERGE();
        public void Load()
        {
            List<string> A = new List<string>();
            List<string> B = new List<string>();
            String MAPPEN = "";
            String C = "";
            String S, S1, S2;
            SEL A1 = new SEL();
            S2 = G.P.CURRENTENQDIRPREAMBLE;
            List<String> LD = G.U.GetDirectories(G.ROOTDIR + "\\ENQUETES", false);
            S = "";
            // Only folder names containing ###MERGE are offered, and MaakNieuwe is added as the
            // last choice.
            foreach (String F in LD)
            {
                FileInfo fi = new FileInfo(F);
                S1 = fi.Name;
                if (S1.Contains("###MERGE"))
                    S = S + "|" + S1;
            }
            S += "|MaakNieuwe";
            S = A1.Go(S, "Select MERGE map of MaakNieuwe", false, false);
            // An empty selection cancels before any folder is pushed.
            if (S == "") return;
            if (S == "MaakNieuwe")
            {
                S = G.U.GetInputBox("", "geef een naam : Enkel letters en cijfers");
                if (S == "") return;
                if (S.Contains("?") || S.Contains("=") || S.Contains("&") || S.Contains(" ") || S.Contains(":") || S.Contains("_"))
                {
                    G.U.ShowAlert("verboden tekens");
                    return;
                }
                // The prefix keeps new folders in the ###MERGE listing, so the name ABC creates
                // ###MERGE_ABC.
                C = "###MERGE_" + S;
                G.U.CreateDirectory("\\ENQUETES\\" + C, MAP.LSDBrootMAP);
            }
            else C = S;
            // Every exit from here on pops again, and the settings read and written below belong
            // to the chosen merge folder.
            G.U.PushLocal(C);
            MAPPEN = "";
            A.Clear();
            foreach (String F in LD)
            {
                FileInfo fi = new FileInfo(F);
                S1 = fi.Name;
                // The candidates are all survey folders that are not merge folders.
                if (!S1.Contains("###MERGE"))
                    A.Add(S1);
            }
            S = G.U.GetT("MERGEENQUETES", true);
            if (S != "")
            {
                B = G.S.ConvertBarStringtoList(S);
            }
            if (!A1.ReFillList(A, B, "selecteer voor merge", 1000))
            {
                G.U.PopLocal(); return;
            }
            // MAPPEN is built from B after ReFillList, so B serves as the chosen survey list both
            // here and in DoMerge.
            MAPPEN = A1.ConvertListToBARstring(B, "|");
            if (MAPPEN == "") { G.U.PopLocal(); return; }
            G.U.SetT("MERGEENQUETES", MAPPEN, true);
            // EXCEL is offered as a reload item ahead of the chosen surveys, and the selection is
            // stored as the FAST_RELOAD list that ReLoadALL reads.
            MAPPEN = "|EXCEL" + MAPPEN;
            MAPPEN = A1.Go(MAPPEN, "selecteer de items die bij MERGE update moeten herladen worden", true, false);
            if (MAPPEN == "") { G.U.PopLocal(); return; }
            G.U.SetT("FAST_RELOAD", MAPPEN, true);
            // ReLoad pushes each survey itself, so the saved slot is emptied while it runs.
            S = G.U.GetT("CURRENTENQDIR_SAVED");
            G.U.SetT("CURRENTENQDIR_SAVED", "");
            FAST_RELOAD.F.ReLoadALL();
            G.U.SetT("CURRENTENQDIR_SAVED", S);
            // DoMerge runs whatever ReLoadALL returned.
            DoMerge(B);
            G.U.PopLocal();
            G.U.ShowAlert("Gedaan");
        }
        /// <summary>
        /// Checks CURRENTENQDIR, while ReLoadALL checks ENQNAME, and the merge runs whatever
        /// ReLoadALL returned.
        /// </summary>
        public void RELOAD()
        {
            String LIGGEHIER = G.P.CURRENTENQDIR;
            if (!LIGGEHIER.Contains("###MERGE"))
            {
                G.U.ShowAlert("Dit is geen MERGE enquete");
                return;
            }
            FAST_RELOAD.F.ReLoadALL();
            String MAPPEN = G.U.GetT("MERGEENQUETES", true);
            List<String> MAPPENL = G.S.ConvertBarStringtoList(MAPPEN);
            DoMerge(MAPPENL);
            G.U.ShowAlert("Gedaan");
        }
        private void DoMerge(List<String> MAPPEN)
        {
            CU_SD TOTAL = new CU_SD();
            CU_SD LOCAL = new CU_SD();
            String RDBLOCAL;
            String KEY;
            String KEYVALUE;
            Int32 I;
            String LABEL;
            String LABELO;
            String RESPTOT = G.U.GetMAP("RDBTOTAL.XML", MAP.ENQUETEMAP);
            // The table is keyed on TOKEN, cleared and its key rebuilt, so keyed lookups start
            // from an empty table.
            TOTAL.LOAD(RESPTOT, true, "TOKEN");
            TOTAL.CLEAR();
            TOTAL.RELOADKEY();
            foreach (String M in MAPPEN)
            {
                if (M == "") continue;
                RDBLOCAL = G.ROOTDIR + "\\ENQUETES\\" + M + "\\RDBTOTAL.XML";
                String KEYPATH = G.ROOTDIR + "\\ENQUETES\\" + M + "\\PARAMETERS\\MERGEKEY";
                KEY = G.U.GetText(KEYPATH, "", "", false, MAP.IDLE);
                // A missing MERGEKEY or MERGELABEL stops before SAVE, so RDBTOTAL.XML on disk
                // keeps its previous content.
                if (KEY == "")
                {
                    G.U.ShowAlert("KEY is niet ingevuld bij: " + M);
                    return;
                }
                String LABELPATH = G.ROOTDIR + "\\ENQUETES\\" + M + "\\PARAMETERS\\MERGELABEL";
                LABEL = G.U.GetText(LABELPATH, "", "", false, MAP.IDLE);
                if (LABEL == "")
                {
                    G.U.ShowAlert("LABEL is niet ingevuld bij: " + M);
                    return;
                }
                LOCAL.LOAD(RDBLOCAL, false, KEY);
                // Starting at -1 makes the first row tried index 0.
                I = -1;
                while (true)
                {
                    I++;
                    if (!LOCAL.SELECTROW(I)) break;
                    KEYVALUE = LOCAL.D(KEY);
                    // With true, an absent key gets a new row holding it in the TOKEN column, so
                    // surveys can add new keys.
                    TOTAL.SELECTKEYEDROW(KEYVALUE, true);
                    foreach (String KEYLOCAL in LOCAL.V)
                    {
                        // With label A, column Q1 becomes "(A)Q1". The key column is copied too,
                        // and surveys sharing a key value fill the same row.
                        LABELO = "(" + LABEL + ")" + KEYLOCAL;
                        TOTAL.D(LABELO, LOCAL.D(KEYLOCAL));
                    }
                }
            }
            String AA = "";
            foreach (String KL in TOTAL.V)
            {
                AA += KL + "=-\n";
            }
            // LABELS.txt gets one "name=-" line per merged column, including TOKEN.
            String FN = G.P.GetFULLNAMEinENQ("LABELS.txt");
            G.U.WriteText(FN, AA, MAP.IDLE);
            TOTAL.SAVE(false);
        }
        
    }
}
