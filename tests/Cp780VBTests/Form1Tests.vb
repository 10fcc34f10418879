''' <summary>
''' Verifies that clicking either named button on Form1 writes the same two-page print record to the
''' file CP780_OUT names.
''' </summary>
Public Class Form1Tests

    <Theory>
    <InlineData("Print Start")>
    <InlineData("Disp Dialog")>
    Public Sub ButtonPrintsTheTwoPageJob(ByVal button As String)
        ' Points what the printer prints (CP780_OUT) at a new empty file.
        Dim output As String = Path.GetTempFileName()
        Environment.SetEnvironmentVariable("CP780_OUT", output)

        Using form As New Form1()
            form.Show()
            ' Single fails the test unless exactly one button has this exact caption.
            form.Controls.OfType(Of Button)().Single(Function(b) b.Text = button).PerformClick()
        End Using

        ' Arrays compare element by element, so the three line records must appear before start
        ' document.
        Assert.Equal(New String() {
            "line (0,0)-(100,100)",
            "line (100,100)-(100,0)",
            "line (100,0)-(0,0)",
            "start document """"",
            "start page 1, length 200",
            "end page 1",
            "start page 2, length 100",
            "text ""UnicodeOUT""",
            "escape 1B 45",
            "end page 2",
            "end document"}, File.ReadAllLines(output))
    End Sub

End Class
