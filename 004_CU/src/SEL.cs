/*
 * Shows modal pick lists built from buttons on one reused form, and converts bar strings. In a bar
 * string the first character is the separator, and a leading & marks a selected item; e.g.
 * "|&ja|nee" holds ja, selected, and nee. Go and GoAR lay out one button per item plus CANCEL, and
 * OK in multi mode. CLICKON records the click in MYCATEGORY and Go_SelectedIndex, toggles
 * multi-selection in CATS, or closes the form. ReFillList shows two columns instead, and
 * CLICKONSB1 and CLICKONSB2 move texts into and between the right-hand slots.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Linq;
using System.Windows.Forms;
using System.Drawing;

namespace CU
{
    public class SEL
    {
        /// <summary>
        /// Go sets this per call and GoAR forces it off. CLICKON reads it to decide whether a click
        /// toggles or closes.
        /// </summary>
        bool MULTISELECT = false;
        bool MakeUNIQUE = false;
        /// <summary>
        /// Set of selected item texts. Only the keys matter; the values are always "T".
        /// </summary>
        public SortedList CATS = new SortedList();

        /// <summary>
        /// Every dialog reuses this one form and first disposes its old controls. Close only hides
        /// a form shown with ShowDialog, so it can be shown again.
        /// </summary>
        public Form FRM = new Form();
        public TextBox HBOX = new TextBox();

        /// <summary>
        /// Text of the last button clicked. Go and GoAR preset it to "CANCEL", so closing without a
        /// click reads as cancel.
        /// </summary>
        public string MYCATEGORY;


        /// <summary>
        /// Right-column buttons of ReFillList. Each button's Tag equals its index here, which
        /// CLICKONSB2 relies on.
        /// </summary>
        private List<Button> BUTSL = new List<Button>();

        /// <summary>
        /// Default button background, taken from a new button and used to un-highlight a deselected
        /// item.
        /// </summary>
        private Color NOCOLOR;
        public string Go_SelectedString;
        /// <summary>
        /// Tag of the last clicked button: the item index, or -1 for OK and CANCEL.
        /// </summary>
        public int Go_SelectedIndex;
        public bool Go_OK;
        /// <summary>
        /// Index in BUTSL of the first click of a pending swap in ReFillList, or -1 when no swap is
        /// pending.
        /// </summary>
        private int FIRSTINDEX;

        /// <summary>
        /// Single-choice picker for a list. Afterwards Go_SelectedString holds the clicked text, or
        /// "" with Go_SelectedIndex -1 on cancel. Go_OK is false only for an empty list; a cancel
        /// still sets it true.
        /// </summary>
        public void GoAR(List<string> ANSWERS, string MES)
        {

            // toont een selecteer window


            string W;
            int I;

            if (ANSWERS.Count == 0)
            {
                G.U.ShowAlert(" ANSWERS is leeg");
                Go_OK = false;
                return;
            }

            // Forced off so the first click closes the form. CATS is cleared below, so no button
            // starts highlighted.
            MULTISELECT = false;


            int CNTEXTRAROWS = 2;
            if (MULTISELECT) { CNTEXTRAROWS = 3; }
            CATS.Clear();

            int XWITH,XT;

            const int HEIGHTR = 30;
            XWITH = 0;


            foreach (String S in ANSWERS)
            {
                if (S.Length > XWITH) { XWITH = S.Length; }
            }

            // Width allows about 10 pixels per character plus a quarter, with at least 20
            // characters. A longest item of 24 characters gives 30 and a 300-pixel form; one of 10
            // characters gives 20 and 200 pixels.
            XWITH = (int)(XWITH * 1.25);

            if (XWITH < 20) { XWITH = 20; }

            FRM.Width = XWITH * 10;


            FRM.Text = MES;
            // Each row is 30 pixels, plus 40 for the frame: 5 answers with 2 extra rows give (5 +
            // 2) * 30 + 40 = 250 pixels.
            FRM.Height = (ANSWERS.Count + CNTEXTRAROWS) * HEIGHTR + 40;
            // Controls.Clear alone does not dispose the old buttons. The list copy is needed
            // because disposing a control removes it from the collection being iterated.
            foreach (Control CT in FRM.Controls.Cast<Control>().ToList()) { CT.Dispose(); }
            FRM.Controls.Clear();

            // A form taller than 90 percent of the primary screen is cut to that height and made
            // scrollable.
            if (FRM.Height > Screen.PrimaryScreen.Bounds.Height * 0.9)
            { FRM.Height = (int)(Screen.PrimaryScreen.Bounds.Height * 0.9); FRM.AutoScroll = true; }

            FRM.StartPosition = FormStartPosition.CenterScreen;
            FRM.ControlBox = false;

            XT = 0;

            for (I = 0;I<ANSWERS.Count;I++)
            {
                W= ANSWERS[I];

                Button NBT = new Button();

                NBT.Height = HEIGHTR;
                NBT.Width = FRM.Width;
                NBT.Top = XT;
                // The Tag carries the item index to CLICKON, which copies it into
                // Go_SelectedIndex.
                NBT.Tag = I;
                XT += HEIGHTR;


                NBT.Text = W;

                if (CATS.ContainsKey(W))
                {
                    NBT.BackColor = System.Drawing.Color.Bisque;
                }





                FRM.Controls.Add(NBT);


                NBT.Click += new EventHandler(CLICKON);

            }// for each W In C

            Button NB = new Button();

            NOCOLOR = NB.BackColor;

            NB.Height = HEIGHTR;
            NB.Width = FRM.Width;
            NB.Top = XT;
            NB.Tag = -1;
            XT += HEIGHTR;


            NB.Text = "CANCEL";
            NB.Click += new EventHandler(CLICKON);
            FRM.Controls.Add(NB);


            FRM.TopMost = true;
            FRM.ControlBox = true;
            MYCATEGORY = "CANCEL";
            // Blocks until CLICKON closes the form. With G.MYMAIN as owner, the dialog stays in
            // front of the main window.
            FRM.ShowDialog(G.MYMAIN);



            Go_OK = true;

            // On a pick, Go_SelectedIndex keeps the item index that CLICKON stored.
            if (MYCATEGORY == "CANCEL") { Go_SelectedString = ""; Go_SelectedIndex = -1; }
            else
            {
                Go_SelectedString = MYCATEGORY;
            }



        }// GoAR

        /// <summary>
        /// Handles every Go and GoAR button. In single mode any click closes the form, with
        /// MYCATEGORY holding the clicked text. In multi mode OK and CANCEL close it, while an item
        /// click toggles its text in CATS and its colour. With MakeUNIQUE, a second item cannot be
        /// added until the first is deselected.
        /// </summary>
        public void CLICKON(Object sender, System.EventArgs e)
        {
            Button b = (Button)sender;
            Go_SelectedIndex =(int)b.Tag;
            MYCATEGORY = b.Text;

            if (MULTISELECT)
            {


                // The match is by text, so an item whose text is OK or CANCEL also closes the
                // form.
                if (MYCATEGORY == "OK" || MYCATEGORY == "CANCEL")
                { FRM.Close(); }
                else
                {


                    if (CATS.ContainsKey(MYCATEGORY))
                    {
                        b.BackColor = NOCOLOR;
                        CATS.Remove(MYCATEGORY);
                    }
                    else
                    {
                        if (MakeUNIQUE)
                        {
                            if (CATS.Count > 0)
                            {
                                G.U.ShowAlert("Gelieve EERSTE de anders selectie uit te schakelen");
                                return;
                            }
                        }

                        CATS[MYCATEGORY] = "T";
                        b.BackColor = Color.Bisque;

                    }

                }




            }
            else
            {
                FRM.Close();
            }

        }// CLICKON

        

        /// <summary>
        /// Shows the items of a bar string; items starting with &amp; start highlighted and
        /// selected, shown without the mark. Single mode returns the clicked text, or "" on cancel.
        /// Multi mode returns, only after OK, the items rebuilt with the original separator and
        /// &amp; on each selected one. An empty ANSWERS shows an alert, sets Go_OK false and
        /// returns "".
        /// </summary>
        public string Go(string ANSWERS, string MES, bool MULTISELECT_ = false, bool MakeUNIQUE_ = false)
        {


            // toont een selecteer window

            string S;

            string W;
            int I;

            if (ANSWERS.Length==0)
            {
                G.U.ShowAlert(" ANSWERS is leeg");
                Go_OK = false;
                return "";
            }



            MULTISELECT = MULTISELECT_;
            MakeUNIQUE = MakeUNIQUE_;

            int CNTEXTRAROWS = 2;
            if (MULTISELECT) { CNTEXTRAROWS = 3; }
            CATS.Clear();

            int XWITH,XT;

            const int HEIGHTR = 30;
            XWITH = 0;

            Button NBT;

            char[] myChar = ANSWERS.ToCharArray();


            // The first character is the separator, e.g. "|a|&b|c" splits into a, &b and c. A
            // one-character string gives a single empty item.
            S = ANSWERS.Substring(1, ANSWERS.Length - 1);

            String[] C = S.Split(myChar[0]);
            


            for (I = 0; I < C.Length; I++)
            {
                S = C[I];
                // The mark is stripped and remembered in CATS. C keeps the bare text, so the
                // buttons and the rebuilt result use it.
                if (S.StartsWith("&"))
                {
                    S = S.Substring(1, S.Length - 1);
                    CATS[S] = "T";
                    C[I] = S;
                }

                if (S.Length > XWITH) { XWITH = S.Length; }
            }

            XWITH = (int)(XWITH * 1.25);

            if (XWITH < 20) { XWITH = 20; }

            FRM.Width = XWITH * 10;


            FRM.Text = MES;
            FRM.Height = (C.Length + CNTEXTRAROWS) * HEIGHTR + 40;
            foreach (Control CT in FRM.Controls.Cast<Control>().ToList()) { CT.Dispose(); }
            FRM.Controls.Clear();

            if (FRM.Height > Screen.PrimaryScreen.Bounds.Height * 0.9)
            { FRM.Height = (int)(Screen.PrimaryScreen.Bounds.Height * 0.9); FRM.AutoScroll = true; }

            FRM.StartPosition = FormStartPosition.CenterScreen;
            FRM.ControlBox = false;

            XT = 0;

            for (I = 0; I < C.Length; I++)
            {
                W = C[I];

                NBT = new Button();

                NBT.Height = HEIGHTR;
                NBT.Width = FRM.Width;
                NBT.Top = XT;
                NBT.Tag = I;
                XT += HEIGHTR;


                NBT.Text = W;

                if (CATS.ContainsKey(W))
                {
                    NBT.BackColor = System.Drawing.Color.Bisque;
                }

                FRM.Controls.Add(NBT);


                NBT.Click += new EventHandler(CLICKON);

            }// for each W In C

            // OK exists only in multi mode; CLICKON and the result check react to its text.
            if (MULTISELECT)
            {
                NBT = new Button();

                NOCOLOR = NBT.BackColor;

                NBT.Height = HEIGHTR;
                NBT.Width = FRM.Width;
                NBT.Top = XT;
                NBT.Tag = -1;
                XT += HEIGHTR;


                NBT.Text = "OK";
                NBT.Click += new EventHandler(CLICKON);
                FRM.Controls.Add(NBT);
            }


            NBT = new Button();

            NOCOLOR = NBT.BackColor;

            NBT.Height = HEIGHTR;
            NBT.Width = FRM.Width;
            NBT.Top = XT;
            NBT.Tag = -1;
            XT += HEIGHTR;


            NBT.Text = "CANCEL";
            NBT.Click += new EventHandler(CLICKON);
            FRM.Controls.Add(NBT);


            FRM.TopMost = true;
            FRM.ControlBox = true;
            MYCATEGORY = "CANCEL";
            FRM.ShowDialog(G.MYMAIN);

            // In multi mode any close other than OK returns "" and discards the toggles, including
            // the title-bar close after item clicks.
            if (MYCATEGORY == "CANCEL" || (MULTISELECT && MYCATEGORY != "OK")) {  return ""; }
            else if (MYCATEGORY == "OK" && MULTISELECT)
            {
                


                // Rebuilds from C in the original order: "|a|&b|c" with b deselected and c
                // selected gives "|a|b|&c". Duplicate texts share one CATS entry, so they are
                // marked together.
                S="";
                for (I = 0; I < C.Length; I++)
                {
                    W = C[I];

                    if (CATS.ContainsKey(W))
                    {
                        W = "&" + W;
                    }

                    S = S + myChar[0] + W;

                }

                return S;

            }
            else { return MYCATEGORY; }


            

        }// GO

        /// <summary>
        /// Returns the first marked item without its &amp;, or "" if none is marked. ANSWERS needs
        /// at least one character, or the Substring call throws.
        /// </summary>
        public string GetSelected(string ANSWERS)
        {
            var myChar = ANSWERS.ToCharArray();


            string S = ANSWERS.Substring(1, ANSWERS.Length - 1);

            String[] C = S.Split(myChar[0]);


            foreach (String W in C)
            {
                S = W;
                if (S.StartsWith("&"))
                {
                    S = S.Substring(1, S.Length - 1);
                    return S;
                }

            }

            return "";


        }// GetSelected

        /// <summary>
        /// Same parsing, but collects every marked item in order: "|&amp;a|b|&amp;c" gives a and c,
        /// and no marks give an empty list.
        /// </summary>
        public List<string> GetMultiSelected(string ANSWERS)
        {
            var myChar = ANSWERS.ToCharArray();

            List<string> LL = new List<string>();

            string S = ANSWERS.Substring(1, ANSWERS.Length - 1);

            String[] C = S.Split(myChar[0]);

            foreach (String W in C)
            {
                S = W;
                if (S.StartsWith("&"))
                {
                    S = S.Substring(1, S.Length - 1);
                    LL.Add(S);
                }

            }

            return LL;
            


        }// GetMultiSelected

        /// <summary>
        /// Splits a bar string into its items as they are, keeping any marks: "|a|&amp;b" gives a
        /// and &amp;b.
        /// </summary>
        public List<string> ConvertBarStringtoList(string  BL)
        {
            List<string> L = new List<string>();
            var myChar = BL.ToCharArray();

            string S = BL.Substring(1, BL.Length - 1);
            String[] C = S.Split(myChar[0]);
            foreach (string c in C)
            { L.Add(c); }


            return L;

        }// ConvertBarStringtoList

        /// <summary>
        /// Builds the form ConvertBarStringtoList reads by prefixing each item with BAR. Items a
        /// and b with "|" give "|a|b", and an empty list gives "".
        /// </summary>
        public string ConvertListToBARstring(List<string> LANS,string BAR)
        {

            String BL = "";

            foreach (String W in LANS) 
            {

                BL = BL + BAR + W;
 
            }

            return BL;

        }// ConvertListToBARstring

        /// <summary>
        /// Marks each item of ANSWERS whose &amp;-form appears anywhere in FilledInS, matching by
        /// text, not position. Existing marks stay, none are removed, and each string is split by
        /// its own first character. The result uses the separator of ANSWERS: "|ja|nee|ook" with
        /// "|dd|nee|fff|&amp;ja" gives "|&amp;ja|nee|ook".
        /// </summary>
        public string FillBarStringinBarANSWERS(string ANSWERS, string FilledInS)
        {

            // 2 barstrings inlezen
            //
            // |&ja|nee|ook|
            // |dd|nee|fff|&ja
            //
            //   en alle & die op same plaats als in de 2de barstring in de eerste invullen
            //
            // ----



            if (FilledInS == "") { return ANSWERS; }

            string S;
            string S1;
            string S2;
            String BARCHAR;

            char[] myChar = ANSWERS.ToCharArray();
            S = ANSWERS.Substring(1, ANSWERS.Length - 1);
            BARCHAR = ANSWERS.Substring(0, 1);

            String[] C1 = S.Split(myChar[0]);

            myChar = FilledInS.ToCharArray();

            S = FilledInS.Substring(1, FilledInS.Length - 1);

            String[] C2 = S.Split(myChar[0]);

            S2 = "";

            for (int i = 0;i<C1.Length;i++)
            {
                S = "&" + C1[i];
                for (int j = 0;j<C2.Length;j++)
                {
                    S1 = C2[j];

                    if (S == S1)
                    {
                        C1[i] = S; // & nodig
                    }
                }
            }

            for (int i = 0; i < C1.Length; i++)
            {
                S2 = S2 + BARCHAR + C1[i];
            }

            return S2;


        }// FillBarStringinBarANSWERS

        /// <summary>
        /// Lets the user arrange COL2 into the slots of COL1. The left column shows COL1, and the
        /// right column shows COL2 padded with empty slots to the same length; COL2 itself is
        /// padded too. On OK every slot of COL2 takes the right column's final text and true is
        /// returned. Otherwise the padding is removed and false is returned. An empty COL1 or a
        /// COL2 longer than COL1 is rejected.
        /// </summary>
        public bool ReFillList(List<string> COL1, List<string> COL2, string TITEL, int FORMWIDTH)
        {

            // logica
            // COL1 bevat een lijst met alle mogelijkheden, bv ['element1','element2','element3']
            // COL2 is de lijst waarvan de elementen verplaats moeten worden naar lege plaatsen
            // van COL1, bv ['','','element2','']
            //
            // de user selecteert nu in een scherm waar de elements uit COL2 naar toe to moeten
            // verplaatst worden. 
            // dit gaat door twee keer te clicks, eerts op 'elelment2', dan op het plaats
            //
            // punt is dat ALLE elementen uit COL1 in het scherm moeten getoont worden, ook indien er al
            // een element uit COL2 in hun plaats zit, bv 'elelement2'
            // omdat het ook wel mogelijk is om 'element2' een plaats naar beneden te verplaatsen
            //

            if (COL1.Count == 0)
            {
                G.U.ShowAlert("COL1 bij resort bevat geen elementen");
                return false;
            }

            if (COL1.Count < COL2.Count)
            {
                G.U.ShowAlert("aantal in COL2 moet kleiner zijn dan in COL1");
                return false;
            }


            FRM.Width = FORMWIDTH;
            int XT, I, J;

            const int HEIGHTR = 30;

            FRM.Text = TITEL;
            // Ten spare rows are added before the 90 percent screen cap: 4 items give (4 + 10) *
            // 30 + 40 = 460 pixels.
            FRM.Height = (COL1.Count + 10) * HEIGHTR + 40;
            foreach (Control CT in FRM.Controls.Cast<Control>().ToList()) { CT.Dispose(); }
            FRM.Controls.Clear();
            // BUTSL is emptied with the controls, so its indexes match the new right column.
            BUTSL.Clear();

            if (FRM.Height > Screen.PrimaryScreen.Bounds.Height * 0.9)
            { FRM.Height = (int)(Screen.PrimaryScreen.Bounds.Height * 0.9); FRM.AutoScroll = true; }

            FRM.StartPosition = FormStartPosition.CenterScreen;
            FRM.ControlBox = false;

            XT = 0;


            I = 0;
            foreach (String W in COL1)
            {
                Button NBT = new Button();

                NBT.Height = HEIGHTR;
                NBT.Width = FRM.Width / 2;
                NBT.Top = XT;
                NBT.Tag = I;
                NBT.Left = 0;

                NBT.BackColor = Color.Bisque;
                I += 1;

                XT += HEIGHTR;


                NBT.Text = W;




                FRM.Controls.Add(NBT);


                NBT.Click += new EventHandler(CLICKONSB1);

            }// for each W In COL1



            XT = 0;

            I = 0;
            

            foreach (String W in COL2)
            {
                Button NBT = new Button();

                NBT.Height = HEIGHTR;
                NBT.Width = FRM.Width / 2;
                NBT.Left = NBT.Width;
                NBT.Top = XT;
                NBT.BackColor = Color.Bisque;
                // Tag numbering continues from the COL2 buttons through the padding buttons, so it
                // equals each button's index in BUTSL.
                NBT.Tag = I;
                I += 1;

                XT += HEIGHTR;


                NBT.Text = W;




                FRM.Controls.Add(NBT);


                NBT.Click += new EventHandler(CLICKONSB2);

                BUTSL.Add(NBT);

            }// for each W In COL2

            int TOADD;

            // E.g. COL1 with 3 items and COL2 holding only x gives TOADD 2, and COL2 becomes x,
            // "", "".
            TOADD = COL1.Count - COL2.Count;

            for (J = 0; J < TOADD; J++)
            {
                Button NBT = new Button();

                NBT.Height = HEIGHTR;
                NBT.Width = FRM.Width / 2;
                NBT.Left = NBT.Width;
                NBT.Top = XT;
                NBT.BackColor = Color.Bisque;
                NBT.Tag = I;

                COL2.Add("");
                I += 1;

                XT += HEIGHTR;


                NBT.Text = "";




                FRM.Controls.Add(NBT);

                BUTSL.Add(NBT);

                NBT.Click += new EventHandler(CLICKONSB2);

            }// for each W In COL2


            Button B = new Button();
            NOCOLOR = B.BackColor;
            B.Height = HEIGHTR;
            B.Width = 100;
            B.Top = XT;
            B.Tag = FRM;
            B.Left = 0;
            B.Text = "OK";

            B.Click += new EventHandler(CLICKONSORTOK);
            FRM.Controls.Add(B);

            B = new Button();
            NOCOLOR = B.BackColor;
            B.Height = HEIGHTR;
            B.Width = 100;
            B.Left = FRM.Width / 2;
            B.Top = XT;
            B.Tag = FRM;
            XT += HEIGHTR;

            B.Text = "CANCEL";
            B.Click += new EventHandler(CLICKONSORTCANCEL);
            FRM.Controls.Add(B);



            FRM.TopMost = true;

            FIRSTINDEX = -1;

            // This dialog has no owner, unlike Go. With the control box off, it is normally left
            // through OK or CANCEL, which set MYCATEGORY.
            FRM.ShowDialog();


            // Removal starts at the original COL2 length, COL1.Count - TOADD. In the example, the
            // range from 1 of length 2 goes, leaving x.
            if (MYCATEGORY == "CANCEL") { COL2.RemoveRange(COL1.Count - TOADD, TOADD); return false; }
            else if (MYCATEGORY == "OK")
            {
                // zet nu alle elementen van de buestrings verder over naar col2

                for (I = 0; I < BUTSL.Count; I++)
                {
                    // BUTSL and the padded COL2 both have COL1.Count entries.
                    COL2[I] = BUTSL[I].Text;
                }

                return true;
            }
            else { COL2.RemoveRange(COL1.Count - TOADD, TOADD); return false; }




        }// ReFillList

        /// <summary>
        /// Clicking a left item toggles it in the right column. If a right slot already shows that
        /// text, the first such slot is emptied. Otherwise the text goes into the first empty slot,
        /// and nothing happens when no slot is empty.
        /// </summary>
        public void CLICKONSB1(Object sender, System.EventArgs e)
        {
            Button b = (Button)sender;

            string W = b.Text;
            string S;

            foreach (Button B in BUTSL)
            {
                S = B.Text;
                if (W == S)
                {
                    B.Text = "";
                    return;
                }
            }

            foreach (Button B in BUTSL)
            {
                S = B.Text;
                if (S == "")
                {
                    B.Text = W;
                    return;
                }
            }

        }//CLICKONSB1

        /// <summary>
        /// Two clicks swap two right-hand slots. The first click, on a non-empty slot, records its
        /// index; the second, on any slot, exchanges the texts and clears the pending index.
        /// Clicking one slot twice changes nothing, and moving into an empty slot leaves the source
        /// empty.
        /// </summary>
        public void CLICKONSB2(Object sender, System.EventArgs e)
        {
            Button b = (Button)sender;
            

            string W = b.Text;

            if (FIRSTINDEX == -1)
            {
                if (W == "") { return; }

                FIRSTINDEX =(int) b.Tag;
                return;
            }
            else
            {
                b.Text = BUTSL[FIRSTINDEX].Text;
                BUTSL[FIRSTINDEX].Text = W;
                FIRSTINDEX = -1;
                return;
            }
            

        }//CLICKONSB2

        /// <summary>
        /// Each of these two handlers sets MYCATEGORY before closing, and ReFillList reads it after
        /// ShowDialog returns.
        /// </summary>
        public void CLICKONSORTOK(Object sender, System.EventArgs e)
        {
            MYCATEGORY = "OK";
            FRM.Close();
            return;


        }//CLICKONSORTOK

        public void CLICKONSORTCANCEL(Object sender, System.EventArgs e)
        {
            MYCATEGORY = "CANCEL";
            FRM.Close();
            return;


        }//CLICKONSORTCANCEL




    }// class SEL
}
