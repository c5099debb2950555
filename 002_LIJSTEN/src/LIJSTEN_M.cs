/*
 * Edits a list of users that is kept as XML in the setting USERS and shown in the grid TABEL, with
 * five columns and a header row at row 0. OpenLijst loads the setting into XMLSource, decoding it
 * first when it lacks the XML declaration, and fills the grid. SluitLijst calls UPDATE, which
 * rebuilds the XML from the grid and stores it, encoded when the LIJSTENENCRYPTED flag is set.
 * ReloadEXCEL fills rows from 1 onward with the e-mail and token columns of a chosen sheet of an
 * .xlsx file. ISOPEN and ROWMAX are shared: UPDATE does nothing unless ISOPEN is true, and it
 * saves only rows below ROWMAX.
 */
using System;
using System.Collections.Generic;
using System.Windows.Forms;
using System.Xml;
using CU;

namespace LIJSTEN
{
    public partial class LIJSTEN_M : Form
    {
        /// <summary>
        /// Number of grid rows that UPDATE scans; it is set each time the grid's row count is set,
        /// by opening a list or by importing from Excel.
        /// </summary>
        int ROWMAX;
        XmlElement XMLRoot;

        /// <summary>
        /// Raw XML text of the list as OpenLijst loaded it, after any decoding.
        /// </summary>
        string STRLIST = "";

        /// <summary>
        /// True from OpenLijst until a successful SluitLijst; it blocks a second open and lets
        /// UPDATE save.
        /// </summary>
        bool ISOPEN = false;

        /// <summary>
        /// With no resolver, loading the stored text fetches nothing from outside it, for example
        /// through its DOCTYPE.
        /// </summary>
        XmlDocument XMLSource = new XmlDocument { XmlResolver = null };
        /// <summary>
        /// A single shared instance; Terug closes the dialog, which hides it without disposing it,
        /// so grid and open state stay alive between visits.
        /// </summary>
        public static LIJSTEN_M M = new LIJSTEN_M();

        public LIJSTEN_M()
        {
            InitializeComponent();

            // Sizes the grid to 90% of the primary screen; multiplying before dividing keeps
            // integer precision, so a width of 1920 gives 1728.
            TABEL.Width = Screen.PrimaryScreen.Bounds.Width * 90 / 100;
            TABEL.Height = Screen.PrimaryScreen.Bounds.Height * 90 / 100;
            // Menu captions are filled from the stored settings before the form is first shown.
            MENUupdate();


            // Clicks start editing, because the grid's edit mode is set to programmatic whenever
            // it is filled.
            TABEL.CellClick += TABEL_CellClick;
        }

        /// <summary>
        /// Rebuilds the menu captions from the stored settings so they show the current flag,
        /// column numbers, sheet and file; each setting handler calls it after a change.
        /// </summary>
        void MENUupdate()
        {
            if (G.U.GetB("LIJSTENENCRYPTED", false))
            {
                M_LIJSTEN_ENCRYPTED.Text = "Lijsten zijn beveiligd";
            }
            else
            {
                M_LIJSTEN_ENCRYPTED.Text = "Lijsten zijn leesbaar";
            }

            string T = G.U.GetT("LIJSTEN_TOKENCOL", false);
            M_SETUP_TOKENCOL.Text = "Token kolom nummer is " + T;
            T = G.U.GetT("LIJSTEN_EMAILCOL", false);
            M_SETUP_EMAILCOL.Text = "Email kolom nummer is " + T;
            T = G.U.GetT("LIJSTEN_SHEET", false);
            M_SETUP_SHEETNR.Text = "EXCEL Sheet is  " + T;
            T = G.U.GetT("LIJSTEN_EXCELFILE", false);
            M_SETUP_EXCELFILE.Text = "EXCEL File is  " + T;

        }

        void M_TERUG_Click(object sender, EventArgs e)
        {
            Close();
        }


        int SELECTEDROW = -1;
        int SELECTEDCOL = -1;





        /// <summary>
        /// Puts the clicked cell into edit mode with its text selected and records its row and
        /// column.
        /// </summary>
        void TABEL_CellClick(object sender, DataGridViewCellEventArgs e)
        {
            TABEL.BeginEdit(true);
            SELECTEDROW = e.RowIndex;
            SELECTEDCOL = e.ColumnIndex;
        }

        void M_IMPORT_Click(object sender, EventArgs e)
        {


        }




        void M_LIJSTEN_IMPORTEXCEL_Click(object sender, EventArgs e)
        {

            ReloadEXCEL();
        }


        private void ReloadEXCEL()
        {

            // The chosen workbook is copied into the temp folder under a fixed name, and the sheet
            // is then read by that name.
            string filenaam = G.U.GetT("LIJSTEN_EXCELFILE", false);
            string xlsxfile = "excelfile.xlsx";

            string mapnaam = G.U.GetMAP(xlsxfile, UtilityClass.MAP.TEMP);
            G.U.CopyFile(filenaam, mapnaam);

            G.E.GetSheet(xlsxfile, G.U.GetI("LIJSTEN_SHEET", false));
            // Maps each column number to a field name; the list is keyed on column number, so the
            // two fields may sit in either order in the sheet.
            SortedList<int, string> SL = new SortedList<int, string>();
            // SortedList.Add throws if the token and e-mail column numbers are equal, so equal
            // numbers stop the import here.
            if (G.U.GetI("LIJSTEN_TOKENCOL", false) == G.U.GetI("LIJSTEN_EMAILCOL", false))
            {
                G.U.ShowAlert("Token kolom en Email kolom hebben hetzelfde nummer");
                return;
            }
            SL.Add(G.U.GetI("LIJSTEN_TOKENCOL", false), "TOKEN");
            SL.Add(G.U.GetI("LIJSTEN_EMAILCOL", false), "EMAIL");

            // Reads the two mapped columns of the selected sheet as rows whose values are looked
            // up by field name.
            CU_SD CUSD = G.E.GetIKDICfromsheet(SL);

            TABEL.Rows.Clear();
            // Five spare rows follow the imported ones, and ROWMAX is updated so UPDATE scans
            // exactly these rows.
            TABEL.RowCount = CUSD.ROWS() + 5;
            ROWMAX = TABEL.RowCount;
            TABEL.ColumnCount = 5;
            TABEL.ColumnHeadersVisible = false;
            TABEL.EditMode = DataGridViewEditMode.EditProgrammatically;



            TABEL.Show();

            TABEL.Columns[0].Width = 200;
            TABEL.Columns[1].Width = 200;
            TABEL.Columns[2].Width = 200;
            TABEL.Columns[3].Width = 200;
            TABEL.Columns[4].Width = 200;

            // Row 0 stays free for the header, so sheet row n lands in grid row n+1, with its
            // number in column 0.
            int ROW = 0;
            int TEL = 1;
            while (CUSD.SELECTROW(ROW))
            {
                TABEL[0, ROW + 1].Value = (ROW + 1).ToString();
                TABEL[1, ROW + 1].Value = CUSD.D("EMAIL");
                TABEL[2, ROW + 1].Value = CUSD.D("TOKEN");

                // Rows whose e-mail holds the ###LEEG marker get ? in column 3 and are not
                // counted, so e-mails a, ###LEEG, b give 1, ?, 2.
                if (CUSD.D("EMAIL").Contains("###LEEG"))
                {
                    TABEL[3, ROW + 1].Value = "?";
                }
                else
                {
                    TABEL[3, ROW + 1].Value = TEL.ToString();
                    TEL++;
                }

                ROW++;
            }

            G.U.ShowAlert("gedaan");
        }







        /// <summary>
        /// Flips the encryption flag; the stored list is re-encoded only at the next save, and
        /// OpenLijst reads either form.
        /// </summary>
        void M_LIJSTEN_ENCRYPTED_Click(object sender, EventArgs e)
        {
            G.U.SetB("LIJSTENENCRYPTED", !G.U.GetB("LIJSTENENCRYPTED", false), false);
            MENUupdate();
        }

        void M_LIJSTEN_CLOSE_Click(object sender, EventArgs e)
        {
            if (!ISOPEN)
            {
                G.U.ShowAlert("lijst staat NIET open");
            }
            else
            {
                // The grid is saved before it is hidden, and the state is cleared after that,
                // because UPDATE returns at once when ISOPEN is false. A refused save leaves the
                // list open.
                if (!UPDATE()) return;

                ISOPEN = false;
                TABEL.Hide();
                ISOPEN = false;
            }
        }

        void M_LIJSTEN_OPEN_Click(object sender, EventArgs e)
        {
            if (ISOPEN)
            {
                G.U.ShowAlert("lijst staat al open");
            }
            else
            {
                ISOPEN = true;
                // USERS holds the list in one of three forms: empty, plain XML starting with the
                // declaration, or encoded text that is decoded here.
                string V = G.U.GetT("USERS", false);

                if (V == "")
                {
                    STRLIST = "<?xml version=\"1.0\"?><!DOCTYPE XML[]><XML></XML>";
                }
                else
                {
                    if (V.StartsWith("<?xml version=\"1.0\"?>"))
                    {
                        STRLIST = V;
                    }
                    else
                    {
                        STRLIST = G.AES.DECODEB64(V);
                    }
                }

                XMLSource.LoadXml(STRLIST);
                XMLRoot = XMLSource.DocumentElement;
                // A new or empty list gets a header with a single USER item, so row 0 of the grid
                // is not blank and the header check in UPDATE passes on a first save.
                if (XMLRoot.ChildNodes.Count == 0)
                {
                    XmlElement Header = XMLSource.CreateElement("HEAD");

                    XMLRoot.AppendChild(Header);
                    XmlElement item = XMLSource.CreateElement("ITEM");
                    Header.AppendChild(item);
                    item.SetAttribute("NAAM", "USER");
                }
                TABEL.ColumnHeadersVisible = false;
                TABEL.EditMode = DataGridViewEditMode.EditProgrammatically;
                TABEL.Show();
                TABEL.Rows.Clear();
                // Fifty blank rows follow the loaded ones for new entries, and ROWMAX records the
                // total for UPDATE.
                TABEL.RowCount = XMLRoot.ChildNodes.Count + 50;
                ROWMAX = TABEL.RowCount;
                TABEL.ColumnCount = 5;

                TABEL.Columns[0].Width = 200;
                TABEL.Columns[1].Width = 200;
                TABEL.Columns[2].Width = 200;
                TABEL.Columns[3].Width = 200;
                TABEL.Columns[4].Width = 200;
                int r = 0;
                // Each child of the root becomes one grid row in document order, HEAD first, and
                // each ITEM's NAAM fills the next column.
                foreach (XmlElement line in XMLRoot.ChildNodes)
                {
                    int c = 0;
                    foreach (XmlElement ITEM in line.ChildNodes)
                    {
                        TABEL[c, r].Value = ITEM.GetAttribute("NAAM");
                        c++;
                    }
                    r++;

                }

            }

        }


        /// <summary>
        /// Rebuilds the whole XML document from the grid and stores it under USERS; returns false
        /// without storing when no list is open or the header row is blank.
        /// </summary>
        bool UPDATE()
        {
            if (!ISOPEN) return false;
            // A cell still being typed in is committed first, so its text is saved too.
            TABEL.EndEdit();

            int r, c;
            string line = "";

            line = "";
            // Header check: the five cells of row 0 are joined, with null values adding nothing,
            // and text that is blank after trimming refuses the save.
            for (c = 0; c < 5; c++)
            {
                line = line + TABEL[c, 0].Value;
            }
            if (line.Trim() == "")
            {
                G.U.ShowAlert("header is leeg");
                return false;
            }

            // The document is started afresh, so rows cleared in the grid disappear from the
            // stored list.
            XMLSource.LoadXml("<?xml version=\"1.0\"?><!DOCTYPE XML[]><XML></XML>");
            XMLRoot = XMLSource.DocumentElement;

            XmlElement Head = XMLSource.CreateElement("HEAD");
            XMLRoot.AppendChild(Head);
            // The header is always written with five ITEMs, including any blank cells.
            for (c = 0; c < 5; c++)
            {
                line = (string)TABEL[c, 0].Value;
                XmlElement item = XMLSource.CreateElement("ITEM");
                Head.AppendChild(item);
                item.SetAttribute("NAAM", line);
            }

            // Only ROWMAX rows are saved: the grid's row count, set when the list was opened (child
            // count plus 50) or refilled by an Excel import.
            for (r = 1; r < ROWMAX; r++)
            {
                line = "";
                for (c = 0; c < 5; c++)
                {
                    line = line + TABEL[c, r].Value;
                }
                // A row is kept when any of its cells has text, and then all five cells are
                // written so that column positions are preserved.
                if (line != "")
                {
                    XmlElement Line = XMLSource.CreateElement("LINE");
                    XMLRoot.AppendChild(Line);
                    for (c = 0; c < 5; c++)
                    {
                        line = (string)TABEL[c, r].Value;
                        XmlElement item = XMLSource.CreateElement("ITEM");
                        Line.AppendChild(item);
                        item.SetAttribute("NAAM", line);
                    }


                }
            }
            // The serialized text starts with the XML declaration; encoding removes that prefix,
            // and that is how OpenLijst tells the two forms apart.
            line = XMLSource.InnerXml;
            if (G.U.GetB("LIJSTENENCRYPTED", false))
            {
                line = G.AES.ENCODEB64(line);
            }
            G.U.SetT("USERS", line, false);
            return true;
        }



        void M_SETUP_TOKENCOL_Click(object sender, EventArgs e)
        {
            // The prompt is prefilled with the current number; an empty answer leaves the setting
            // unchanged.
            string N = G.U.GetInputBox(G.U.GetI("LIJSTEN_TOKENCOL", false).ToString(), "Geef de nummer van de token kolom in uw .xlsx(excel) file (eerste is 0)");
            if (N == "") return;

            // A non-numeric answer cancels as an empty one does.
            if (!int.TryParse(N, out int NR)) return;

            G.U.SetI("LIJSTEN_TOKENCOL", NR, false);

            MENUupdate();
        }

        void M_SETUP_EMAILCOL_Click(object sender, EventArgs e)
        {
            string N = G.U.GetInputBox(G.U.GetI("LIJSTEN_EMAILCOL", false).ToString(), "Geef de nummer van de Email kolom in uw .xlsx(excel) file (eerste is 0)");
            if (N == "") return;
            if (!int.TryParse(N, out int NR)) return;

            G.U.SetI("LIJSTEN_EMAILCOL", NR, false);
            MENUupdate();

        }

        void M_SETUP_SHEETNR_Click(object sender, EventArgs e)
        {
            // Sheets count from 1 (GetSheet reads sheet<n>.xml), as this prompt says; the menu text
            // set up for this item says 0.
            string N = G.U.GetInputBox(G.U.GetI("LIJSTEN_SHEET", false).ToString(), "Geef de nummer van de Sheet in de EXCEL file (start van 1)");
            if (N == "") return;
            if (!int.TryParse(N, out int NR)) return;

            G.U.SetI("LIJSTEN_SHEET", NR, false);
            MENUupdate();
        }

        /// <summary>
        /// The chosen path is stored and the import runs at once with it.
        /// </summary>
        void M_SETUP_EXCELFILE_Click(object sender, EventArgs e)
        {
            String FileNaam = G.U.SelectFile("Geef de excel.xlsx file", "");
            G.U.SetT("LIJSTEN_EXCELFILE", FileNaam, false);

            ReloadEXCEL();
        }
    }
}
