' Reads two sample print files, an EPS and a PCL file, through the native ReadInfo.dll and shows
' what it reports for each in a message box. The button handler configures the library once, then
' repeats the same sequence per file. It calls the file reader, which returns counts, page size
' and a paper-size name through its reference arguments and a padded string. It then queries each
' page's colour class and a free-text summary. The page-count, page-colour and summary calls take
' no file argument, so they report on the most recent ReadInfoFrom*File call and must follow it.
Option Strict Off
Option Explicit On

Public Class Form1

    ''' <summary>
    ''' A ByVal String in a Declare is marshalled as a native character buffer the library can write
    ''' into, so paperSizeName only works if the caller pre-fills it with enough characters; the
    ''' ByRef Integer and Double arguments receive the results.
    ''' </summary>
    Private Declare Function ReadInfoFromPSFile Lib "ReadInfo.dll" (ByVal fileName As String, ByVal bIsRenderToPDF As Integer, ByRef bwPageCount As Integer, ByRef colorPageCount As Integer, ByRef copyCount As Integer, ByRef pagewidth As Double, ByRef pageheight As Double, ByVal paperSizeName As String) As Integer
    Private Declare Function ReadInfoFromPCLFile Lib "ReadInfo.dll" (ByVal fileName As String, ByVal bIsRenderToPDF As Integer, ByRef bwPageCount As Integer, ByRef colorPageCount As Integer, ByRef copyCount As Integer, ByRef pagewidth As Double, ByRef pageheight As Double, ByVal paperSizeName As String) As Integer
    Private Declare Sub ReadInfoSetCode Lib "ReadInfo.dll" (ByVal lpCode As String)
    Private Declare Sub ReadInfoEnableDebug Lib "ReadInfo.dll" (ByVal bEnable As Integer)
    ''' <summary>
    ''' Takes no file argument, so the count comes from whichever file the library read last.
    ''' </summary>
    Private Declare Function ReadInfoGetPageCount Lib "ReadInfo.dll" () As Integer
    ''' <summary>
    ''' Takes a zero-based page index; the handler treats 1 as colour, 2 as black-and-white, 3 as
    ''' grayscale and anything else as failure.
    ''' </summary>
    Private Declare Function ReadInfoGetPageColorInfo Lib "ReadInfo.dll" (ByVal nPage As Integer) As Integer
    ''' <summary>
    ''' nBufferLen tells the library how many characters it may write into lpszBuffer.
    ''' </summary>
    Private Declare Function ReadInfoGetAllInfo Lib "ReadInfo.dll" (ByVal lpszBuffer As String, ByVal nBufferLen As Integer) As Integer
    Private Declare Function ReadInfoIdentifyGrayAsColor Lib "ReadInfo.dll" (ByVal bEnable As Integer) As Integer

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        Dim nRet As Integer
        Dim RenderToPDF As Integer
        Dim BWPageCount As Integer
        Dim ColorPageCount As Integer
        Dim CopyCount As Integer
        Dim PageHeight As Double
        Dim PageWidth As Double
        Dim buffer As String
        Dim infoBuffer As String
        Dim strRet As String
        Dim filename As String
        Dim nPageCount As Integer
        Dim i As Integer
        Dim nColorInfo As Integer

        'set code
        ReadInfoSetCode("XXXXXXXXXXXXXXXXXXX")

        'enable debug which is helpful to do diff
        ReadInfoEnableDebug(1)

        ' -1 is the integer value of a Visual Basic True, so this passes an enabled flag.
        ReadInfoIdentifyGrayAsColor(-1)

        ' Three hundred spaces give the library room to write the paper-size name; Trim later
        ' strips the unused padding.
        buffer = Space(300)

        ' RenderToPDF is passed ByVal, so the value printed below is the one sent, not one
        ' returned.
        RenderToPDF = 1
        BWPageCount = 0
        ColorPageCount = 0
        CopyCount = 0
        PageHeight = 0.0
        PageWidth = 0.0
        ' The sample path is built from the executable's folder, so the sample directory must sit
        ' beside the program.
        filename = Application.StartupPath & "\sample\test_tiger.eps"

        nRet = ReadInfoFromPSFile(filename, RenderToPDF, BWPageCount, ColorPageCount, CopyCount, PageWidth, PageHeight, buffer)
        strRet = ""
        strRet = strRet + "FileName = " + filename + vbCrLf
        strRet = strRet + "bIsRenderToPDF = " + CStr(RenderToPDF) + vbCrLf
        strRet = strRet + "bwPageCount = " + CStr(BWPageCount) + vbCrLf
        strRet = strRet + "colorPageCount = " + CStr(ColorPageCount) + vbCrLf
        strRet = strRet + "copyCount = " + CStr(CopyCount) + vbCrLf
        strRet = strRet + "PageWidth = " + CStr(PageWidth) + vbCrLf
        strRet = strRet + "PageHeight = " + CStr(PageHeight) + vbCrLf
        strRet = strRet + "PaperSizeName = " + buffer.Trim() + vbCrLf

        nPageCount = ReadInfoGetPageCount()
        strRet = strRet + "Count Color, grayscale and BW pages, Total Page Count is: " + CStr(nPageCount) + vbCrLf
        ' The index starts at zero while pages are shown from one; a count of zero skips the loop.
        For i = 0 To nPageCount - 1
            nColorInfo = ReadInfoGetPageColorInfo(i)
            If (1 = nColorInfo) Then
                strRet = strRet + "Page " + CStr(i + 1) + " is [Color]" + vbCrLf
            ElseIf (2 = nColorInfo) Then
                strRet = strRet + "Page " + CStr(i + 1) + " is [   BW]" + vbCrLf
            ElseIf (3 = nColorInfo) Then
                strRet = strRet + "Page " + CStr(i + 1) + " is [ Gray]" + vbCrLf
            Else
                strRet = strRet + "[Failed to get color information from Page " + CStr(i + 1) + "]" + vbCrLf
            End If

        Next

        ' The buffer's own length is passed, so enlarging it here needs no other change.
        infoBuffer = Space(5000)
        nRet = ReadInfoGetAllInfo(infoBuffer, infoBuffer.Length)
        strRet = strRet + infoBuffer.Trim() + vbCrLf

        ' Trim does not treat null characters as whitespace, so nulls left by the native writes
        ' are removed here before display.
        strRet = strRet.Replace(vbNullChar, "")

        MsgBox(strRet)

        ' Repeats the same sequence for the PCL file; the page-count, page-colour and summary
        ' calls now report on this file.
        filename = Application.StartupPath & "\sample\test_grid.pcl"
        nRet = ReadInfoFromPCLFile(filename, RenderToPDF, BWPageCount, ColorPageCount, CopyCount, PageWidth, PageHeight, buffer)
        strRet = ""
        strRet = strRet + "FileName = " + filename + vbCrLf
        strRet = strRet + "bIsRenderToPDF = " + CStr(RenderToPDF) + vbCrLf
        strRet = strRet + "bwPageCount = " + CStr(BWPageCount) + vbCrLf
        strRet = strRet + "colorPageCount = " + CStr(ColorPageCount) + vbCrLf
        strRet = strRet + "copyCount = " + CStr(CopyCount) + vbCrLf
        strRet = strRet + "PageWidth = " + CStr(PageWidth) + vbCrLf
        strRet = strRet + "PageHeight = " + CStr(PageHeight) + vbCrLf
        strRet = strRet + "PaperSizeName = " + buffer.Trim() + vbCrLf

        nPageCount = ReadInfoGetPageCount()
        strRet = strRet + "Count Color, grayscale and BW pages, Total Page Count is: " + CStr(nPageCount) + vbCrLf
        For i = 0 To nPageCount - 1
            nColorInfo = ReadInfoGetPageColorInfo(i)
            If (1 = nColorInfo) Then
                strRet = strRet + "Page " + CStr(i + 1) + " is [Color]" + vbCrLf
            ElseIf (2 = nColorInfo) Then
                strRet = strRet + "Page " + CStr(i + 1) + " is [   BW]" + vbCrLf
            ElseIf (3 = nColorInfo) Then
                strRet = strRet + "Page " + CStr(i + 1) + " is [ Gray]" + vbCrLf
            Else
                strRet = strRet + "[Failed to get color information from Page " + CStr(i + 1) + "]" + vbCrLf
            End If

        Next

        ' A fresh 5000-space buffer keeps the first file's summary out of this one.
        infoBuffer = Space(5000)
        nRet = ReadInfoGetAllInfo(infoBuffer, infoBuffer.Length)
        strRet = strRet + infoBuffer.Trim() + vbCrLf

        ' Strips null characters again before the second message box.
        strRet = strRet.Replace(vbNullChar, "")

        MsgBox(strRet)

    End Sub
End Class
