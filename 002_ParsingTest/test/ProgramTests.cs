/*
 * Checks that the ParsingTest program, given one PostScript file, reports an A4 page size and
 * counts the blue page as colour and the grey page as black-and-white.
 */
using System;
using System.IO;
using System.Reflection;
using System.Runtime.InteropServices;
using Xunit;

public class ProgramTests
{
    [DllImport("ReadInfo.dll")]
    static extern void StandInSetRegistered(int registered);

    [Fact]
    public void ReportsPagesAndPaperOfAPostScriptFile()
    {
        StandInSetRegistered(1);
        string ps = Path.Combine(Path.GetTempPath(), Guid.NewGuid() + ".ps");
        File.WriteAllText(ps, "%!PS\n<< /PageSize [595 842] >> setpagedevice\n"
            + "0 0 1 setrgbcolor 0 0 50 50 rectfill showpage\n0.5 setgray 0 0 50 50 rectfill showpage\n");
        var output = new StringWriter();
        Console.SetOut(output);
        // The path array is wrapped in an object array so that Invoke passes it as the single args
        // parameter.
        Assembly.Load("ParsingTest").EntryPoint.Invoke(null, new object[] { new[] { ps } });
        Assert.Contains("BW Pages: 1\nColor Pages: 1\nWidth: 595\nHeight: 842\nPaper name: A4\n", output.ToString());
    }
}
