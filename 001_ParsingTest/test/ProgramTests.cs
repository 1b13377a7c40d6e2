/*
 * Runs the ParsingTest program in-process through its assembly entry point and checks what it
 * prints for PCL and PostScript files written to the temp folder. StandInSetRegistered sets the
 * registered flag in ReadInfo.dll before a run, and Write gives each file a new Guid name.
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

  static string Run(params string[] args)
  {
    var output = new StringWriter();
    // Each run gets a fresh writer, so the returned text holds only that run's output.
    Console.SetOut(output);
    Assembly.Load("ParsingTest").EntryPoint.Invoke(null, new object[] { args });
    return output.ToString();
  }

  static string Write(string extension, string content)
  {
    string path = Path.Combine(Path.GetTempPath(), Guid.NewGuid() + extension);
    File.WriteAllText(path, content);
    return path;
  }

  [Fact]
  public void ReportsPagesAndPaperOfPclAndPostScriptFiles()
  {
    StandInSetRegistered(1);
    string pcl = Write(".pcl", "\u001bE\u001b&l26A\u001b*r-3U\u001b*v7SText\f\u001b*v2SRed\f\u001b*c50G\u001b*c100a100b2P\u001bE");
    Assert.Contains("BW Pages: 2\nColor Pages: 1\nWidth: 595\nHeight: 842\nPaper name: A4\n", Run(pcl));
    string ps = Write(".ps", "%!PS\n<< /PageSize [612 1008] /NumCopies 2 >> setpagedevice\n"
      + "0 0 50 50 rectfill showpage\n1 0 0 setrgbcolor 0 0 50 50 rectfill showpage\n");
    // NumCopies is 2, yet one page of each kind is expected, so the counts must not be multiplied
    // by copies.
    Assert.Contains("BW Pages: 1\nColor Pages: 1\nWidth: 612\nHeight: 1008\nPaper name: Legal\n", Run(ps));
  }

  [Fact]
  public void PrintsUsageUnlessGivenOneFile()
  {
    string usage = "test.exe C:\\test.pcl\ntest.exe C:\\test.ps\n";
    Assert.Equal(usage, Run());
    Assert.Equal(usage, Run("a.pcl", "b.pcl"));
  }

  [Fact]
  public void PrintsZeroCountsWhileTheCheckIsInForce()
  {
    StandInSetRegistered(0);
    // With the flag at 0, a file holding a page still gives zero counts and an empty paper name.
    Assert.Contains("BW Pages: 0\nColor Pages: 0\nWidth: 0\nHeight: 0\nPaper name: \n", Run(Write(".pcl", "Text\f")));
  }
}
