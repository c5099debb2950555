/*
 * Tests that read an .xlsx sheet into a CU_SD of chosen columns. MakeWorkbook builds a minimal zip
 * holding only a shared-strings part and a first sheet. ROOT points G.ROOTDIR at the program
 * folder so the unzip step can find its files. Workbooks are written under that root, and the
 * tests check the rows produced, a settings file left behind and the result for a non-zip file.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.IO.Compression;
using System.Text;
using CU;
using LANLETEC.Tests;
using Xunit;

namespace CU.Tests
{
    public class EXCELTests
    {
        // LSDBZIP finds temp\ZIPCOMMAND.txt from its own folder, so this test uses the program root.
        internal static string ROOT()
        {
            // Trailing separators are trimmed first, so the cut below counts the same whether or
            // not BaseDirectory ends in one.
            string DIR = AppDomain.CurrentDomain.BaseDirectory.TrimEnd('\\', '/');
            // The last 11 characters of the folder are dropped. The result is also stored in
            // G.ROOTDIR, which other test classes use by calling this method.
            G.ROOTDIR = DIR.Substring(0, DIR.Length - 11);
            return G.ROOTDIR;
        }

        // A workbook with one sheet: header row, then rows of (token, name, e-mail); a number
        // cell is stored inline, a text cell through the shared strings, a cell given as XML as is.
        internal static void MakeWorkbook(string FN, params string[][] ROWS)
        {
            List<string> SST = new List<string>();
            StringBuilder SHEET = new StringBuilder("<worksheet><sheetData>");
            foreach (string[] R in ROWS)
            {
                SHEET.Append("<row>");
                foreach (string C in R)
                {
                    // Integers are written inline as <v> with no type attribute. Anything starting
                    // with "<" is copied as raw cell XML.
                    if (int.TryParse(C, out _)) { SHEET.Append("<c><v>" + C + "</v></c>"); continue; }
                    if (C.StartsWith("<")) { SHEET.Append(C); continue; }
                    SST.Add(C);
                    // The index is the string's position in SST. The header takes 0 to 2, An's row
                    // takes 3 to 5, and in Bart's row "42" stays inline and Bart gets 6 and his
                    // e-mail 7.
                    SHEET.Append("<c t=\"s\"><v>" + (SST.Count - 1) + "</v></c>");
                }
                SHEET.Append("</row>");
            }
            SHEET.Append("</sheetData></worksheet>");
            // ZipArchiveMode.Create cannot open a file that already exists, so a workbook left by
            // an earlier test is deleted.
            if (File.Exists(FN)) File.Delete(FN);
            using (ZipArchive Z = ZipFile.Open(FN, ZipArchiveMode.Create))
            {
                using (StreamWriter W = new StreamWriter(Z.CreateEntry("xl/sharedStrings.xml").Open()))
                    W.Write("<sst>" + string.Concat(SST.ConvertAll(S => "<si><t>" + S + "</t></si>")) + "</sst>");
                using (StreamWriter W = new StreamWriter(Z.CreateEntry("xl/worksheets/sheet1.xml").Open()))
                    W.Write(SHEET.ToString());
            }
        }

        [Fact]
        public void GetSheet_UnzipsWithLSDBZIP_AndGetIKDICfromsheetKeepsTheChosenColumns()
        {
            string ROOTDIR = ROOT();
            string FN = Path.Combine(ROOTDIR, "temp", "excelfile.xlsx");
            Directory.CreateDirectory(Path.GetDirectoryName(FN));
            // Row 4: a formula cell, an empty name left out of the row, and shared string 7 (Bart's e-mail).
            MakeWorkbook(FN, new[] { "TOKEN", "NAAM", "EMAIL" }, new[] { "tok1", "An", "an.peeters@example.org" }, new[] { "42", "Bart", "bart.claes@example.org" },
                new[] { "<c r=\"A4\"><f>A3+1</f><v>43</v></c>", "<c r=\"C4\" t=\"s\"><v>7</v></c>" });
            Assert.True(G.E.GetSheet("excelfile.xlsx", 1));
            // Keys are zero-based column numbers. Column 1 (NAAM) is not chosen, so NAAM reads
            // empty below.
            CU_SD SD = G.E.GetIKDICfromsheet(new SortedList<int, string> { { 0, "TOKEN" }, { 2, "EMAIL" } });
            // Four rows: the header counts as row 0, so SELECTROW(2) is the "42" row.
            Assert.Equal(4, SD.ROWS());
            Assert.True(SD.SELECTROW(2));
            Assert.Equal("42", SD.D("TOKEN"));
            Assert.Equal("bart.claes@example.org", SD.D("EMAIL"));
            Assert.Equal("", SD.D("NAAM"));
            Assert.True(SD.SELECTROW(3));
            // For the formula cell the cached value 43 is expected. The e-mail comes from the cell
            // marked C4 even though no name cell sits between them.
            Assert.Equal("43", SD.D("TOKEN"));
            Assert.Equal("bart.claes@example.org", SD.D("EMAIL"));
            Assert.True(File.Exists(Path.Combine(ROOTDIR, "PARAMETERS", "USERSEXCEL.xml")));
        }

        [Fact]
        public void GetSheet_ReturnsFalseWhenTheFileIsNoWorkbook()
        {
            string ROOTDIR = ROOT();
            Directory.CreateDirectory(Path.Combine(ROOTDIR, "temp"));
            // Plain text under the workbook name, so unzipping cannot succeed.
            File.WriteAllText(Path.Combine(ROOTDIR, "temp", "excelfile.xlsx"), "geen zip");
            Assert.False(G.E.GetSheet("excelfile.xlsx", 1));
        }
    }
}
