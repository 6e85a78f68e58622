''' <summary>
''' Checks UPCE from the codes it accepts through the image it draws: the bar pattern built from an
''' eight-digit code, the compression of twelve-digit codes, the refusal of bad codes and settings,
''' and the pixels of the drawing. Drawing tests build a pattern with OneInchCode, render it with
''' Draw, and sample single pixels through IsBlack. BarsLeft and BarRow hold only while the default
''' size, scale, resolution and margins stay unchanged. AssertBars reads one module per pixel and is
''' shared with the window test.
''' </summary>
Public Class UPCETests
    'With the one-inch defaults at 72 dpi the bars start after the 0.1 inch margin (7.2 pixels) and
    'the nine-module quiet zone, one pixel a module; data bars reach from the top down to row 58.
    Const BarsLeft As Single = 16.2
    ''' <summary>
    ''' Row 20 lies inside the data bars, so every module of the pattern can be sampled on this one
    ''' row.
    ''' </summary>
    Const BarRow As Integer = 20

    ''' <summary>
    ''' Drawing follows the pattern held in CodePatterns, so getPattern runs here before any test
    ''' draws.
    ''' </summary>
    Private Shared Function OneInchCode() As UPCE
        Dim barcode As New UPCE
        barcode.getPattern("01234505")
        Return barcode
    End Function

    Private Shared Function Draw(ByVal barcode As UPCE) As Bitmap
        'The drawing must come back in the returned image, not on the Graphics handed in.
        Return barcode.DrawAsImage(Graphics.FromImage(New Bitmap(1, 1)))
    End Function

    ''' <summary>
    ''' Int(x + 0.5) rounds to the nearest column, so BarsLeft + i - 1 gives 16.2, 17.2 and so on,
    ''' and these read columns 16, 17 and onward; a red value below 128 counts as black.
    ''' </summary>
    Private Shared Function IsBlack(ByVal picture As Bitmap, ByVal x As Single, ByVal y As Integer) As Boolean
        Return picture.GetPixel(Int(x + 0.5), y).R < 128
    End Function

    ''' <summary>
    ''' Counts dark pixels over the full width in rows from top up to, but not including, bottom, as
    ''' a rough measure of the ink in that band.
    ''' </summary>
    Private Shared Function BlackPixels(ByVal picture As Bitmap, ByVal top As Integer, ByVal bottom As Integer) As Integer
        Dim x, y, count As Integer
        For y = top To bottom - 1
            For x = 0 To picture.Width - 1
                If IsBlack(picture, x, y) Then count = count + 1
            Next
        Next
        Return count
    End Function

    ''' <summary>
    ''' Module i of the pattern, where "1" means a bar, is compared with column BarsLeft + i - 1, so
    ''' this relies on exactly one pixel per module.
    ''' </summary>
    Friend Shared Sub AssertBars(ByVal picture As Bitmap, ByVal pattern As String)
        Dim i As Integer
        For i = 1 To Len(pattern)
            Assert.Equal(Mid(pattern, i, 1) = "1", IsBlack(picture, BarsLeft + i - 1, BarRow))
        Next
    End Sub

    ''' <summary>
    ''' Assert.Throws(Of Exception) needs the thrown type to be exactly Exception, so a derived
    ''' exception would fail the calling test.
    ''' </summary>
    Private Shared Function MessageOf(ByVal action As Action) As String
        Return Assert.Throws(Of Exception)(action).Message
    End Function

    <Fact>
    Public Sub EncodesGuardsAndTheParityRowOfTheCheckDigit()
        Dim barcode As New UPCE
        ' The expected pattern has three start guard modules, then six groups of seven, one for
        ' each digit between the number system and the check digit, then six end modules: 51
        ' modules in all.
        Assert.Equal("101" & "0110011" & "0010011" & "0111101" & "0011101" & "0111001" & "0001101" & "010101", _
                     barcode.getPattern("01234505"))
        'Number system 1 swaps every parity: OEEOOE for the check digit 5.
        Assert.Equal("101" & "0011001" & "0011011" & "0100001" & "0100011" & "0110001" & "0100111" & "010101", _
                     barcode.getPattern("11234505"))
    End Sub

    <Theory>
    <InlineData("012000003455", "01234505")>
    <InlineData("012300000993", "01239933")>
    <InlineData("012340000098", "01234948")>
    <InlineData("012345000058", "01234558")>
    Public Sub TwelveDigitsCompressByWhereTheZerosFall(ByVal upcA As String, ByVal upcE As String)
        Dim barcode As New UPCE
        ' The pattern of the eight-digit code is the reference that the twelve-digit input must
        ' reproduce.
        Dim pattern As String = barcode.getPattern(upcE)
        ' Assigning twelve digits stores the compressed eight-digit form instead of the input.
        barcode.NumberCode = upcA
        Assert.Equal(upcE, barcode.NumberCode)

        ' With a fresh object, getPattern compresses on its own without NumberCode set first, and
        ' still leaves the eight-digit form in NumberCode.
        barcode = New UPCE
        Assert.Equal(pattern, barcode.getPattern(upcA))
        Assert.Equal(upcE, barcode.NumberCode)
    End Sub

    <Theory>
    <InlineData("012300001005")>
    <InlineData("012340000105")>
    <InlineData("012345000045")>
    Public Sub ProductPartOutOfRangeIsRefused(ByVal upcA As String)
        Dim barcode As New UPCE
        ' Both entry points refuse these codes with the same message.
        Assert.Equal("Invalid Product Code For UPC-E", MessageOf(Sub() barcode.NumberCode = upcA))
        Assert.Equal("Invalid Product Code For UPC-E", MessageOf(Sub() barcode.getPattern(upcA)))
    End Sub

    <Fact>
    Public Sub CodesOfWrongLengthSystemOrCharactersAreRefused()
        Dim barcode As New UPCE
        ' NumberCode gives a separate message for each fault, while getPattern reports a wrong
        ' length only as an invalid product code.
        Assert.Equal("UPC-E numbers must be 8 characters long.", MessageOf(Sub() barcode.NumberCode = "0123"))
        Assert.Equal("UPC-E objects must begin with a product code of 0 or 1", MessageOf(Sub() barcode.NumberCode = "21234505"))
        Assert.Equal("UPC-E objects must contain only numbers; 0-9.", MessageOf(Sub() barcode.NumberCode = "0123a505"))
        Assert.Equal("Invalid Product Code For UPC-E", MessageOf(Sub() barcode.getPattern("0123")))
        Assert.Equal("Wrong Number System", MessageOf(Sub() barcode.getPattern("21234505")))
    End Sub

    <Fact>
    Public Sub ImageSizeFollowsTheSettingsAndGrowsWithTitleAndCaption()
        Dim barcode As New UPCE
        'The defaults are one inch each way at 72 dpi, with a 0.1 inch margin all round.
        Assert.Equal(New Size(86, 86), barcode.CreateBMP().Size)
        ' Worked example: width (2 x 1 inch + 2 x 0.2) x 100 dpi = 240 and height (2 x 1 + 2 x
        ' 0.3) x 100 = 260, so scale multiplies the code but not the margins. The default 1.2 x 72
        ' = 86.4 becomes 86.
        barcode.BarCodeScale = 2
        barcode.PicResolution = 100
        barcode.MarginHoriz = 0.2
        barcode.MarginVert = 0.3
        Assert.Equal(New Size(240, 260), barcode.CreateBMP().Size)

        barcode.TitleText = "Title"
        barcode.EnableTitle = True
        Dim withTitle As Size = barcode.CreateBMP().Size
        barcode.CaptionText = "Caption"
        barcode.EnableCaption = True
        Dim withBoth As Size = barcode.CreateBMP().Size
        ' The title and the caption add height only.
        Assert.Equal(240, withBoth.Width)
        Assert.True(withTitle.Height > 260)
        Assert.True(withBoth.Height > withTitle.Height)
    End Sub

    <Fact>
    Public Sub DrawsBlackAtOnesAndWhiteAtZeros()
        Dim barcode As UPCE = OneInchCode()
        Dim picture As Bitmap = Draw(barcode)
        ' Every module is checked against the pattern as stored. At row 60, below the data bars,
        ' the start guard is still black, while the fourth module, a "0", is white.
        AssertBars(picture, barcode.CodePatterns)
        Assert.True(IsBlack(picture, BarsLeft, 60), "the start guard reaches below the data bars")
        Assert.False(IsBlack(picture, BarsLeft + 3, 60))
    End Sub

    <Fact>
    Public Sub DrawsTheTitleAboveAndTheCaptionBelowTheBars()
        Dim barcode As UPCE = OneInchCode()
        Dim picture As Bitmap
        Dim top As Integer
        barcode.TitleText = "Title"
        barcode.EnableTitle = True
        barcode.CaptionText = "Caption"
        barcode.EnableCaption = True
        picture = Draw(barcode)

        ' Scanning down the first bar column finds where the bars begin. The title must push that
        ' top more than five rows down and leave ink above it. The caption must leave ink from 72
        ' rows (one inch) below that top down to the bottom edge.
        Do Until IsBlack(picture, BarsLeft, top)
            top = top + 1
        Loop
        Assert.True(top > 5)
        Assert.True(BlackPixels(picture, 0, top) > 0)
        Assert.True(BlackPixels(picture, top + 72, picture.Height) > 0)
    End Sub

    <Fact>
    Public Sub SecondDrawLeavesThePatternAsBuilt()
        Dim barcode As UPCE = OneInchCode()
        Dim built As String = barcode.CodePatterns
        ' The first drawing is discarded. Drawing again must neither change CodePatterns nor draw
        ' different bars.
        Draw(barcode)
        Dim picture As Bitmap = Draw(barcode)
        Assert.Equal(built, barcode.CodePatterns)
        AssertBars(picture, built)
    End Sub

    <Fact>
    Public Sub GuardBarsStopOuterLineTrimShortOfTheBars()
        Dim barcode As New UPCE
        barcode.OuterLineTrim = 20
        barcode.getPattern("01234505")
        Dim picture As Bitmap = Draw(barcode)
        ' With a trim of 20 the start guard is still black at row 50 but white at row 54, whereas
        ' untrimmed it reaches row 60.
        Assert.True(IsBlack(picture, BarsLeft, 50))
        Assert.False(IsBlack(picture, BarsLeft, 54))
    End Sub

    <Fact>
    Public Sub DigitsTakeFaceAndStyleFromFontBarCode()
        ' Rows 59 to 85 lie below the data bars, where the digits go. A bold face at the same size
        ' must darken more of that band than the default font.
        Dim regular As Integer = BlackPixels(Draw(OneInchCode()), 59, 86)
        Dim barcode As UPCE = OneInchCode()
        barcode.FontBarCode = New Font("Times New Roman", 10, FontStyle.Bold)
        Assert.True(BlackPixels(Draw(barcode), 59, 86) > regular)
    End Sub

    <Fact>
    Public Sub SettingsRefuseValuesOutOfRangeAndKeepValidOnes()
        Dim barcode As New UPCE
        ' 0 and 4801 are refused and 4800 is kept, so the accepted range is 1 to 4800 inclusive.
        Assert.Equal("Resolution must be between 1 and 4800 dpi.", MessageOf(Sub() barcode.PicResolution = 0))
        Assert.Equal("Resolution must be between 1 and 4800 dpi.", MessageOf(Sub() barcode.PicResolution = 4801))
        barcode.PicResolution = 4800
        Assert.Equal(4800.0F, CSng(barcode.PicResolution))
        ' Height refuses zero even though the message speaks of negative values.
        Assert.Equal("Barcode cannot have negative height.", MessageOf(Sub() barcode.BarCodeHeight = 0))
        barcode.BarCodeHeight = 2
        Assert.Equal(2.0F, CSng(barcode.BarCodeHeight))
        ' The margins accept zero but refuse any negative value.
        Assert.Equal("Horizontal Margins must be 0 or greater", MessageOf(Sub() barcode.MarginHoriz = -0.1))
        barcode.MarginHoriz = 0
        Assert.Equal(0.0F, CSng(barcode.MarginHoriz))
        Assert.Equal("Vertical margins must be 0 or greater", MessageOf(Sub() barcode.MarginVert = -0.1))
        barcode.MarginVert = 0
        Assert.Equal(0.0F, CSng(barcode.MarginVert))
        ' At the default one-inch settings, a trim of 2 is refused and 1.5 is kept.
        Assert.Equal("Lower Your Trim Value.", MessageOf(Sub() barcode.OuterLineTrim = 2))
        barcode.OuterLineTrim = 1.5
        Assert.Equal(1.5F, CSng(barcode.OuterLineTrim))
        'Width and scale test the new value, not the one they hold.
        Assert.Equal("Barcode cannot have negative width.", MessageOf(Sub() barcode.BarCodeWidth = -1))
        barcode.BarCodeWidth = 1
        Assert.Equal(1.0F, CSng(barcode.BarCodeWidth))
        ' Scale refuses zero, like height.
        Assert.Equal("Barcode cannot have negative scale.", MessageOf(Sub() barcode.BarCodeScale = 0))
        barcode.BarCodeScale = 2
        Assert.Equal(2.0F, CSng(barcode.BarCodeScale))
    End Sub

    <Fact>
    Public Sub CaptionSeparationFollowsTheCaptionOption()
        Dim barcode As New UPCE
        barcode.CaptionText = "Caption"
        barcode.EnableCaption = True
        ' With the caption enabled, a separation of 10 is stored as given and -1 is refused.
        barcode.SeparationCodetoCaption = 10
        Assert.Equal(10.0F, CSng(barcode.SeparationCodetoCaption))
        Assert.Equal("Please increase Caption Separation Value.", MessageOf(Sub() barcode.SeparationCodetoCaption = -1))
    End Sub
End Class
