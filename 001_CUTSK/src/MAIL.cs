/*
 * Defines an empty Windows form with one shared static instance M.
 */
using System.Windows.Forms;

using CU;
using FENVONEX;

namespace CUTSK
{
    public partial class MAIL : Form
    {
        public static MAIL M = new MAIL();
        public MAIL()
        {
            InitializeComponent();
        }
    }
}
