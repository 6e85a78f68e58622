''' <summary>
''' Holds one UPC-E code, its module pattern and the layout settings used to size and draw it.
''' </summary>
Public Class UPCE
    Private Code As String
    ''' <summary>
    ''' Empty until getPattern runs; DrawAsImage draws no bars while it is empty.
    ''' </summary>
    Private Pattern As String = ""
    ''' <summary>
    ''' Dots per inch. PicResolution keeps it above 0 and at most 4800.
    ''' </summary>
    Private Resolution As Single = 72
    Private Width As Single = 72
    Public Height As Single = 72
    Private Scale As Single = 1
    Private Caption As String = ""
    Private Title As String = ""
    Private TitleSeparation As Single = 0
    Private CaptionSeparation As Single = 0
    Private titlecentered As Boolean = True
    Private captioncentered As Boolean = True
    Private HorizontalMargin As Single = 0.1
    Private VerticalMargin As Single = 0.1
    Public titlefont As Font = New Font("Arial", 10, _
          FontStyle.Regular)
    Public capfont As Font = New Font("Times New Roman", 10, _
          FontStyle.Regular, _
          GraphicsUnit.Point)
    Private UPCcodeFont As Font = New Font("Times New Roman", 10, _
              FontStyle.Regular, _
              GraphicsUnit.Point)
    Private titleenabled As Boolean = False
    Private captionenabled As Boolean = False
    Private CodeLineTrim As Single = 7.2
    Private antialiason As Boolean = False
    Private widesttext As Single = 0
    Private Function GetActualBounds() As SizeF
        'GETACTUALBOUNDS determines the actual size of the barcode pattern
        'being generated taking into consideration scale, resolution, margins,
        'caption, and title information.  It effectively determines the necesary
        'size of the barcode image.
        'Bar codes have a different logic than most elements.  While other
        'elements often start with the size of the destination image, and carve
        'out what's needed, bar codes (or at least this bar code) do the opposite.
        'They determine the size of the necessary image, and then generate that image.
        'It's a result of the peculiar regularity requirements for bar codes.

        'After some scratchwork, the GetActualBounds starts with the mathematically
        'determined size of the core of the barcode, and then adds to it the sizes 
        'of the ruled-off sections (title, caption, and margins) around the 
        'central barcode pattern.


        'STEP 1 - PLACE SIZES IN CONTEXT

        'Some definitions.  "scale" and "resolution"
        'are terms used only by this class.  Scale is the scale used
        'internal to the barcode class: minimum unit size is a multiple
        'of the minimum size permissible for a barcode at 72 dpi.  Resolution
        'is the resolution of the pixels.


        'STEP 2 - CONVERT BARCODE PATTERN SIZE TO PIXELS, ADD MARGINS

        'What we need here is to convert the optimum size of the barcode and any
        'graphic printing attribute into the actual size of the bitmap needed
        'to accomodate/make/print the barcode.

        'Width and Height are in points, 72 to the inch, and the margins in inches.
        Dim totalSize As SizeF = New SizeF((Width * Scale / 72 + 2 * (HorizontalMargin)) * Resolution, (Height * Scale / 72 + 2 * (VerticalMargin)) * Resolution)

        'Scratch bitmap used to measure the text.
        Dim drawdummy As Bitmap = New Bitmap(totalSize.Width, _
                                             totalSize.Height, _
                                             Imaging.PixelFormat.Format32bppArgb)
        Dim graphimage As Graphics = Graphics.FromImage(drawdummy)


        Dim textHeightTitle As Single = 0
        Dim textHeightCaption As Single = 0


        'STEP 3 - FIND HEIGHT OF FONTS

        If Width * Height * Scale * Resolution * Scale > 0 Then

            'Add room for the text labels and title
            If titleenabled + captionenabled Then

                ' Pixel units let the measured text heights add directly to the pixel totals built
                ' above.
                graphimage.PageScale = 1
                graphimage.PageUnit = GraphicsUnit.Pixel


                'Recall: resolution here IS dpi.

                If titleenabled And Len(Title) > 0 Then
                    'Calculate font size in pixels
                    textHeightTitle = graphimage.MeasureString(TitleText, FontTitle).Height
                    ' The title height plus separation is added to the image height; the width is
                    ' never widened for text.
                    totalSize.Height = totalSize.Height + textHeightTitle + TitleSeparation
                End If

                If captionenabled And Len(Caption) > 0 Then
                    'Calculate font size in pixels
                    textHeightCaption = graphimage.MeasureString(CaptionText, FontCaption).Height
                    totalSize.Height = totalSize.Height + textHeightCaption + CaptionSeparation
                End If

            End If
        Else
            'One of the elements of the bar code is 0, so the
            'whole bar code is empty.
            totalSize.Width = 0
            ' A zero in width, height, scale or resolution makes the whole image size zero.
            totalSize.Height = 0
        End If
        'DONE WITH SCRATCH COMPUTATION

        graphimage.Dispose()
        drawdummy.Dispose()
        ' With the defaults (Width 72, Scale 1, margins 0.1, Resolution 72) the width is (72 * 1 / 72 +
        ' 2 * 0.1) * 72 = 86.4, which is made whole when the bitmap is created.
        Return totalSize
    End Function
    Public Function CreateBMP() As Bitmap
        '1) Creates a white image of proper size for barcode
        '   (calculated by GetActualBounds)
        '2) Returns reference on image with all parameters set; sizes are 1:1.

        Dim totalSize As SizeF = GetActualBounds()

        'Initiate bitmap for use.
        Dim barcodePicture As New Bitmap(totalSize.Width, _
                                         totalSize.Height, _
                                         Imaging.PixelFormat.Format32bppArgb)
        Dim barcodeGraph As Graphics = Graphics.FromImage(barcodePicture)

        ' A nonzero pixel width counts as True here.
        If barcodePicture.Width Then
            'After this stage, we should have a Graphic and a Bitmap
            'ready to draw upon.

            barcodePicture.SetResolution(Resolution, Resolution)

            ' A new 32-bit ARGB bitmap starts fully transparent, so clearing to white gives the
            ' bars a solid background.
            barcodeGraph.Clear(Color.White)
            barcodeGraph.Dispose()

            'Return the unaffected Bitmap.  
            Return barcodePicture
        Else
            'THIS SHOULD NEVER HAPPEN
            barcodeGraph.Dispose()
            barcodePicture.Dispose()

        End If
    End Function
    ''' <summary>
    ''' Returns the pattern as a string of "1" (bar) and "0" (space) modules, and also stores it and
    ''' the 8-digit code in the fields.
    ''' </summary>
    Public Function getPattern(ByVal inputStr As String) As String
        'GETPATTERN builds the bar pattern for the UPCE type bar code
        'symbology from the product code string.

        'A product code is a 8/12 digit string
        '1) Leading zero or one is used to point to one of the two lookup
        '   tables (odd length, even length). (Number System Digit)
        'The product code itself is comprised of six digits between the 
        '   number system digit and the check digit.
        '2) Use 6 digit Pattern conversion tables (odd length, even length). 
        'The conversion tables use E for even parity an O for odd parity.
        '3) Build the Beginning of the code (101)
        '4) Build the pattern
        '5) End with a six bar pattern (010101)

        Dim strCode As String = "" 'code output
        Dim strBeg As String = "101" 'Start of every UPC-E code
        Dim strEnd As String = "010101" 'End of every UPC-E code
        Dim intSystemNum As String = ""
        Dim intLastDigit As String = ""
        Dim strCodeMidLeft As String = ""
        Dim strCodeMidRight As String = ""

        Dim strPatternL As String = ""
        Dim strPattern As String = ""
        Dim strParity As String


        Dim strPatterns() As String = { _
            "0001101", _
            "0011001", _
            "0010011", _
            "0111101", _
            "0100011", _
            "0110001", _
            "0101111", _
            "0111011", _
            "0110111", _
            "0001011"}

        Dim strPatternsEven() As String = { _
            "0100111", _
            "0110011", _
            "0011011", _
            "0100001", _
            "0011101", _
            "0111001", _
            "0000101", _
            "0010001", _
            "0001001", _
            "0010111"}

        Dim strPatternTable() As String = { _
            "EEEOOO", _
            "EEOEOO", _
            "EEOOEO", _
            "EEOOOE", _
            "EOEEOO", _
            "EOOEEO", _
            "EOOOEE", _
            "EOEOEO", _
            "EOEOOE", _
            "EOOEOE"}

        Dim strPatternTableL() As String = { _
            "OOOEEE", _
            "OOEOEE", _
            "OOEEOE", _
            "OOEEEO", _
            "OEOOEE", _
            "OEEOOE", _
            "OEEEOO", _
            "OEOEOE", _
            "OEOEEO", _
            "OEEOEO"}

        'used for the reconstruction from a 12 -> 8
        Dim intEvaluate = 0 ' used to determine proper code
        Dim bolConvert As Boolean = True

        ' A 12-digit input is compressed to 8 digits before encoding, and an 8-digit input is
        ' encoded as it stands. Any other length throws before any field changes.
        If Len(inputStr) = 12 Then
            bolConvert = False
        ElseIf Len(inputStr) = 8 Then
            bolConvert = True
        Else
            Throw New Exception("Invalid Product Code For UPC-E")
        End If

        intSystemNum = Mid(inputStr, 1, 1)
        intLastDigit = Right(inputStr, 1)

        ' Code holds the raw input here and is replaced by the 8-digit form once compression
        ' succeeds. If compression throws, Code keeps the 12-digit input.
        Code = inputStr
        strPattern = strPattern + strBeg 'add the beginning to the pattern

        If intSystemNum = "0" Then
            ' The last character, the check digit, selects the row of six parity letters. Number
            ' system 1 uses the table with every letter swapped.
            strPatternL = strPatternTable(Val(intLastDigit))
        ElseIf intSystemNum = "1" Then
            strPatternL = strPatternTableL(Val(intLastDigit))
        Else
            Throw New Exception("Wrong Number System")
        End If

        ' The compact code always begins with the number system digit.
        strCode = intSystemNum + strCode

        If bolConvert = False Then
            strCodeMidLeft = Mid(inputStr, 2, 5)
            strCodeMidRight = Mid(inputStr, 7, 5)

            ' Compresses the 12-digit code according to where its zeros fall. Example:
            ' "012000003455" splits into "12000" and "00345". The "000" at the third place gives
            ' "0" + "12" + "345" + "0", and appending the last digit gives "01234505".
            If Mid(strCodeMidLeft, 3, 3) = "000" Or Mid(strCodeMidLeft, 3, 3) = "100" Or Mid(strCodeMidLeft, 3, 3) = "200" Then
                strCode = strCode + Mid(strCodeMidLeft, 1, 2) + Mid(strCodeMidRight, 3, 3) + Mid(strCodeMidLeft, 3, 1)
            ElseIf Mid(strCodeMidLeft, 4, 2) = "00" Then
                ' The right five digits must read as 99 or less, so only their last two digits
                ' carry into the short code, followed by the marker 3. Example: "012300000459"
                ' gives "0123453", then "01234539".
                If (Val(strCodeMidRight) <= 99) Then
                    strCode = strCode + Mid(strCodeMidLeft, 1, 3) + Mid(strCodeMidRight, 4, 2) + "3"
                Else
                    Throw New Exception("Invalid Product Code For UPC-E")
                End If
            ElseIf Mid(strCodeMidLeft, 5, 1) = "0" Then
                ' The right part must read 0 to 9, so its last digit follows four left digits and
                ' the marker 4.
                If (Val(strCodeMidRight) <= 9) Then
                    strCode = strCode + Mid(strCodeMidLeft, 1, 4) + Mid(strCodeMidRight, 5, 1) + "4"
                Else
                    Throw New Exception("Invalid Product Code For UPC-E")
                End If
            Else
                ' Otherwise all five left digits are kept. The right part must read 5 to 9 so that
                ' its last digit alone can stand in for it.
                If Val(strCodeMidRight) >= 5 And Val(strCodeMidRight) <= 9 Then
                    strCode = strCode + Mid(strCodeMidLeft, 1, 5) + Right(strCodeMidRight, 1)
                Else
                    Throw New Exception("Invalid Product Code For UPC-E")
                End If
            End If
            strCode = strCode + intLastDigit
            inputStr = strCode
            Code = inputStr
        End If

        ' Each of the six parity letters picks the odd or even seven-module table for digits 2 to
        ' 7 of the 8-digit code. This gives 42 modules, or 51 with the start and end guards.
        For intEvaluate = 1 To Len(strPatternL)
            strParity = Mid(strPatternL, intEvaluate, 1)
            If strParity = "E" Then
                strPattern = strPattern + strPatternsEven(Val(Mid(inputStr, intEvaluate + 1, 1)))
            ElseIf strParity = "O" Then
                strPattern = strPattern + strPatterns(Val(Mid(inputStr, intEvaluate + 1, 1)))
            End If
        Next

        'Add the Bar Code Ending Array
        strPattern = strPattern + strEnd

        ' DrawAsImage reads this field, so getPattern must run first for any bars to be drawn.
        Pattern = strPattern
        Return strPattern
    End Function
    Public Function DrawAsImage(ByVal g As Graphics) As Bitmap

        'Resolution = 72 and width/height = 72 * scale
        Dim DesiredWidth As Single = 72
        Dim DesiredHeigth As Single = 72 * Scale

        Dim originalstate As Drawing2D.GraphicsState

        Dim sf As StringFormat
        Dim sf2 As StringFormat

        Dim barcodeImg As Bitmap
        Dim intRet As Integer

        Dim barCodePointSize As SizeF
        Dim textHeightBarCode As Single

        ' One module is 72 / Resolution units times Scale: 1 pixel at 72 dpi and Scale 1, or 0.24
        ' at 300 dpi.
        Dim ScaleUnit As Single = DesiredWidth / Resolution

        Dim IncrementFromLeft As Single
        Dim xpos As Single = HorizontalMargin
        Dim ypos As Single = VerticalMargin

        Dim captionFontMid As Font

        Dim FirstDigitFont As Font

        Dim fontColor As SolidBrush

        barcodeImg = CreateBMP()
        'Everything is drawn on the image that is returned.
        g = Graphics.FromImage(barcodeImg)

        sf = New StringFormat()
        sf.Alignment = StringAlignment.Center

        sf2 = New StringFormat()
        sf2.Alignment = StringAlignment.Near

        IncrementFromLeft = HorizontalMargin * Resolution

        FirstDigitFont = New Font(UPCcodeFont.FontFamily, 12 * Scale, UPCcodeFont.Style)
        captionFontMid = New Font(UPCcodeFont.FontFamily, FirstDigitFont.Size - 2 * Scale, UPCcodeFont.Style)

        ' The page unit, page scale and rendering settings are saved here and restored at the end.
        originalstate = g.Save()
        g.PageUnit = GraphicsUnit.Pixel
        g.PageScale = 1

        fontColor = New SolidBrush(Color.Black)

        ' Data bars are shortened by this height to leave room for the digits beneath.
        textHeightBarCode = g.MeasureString(Code, FirstDigitFont).Height

        g.PixelOffsetMode = Drawing2D.PixelOffsetMode.HighQuality

        ' Antialias off uses AntiAliasGridFit, and on uses ClearTypeGridFit.
        If antialiason = False Then
            g.TextRenderingHint = System.Drawing.Text.TextRenderingHint.AntiAliasGridFit
        Else
            g.TextRenderingHint = System.Drawing.Text.TextRenderingHint.ClearTypeGridFit
        End If

        'drawing the title, caption and code.
        If titleenabled Then
            ' A centered title is anchored at half the image width with centered alignment;
            ' otherwise it starts at the horizontal margin.
            If titlecentered Then
                xpos = (barcodeImg.Width / 2)
                sf2.Alignment = StringAlignment.Center
            Else
                xpos = HorizontalMargin
            End If
            g.DrawString(Title, titlefont, fontColor, xpos, VerticalMargin, sf2)
            xpos = HorizontalMargin
        End If

        xpos = IncrementFromLeft
        ypos = VerticalMargin

        If titleenabled And Len(Title) > 0 Then
            ' Bars start below the title by its measured height plus the separation.
            ypos = ypos + g.MeasureString(Title, titlefont).Height + TitleSeparation
        End If

        If Len(Pattern) > 0 Then

            'Quiet zones added before and after the control pattern, on a copy so that Pattern
            'keeps what getPattern built.
            Dim paddedPattern As String = "000000000" + Pattern + "000000000"

            For intRet = 1 To Len(paddedPattern)
                'drawing the barcode pattern
                If Mid(paddedPattern, intRet, 1) = "1" Then
                    ' Positions 1 to 12 are the nine quiet-zone modules plus the 101 start guard,
                    ' and positions past 54 (9 + 3 + 42 data modules) are the 010101 end guard and
                    ' trailing quiet zone. These guard bars are drawn taller, stopping
                    ' OuterLineTrim * Scale short of the bar height, while data bars stop above
                    ' the digit text.
                    If intRet <= 12 Or intRet > 54 Then
                        g.FillRectangle(fontColor, xpos, ypos, ScaleUnit * Scale, DesiredHeigth - CodeLineTrim * Scale)
                    Else
                        g.FillRectangle(fontColor, xpos, ypos, ScaleUnit * Scale, DesiredHeigth - textHeightBarCode)
                    End If
                End If
                xpos = xpos + ScaleUnit * Scale
            Next

        End If

        ' Only the six data digits, characters 2 to 7, are printed under the bars.
        g.DrawString(Mid(Code, 2, 6), FirstDigitFont, fontColor, barcodeImg.Width / 2 - (1.5 * ScaleUnit), DesiredHeigth - textHeightBarCode + ypos, sf)

        '9 width separation from front
        barCodePointSize = g.MeasureString(Mid(Code, 1, 1), captionFontMid)
        ' The number system digit sits left of the bars, with its right edge nine modules in,
        ' which is the width of the quiet zone.
        g.DrawString(Mid(Code, 1, 1), captionFontMid, fontColor, IncrementFromLeft + 9 * Scale * ScaleUnit - barCodePointSize.Width, DesiredHeigth - barCodePointSize.Height + ypos)
        '11 in width separation from the end
        g.DrawString(Mid(Code, 8, 1), captionFontMid, fontColor, IncrementFromLeft + DesiredWidth * Scale - (11 * ScaleUnit) + 11 * ScaleUnit * (Scale = 2), DesiredHeigth - barCodePointSize.Height + ypos)

        'Drawing Caption
        sf2.Alignment = StringAlignment.Near
        If captionenabled Then
            If captioncentered Then
                xpos = (barcodeImg.Width / 2)
                sf2.Alignment = StringAlignment.Center
            Else
                xpos = HorizontalMargin
            End If
            ' The caption goes below the bars, one bar height plus the separation down from their
            ' top.
            ypos = ypos + CaptionSeparation + DesiredHeigth

            g.DrawString(Caption, capfont, fontColor, xpos, ypos, sf2)
            xpos = HorizontalMargin
        End If

        g.Restore(originalstate)
        Clipboard.SetDataObject(barcodeImg)
        g.Dispose()
        sf.Dispose()
        sf2.Dispose()
        FirstDigitFont.Dispose()
        captionFontMid.Dispose()
        fontColor.Dispose()
        Return barcodeImg
    End Function

    Public Property NumberCode() As String
        'Number Code property, which gets the code back, and lets you input the code
        'and automatically throws errors if the code is inputted incorrectly.
        Get
            Return Code
        End Get
        Set(ByVal Value As String)
            Dim intReg As Integer = 0
            ' Only the 8-digit path checks the leading digit and that every character is 0 to 9. A
            ' 12-digit value is compressed by the same rules as getPattern, and its last digit is
            ' kept as the check digit.
            If Len(Value) <> 8 Or Value = Nothing Then
                If Len(Value) = 12 Then
                    Dim tmpCode As String
                    Dim startMID As String = ""
                    Dim endMID As String = ""
                    tmpCode = Mid(Value, 1, 1)
                    startMID = Mid(Value, 2, 5)
                    endMID = Mid(Value, 7, 5)

                    If Mid(startMID, 3, 3) = "000" Or Mid(startMID, 3, 3) = "100" Or Mid(startMID, 3, 3) = "200" Then
                        tmpCode = tmpCode & Mid(startMID, 1, 2) & Mid(endMID, 3, 3) & Mid(startMID, 3, 1)
                    ElseIf Mid(startMID, 4, 2) = "00" Then
                        If (Val(endMID) <= 99) Then
                            tmpCode = tmpCode & Mid(startMID, 1, 3) & Mid(endMID, 4, 2) & "3"
                        Else
                            Throw New Exception("Invalid Product Code For UPC-E")
                        End If
                    ElseIf Mid(startMID, 5, 1) = "0" Then
                        If (Val(endMID) <= 9) Then
                            tmpCode = tmpCode & Mid(startMID, 1, 4) & Mid(endMID, 5, 1) & "4"
                        Else
                            Throw New Exception("Invalid Product Code For UPC-E")
                        End If
                    Else
                        If Val(endMID) >= 5 And Val(endMID) <= 9 Then
                            tmpCode = tmpCode & Mid(startMID, 1, 5) & Right(endMID, 1)
                        Else
                            Throw New Exception("Invalid Product Code For UPC-E")
                        End If
                    End If

                    tmpCode = tmpCode & Mid(Value, 12, 1)
                    Code = tmpCode

                Else
                    Throw New Exception("UPC-E numbers must be 8 characters long.")
                End If
            Else
                ' Comparing with the numbers 1 and 0 converts the first character to a number.
                If Mid(Value, 1, 1) <> 1 And Mid(Value, 1, 1) <> 0 Then
                    Throw New Exception("UPC-E objects must begin with a product code of 0 or 1")
                Else
                    For intReg = 1 To Len(Value)
                        If Mid(Value, intReg, 1) < "0" Or Mid(Value, intReg, 1) > "9" Then
                            Throw New Exception("UPC-E objects must contain only numbers; 0-9.")
                        End If
                    Next

                    Code = Value
                End If

            End If
        End Set
    End Property
    Public ReadOnly Property CodePatterns() As String
        'Code Patterns property, which gets the value of the barcode pattern.
        Get
            Return Pattern
        End Get
    End Property
    Public Property PicResolution()
        'Picture resolution set/get property.
        Get
            Return Resolution
        End Get
        Set(ByVal Value)
            ' Accepts any value above 0 up to 4800, fractions included.
            If Value <= 4800 And Value > 0 Then
                Resolution = Value
            Else
                Throw New Exception("Resolution must be between 1 and 4800 dpi.")
            End If
        End Set
    End Property
    Public Property BarCodeWidth()
        'Width = barcode width set/get property
        Get
            Return Width
        End Get
        Set(ByVal Value)
            If Value > 0 Then
                Width = Value
            Else
                Throw New Exception("Barcode cannot have negative width.")
            End If
        End Set
    End Property
    Public Property BarCodeHeight()
        'Height = barcode height set/get property
        Get
            Return Height
        End Get
        Set(ByVal Value)
            If Value > 0 Then
                Height = Value
            Else
                Throw New Exception("Barcode cannot have negative height.")
            End If
        End Set
    End Property
    Public Property BarCodeScale()
        'Barcode scale set/get property 
        Get
            Return Scale
        End Get
        Set(ByVal Value)
            If Value > 0 Then
                Scale = Value
            Else
                Throw New Exception("Barcode cannot have negative scale.")
            End If
        End Set
    End Property
    Public Property CaptionText()
        'Caption text set/get property 
        Get
            Return Caption
        End Get
        Set(ByVal Value)
            Caption = Value
        End Set
    End Property
    Public Property TitleText()
        'Title text set/get property 
        Get
            Return Title
        End Get
        Set(ByVal Value)
            Title = Value
        End Set
    End Property
    Public Property SeparationTitletoCode()
        'Title and code separation value set/get property
        Get
            Return TitleSeparation
        End Get
        Set(ByVal Value)
            Dim dummyimg As Bitmap
            Dim dummygraph As Graphics
            Dim separate As Single
            dummyimg = New Bitmap( _
                CInt(Width), _
                CInt(Height), _
                Imaging.PixelFormat.Format32bppArgb)
            dummygraph = Graphics.FromImage(dummyimg)
            separate = dummygraph.MeasureString(TitleText, titlefont).Height / Resolution

            ' The separation is stored only while the title is enabled; otherwise the new value is
            ' dropped without error. The lower limit is minus the measured title height divided by
            ' Resolution.
            If titleenabled Then
                If Value > -1 * separate Then
                    TitleSeparation = Value
                Else
                    If separate = 0 Then
                        Throw New Exception("Please enter a title, or uncheck that option.")
                    Else
                        Throw New Exception("Please increase Title Separation Value.")
                    End If
                End If
            End If
            dummygraph.Dispose()
            dummyimg.Dispose()
        End Set
    End Property
    Public Property SeparationCodetoCaption()
        'Code and caption separation value set/get property
        Get
            Return CaptionSeparation
        End Get
        Set(ByVal Value)
            Dim dummyimg As Bitmap
            Dim dummygraph As Graphics
            Dim separate As Single
            dummyimg = New Bitmap( _
                CInt(Width), _
                CInt(Height), _
                Imaging.PixelFormat.Format32bppArgb)
            dummygraph = Graphics.FromImage(dummyimg)
            separate = dummygraph.MeasureString(CaptionText, capfont).Height / Resolution

            If captionenabled Then
                If Value > -1 * separate Then
                    CaptionSeparation = Value
                Else
                    If separate = 0 Then
                        Throw New Exception("Please enter a caption, or uncheck that option.")
                    Else
                        Throw New Exception("Please increase Caption Separation Value.")
                    End If
                End If
            End If
            dummygraph.Dispose()
            dummyimg.Dispose()
        End Set
    End Property
    Public Property CenterTitle()
        'Center title set/get property
        Get
            Return titlecentered
        End Get
        Set(ByVal Value)
            titlecentered = Value
        End Set
    End Property
    Public Property CenterCaption()
        'Center caption text set/get property 
        Get
            Return captioncentered
        End Get
        Set(ByVal Value)
            captioncentered = Value
        End Set
    End Property
    Public Property MarginHoriz()
        'Horizontal margins set/get property
        Get
            Return HorizontalMargin
        End Get
        Set(ByVal Value)
            If Value >= 0 Then
                HorizontalMargin = Value
            Else
                Throw New Exception("Horizontal Margins must be 0 or greater")
            End If
        End Set
    End Property
    Public Property MarginVert()
        'Vertical margin set/get property
        Get
            Return VerticalMargin
        End Get
        Set(ByVal Value)
            If Value >= 0 Then
                VerticalMargin = Value
            Else
                Throw New Exception("Vertical margins must be 0 or greater")
            End If
        End Set
    End Property
    Public Property FontTitle()
        'Font (title) set/get property
        Get
            Return titlefont
        End Get
        Set(ByVal Value)
            titlefont = Value
        End Set
    End Property
    Public Property FontCaption()
        'Font (caption) set/get property
        Get
            Return capfont
        End Get
        Set(ByVal Value)
            capfont = Value
        End Set
    End Property
    Public Property FontBarCode()
        'Font (barcode) set/get property
        Get
            Return UPCcodeFont
        End Get
        Set(ByVal Value)
            UPCcodeFont = Value
        End Set
    End Property
    Public Property EnableTitle()
        'Enable/Disable title set/get property
        Get
            Return titleenabled
        End Get
        Set(ByVal Value)
            titleenabled = Value
        End Set
    End Property
    Public Property EnableCaption()
        'Enable/Disable caption set/get property
        Get
            Return captionenabled
        End Get
        Set(ByVal Value)
            captionenabled = Value
        End Set
    End Property
    Public Property OuterLineTrim()
        'Outer Line Trim set/get property
        Get
            Return CodeLineTrim
        End Get
        Set(ByVal Value)
            ' The trim must stay below the current bar height.
            If Value < BarCodeHeight Then
                CodeLineTrim = Value
            Else
                Throw New Exception("Lower Your Trim Value.")
            End If
        End Set
    End Property
    Public Property Antialias()
        'Antialias set/get property
        Get
            Return antialiason
        End Get
        Set(ByVal Value)
            antialiason = Value
        End Set
    End Property

End Class
