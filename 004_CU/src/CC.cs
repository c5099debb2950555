/*
 * Shared file helper reached through the static instance C. It reads and writes text and JSON
 * files, loads a server list from SERVERS.json beside the executable, and shows or hides a small
 * busy window. Read and write failures are reported in-band: GetText returns text starting with
 * "ERR: ", ReadJSON turns that into an object holding an ERR key, and WriteText returns false with
 * the message in ERR. LoadSERVERS must run before GetSERVERS or GetSERVERVERSION.
 */
using System;
using System.IO;
using System.Collections.Generic;
using System.Text;
using System.Windows.Forms;
using System.Drawing;
using Newtonsoft.Json.Linq;
using Newtonsoft.Json;
using System.Xml.Serialization;

namespace CU
{
    public class CC
    {
        public static CC C = new CC();

        public string ERR;

        public JObject SERVERS;

        public JObject ReadJSON(string FN)
        {
            JObject J = new JObject();
            string O;

            O = GetText(FN);

            // Callers test J["ERR"] for a read failure. Malformed JSON is not caught, so the
            // deserialize call below throws.
            if (O.StartsWith("ERR: ")) { J["ERR"] = O; return J; }

            J = JsonConvert.DeserializeObject<JObject>(O);


            return J;

        }// ReadJSON

        public bool WriteJSON(string FN, JObject J)
        {

            String DATA = J.ToString();

            return WriteText(FN, DATA);


        }// WriteJSON

        public string GetText(string FN)
        {
            // leest FN
            // geeft terug de inhoud of ERR:


            try
            {
                string SS;
                StreamReader objReader = new StreamReader(FN);
                SS = objReader.ReadToEnd();
                objReader.Close();
                return SS;
            }
            catch (Exception ex)
            {
                return "ERR: " + ex.Message;
            }

        }//GetText(string FN)

        public bool WriteText(string FN, string DATA, bool APPEND = false, bool UTF8 = false)
        {
            // schrijft/append text to filename
            // returns true or false


            try
            {

                // With UTF8 set, the file is always overwritten with a UTF-8 byte order mark and
                // APPEND is ignored. Otherwise the writer uses UTF-8 without a mark and appends
                // when APPEND is true.
                if (UTF8)
                {
                    System.IO.StreamWriter SW = new System.IO.StreamWriter(FN, false, Encoding.UTF8);
                    // APPEND is false
                    SW.Write(DATA);
                    SW.Close();
                }
                else
                {

                    System.IO.StreamWriter SW = new System.IO.StreamWriter(FN, APPEND);

                    SW.Write(DATA);
                    SW.Close();
                }

                return true;
            }
            catch (Exception ex)
            {
                ERR = "WRITE " + ex.Message;
                return false;
            }



        }//WriteText(string FN, string DATA,bool APPEND = false)

        public void LoadSERVERS()
        {

            // An unreadable file still leaves SERVERS set, holding only the ERR key, which
            // GetSERVERS then lists like a server name.
            SERVERS = ReadJSON(AppDomain.CurrentDomain.BaseDirectory + "SERVERS.json");


        }// LoadSERVERS

        public string GetSERVERS()
        {
            // This builds a bar string whose first character is the separator, e.g. keys A and B
            // give "|A|B", the form SEL.Go parses.
            string O="";

            foreach (KeyValuePair<string, JToken> kvp in SERVERS)
            {
                O = O + "|" + kvp.Key;
            }

            return O;


        }// GetSERVERS

        public int GetSERVERVERSION(String KEY)
        {
            // An unknown key gives -1. A known entry without a V field throws on the int cast.
            if (SERVERS[KEY] == null) { return -1; }
            else return (int)SERVERS[KEY]["V"];
        }// GetSERVERVERSION




        public Form ZANDLOPERFRM = new Form();
        private Button BUTZAND = new Button();

        /// <summary>
        /// The busy window is sized at a tenth of the primary screen's width and a fifth of its
        /// height, with zandloper.png stretched over it. Passing false only hides it, so the same
        /// form is reused.
        /// </summary>
        public void POPZANDLOPER(bool DO_ON)
        {
            if (DO_ON)
            {
                ZANDLOPERFRM.Width = (int)(Screen.PrimaryScreen.Bounds.Width * 0.1);
                ZANDLOPERFRM.Height = (int)(Screen.PrimaryScreen.Bounds.Height * 0.2);

                ZANDLOPERFRM.StartPosition = FormStartPosition.CenterScreen;
                ZANDLOPERFRM.ControlBox = false;

                string PNG = Application.StartupPath + "/zandloper.png";
                Image image = new Bitmap(PNG);
                // Each call loads a new Bitmap, so the previous one is disposed before it is
                // replaced.
                if (ZANDLOPERFRM.BackgroundImage != null) ZANDLOPERFRM.BackgroundImage.Dispose();
                ZANDLOPERFRM.BackgroundImage = image;
                ZANDLOPERFRM.BackgroundImageLayout = ImageLayout.Stretch;


                ZANDLOPERFRM.Show();
                // Show returns at once; Refresh paints immediately so the image is visible while
                // the caller keeps working.
                ZANDLOPERFRM.Refresh();

            }
            else
            {
                ZANDLOPERFRM.Hide();
            }




        }//POPZANDLOPER





    }
}
