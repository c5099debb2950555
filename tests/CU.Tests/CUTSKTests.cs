using System.IO;
using CUTSK;
using LANLETEC.Tests;
using Xunit;

namespace CU.Tests
{
    public class CUTSKTests
    {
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
            SD.LOAD(G.U.GetMAP("USERSEXCEL.xml", UtilityClass.MAP.PAR), true, "");
            for (int I = 0; I < TOKENEMAIL.Length; I += 2)
            {
                SD.ADDROW(); SD.D("TOKEN", TOKENEMAIL[I]); SD.D("EMAIL", TOKENEMAIL[I + 1]);
            }
            SD.SAVE(true);
        }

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

                G.P.PREV_RDBTOTAL_DATE = OLD.MDATE;
                USERSEXCEL("TOKEN", "EMAIL", "tok1", "an.peeters@example.org", "tok2", "weg@example.org", "tok3", "niemand@example.org", "tok4", "bart.claes@example.org");
                Assert.True(FAST_RELOAD.F.ReLoad("###LIFEGUIDE"));
            }
            CU_SD NEW = RDBTOTAL(DIR);
            Assert.Equal(4, NEW.ROWS());
            foreach (string[] TA in new[] { new[] { "tok1", "T" }, new[] { "tok2", "T>F" }, new[] { "tok3", "F" }, new[] { "tok4", "F>T" } })
            {
                NEW.SELECTKEYEDROW(TA[0]);
                Assert.Equal(TA[1], NEW.D("AANWEZIG"));
            }
            Assert.Equal("###LIFEGUIDE", G.U.GetT("CURRENTENQDIR"));
        }

        [Fact]
        public void UpdateLifeguide_StopsWithoutUsersOrServer_AndPopsTheProject()
        {
            NEWROOT("###LIFEGUIDE");
            using (DIALOGS D = new DIALOGS())
            {
                Assert.False(FAST_RELOAD.F.ReLoad("###LIFEGUIDE"));
                USERSEXCEL("TOKEN", "EMAIL", "tok1", "an.peeters@example.org");
                G.U.SetT("LIFEGUIDELINK", "http://127.0.0.1:1/");
                Assert.False(FAST_RELOAD.F.ReLoad("###LIFEGUIDE"));
                Assert.Equal(new[] { "USERSEXCEL.xml file bestaat niet", "LIFEGUIDE update error", "kan data niet ophalen", "LIFEGUIDE update error" }, D.TEXTS);
            }
            Assert.Equal("", G.U.GetT("CURRENTENQDIR_SAVED"));
        }
    }
}
