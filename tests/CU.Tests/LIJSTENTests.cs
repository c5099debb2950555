/*
 * Tests for the list form LIJSTEN_M: opening and closing a list in plain or encrypted form, the
 * Terug menu item in a modal dialog, and an Excel import with columns chosen in the setup menu.
 * Menu actions are driven by calling the form's private click handlers through reflection, not by
 * clicking. Results are checked in the grid cells, the stored USERS setting and the texts recorded
 * by the DIALOGS scope.
 */
using System;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using System.Reflection;
using LANLETEC.Tests;
using LIJSTEN;
using Xunit;

namespace CU.Tests
{
    public class LIJSTENTests
    {
        static void MENU(LIJSTEN_M F, string HANDLER)
        {
            // The handler gets a null sender and empty arguments, so menu actions run without the
            // form being shown.
            typeof(LIJSTEN_M).GetMethod(HANDLER, BindingFlags.NonPublic | BindingFlags.Instance).Invoke(F, new object[] { null, EventArgs.Empty });
        }

        [Fact]
        public void OpenLijst_SluitLijst_KeepTheListPlainOrEncrypted()
        {
            G.ROOTDIR = Path.Combine(Path.GetTempPath(), "CUTESTS_" + Path.GetRandomFileName());
            Directory.CreateDirectory(G.ROOTDIR);
            LIJSTEN_M F = new LIJSTEN_M();
            DataGridView T = F.Controls.OfType<DataGridView>().First();
            using (DIALOGS D = new DIALOGS())
            {
                // With no stored USERS value, opening gives a header row whose first cell is USER.
                MENU(F, "M_LIJSTEN_OPEN_Click");
                Assert.Equal("USER", T[0, 0].Value);
                T[1, 0].Value = "EMAIL";
                T[0, 1].Value = "Zoë";
                T[1, 1].Value = "an.peeters@example.org";
                // The token is typed into an open editor and left uncommitted. The reopen below
                // shows it still gets saved on close.
                T.CurrentCell = T[2, 1];
                T.BeginEdit(true);
                T.EditingControl.Text = "tok1";
                // Opening a list that is already open only gives the first recorded message.
                MENU(F, "M_LIJSTEN_OPEN_Click");
                MENU(F, "M_LIJSTEN_CLOSE_Click");
                Assert.StartsWith("<?xml version=\"1.0\"?>", G.U.GetT("USERS"));
                // Closing twice gives the second message, "lijst staat NIET open".
                MENU(F, "M_LIJSTEN_CLOSE_Click");

                // After the toggle, the open still reads the plain value saved before, and the
                // close writes Base64 text that G.AES.DECODEB64 turns back into the list.
                MENU(F, "M_LIJSTEN_ENCRYPTED_Click");
                MENU(F, "M_LIJSTEN_OPEN_Click");
                Assert.Equal("an.peeters@example.org", T[1, 1].Value);
                MENU(F, "M_LIJSTEN_CLOSE_Click");
                string V = G.U.GetT("USERS");
                Assert.DoesNotContain("example.org", V);
                Assert.Contains("an.peeters@example.org", G.AES.DECODEB64(V));
                MENU(F, "M_LIJSTEN_OPEN_Click");
                Assert.Equal("EMAIL", T[1, 0].Value);
                // The non-ASCII name must survive the encrypt and decrypt round trip unchanged.
                Assert.Equal("Zoë", T[0, 1].Value);
                Assert.Equal("tok1", T[2, 1].Value);
                // The whole sequence produces exactly these two messages, in this order.
                Assert.Equal(new[] { "lijst staat al open", "lijst staat NIET open" }, D.TEXTS);
            }
        }

        [Fact]
        public void Terug_EndsTheDialog_OwnerWorksAgain_ListStaysOpen()
        {
            EXCELTests.ROOT();
            G.U.SetT("USERS", "");
            // The shared instance LIJSTEN_M.M is used, not a new form, so the test covers reusing
            // it across two modal shows.
            LIJSTEN_M F = LIJSTEN_M.M;
            DataGridView T = F.Controls.OfType<DataGridView>().First();
            ToolStripMenuItem TERUG = F.Controls.OfType<MenuStrip>().First().Items.OfType<ToolStripMenuItem>().First(I => I.Text == "Terug");
            MENU(F, "M_LIJSTEN_OPEN_Click");
            using (Form OWNER = new Form())
            using (Timer K = new Timer { Interval = 50 })
            {
                OWNER.Show();
                // A Windows Forms timer ticks on the UI thread inside ShowDialog's message loop.
                // It clicks Terug whenever the form is visible, which ends each modal show.
                K.Tick += (s, e) => { if (F.Visible) TERUG.PerformClick(); };
                K.Start();
                F.ShowDialog(OWNER);
                Assert.True(OWNER.Enabled);
                F.ShowDialog(OWNER);
                // After the second show the list opened before is still in the grid, header
                // included.
                Assert.Equal("USER", T[0, 0].Value);
            }
        }

        [Fact]
        public void ImportEXCEL_ShowsTheColumnsChosenInTheMenu()
        {
            string ROOTDIR = EXCELTests.ROOT();
            string FN = Path.Combine(ROOTDIR, "lijst.xlsx");
            EXCELTests.MakeWorkbook(FN, new[] { "NAAM", "TOKEN", "EMAIL" }, new[] { "An", "tok1", "an.peeters@example.org" });
            G.U.SetT("LIJSTEN_EXCELFILE", FN);
            G.U.SetT("USERS", "");
            LIJSTEN_M F = new LIJSTEN_M();
            DataGridView T = F.Controls.OfType<DataGridView>().First();
            using (DIALOGS D = new DIALOGS("x", "1", "1", "1", DialogResult.OK, "2"))
            {
                MENU(F, "M_SETUP_TOKENCOL_Click");
                MENU(F, "M_SETUP_TOKENCOL_Click");
                MENU(F, "M_SETUP_EMAILCOL_Click");
                MENU(F, "M_SETUP_SHEETNR_Click");
                MENU(F, "M_LIJSTEN_IMPORTEXCEL_Click");
                // The import is refused while the token and e-mail column settings are equal. The
                // next e-mail column answer clears that.
                Assert.Equal("Token kolom en Email kolom hebben hetzelfde nummer", D.TEXTS[4]);
                MENU(F, "M_SETUP_EMAILCOL_Click");
                MENU(F, "M_LIJSTEN_OPEN_Click");
                MENU(F, "M_LIJSTEN_IMPORTEXCEL_Click");
                // The imported row lands below the header and blank rows, with e-mail in grid
                // column 1 and token in column 2. In the workbook they are columns 3 and 2.
                Assert.Equal("an.peeters@example.org", T[1, 2].Value);
                Assert.Equal("tok1", T[2, 2].Value);
                // The imported rows stay open while the header is blank, and are saved once it is filled.
                MENU(F, "M_LIJSTEN_CLOSE_Click");
                MENU(F, "M_LIJSTEN_OPEN_Click");
                T[0, 0].Value = "NR";
                MENU(F, "M_LIJSTEN_CLOSE_Click");
                // After the first six recorded texts: import done, then a refused close with a
                // blank header, then the reopen message while the list stayed open.
                Assert.Equal(new[] { "gedaan", "header is leeg", "lijst staat al open" }, D.TEXTS.Skip(6));
            }
            // Checked after the DIALOGS scope ends: once the header was filled, the close stored
            // the imported e-mail.
            Assert.Contains("an.peeters@example.org", G.U.GetT("USERS"));
        }
    }
}
