// Stand-in for the Windows Script Host object model (COM library IWshRuntimeLibrary), which is not
// to be had outside Windows. Only the members INSTALL2015_Class calls: WshShell.Run and
// CreateShortcut, and the shortcut's properties and Save.
using System.ComponentModel;
using System.Diagnostics;
using System.IO;

namespace IWshRuntimeLibrary
{
    public interface IWshShortcut
    {
        string TargetPath { get; set; }
        int WindowStyle { get; set; }
        string Description { get; set; }
        string WorkingDirectory { get; set; }
        void Save();
    }

    public class WshShell
    {
        /// <summary>Starts the command line (program, then its arguments); returns its exit code when
        /// waiting, 0 when not, -1 when the program cannot be started.</summary>
        public int Run(string Command, int WindowStyle = 1, bool WaitOnReturn = false)
        {
            string C = Command.Trim();
            int SP = C.IndexOf(' ');
            string FILE = SP < 0 ? C : C.Substring(0, SP);
            string ARGS = SP < 0 ? "" : C.Substring(SP + 1);
            try
            {
                Process P = Process.Start(new ProcessStartInfo(FILE, ARGS) { UseShellExecute = false });
                if (!WaitOnReturn) return 0;
                P.WaitForExit();
                return P.ExitCode;
            }
            catch (Win32Exception) { return -1; }
        }

        public IWshShortcut CreateShortcut(string PathLink)
        {
            return new Shortcut(PathLink);
        }

        /// <summary>Saves the shortcut as a plain text file of its properties, not a Windows .lnk.</summary>
        private class Shortcut : IWshShortcut
        {
            private readonly string PATHLINK;
            public Shortcut(string PathLink) { PATHLINK = PathLink; }
            public string TargetPath { get; set; }
            public int WindowStyle { get; set; }
            public string Description { get; set; }
            public string WorkingDirectory { get; set; }
            public void Save()
            {
                File.WriteAllText(PATHLINK, "TargetPath=" + TargetPath + "\r\nWorkingDirectory=" + WorkingDirectory
                    + "\r\nDescription=" + Description + "\r\nWindowStyle=" + WindowStyle + "\r\n");
            }
        }
    }
}
