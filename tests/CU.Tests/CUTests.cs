/*
 * Tests for settings storage, the selection dialog, keyed row selection in CU_SD and the JSON
 * command sender. Each test sets the shared static state it relies on, such as G.ROOTDIR or
 * G.JSON.LS_BASEURL, before use. Dialogs run inside a DIALOGS scope. The command test sets up a
 * throwaway local HTTP server.
 */
using System.Collections.Generic;
using System.IO;
using System.Net;
using System.Net.Sockets;
using System.Threading;
using System.Threading.Tasks;
using System.Windows.Forms;
using CU;
using LANLETEC.Tests;
using Xunit;

namespace CU.Tests
{
    public class UtilityTests
    {
        [Fact]
        public void Settings_GlobalAndLocal_RoundTripThroughTheParameterFolders()
        {
            // A fresh random folder under the temp path keeps parameter files from earlier runs
            // out of this test.
            string ROOT = Path.Combine(Path.GetTempPath(), "CUTESTS_" + Path.GetRandomFileName());
            Directory.CreateDirectory(ROOT);
            G.ROOTDIR = ROOT;
            G.U.SetT("CURRENTENQDIR", "ENQ1");
            using (new DIALOGS())
            {
                G.U.SetT("KEY1", "VAL1", true);
            }
            Assert.Equal("ENQ1", G.U.GetT("CURRENTENQDIR"));
            Assert.Equal("VAL1", G.U.GetT("KEY1", true));
            // The local flag puts the value under ENQUETES, then the folder named by
            // CURRENTENQDIR, then PARAMETERS.
            Assert.True(File.Exists(Path.Combine(ROOT, "ENQUETES", "ENQ1", "PARAMETERS", "KEY1")));
            // A second push without a pop is refused, and one pop brings back ENQ1 as the current
            // folder.
            Assert.True(G.U.PushLocal("ENQ2"));
            Assert.False(G.U.PushLocal("ENQ3"));
            Assert.True(G.U.PopLocal());
            Assert.Equal("ENQ1", G.U.GetT("CURRENTENQDIR"));
        }

        [Fact]
        public void SelectionLists_TitleBarCloseCancels_AndEachPairOfClicksSwaps()
        {
            // Multi-select: two items toggled, then the window closed as by its title bar.
            using (new DIALOGS("B|C", DialogResult.Cancel))
                Assert.Equal("", new SEL().Go("|A|B|C", "kies", true));

            // Reorder: swap slots 1 and 2, then slots 3 and 2 (buttons: 3 left, 3 right, OK, CANCEL).
            SEL S = new SEL();
            List<string> COL2 = new List<string> { "A", "B", "C" };
            // BeginInvoke queues the clicks until after Shown, so they run once the form is up.
            // Going by the button order in the comment above, 3 to 5 are the right-hand slots and
            // 6 is OK. A,B,C becomes B,A,C after 3,4, then B,C,A after 5,4.
            S.FRM.Shown += (o, e) => S.FRM.BeginInvoke(new MethodInvoker(() => { foreach (int I in new[] { 3, 4, 5, 4, 6 }) ((Button)S.FRM.Controls[I]).PerformClick(); }));
            Assert.True(S.ReFillList(new List<string> { "A", "B", "C" }, COL2, "volgorde", 600));
            Assert.Equal(new[] { "B", "C", "A" }, COL2);
        }

        [Fact]
        public void CU_SD_SelectKeyedRow_AfterALoadOrClear_UsesTheNewRows()
        {
            G.ROOTDIR = Path.Combine(Path.GetTempPath(), "CUTESTS_" + Path.GetRandomFileName());
            Directory.CreateDirectory(G.ROOTDIR);
            string FN = Path.Combine(G.ROOTDIR, "SD.XML");
            CU_SD SD = new CU_SD();
            SD.LOAD(FN, true, "TOKEN");
            SD.ADDROW(); SD.D("TOKEN", "tok1");
            SD.ADDROW(); SD.D("TOKEN", "tok2");
            // CLEAR runs after RELOADKEY, so the select below must fetch tok2 afresh rather than
            // use the rows held before.
            SD.RELOADKEY();
            SD.CLEAR();
            Assert.True(SD.SELECTKEYEDROW("tok2", true));
            Assert.Equal(1, SD.ROWS());
            Assert.Equal("tok2", SD.D("TOKEN"));
        }

        [Fact]
        public void SEND_COMMAND_FailedLogin_ReleasesTheConnection()
        {
            // Binding to port 0 makes the system pick a free port. The listener is stopped so
            // HttpListener can take over that number.
            TcpListener T = new TcpListener(IPAddress.Loopback, 0);
            T.Start();
            int PORT = ((IPEndPoint)T.LocalEndpoint).Port;
            T.Stop();
            using (HttpListener L = new HttpListener())
            {
                L.Prefixes.Add("http://127.0.0.1:" + PORT + "/");
                L.Start();
                // A server that answers every request with the failed-login result "0".
                Task.Run(() => { while (L.IsListening) { HttpListenerResponse R = L.GetContext().Response; R.ContentLength64 = 1; R.OutputStream.Write(new[] { (byte)'0' }, 0, 1); R.Close(); } });
                G.JSON.LS_BASEURL = "http://127.0.0.1:" + PORT + "/";
                // Two connections per server at most: a third request waits for one left open.
                for (int I = 0; I < 3; I++)
                {
                    string RES = null;
                    // The call runs on a background thread, so a hang fails at the 10-second Join
                    // instead of stalling the run.
                    Thread TH = new Thread(() => RES = G.JSON.SEND_COMMAND("{}")) { IsBackground = true };
                    TH.Start();
                    Assert.True(TH.Join(10000));
                    Assert.Equal("ERROR Login Failed", RES);
                }
            }
        }
    }
}
