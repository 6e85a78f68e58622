''' <summary>
''' The program's main window: a box for the product code, a Draw button and the bar code image.
''' </summary>
Public Class Form1
    Inherits Form

    Friend WithEvents txtCode As New TextBox
    Friend WithEvents btnDraw As New Button
    Friend WithEvents picBarCode As New PictureBox
    Private barcode As New UPCE

    Public Sub New()
        Text = "UPC-E"
        txtCode.SetBounds(12, 12, 120, 20)
        btnDraw.SetBounds(140, 10, 75, 23)
        btnDraw.Text = "Draw"
        picBarCode.SetBounds(12, 44, 200, 120)
        Controls.AddRange(New Control() {txtCode, btnDraw, picBarCode})
    End Sub

    Private Sub btnDraw_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnDraw.Click
        Try
            barcode.NumberCode = txtCode.Text
            barcode.getPattern(barcode.NumberCode)
            picBarCode.Image = barcode.DrawAsImage(Nothing)
        Catch ex As Exception
            MessageBox.Show(ex.Message)
        End Try
    End Sub
End Class
