using System;
using System.Diagnostics;
using System.IO;
using System.Text;
using Cobra.Core;

public class IconsDLLMaker
{
    [STAThread]
    public static void Main()
    {
        try
        {
            CobraCore.RunAllTests();
            string[] files = Directory.GetFiles(Directory.GetCurrentDirectory());
            StringBuilder sb = new StringBuilder();
            foreach (string file in files)
            {
                // Matches the extension exactly, so files ending in other letter cases are not
                // embedded.
                if (CobraImp.Equals(Path.GetExtension(file), ".png"))
                {
                    // Each PNG becomes a separate resource switch forwarded to the underlying C#
                    // compiler; the leading space keeps switches apart when the builder is
                    // appended to the argument string, and the quotes keep a name with spaces whole.
                    sb.Append(" \"-sharp-args:-resource:");
                    sb.Append(Path.GetFileName(file));
                    sb.Append("\"");
                }
            }
            Process proc = new Process();
            string args = "icons.cobra -out:icons.dll -t:lib " + CobraImp._printStringMaker.MakeString(sb);
            CobraImp.PrintLine(CobraImp._printStringMaker.MakeString(CobraCore.RunCobraExe(args, ref proc)));
        }
        catch
        {
            // Tips are printed before rethrowing, so the original exception still ends the
            // program.
            CobraCore.PrintDebuggingTips();
            throw;
        }
    }
}
