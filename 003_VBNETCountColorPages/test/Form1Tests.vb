''' <summary>
''' Clicks the form's first control, a button, and checks the two message boxes it shows: the first
''' reports the EPS sample as one colour page, and the second gives the PCL sample's page counts and
''' per-page results. A timer polls the open forms, reads each visible box's text by reflection and
''' closes it, so the click can return.
''' </summary>
Public Class Form1Tests
    Private Declare Sub StandInSetRegistered Lib "ReadInfo.dll" (ByVal registered As Integer)

    <Fact>
    Public Sub ButtonReportsBothSamples()
        StandInSetRegistered(1)
        Dim texts As New List(Of String)
        Dim form As New VB_NET_CountColorPages.Form1()
        ' A message box is a form under Mono: the timer reads its text and closes it.
        Dim timer As New Timer With {.Interval = 200}
        AddHandler timer.Tick,
            Sub()
                For Each box As Form In Application.OpenForms
                    Dim text = box.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance)
                    If text IsNot Nothing AndAlso box.Visible Then
                        texts.Add(CStr(text.GetValue(box)))
                        box.Close()
                        ' Only one box is handled per tick, and the loop stops right after Close.
                        Exit For
                    End If
                Next
            End Sub
        form.Show()
        timer.Start()
        ' The click returns only after both boxes have been closed by the timer.
        CType(form.Controls(0), Button).PerformClick()
        timer.Stop()
        form.Close()
        Assert.Equal(2, texts.Count)
        Assert.Contains("test_tiger.eps", texts(0))
        Assert.Contains("Total Page Count is: 1" & vbCrLf & "Page 1 is [Color]", texts(0))
        Assert.Contains("test_grid.pcl", texts(1))
        Assert.Contains("bwPageCount = 1" & vbCrLf & "colorPageCount = 1", texts(1))
        Assert.Contains("Page 1 is [   BW]" & vbCrLf & "Page 2 is [ Gray]", texts(1))
    End Sub
End Class
