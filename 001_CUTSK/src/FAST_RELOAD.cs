/*
 * Refreshes the data behind a merge project by running each job listed in the FAST_RELOAD setting.
 * A job can reload token and email columns from an Excel sheet, rebuild a LifeGuide table by
 * querying a JSON-RPC service once per user, or download a survey's short and long responses
 * through a session-based JSON call and rebuild its response database and scoring. ReLoadALL
 * drives the jobs in list order and stops at the first job that fails. Survey jobs run between
 * PushLocal(JOB) and PopLocal, and GETRESPONSES_JSON must write the response files before GetRDB
 * reads them. The tables TABEL and SD are fields shared by UpdateLifeguide and AddData.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Text;
using System.Windows.Forms;
using FENVONEX;
using CU;
using G = CU.G;
using MAP = CU.UtilityClass.MAP;

namespace CUTSK
{
    public class FAST_RELOAD
    {
        /// <summary>
        /// Shared instance that MERGE.Load and MERGE.RELOAD call ReLoadALL on.
        /// </summary>
        public static FAST_RELOAD F = new FAST_RELOAD();
        /// <summary>
        /// TABEL holds the users table read in UpdateLifeguide, and SD is the output table that
        /// UpdateLifeguide binds and AddData appends rows to.
        /// </summary>
        CU_SD TABEL = new CU_SD();
        CU_SD SD = new CU_SD();
        SEL SS = new SEL();
        /// <summary>
        /// Holds the RDBTOTAL and RDBENQ tables of a survey job and runs its scoring.
        /// </summary>
        JAVESCRIPTclass JAVASCRIPTMERGE = new JAVESCRIPTclass();
        /// <summary>
        /// Returns false without running any job when the project name lacks ###MERGE.
        /// </summary>
        public bool ReLoadALL()
        {
            String P = G.P.ENQNAME;
            if (!P.Contains("###MERGE"))
            {
                G.U.ShowAlert("Project is niet ingesteld op MERGE");
                return false;
            }
            // Reads the list that MERGE.Load stores under FAST_RELOAD.
            String BLS = G.U.GetT("FAST_RELOAD", true);
            List<String> BL = SS.ConvertBarStringtoList(BLS);
            foreach (String B in BL)
            {
                // Only items with a leading & are jobs, and the & is stripped, so the item &EXCEL
                // runs job EXCEL and an item without & is skipped.
                if (!B.StartsWith("&")) continue;
                String JOB = B.Substring(1);
                // A failing job stops the remaining jobs and skips the final alert, while jobs
                // that already ran keep their results.
                if (!ReLoad(JOB)) return false;
            }
            G.U.ShowAlert("Alles is bijgewerkt");
            return true;
        }
        /// <summary>
        /// EXCEL and ###LIFEGUIDE are special names, and any other JOB string is pushed as a survey
        /// folder name. A scoring failure only raises an alert, so a survey job still returns true.
        /// </summary>
        public bool ReLoad(String JOB)
        {
            if (JOB == "EXCEL")
            {
                ReloadEXCEL();
                return true;
            }
            if (JOB == "###LIFEGUIDE")
            {
                if (!UpdateLifeguide())
                {
                    G.U.ShowAlert("LIFEGUIDE update error");
                    return false;
                }
                return true;
            }

            // Every exit after this point pops again, keeping the push and pop paired.
            G.U.PushLocal(JOB);
            if (!GETRESPONSES_JSON())
            {
                G.U.PopLocal();
                return false;
            }
            // The existing RDBTOTAL and RDBENQ are loaded into the merge object before GetRDB
            // fills RDBENQ from the new files.
            String A = G.U.GetMAP("RDBTOTAL.XML", MAP.ENQUETEMAP);
            JAVASCRIPTMERGE.RDBTOTAL.LOAD(A, false);
            A = G.U.GetMAP("RDBENQ.XML", MAP.ENQUETEMAP);
            JAVASCRIPTMERGE.RDBENQ.LOAD(A, false);
            // These short and long paths are the files GETRESPONSES_JSON1 has just written with
            // the modes "short" and "long".
            String RSP = G.U.GetMAP("RESPONSDATA_short.TXT", MAP.ENQUETEMAP);
            String LRSP = G.U.GetMAP("RESPONSDATA_long.TXT", MAP.ENQUETEMAP);
            String LAB = G.U.GetMAP("LABELS.txt", MAP.ENQUETEMAP);
            String Llab = G.U.GetMAP("LONGLABELS.TXT", MAP.ENQUETEMAP);
            // Builds RDBENQ from the freshly downloaded short and long CSV files plus the label
            // files.
            if (!FENVONEX.G.RESPONSESorTOKEN2DB.GetRDB(RSP, LRSP, LAB, JAVASCRIPTMERGE.RDBENQ, Llab))
            {
                G.U.ShowAlert(" RDBENQ bestaat niet"); G.U.PopLocal(); return false;
            }
            A = G.U.GetMAP("SCOR_LOCAL.txt", MAP.ENQUETEMAP);
            if (!JAVASCRIPTMERGE.EVALUATE_SCORING(10000,A)) G.U.ShowAlert("SCORING is NIET OK");
            G.U.PopLocal();
            G.U.ShowAlert(JOB + " bijgewerkt");
            return true;
        }
        /// <summary>
        /// ReloadEXCEL returns nothing, so ReLoad reports EXCEL as done even after the equal-column
        /// alert. It copies the workbook named in LIJSTEN_EXCELFILE into the temp map as
        /// excelfile.xlsx, and GetSheet receives only that copy's file name. It then maps two
        /// column numbers to field names, for example token column 2 and email column 5 give {2:
        /// TOKEN, 5: EMAIL}.
        /// </summary>
        private void ReloadEXCEL()
        {
            String S = G.U.GetT("LIJSTEN_EXCELFILE", false);
            String X = "excelfile.xlsx";
            String Y = G.U.GetMAP(X, MAP.TEMP);
            G.U.CopyFile(S, Y);
            G.E.GetSheet(X, G.U.GetI("LIJSTEN_SHEET", false));
            SortedList<int, String> A1 = new SortedList<int, string>();
            // Adding to SortedList would throw if both settings give the same column number, so
            // the reload stops here first.
            if (G.U.GetI("LIJSTEN_TOKENCOL", false) == G.U.GetI("LIJSTEN_EMAILCOL", false))
            {
                G.U.ShowAlert("Token kolom en Email kolom hebben hetzelfde nummer");
                return;
            }
            A1.Add(G.U.GetI("LIJSTEN_TOKENCOL", false), "TOKEN");
            A1.Add(G.U.GetI("LIJSTEN_EMAILCOL", false), "EMAIL");
            G.E.GetIKDICfromsheet(A1);
            G.U.ShowAlert("EXCEL data bijgewerkt");
        }
        /// <summary>
        /// Opens a RemoteControl session, exports the short and then the long responses, and
        /// releases the key.
        /// </summary>
        private Boolean GETRESPONSES_JSON()
        {
            String A = G.U.GetT("SERVERLINK", true);
            // An empty SERVERLINK stops the job before any request is sent.
            if (A == "")
            {
                G.U.ShowAlert("SERVERLINK is niet ingevuld");
                return false;
            }
            G.JSON.LS_BASEURL = G.U.GetT("SERVERLINK", true);
            // Quotes and backslashes in the user or password are escaped for the JSON, and the
            // password fills only the ,"PW" slot, so a user name holding PW stays whole.
            String Q = "{\"method\":\"get_session_key\",\"params\":[\"USER\",\"PW\"],\"id\":1}";
            Q = Q.Replace("USER", G.U.GetT("USER", true).Replace("\\", "\\\\").Replace("\"", "\\\""));
            A = G.U.GetT("PASWOORD", true);
            // The stored password is passed through G.AES.DECODEB64 before it goes into the
            // request.
            A = G.AES.DECODEB64(A);
            Q = Q.Replace(",\"PW\"", ",\"" + A.Replace("\\", "\\\\").Replace("\"", "\\\"") + "\"");
            String RESP = G.JSON.SEND_COMMAND(Q);
            // The invalid-login text and replies starting with ERROR are shown as they are and end
            // the job.
            if (RESP.Contains("Invalid user name or password") || RESP.StartsWith("ERROR"))
            {
                G.U.ShowAlert(RESP);
                return false;
            }
            JSONobj JSON = FENVONEX.G.JSON.Parse(RESP);
            // Throws if the reply has no "result" entry, for example on an error shape other than
            // the invalid-password text or the client's own ERROR texts (server not reachable).
            String sessionid = JSON.DIC["result"].S;
            String STATUS = "";
            // The short export runs first, and the long export is tried only after the short one
            // succeeded. If short succeeds and long fails, STATUS becomes "long data not loaded",
            // an alert is shown and the method returns false. If short fails, long is never tried
            // and no alert is shown here.
            if (GETRESPONSES_JSON1(sessionid, "short"))
            {
                STATUS = "responses loaded";
                if (!GETRESPONSES_JSON1(sessionid, "long"))
                {
                    STATUS = "long data not loaded";
                    G.U.ShowAlert(STATUS);
                }
            }
            else
            {
                STATUS = "short data not loaded";
            }
            // The session is released whether the exports worked or not.
            Q = "{\"method\":\"release_session_key\",\"params\":[\"sessionid\"],\"id\":1}";
            // The session id replaces the word sessionid in the template.
            Q = Q.Replace("sessionid", sessionid);
            RESP = G.JSON.SEND_COMMAND(Q);
            // Returns true only when both exports worked.
            return STATUS == "responses loaded";
        }
        /// <summary>
        /// Builds an export_responses call with the session id, the ENQSID survey id placed without
        /// quotes, and the fixed csv, nl, all and code options plus mode. SID is replaced before
        /// sessionid. The base64 result is decoded as UTF-8 and written twice, for mode "short" as
        /// RESPONSDATA_short.TXT and RESPONSDATA_short.csv.
        /// </summary>
        private Boolean GETRESPONSES_JSON1(String sessionid, String mode)
        {
            String A = "{\"method\":\"export_responses\",\"params\":[\"sessionid\",SID,\"csv\",\"nl\",\"all\",\"code\",\"" + mode + "\"],\"id\":1}";
            A = A.Replace("SID", G.U.GetT("ENQSID", true));
            A = A.Replace("sessionid", sessionid);
            String RESP = G.JSON.SEND_COMMAND(A);
            if (RESP.Contains("No Data") || RESP.Contains("No permission"))
            {
                G.U.ShowAlert(" geen data : hebt u wel het goede project gekozen?");
                return false;
            }
            String RESP64;
            JSONobj JSON = FENVONEX.G.JSON.Parse(RESP);
            try
            {
                // A reply without a usable result string returns false without an alert.
                RESP64 = JSON.DIC["result"].S;
            }
            catch { return false; }
            // Base64 has no backslash, so removing backslashes keeps characters such as / that a
            // JSON writer may send as \/ and lets FromBase64String accept them.
            RESP64 = RESP64.Replace("\\", "");
            byte[] BYT = Convert.FromBase64String(RESP64);
            String S = System.Text.Encoding.UTF8.GetString(BYT);

            String FN = G.U.GetMAP("RESPONSDATA_" + mode + ".TXT", MAP.ENQUETEMAP);
            G.U.WriteText(FN, S, MAP.IDLE);
            FN = FN.Replace(".TXT", ".csv");
            G.U.WriteText(FN, S, MAP.IDLE);
            return true;
        }
        /// <summary>
        /// Runs in the ###LIFEGUIDE folder. When PREV_RDBTOTAL_DATE is set, for example to D, the
        /// snapshot HISTORY\D_RDBTOTAL.XML is loaded, keyed on TOKEN, so AddData can carry presence
        /// states over. A missing snapshot stops the update.
        /// </summary>
        private Boolean UpdateLifeguide()
        {
            G.U.PushLocal("###LIFEGUIDE");
            String AA;
            String FN = G.P.GetFULLNAMEinENQ("RDBTOTAL.XML");
            CU_SD SDOLD = new CU_SD();
            // Loading with ForceEmpty binds the file without reading it, and CLEAR leaves no rows
            // or columns, so every row is rebuilt from scratch.
            SD.LOAD(FN, true, "");
            Boolean OLDPRESENT = false;
            SD.CLEAR();
            String FILE = G.P.PREV_RDBTOTAL_DATE;
            if (FILE != "")
            {
                FILE = G.P.GetFULLNAMEinENQ("HISTORY\\") + FILE + "_RDBTOTAL.XML";
                OLDPRESENT = true;
                if (!SDOLD.LOAD(FILE, false, "TOKEN"))
                {
                    G.U.ShowAlert(FILE + " niet gevonden"); G.U.PopLocal(); return false;
                }
                SDOLD.RELOADKEY();
            }
            // The GetT result only checks that the setting exists, and the table is then loaded
            // from the global parameters map.
            AA = G.U.GetT("USERSEXCEL.xml", false);
            if (AA == "")
            {
                G.U.ShowAlert("USERSEXCEL.xml file bestaat niet");
                G.U.PopLocal();
                return false;
            }
            AA = G.U.GetMAP("USERSEXCEL.xml", MAP.GLOBALPARAMETERS);
            TABEL.LOAD(AA, false, "");
            // Scans rows 1 to 1000, up to the end of the table. Rows without "@" in EMAIL are
            // skipped.
            Int32 I = 1;
            Int32 MAXI = 1000;
            while (true)
            {
                // Rows are tried from index 1, and a failed SELECTROW ends the scan.
                if (!TABEL.SELECTROW(I)) break;
                AA = TABEL.D("EMAIL");
                String TOK = TABEL.D("TOKEN");
                if (AA.Contains("@"))
                {
                    if (!AddData(AA, TOK, OLDPRESENT, SDOLD))
                    {
                        // One failing user stops the whole update, so LABELS.txt is not written
                        // and SD is not saved.
                        G.U.ShowAlert("kan data niet ophalen");
                        G.U.PopLocal();
                        return false;
                    }
                }
                I++;
                if (I > MAXI) break;
            }
            AA = "";
            // SD.V is iterated as SD's column names, so each column gives one LABELS.txt line such
            // as "EMAIL=-".
            foreach (String RLS in SD.V)
            {
                AA += RLS + "=-\n";
            }
            FN = G.P.GetFULLNAMEinENQ("LABELS.txt");
            G.U.WriteText(FN, AA, MAP.IDLE);
            // Saves SD to the RDBTOTAL.XML it was bound to at the start.
            SD.SAVE(false);
            G.U.ShowAlert("LifeGuide bijgewerkt");
            G.U.PopLocal();
            return true;
        }
        /// <summary>
        /// Sends one getdataplus request per email to LIFEGUIDELINK, or to a fixed URL when that
        /// setting is empty. An unreachable server returns false, while an unknown user still gets
        /// a row. AANWEZIG records the change against the snapshot: a user previously T or F&gt;T
        /// becomes T when found and T&gt;F when not found, and any other user becomes F&gt;T when
        /// found and F when not found. Without a snapshot, a found user ends as F&gt;T and an
        /// unknown user as F.
        /// </summary>
        private Boolean AddData(String EMAIL, String TOKEN, Boolean OLDPRESENT, CU_SD SDOLD)
        {
            String A;
            String LS_BASEURL = G.U.GetT("LIFEGUIDELINK");
            if (LS_BASEURL == "") LS_BASEURL = "http://203.0.113.10:9090/RPCGSMhub/GSMmasterLANLETEC.php";
            String Q = "{\"id\":1,\"method\":\"getdataplus\",\"params\":[\"API_KEY_PLACEHOLDER\",\"$$USER\"]}";
            Q = Q.Replace("$$USER", EMAIL);
            // This sets the shared base URL, so GETRESPONSES_JSON sets its own URL again on each
            // run.
            G.JSON.LS_BASEURL = LS_BASEURL;
            String RTN = G.JSON.SEND_COMMAND(Q);
            if (RTN.Contains("ERROR SERVER NIET BEREIKBAAR")) return false;
            if (RTN.Contains("USER/INTERVENTIE NIET GEVONDEN"))
            {
                SD.ADDROW();
                SD.D("EMAIL", EMAIL);
                SD.D("TOKEN", TOKEN);
                if (!OLDPRESENT)
                {
                    SD.D("AANWEZIG", "F");
                    SD.D("LSDBUPDATE", G.U.GetNOW());
                    return true;
                }
                else
                {
                    if (!SDOLD.SELECTKEYEDROW(TOKEN, false))
                        SD.D("AANWEZIG", "F");
                    else
                    {
                        A = SDOLD.D("AANWEZIG");
                        if (A == "T" || A == "F>T")
                            SD.D("AANWEZIG", "T>F");
                        else SD.D("AANWEZIG", "F");
                    }
                    SD.D("LSDBUPDATE", G.U.GetNOW());
                    return true;
                }
            }
            // Strips the fixed JSON wrapper and joins the two result strings with ";", which
            // base64 never contains. For example ["H64","D64"] becomes "H64;D64", with S[0] as the
            // header line and S[1] as the data line.
            RTN = RTN.Replace("{\"id\":1,\"result\":[\"", "");
            RTN = RTN.Replace("\"],\"error\":null}", "");
            RTN = RTN.Replace("\",\"", ";");
            String[] S = RTN.Split(';');
            byte[] BYT;
            BYT = Convert.FromBase64String(S[0]);
            A = System.Text.Encoding.UTF8.GetString(BYT);
            List<String> HDR = G.U.ConvertDelimitedCSVLINE(A);
            BYT = Convert.FromBase64String(S[1]);
            A = System.Text.Encoding.UTF8.GetString(BYT);
            List<String> LDR = G.U.ConvertDelimitedCSVLINE(A);
            // Header and data cells pair up by position, so their counts must match.
            if (HDR.Count != LDR.Count)
            {
                G.U.ShowAlert("Data mismatch: HEADER=" + HDR.Count.ToString() + " DATA:" + LDR.Count.ToString());
                return false;
            }
            SD.ADDROW();
            SD.D("EMAIL", EMAIL);
            SD.D("TOKEN", TOKEN);
            if (!OLDPRESENT)
            {
                SD.D("AANWEZIG", "F");
                SD.D("AANWEZIG", "F>T");
            }
            else
            {
                if (!SDOLD.SELECTKEYEDROW(TOKEN, false))
                    SD.D("AANWEZIG", "F>T");
                else
                {
                    A = SDOLD.D("AANWEZIG");
                    if (A == "T" || A == "F>T")
                        SD.D("AANWEZIG", "T");
                    else SD.D("AANWEZIG", "F>T");
                }
            }
            SD.D("LSDBUPDATE", G.U.GetNOW());
            // Each header cell becomes a column name holding the data cell at the same index.
            for (Int32 I = 0; I < HDR.Count; I++)
            {
                SD.D(HDR[I], LDR[I]);
            }
            return true;
        }
    }
}
