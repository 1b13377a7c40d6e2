// Stand-in for the FileInfoCOM interop assembly and its COM server, which can't be had here (there is
// no COM). It holds the three members that 002_ParsingTest calls and hands them on to ReadInfo.dll.
using System.Runtime.InteropServices;
using System.Text;

namespace FileInfoCOM
{
    public interface FileInfoClass
    {
        void com_ReadInfoSetCode(string code);
        int com_ReadInfoFromPCLFile(string fileName, int bIsRenderToPDF, ref int bwPageCount, ref int colorPageCount, ref int copyCount, ref double pagewidth, ref double pageheight, ref string paperSizeName);
        int com_ReadInfoFromPSFile(string fileName, int bIsRenderToPDF, ref int bwPageCount, ref int colorPageCount, ref int copyCount, ref double pagewidth, ref double pageheight, ref string paperSizeName);
    }

    public class FileInfoClassClass : FileInfoClass
    {
        [DllImport("ReadInfo.dll")]
        static extern void ReadInfoSetCode(string code);

        [DllImport("ReadInfo.dll")]
        static extern int ReadInfoFromPCLFile(string fileName, int bIsRenderToPDF, ref int bwPageCount, ref int colorPageCount, ref int copyCount, ref double pagewidth, ref double pageheight, StringBuilder paperSizeName);

        [DllImport("ReadInfo.dll")]
        static extern int ReadInfoFromPSFile(string fileName, int bIsRenderToPDF, ref int bwPageCount, ref int colorPageCount, ref int copyCount, ref double pagewidth, ref double pageheight, StringBuilder paperSizeName);

        // Where the read writes no name, the caller's string is left as it was.
        static int TakeName(int result, StringBuilder name, ref string paperSizeName)
        {
            if (name.Length > 0)
                paperSizeName = name.ToString();
            return result;
        }

        public void com_ReadInfoSetCode(string code)
        {
            ReadInfoSetCode(code);
        }

        public int com_ReadInfoFromPCLFile(string fileName, int bIsRenderToPDF, ref int bwPageCount, ref int colorPageCount, ref int copyCount, ref double pagewidth, ref double pageheight, ref string paperSizeName)
        {
            var name = new StringBuilder(300);
            return TakeName(ReadInfoFromPCLFile(fileName, bIsRenderToPDF, ref bwPageCount, ref colorPageCount, ref copyCount, ref pagewidth, ref pageheight, name), name, ref paperSizeName);
        }

        public int com_ReadInfoFromPSFile(string fileName, int bIsRenderToPDF, ref int bwPageCount, ref int colorPageCount, ref int copyCount, ref double pagewidth, ref double pageheight, ref string paperSizeName)
        {
            var name = new StringBuilder(300);
            return TakeName(ReadInfoFromPSFile(fileName, bIsRenderToPDF, ref bwPageCount, ref colorPageCount, ref copyCount, ref pagewidth, ref pageheight, name), name, ref paperSizeName);
        }
    }
}
