/*
 * Holds the program's shared objects as static fields, created when G is first used, so callers
 * share one instance of each.
 */
using System.Windows.Forms;
using System.Xml.Serialization;
 
namespace CU
{
    public class G
    {
        public static string ROOTDIR;

        public static UtilityClass U = new UtilityClass();

        public static JSONClass JSON = new JSONClass();

        public static PARAMETERClass P = new PARAMETERClass();
        public static AESClass AES = new AESClass();

        public static int LOGINERRORCNT = 0;

        public static SEL S = new SEL();
        public static MAIN MYMAIN = new MAIN();


        public static EXCEL E = new EXCEL();
    }
}
