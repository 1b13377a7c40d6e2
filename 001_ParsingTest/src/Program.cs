/*
 * Reads the page counts, page size and paper name of one PCL or PostScript print file through a
 * native library and prints them to the console. Main requires exactly one argument and echoes it.
 * It then passes the unlock code to the library once and picks the PS or PCL entry point by file
 * extension. Both entry points share one signature and fill the caller's variables in place
 * through ref parameters and the StringBuilder.
 */
using System;
using System.Runtime.InteropServices;
using System.Text;

namespace ParsingTest
{
  class Program
  {
    // 读取PCL文件页面信息
    [DllImport("ReadInfo.dll", EntryPoint = "ReadInfoFromPCLFile")]
    public static extern int ReadInfoFromPCLFile(string fileName, int bIsRenderToPDF,  ref uint bwPageCount, ref uint colorPageCount, ref uint copyCount, ref double pagewidth, ref double pageheight, StringBuilder paperSizeName);

    // Reads page information from a PostScript file
    [DllImport("ReadInfo.dll", EntryPoint = "ReadInfoFromPSFile")]
    public static extern int ReadInfoFromPSFile(string fileName, int bIsRenderToPDF,  ref uint bwPageCount, ref uint colorPageCount, ref uint copyCount, ref double pagewidth, ref double pageheight, StringBuilder paperSizeName);

    // 只需要在读取PCL之前调用一次
    [DllImport("ReadInfo.dll", EntryPoint = "ReadInfoSetCode")]
    public static extern void ReadInfoSetCode(string strCode);


    static void Main(string[] args) 
    {
      // Any other argument count prints usage examples and exits before the library is touched, so
      // the echo loop below only ever runs once.
      if ( args.Length != 1 ) 
      {
        Console.WriteLine("test.exe C:\\test.pcl");
        Console.WriteLine("test.exe C:\\test.ps");
        return;
      }

      Console.Write("args length is "); 
      Console.WriteLine(args.Length);
      for ( int i = 0; i < args.Length; i++ ) 
      {
	      string s = args[i];
        Console.Write("args index ");
        Console.Write(i);
        Console.Write(" is [");
        Console.Write(s);
        Console.WriteLine("]");
      }

      string filePath = args[0];
      // Sent to the library as an int flag; it is never changed, so the Render To PDF line always
      // prints 1.
      int bRender = 1;
      uint bwPagesCount = 0;
      uint colorPagesCount = 0;
      uint copyCount = 0;
      double width = 0;
      double height = 0;
      // The native reader writes the paper name into this buffer, which has room for 300
      // characters.
      StringBuilder paperName = new StringBuilder(300);
    
      // 设置注册码，解锁
      ReadInfoSetCode("XXXXXXXXXXXXXXXXXX");

      // 读取文件信息: PostScript and EPS files go to the PostScript reader, all others to the PCL reader.
      if ( filePath.EndsWith(".ps", StringComparison.OrdinalIgnoreCase) || filePath.EndsWith(".eps", StringComparison.OrdinalIgnoreCase) )
        ReadInfoFromPSFile(filePath, bRender, ref bwPagesCount, ref colorPagesCount, ref copyCount, ref width, ref height, paperName);
      else
        ReadInfoFromPCLFile(filePath, bRender, ref bwPagesCount, ref colorPagesCount, ref copyCount, ref width, ref height, paperName);
    
      // Any field the native call leaves untouched prints its starting value: 0 for the counts and
      // size, and an empty paper name.
      Console.WriteLine ( string.Format("File: {0}", filePath) );
      Console.WriteLine ( string.Format("Render To PDF: {0}", bRender) );
      Console.WriteLine ( string.Format("BW Pages: {0}", bwPagesCount) );
      Console.WriteLine ( string.Format("Color Pages: {0}", colorPagesCount) );
      Console.WriteLine ( string.Format("Width: {0}", width) );
      Console.WriteLine ( string.Format("Height: {0}", height) );
      Console.WriteLine ( string.Format("Paper name: {0}", paperName) );
    }
  }
}
