using System.IO;
using CUTSK;
using LANLETEC.Tests;
using Xunit;

namespace CU.Tests
{
    public class CUTSKTests
    {
        /// <summary>
        /// The random folder name keeps each run apart, so no RDBTOTAL.XML or parameters from an
        /// earlier case leak in. It also clears CURRENTENQDIR_SAVED so the failure cases can check
        /// that it is empty again afterwards.
        /// </summary>
        static string NEWROOT(string ENQ)
        {
            G.ROOTDIR = Path.Combine(Path.GetTempPath(), "CUTESTS_" + Path.GetRandomFileName());
            Directory.CreateDirectory(Path.Combine(G.ROOTDIR, "ENQUETES", ENQ));
            G.U.SetT("CURRENTENQDIR", ENQ);
            G.U.SetT("CURRENTENQDIR_SAVED", "");
            return Path.Combine(G.ROOTDIR, "ENQUETES", ENQ);
        }

        // USERSEXCEL.xml as GetIKDICfromsheet leaves it: row 0 is the sheet's header row.
        static void USERSEXCEL(params string[] TOKENEMAIL)
        {
            CU_SD SD = new CU_SD();
            SD.LOAD(G.U.GetMAP("USERSEXCEL.xml", UtilityClass.MAP.GLOBALPARAMETERS), true, "");
            // Arguments come as token/email pairs, and the first pair is the header; an odd count
            // reads past the end of the array and throws.
            for (int I = 0; I < TOKENEMAIL.Length; I += 2)
            {
                SD.ADDROW(); SD.D("TOKEN", TOKENEMAIL[I]); SD.D("EMAIL", TOKENEMAIL[I + 1]);
            }
            SD.SAVE(true);
        }

        /// <summary>
        /// The table is keyed on its TOKEN column and the key index is rebuilt, so callers can look
        /// rows up with SELECTKEYEDROW.
        /// </summary>
        static CU_SD RDBTOTAL(string DIR)
        {
            CU_SD SD = new CU_SD();
            SD.LOAD(Path.Combine(DIR, "RDBTOTAL.XML"), false, "TOKEN");
            SD.RELOADKEY();
            return SD;
        }

        [Fact]
        public void UpdateLifeguide_AddsARowPerParticipant_AndComparesWithTheChosenSnapshot()
        {
            // First load: tok1 is found and reads "F>T", while tok3, whose address the server does
            // not know, stays "F".
            string DIR = NEWROOT("###LIFEGUIDE");
            USERSEXCEL("TOKEN", "EMAIL", "tok1", "an.peeters@example.org", "tok2", "els.maes@example.org", "tok3", "niemand@example.org");
            using (LANLETEC.Tests.SURVEYSERVER S = new LANLETEC.Tests.SURVEYSERVER())
            using (new DIALOGS())
            {
                G.U.SetT("LIFEGUIDELINK", S.LINK);
                Assert.True(FAST_RELOAD.F.ReLoad("###LIFEGUIDE"));
                CU_SD OLD = RDBTOTAL(DIR);
                Assert.Equal(3, OLD.ROWS());
                OLD.SELECTKEYEDROW("tok1");
                Assert.Equal("F>T", OLD.D("AANWEZIG"));
                Assert.Equal("K001", OLD.D("KEY"));
                OLD.SELECTKEYEDROW("tok3");
                Assert.Equal("F", OLD.D("AANWEZIG"));
                Assert.Contains("VOORTGANG=-", File.ReadAllText(Path.Combine(DIR, "LABELS.txt")));

                // Setting the previous-table date to the first load's MDATE makes that table the
                // snapshot for the second load. Then tok1 reads a plain "T" because it is
                // unchanged, tok2's new address makes it "T>F", and the new tok4 reads "F>T".
                G.P.PREV_RDBTOTAL_DATE = OLD.MDATE;
                USERSEXCEL("TOKEN", "EMAIL", "tok1", "an.peeters@example.org", "tok2", "weg@example.org", "tok3", "niemand@example.org", "tok4", "bart.claes@example.org");
                Assert.True(FAST_RELOAD.F.ReLoad("###LIFEGUIDE"));
            }
            CU_SD NEW = RDBTOTAL(DIR);
            // The fourth row comes from tok4 being added to the user list between the two reloads.
            Assert.Equal(4, NEW.ROWS());
            foreach (string[] TA in new[] { new[] { "tok1", "T" }, new[] { "tok2", "T>F" }, new[] { "tok3", "F" }, new[] { "tok4", "F>T" } })
            {
                NEW.SELECTKEYEDROW(TA[0]);
                Assert.Equal(TA[1], NEW.D("AANWEZIG"));
            }
            // After the reloads the reloaded project is still the current one.
            Assert.Equal("###LIFEGUIDE", G.U.GetT("CURRENTENQDIR"));
        }

        [Fact]
        public void UpdateLifeguide_StopsWithoutUsersOrServer_AndPopsTheProject()
        {
            NEWROOT("###LIFEGUIDE");
            using (DIALOGS D = new DIALOGS())
            {
                // The first reload fails because no USERSEXCEL.xml exists yet. The second fails
                // because port 1 on the loopback address has no listener, and each failure adds
                // its own message plus "LIFEGUIDE update error", in the order asserted below.
                Assert.False(FAST_RELOAD.F.ReLoad("###LIFEGUIDE"));
                USERSEXCEL("TOKEN", "EMAIL", "tok1", "an.peeters@example.org");
                G.U.SetT("LIFEGUIDELINK", "http://127.0.0.1:1/");
                Assert.False(FAST_RELOAD.F.ReLoad("###LIFEGUIDE"));
                Assert.Equal(new[] { "USERSEXCEL.xml file bestaat niet", "LIFEGUIDE update error", "kan data niet ophalen", "LIFEGUIDE update error" }, D.TEXTS);
            }
            // An empty saved directory shows the project set aside during the reload was restored
            // even though both reloads failed.
            Assert.Equal("", G.U.GetT("CURRENTENQDIR_SAVED"));
        }

        // A survey folder as a load from the server leaves it: server settings, labels, a scoring
        // script that steps through every row, and the merge key and label.
        static void SURVEY(string NAME, string SID, string LINK, string LABEL, string COLS, string USER = "tester", string PW = "geheim")
        {
            // The survey is made current first so the settings written next land in its folder,
            // not the merge project's.
            G.U.SetT("CURRENTENQDIR", NAME);
            // The password is stored through ENCODEB64, not as plain text, so the reload has to
            // decode it before logging in.
            foreach (string[] KV in new[] { new[] { "SERVERLINK", LINK }, new[] { "USER", USER }, new[] { "PASWOORD", G.AES.ENCODEB64(PW) },
                new[] { "ENQSID", SID }, new[] { "MERGEKEY", "KEY" }, new[] { "MERGELABEL", LABEL } })
                G.U.SetT(KV[0], KV[1], true);
            // Each name becomes its own "NAME=-" line. With COLS "" the split leaves a trailing
            // empty name, which writes one extra line that is just "=-".
            G.U.WriteText("LABELS.txt", string.Join("=-\n", ("id token submitdate KEY GESLACHT LEEFTIJD " + COLS).Split(' ')) + "=-\n", UtilityClass.MAP.ENQUETEMAP);
            G.U.WriteText("SCOR_LOCAL.txt", "S.STRT(\"RDBENQ\"); while (S.NXT()) {}", UtilityClass.MAP.ENQUETEMAP);
        }

        [Fact]
        public void MergeRELOAD_DownloadsBothSurveys_AndJoinsTheirRowsOnTheKey()
        {
            string DIR = NEWROOT("###MERGE_T");
            G.P.ENQNAME = "###MERGE_T";
            G.P.CSVDELIM = ";";
            // Both surveys are listed for fast reload and as merge sources; the merge reload
            // refreshes each source before joining them.
            G.U.SetT("FAST_RELOAD", "|&VOOR|&NA", true);
            G.U.SetT("MERGEENQUETES", "|VOOR|NA", true);
            // NA is read by a user whose name holds PW and whose password holds a quote and a backslash.
            string DATA = Path.Combine(G.ROOTDIR, "SERVERDATA");
            new Microsoft.VisualBasic.Devices.Computer().FileSystem.CopyDirectory(LANLETEC.Tests.SURVEYSERVER.DATA, DATA);
            // The C# literal yields the JSON text "ge\"he\\im", which decodes to ge"he\im, the
            // same password passed to SURVEY for NA below.
            File.WriteAllText(Path.Combine(DATA, "users.json"), "{\"users\": {\"tester\": \"geheim\", \"JPWouters\": \"ge\\\"he\\\\im\"}}");
            string F = Path.Combine(DATA, "surveys", "654321.json");
            File.WriteAllText(F, File.ReadAllText(F).Replace("\"owners\": [\"tester\"", "\"owners\": [\"JPWouters\""));
            using (LANLETEC.Tests.SURVEYSERVER S = new LANLETEC.Tests.SURVEYSERVER(3, DATA))
            using (DIALOGS D = new DIALOGS())
            {
                SURVEY("VOOR", "123456", S.LINK, "V", "STEM[SQ001] STEM[SQ002] STEM[SQ003] STEM[SQ004] ENERGIE[SQ001] ENERGIE[SQ002] ENERGIE[SQ003] ENERGIE[SQ004] TEVREDEN OPMERK");
                SURVEY("NA", "654321", S.LINK, "N", "PIJN[SQ001] PIJN[SQ002] PIJN[SQ003] PIJN[SQ004] WERK UREN", "JPWouters", "ge\"he\\im");
                G.U.SetT("CURRENTENQDIR", "###MERGE_T");
                new MERGE().RELOAD();
                Assert.Contains("NA bijgewerkt", D.TEXTS);
                Assert.Contains("Gedaan", D.TEXTS);
            }
            Assert.Equal("###MERGE_T", G.U.GetT("CURRENTENQDIR"));
            CU_SD M = RDBTOTAL(DIR);
            // Nine rows is the union of the keys in both surveys. Columns carry each source's
            // MERGELABEL as a prefix, so V and N values sit side by side.
            Assert.Equal(9, M.ROWS());
            M.SELECTKEYEDROW("K001");
            Assert.Equal("K001", M.D("(V)KEY"));
            Assert.Equal("K001", M.D("(N)KEY"));
            Assert.NotEqual("", M.D("(N)PIJN[SQ001]"));
            // K009 exists only in NA, so its V columns stay empty.
            M.SELECTKEYEDROW("K009");
            Assert.Equal("", M.D("(V)KEY"));
            Assert.Equal("K009", M.D("(N)KEY"));
            // The merged labels carry the same prefixes as the merged columns.
            Assert.Contains("(N)WERK=-", File.ReadAllText(Path.Combine(DIR, "LABELS.txt")));
        }

        [Fact]
        public void MergeLoad_FromAMergeProject_MergesIntoTheNewFolder_AndReturnsToTheProject()
        {
            NEWROOT("###MERGE_OUD");
            G.P.ENQNAME = "###MERGE_OUD";
            G.P.CSVDELIM = ";";
            using (LANLETEC.Tests.SURVEYSERVER S = new LANLETEC.Tests.SURVEYSERVER())
            using (DIALOGS D = new DIALOGS("MaakNieuwe", "a_b", System.Windows.Forms.DialogResult.OK, "MaakNieuwe", "T", "VOOR", "NA", "OK", "VOOR", "NA", "OK"))
            {
                SURVEY("VOOR", "123456", S.LINK, "V", "STEM[SQ001] STEM[SQ002] STEM[SQ003] STEM[SQ004] ENERGIE[SQ001] ENERGIE[SQ002] ENERGIE[SQ003] ENERGIE[SQ004] TEVREDEN OPMERK");
                SURVEY("NA", "654321", S.LINK, "N", "PIJN[SQ001] PIJN[SQ002] PIJN[SQ003] PIJN[SQ004] WERK UREN");
                G.U.SetT("CURRENTENQDIR", "###MERGE_OUD");
                new MERGE().Load();
                Assert.Contains("verboden tekens", D.TEXTS);
                new MERGE().Load();
                Assert.Contains("NA bijgewerkt", D.TEXTS);
                Assert.Contains("Gedaan", D.TEXTS);
            }
            Assert.Equal("###MERGE_OUD", G.U.GetT("CURRENTENQDIR"));
            Assert.Equal("", G.U.GetT("CURRENTENQDIR_SAVED"));
            // The merge lands in the new ###MERGE_T folder, while the project it started from gets
            // no RDBTOTAL.XML.
            Assert.Equal(9, RDBTOTAL(Path.Combine(G.ROOTDIR, "ENQUETES", "###MERGE_T")).ROWS());
            Assert.False(File.Exists(Path.Combine(G.ROOTDIR, "ENQUETES", "###MERGE_OUD", "RDBTOTAL.XML")));
        }

        [Fact]
        public void ReLoad_StopsOnEqualExcelColumnsOrAnUnreachableServer_AndPopsTheProject()
        {
            // Token and email are both set to column 1, so the EXCEL reload is refused before any
            // data is read.
            string FN = Path.Combine(EXCELTests.ROOT(), "lijst.xlsx");
            EXCELTests.MakeWorkbook(FN, new[] { "TOKEN", "EMAIL" });
            foreach (string[] KV in new[] { new[] { "LIJSTEN_EXCELFILE", FN }, new[] { "LIJSTEN_SHEET", "1" }, new[] { "LIJSTEN_TOKENCOL", "1" }, new[] { "LIJSTEN_EMAILCOL", "1" } })
                G.U.SetT(KV[0], KV[1]);
            using (DIALOGS D = new DIALOGS())
            {
                FAST_RELOAD.F.ReLoad("EXCEL");
                NEWROOT("###MERGE_T");
                SURVEY("VOOR", "123456", "http://127.0.0.1:1/", "V", "");
                G.U.SetT("CURRENTENQDIR", "###MERGE_T");
                // The link points at port 1, where nothing listens, so reloading VOOR fails with
                // the unreachable-server message.
                Assert.False(FAST_RELOAD.F.ReLoad("VOOR"));
                Assert.Equal(new[] { "Token kolom en Email kolom hebben hetzelfde nummer", "ERROR SERVER NIET BEREIKBAAR" }, D.TEXTS);
            }
            Assert.Equal("###MERGE_T", G.U.GetT("CURRENTENQDIR"));
        }

        [Fact]
        public void MergeRELOAD_StopsWithoutKeyOrLabel()
        {
            string DIR = NEWROOT("###MERGE_T");
            G.P.ENQNAME = "###MERGE_T";
            G.U.SetT("FAST_RELOAD", "|EXCEL", true);
            G.U.SetT("MERGEENQUETES", "|VOOR", true);
            Directory.CreateDirectory(Path.Combine(G.ROOTDIR, "ENQUETES", "VOOR", "PARAMETERS"));
            using (DIALOGS D = new DIALOGS())
            {
                // The first RELOAD finds no MERGEKEY for VOOR. The MERGEKEY file is then written
                // by hand, so the second RELOAD gets past the key and stops on the missing
                // MERGELABEL.
                new MERGE().RELOAD();
                File.WriteAllText(Path.Combine(G.ROOTDIR, "ENQUETES", "VOOR", "PARAMETERS", "MERGEKEY"), "KEY");
                new MERGE().RELOAD();
                Assert.Contains("KEY is niet ingevuld bij: VOOR", D.TEXTS);
                Assert.Contains("LABEL is niet ingevuld bij: VOOR", D.TEXTS);
            }
            // Neither stop writes a merged table.
            Assert.False(File.Exists(Path.Combine(DIR, "RDBTOTAL.XML")));
        }
    }
}
