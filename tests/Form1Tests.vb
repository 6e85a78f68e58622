''' <summary>
''' Types a twelve-digit code into the main window, clicks Draw, and checks the drawn bars against
''' the pattern of its eight-digit compressed form.
''' </summary>
Public Class Form1Tests
    <Fact>
    Public Sub DrawShowsTheBarsOfTheTypedCode()
        Dim window As New Form1
        window.Show()
        window.Controls.OfType(Of TextBox)().Single().Text = "012000003455"
        window.Controls.OfType(Of Button)().Single().PerformClick()

        Dim picture As Bitmap = window.Controls.OfType(Of PictureBox)().Single().Image
        UPCETests.AssertBars(picture, New UPCE().getPattern("01234505"))
        window.Close()
    End Sub
End Class
