using System;
using System.Windows.Forms;

namespace DRAAITAFEL
{
    public partial class DRAAITAFEL_M : System.Windows.Forms.Form
    {
        /// <summary>
        /// Static, so all instances share one MC.
        /// </summary>
        public static DRAAITAFEL_MC MC = new DRAAITAFEL_MC();

        public string STATUS = "";

        public DRAAITAFEL_M()
        {
            InitializeComponent();
        }

         public void Go(bool RAPPORTISON)
        {
            if(RAPPORTISON==true)
            {
                butRAPPORT.Visible=true;
            }else{
                butRAPPORT.Visible=false;
            }
            MC.test();
        }

        private void butTERUG_Click(object sender, EventArgs e)
        {
            // Empty STATUS means the user went back; the caller reads it after the form closes, so
            // set it before Close.
            STATUS = "";
            this.Close();
        }

        private void butRAPPORT_Click(object sender, EventArgs e)
        {
            // "RAPPORT" tells the caller to continue to the report.
            STATUS = "RAPPORT";
            this.Close();
        }
    }

    public class DRAAITAFEL_MC
    {
        public void test()
        {
        }
    }
}
