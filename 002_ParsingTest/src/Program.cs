/*
 * Command-line tool that reads print-job details from one PCL or PostScript file through the
 * FileInfoCOM component and writes them to the console. Main checks the argument count, echoes the
 * argument, picks a reader by file extension, then prints the returned page counts, dimensions and
 * paper name.
 */
using System;
using System.IO;
using FileInfoCOM;

namespace ParsingTest
{
    class Program
    {
        static void Main(string[] args)
        {
            // Exactly one argument, the input path, is accepted; any other count prints two usage
            // examples and exits.
            if (args.Length != 1)
            {
                Console.WriteLine(@"test.exe C:\test.pcl");
                Console.WriteLine(@"test.exe C:\test.ps");
                return;
            }

            int i;
            Console.Write("args length is ");
            Console.WriteLine(args.Length);
            // Brackets around each argument make leading or trailing spaces in the path visible.
            for (i = 0; i < args.Length; i++)
            {
                string s = args[i];
                Console.Write("args index ");
                Console.Write(i);
                Console.Write(" is [");
                Console.Write(s);
                Console.WriteLine("]");
            }

            String inputFile;
            inputFile = args[0];
            // renderBool stays 0 and is passed as-is, so the reported Render To PDF value is
            // always 0.
            int renderBool = 0;
            int bw_pages = 0;
            int cl_pages = 0;

            int copyCount = 0;

            Double width, height;
            width = 0.0;
            height = 0.0;

           
            String paper;
            // The paper name starts as 300 spaces, so if the reader leaves it unchanged the
            // printed paper name is blank.
            paper = new String(' ', 300);

            FileInfoCOM.FileInfoClass objFileInfo = new FileInfoClassClass();

            // A code is set on the component before either read call.
            objFileInfo.com_ReadInfoSetCode("XXXXXXXXXXXXXXXXXX");
            // PostScript and EPS files go to the PostScript reader, all others to the PCL reader. The
            // page counts, copies, dimensions and paper name come back through the ref arguments.
            if (inputFile.EndsWith(".ps", StringComparison.OrdinalIgnoreCase) || inputFile.EndsWith(".eps", StringComparison.OrdinalIgnoreCase))
                objFileInfo.com_ReadInfoFromPSFile(inputFile, renderBool, ref bw_pages, ref cl_pages,  ref copyCount, ref width, ref height, ref paper);
            else
                objFileInfo.com_ReadInfoFromPCLFile(inputFile, renderBool, ref bw_pages, ref cl_pages,  ref copyCount, ref width, ref height, ref paper);

            Console.WriteLine(String.Format("File: {0}", inputFile));
            Console.WriteLine(String.Format("Render To PDF: {0}", renderBool));
            Console.WriteLine(String.Format("BW Pages: {0}", bw_pages));
            Console.WriteLine(String.Format("Color Pages: {0}", cl_pages));
            Console.WriteLine(String.Format("Width: {0}", width));
            Console.WriteLine(String.Format("Height: {0}", height));
            Console.WriteLine(String.Format("Paper name: {0}", paper));

        }
    }
}
