// Stand-in for LSDBZIP.exe, the helper that CU EXCEL.GetSheet starts from the program folder: it reads
// the workbook path from <root>\temp\ZIPCOMMAND.txt and unpacks the workbook into <root>\temp\ZIP
// (xl\sharedStrings.xml, xl\worksheets\sheetN.xml). The root is the program folder minus its last
// 11 characters, as the program itself takes it.
using System;
using System.IO;
using System.IO.Compression;

class LSDBZIP
{
    static void Main()
    {
        string DIR = AppDomain.CurrentDomain.BaseDirectory.TrimEnd('\\', '/');
        string TEMP = Path.Combine(DIR.Substring(0, DIR.Length - 11), "temp");
        string FN = File.ReadAllText(Path.Combine(TEMP, "ZIPCOMMAND.txt")).Trim();
        string ZIP = Path.Combine(TEMP, "ZIP");
        if (Directory.Exists(ZIP)) Directory.Delete(ZIP, true);
        ZipFile.ExtractToDirectory(FN, ZIP);
    }
}
