' Turns verbiage records read from CSV into lines of RTZ formatting codes, and places the text and
' images those records describe. VerbiageGetFromCsv_Replace swaps the custom #...# tokens for RTZ
' codes and season text. VerbiagesPrint then lays out each record by its alignment, taking
' vertical positions from VerbiageY and blank space from VerbiagesAddSkipLines. VerbiageImagePrint
' draws a bitmap and moves ModRtz.PrintY below it. The module-level LayoutOffsetX, LayoutOffsetY
' and EnumerationCounter are shared across calls. The other helpers classify study-text
' configurations, pick SQs for a reference range, pad references into columns, and read
' leader-guide units from CSV.
Partial Friend Module Rsc

    ''' <summary>
    ''' Runs a fixed chain of String.Replace calls over Arg and returns the result; any token that
    ''' is not listed stays in the text unchanged. ColorFlag selects between two numeric colors for
    ''' the MemoryDot codes and is passed on to most theme-color lookups.
    ''' </summary>
    Public Function VerbiageGetFromCsv_Replace(Arg As String, Fontsize As Single, ColorFlag As Boolean) As String
        'Replaces custom codes with RTZ codes.
        Dim Fontcolor As Integer = 13
        If ColorFlag Then Fontcolor = 9

        'SYMBOLS
        Arg = ModRtz.RtzFromHtml(Arg)
        ' HTML conversion has already run, so the RTZ codes inserted from here on are not passed
        ' through it.
        Arg = Arg.Replace("#emdash#", "—")
        Arg = Arg.Replace("#pipes#", "ǁ") 'two unbroken pipe characters used to represent a newline that concatenates the following text to the existing line text
        ' Each MemoryDot code carries a number, the font size, a color and 0, separated by ~.
        ' #memory_consec# below puts the headings theme color in the color slot instead of
        ' Fontcolor.
        Arg = Arg.Replace("#memory#", "├ZMemoryDot§" & (1).ToString & "~" & Fontsize.ToString & "~" & Fontcolor.ToString & "~0~┤")
        Arg = Arg.Replace("#memory2#", "├ZMemoryDot§" & (2).ToString & "~" & Fontsize.ToString & "~" & Fontcolor.ToString & "~0~┤")
        'PH4M ConsecutiveRefxs text
        Arg = Arg.Replace("#memory_consec#", "├ZMemoryDot§" & (1).ToString & "~" & Fontsize.ToString & "~" & RtzColorx(ModSettings.EnumSettingsColors.TextHeadings, ColorFlag) & "~0~┤")
        Arg = Arg.Replace("#memory_consec_start#", "├ZMemoryDot§" & (4).ToString & "~" & Fontsize.ToString & "~" & Fontcolor.ToString & "~0~┤")

        'THEME
        Arg = Arg.Replace("#color_textheadings#", RtzColorx(ModSettings.EnumSettingsColors.TextHeadings, ColorFlag))
        ' #color_normal# always passes False, so its color does not depend on ColorFlag.
        Arg = Arg.Replace("#color_normal#", RtzColorx(ModSettings.EnumSettingsColors.Used0, False))
        Arg = Arg.Replace("#color_1x#", RtzColorx(ModSettings.EnumSettingsColors.Used1, ColorFlag))
        Arg = Arg.Replace("#color_2x#", RtzColorx(ModSettings.EnumSettingsColors.Used2, ColorFlag))

        'Box
        Arg = Arg.Replace("#box#", RtzBoxONx(EnumBoxStyle.Round, CType(-1, ModSettings.EnumSettingsColors), ModSettings.EnumSettingsColors.Used0, ModSettings.EnumSettingsColors.White, False))
        ' One Keywords-mode hilite struct is shared by the four box tokens below; they differ only
        ' in the BW or Inverse round style and level 1 or 2.
        Dim StructHiliteModex As New ModSt.StructHiliteMode With {.Mode = EnumHiliteMode.Keywords}
        Arg = Arg.Replace("#box_1xBW#", ModSt.HiliteStyleOn(StructHiliteModex, EnumHiliteStyle.KeywordsRoundBW, 1))
        Arg = Arg.Replace("#box_2xBW#", ModSt.HiliteStyleOn(StructHiliteModex, EnumHiliteStyle.KeywordsRoundBW, 2))
        Arg = Arg.Replace("#box_1x#", ModSt.HiliteStyleOn(StructHiliteModex, EnumHiliteStyle.KeywordsRoundInverse, 1))
        Arg = Arg.Replace("#box_2x#", ModSt.HiliteStyleOn(StructHiliteModex, EnumHiliteStyle.KeywordsRoundInverse, 2))
        Arg = Arg.Replace("#box_off#", "├BoxOFF┤")

        'BarHigh
        Arg = Arg.Replace("#barhigh#", RtzBarHighONx(EnumBarStyle.Dots, ModSettings.EnumSettingsColors.Used0, False))
        ' #barhigh# and #barhigh_dotted# both produce the Dots style; every bar uses the Used0
        ' color with the flag False.
        Arg = Arg.Replace("#barhigh_1x#", RtzBarHighONx(EnumBarStyle.Once, ModSettings.EnumSettingsColors.Used0, False))
        Arg = Arg.Replace("#barhigh_2x#", RtzBarHighONx(EnumBarStyle.Twice, ModSettings.EnumSettingsColors.Used0, False))
        Arg = Arg.Replace("#barhigh_3x#", RtzBarHighONx(EnumBarStyle.Thrice, ModSettings.EnumSettingsColors.Used0, False))
        Arg = Arg.Replace("#barhigh_dotted#", RtzBarHighONx(EnumBarStyle.Dots, ModSettings.EnumSettingsColors.Used0, False))
        Arg = Arg.Replace("#barhigh_off#", "├BarHighOFF┤")

        Arg = Arg.Replace("#copyright#", "©")
        Arg = Arg.Replace("#registered#", "®")
        Arg = Arg.Replace("#trademark#", "™")

        'TABLAS AND PROGRAM DATA
        Arg = Arg.Replace("#ORGCODE#", ModInfo.Orgcodex.ToString)

        'NEXT SEASON DATA
        Dim NewYear As Integer = ModInfo.Season
        Dim NewSeason As String = String.Empty
        ' For BBT and BBB, #SEASON# becomes "Fall " or "Spring " plus Season, chosen by SeasonSub,
        ' and #YYYY# is Season. Every other org code spans two years: with Season S, #YYYY# is S-1
        ' and #SEASON# is S-1, a hyphen and the last two digits of S. Substring(2, 2) needs a
        ' season of at least four digits.
        Select Case ModInfo.Orgcodex
            Case EnumOrgcodex.BBT, EnumOrgcodex.BBB
                Select Case ModInfo.SeasonSub
                    Case "fall"
                        NewSeason = "Fall " & ModInfo.Season.ToString
                    Case Else
                        NewSeason = "Spring " & ModInfo.Season.ToString
                End Select
            Case Else
                NewYear -= 1
                NewSeason = (ModInfo.Season - 1).ToString & "-" & ModInfo.Season.ToString.Substring(2, 2)
        End Select
        Arg = Arg.Replace("#YYYY#", NewYear.ToString)
        Arg = Arg.Replace("#SEASON#", NewSeason)

        Return Arg

    End Function

    ''' <summary>
    ''' Builds the RTZ line list for each verbiage in order and returns it for printing. Each record
    ''' may start with a Y code, then produces either a centered heading or body text laid out by
    ''' its Align value.
    ''' </summary>
    Private Function VerbiagesPrint(g As Graphics, Scale As Single, Verbiages As List(Of StructVerbiage), Xstart As Integer, Width As Integer, Optional Ystart As Single = 0) As List(Of String)

        Dim FormattedLines As New List(Of String)

        'PROCESS VERBIAGE
        For Indexx = 0 To Verbiages.Count - 1

            'Y POSITION
            Dim VerbiageYPos As Single = VerbiageY(InResourceParams.PaperSize, Verbiages(Indexx), 0) + Ystart
            ' A zero position means the record keeps flowing from the current line. Otherwise
            ' Ystart is added before LayoutOffsetY and the result becomes an absolute ├Y code.
            If VerbiageYPos <> 0 Then FormattedLines.Add("├Y" & (LayoutOffsetY + VerbiageYPos).ToString & "┤")

            ' A non-empty Heading makes the record a heading: Texts, Tabxs and Align are ignored,
            ' and the text is centered across Width from LayoutOffsetX.
            If Verbiages(Indexx).Heading <> "" Then

                'HEADING
                FormattedLines.Add(RtzFontx(Verbiages(Indexx).Fontx, Verbiages(Indexx).FontSize, -1, 0, -1))
                FormattedLines.AddRange(VerbiagesAddSkipLines(Verbiages(Indexx).SkipLines))
                FormattedLines.Add(RtzJustify(g, HorizontalAlignment.Center, Verbiages(Indexx).Heading, LayoutOffsetX, Width, ""))

            Else

                'VERBIAGE
                FormattedLines.AddRange(VerbiagesAddSkipLines(Verbiages(Indexx).SkipLines))

                ' The font is built from the name of the settings font in row 0, with the record's
                ' size and style. It is used only for measuring and for the flags written into the
                ' RTZ font codes.
                Dim FontStylex As FontStyle = FontStyle.Regular
                If Verbiages(Indexx).FontBold Then FontStylex = FontStyle.Bold
                If Verbiages(Indexx).FontItalic Then FontStylex = FontStylex Or FontStyle.Italic
                Dim Fontx As New Font(ModSettings.SettingsFonts(0, Verbiages(Indexx).Fontx).Font.Name,
                                      Verbiages(Indexx).FontSize, FontStylex)
                Dim BulletWidth As Integer = CInt(MeasureTextWidth(g, "•", Fontx))

                Select Case Verbiages(Indexx).Align

                    Case EnumAlign.Left

                        ' A second tab turns the record into one line with two texts. The first is
                        ' justified between the two tabs, and the second starts at an X code
                        ' placed at the second tab.
                        If Verbiages(Indexx).Tabxs(1) > 0 Then
                            'Two tabs on one line (ex.: Fall starting week x-w)
                            If Debugger.IsAttached Then Debugger.Break()
                            ' The first text's width is the tab gap minus 15 scaled units.
                            ' Example: tabs at 100 and 300 with Scale 1 give a width of 185.
                            Dim WidthTemp As Integer = CInt(Verbiages(Indexx).Tabxs(1) - Verbiages(Indexx).Tabxs(0) - (15 * Scale))
                            Dim SingleLine As String = RtzFontx(Verbiages(Indexx).Fontx, Fontx.Size, CInt(Fontx.Bold), CInt(Fontx.Italic), CInt(Fontx.Underline))
                            SingleLine &= RtzJustify(g, HorizontalAlignment.Left, Verbiages(Indexx).Texts(0), LayoutOffsetX + Verbiages(Indexx).Tabxs(0), WidthTemp, "")
                            SingleLine &= "├X" & (LayoutOffsetX + Verbiages(Indexx).Tabxs(1)).ToString & "┤" & Verbiages(Indexx).Texts(1)
                            FormattedLines.Add(SingleLine)
                        Else
                            ' A positive first tab indents the whole paragraph. The wrap width
                            ' shrinks by the same amount so the right edge stays fixed.
                            Dim AdditionalIndent As Integer = 0
                            If Verbiages(Indexx).Tabxs(0) > 0 Then AdditionalIndent = Verbiages(Indexx).Tabxs(0)
                            Dim VerbiageX As Integer = Xstart + AdditionalIndent

                            Dim SingleLine As String = RtzFontx(Verbiages(Indexx).Fontx, Fontx.Size, CInt(Fontx.Bold), CInt(Fontx.Italic), CInt(Fontx.Underline))
                            SingleLine &= Verbiages(Indexx).Texts(0)

                            ' The font code sits in front of the text before RtzParse wraps it to
                            ' the width. RtzLinesX then places every wrapped line at VerbiageX.
                            Dim TextLines() As String = RtzParse(g, True, SingleLine, Width - AdditionalIndent, 0, 0, False, False)

                            RtzLinesX(TextLines, VerbiageX)
                            FormattedLines.AddRange(TextLines)
                        End If

                    Case EnumAlign.Right

                        ' Right alignment always uses both tabs. The first text is right-justified
                        ' in the gap ending 15 scaled units before Tabxs(1), and Texts(1) follows
                        ' at Tabxs(1).
                        Dim WidthTemp As Integer = CInt(Verbiages(Indexx).Tabxs(1) - Verbiages(Indexx).Tabxs(0) - (15 * Scale))
                        Dim SingleLine As String = RtzFontx(Verbiages(Indexx).Fontx, Fontx.Size, CInt(Fontx.Bold), CInt(Fontx.Italic), CInt(Fontx.Underline))
                        SingleLine &= RtzJustify(g, HorizontalAlignment.Right, Verbiages(Indexx).Texts(0), LayoutOffsetX + Verbiages(Indexx).Tabxs(0), WidthTemp, "")
                        SingleLine &= "├X" & (LayoutOffsetX + Verbiages(Indexx).Tabxs(1)).ToString & "┤" & Verbiages(Indexx).Texts(1)
                        FormattedLines.Add(SingleLine)

                    Case EnumAlign.Center

                        ' Centered text uses the full Width, starting from the first tab.
                        Dim SingleLine As String = RtzFontx(Verbiages(Indexx).Fontx, Fontx.Size, CInt(Fontx.Bold), CInt(Fontx.Italic), CInt(Fontx.Underline))
                        SingleLine &= RtzJustify(g, HorizontalAlignment.Center, Verbiages(Indexx).Texts(0), LayoutOffsetX + Verbiages(Indexx).Tabxs(0), Width, "")
                        FormattedLines.Add(SingleLine)

                    Case EnumAlign.Bullet, EnumAlign.Enumeration

                        ' The marker is drawn to the left of the text start. A bullet sits 3 units
                        ' further left than its measured width, and a number sits 8 units further
                        ' left.
                        Dim XShift As Integer = -3
                        Dim Bullet As String = "•"
                        If Verbiages(Indexx).Align = EnumAlign.Enumeration Then
                            ' EnumerationCounter is module state and is not reset here. Numbering
                            ' therefore continues across records and across calls until other code
                            ' resets it.
                            EnumerationCounter += 1
                            Bullet = EnumerationCounter.ToString
                            XShift = -8
                        End If
                        Dim BulletX As Integer = CInt(Xstart + (Verbiages(Indexx).Tabxs(0) * Scale))
                        ' Here the tab is scaled, unlike in the Left case. Example: Xstart 50,
                        ' Tabxs(0) 20, Scale 1 and BulletWidth 6 give text at 70, a bullet at 61
                        ' and a number at 56.
                        Dim VerbiageX As Integer = BulletX - BulletWidth + XShift
                        RtzFontx(Verbiages(Indexx).Fontx, Fontx.Size, CInt(Fontx.Bold),
                                     CInt(Fontx.Italic), CInt(Fontx.Underline))
                        Dim TextLines() As String = RtzParse(g, True, Verbiages(Indexx).Texts(0), Width - BulletWidth, 0, 0, False, False)
                        RtzLinesX(TextLines, BulletX)
                        ' Only the first wrapped line gets the font code, the X code and the
                        ' marker; the following lines stay at BulletX.
                        TextLines(0) = RtzFontx(Verbiages(Indexx).Fontx, Fontx.Size, CInt(Fontx.Bold), CInt(Fontx.Italic), CInt(Fontx.Underline)) &
                                       "├X" & VerbiageX.ToString & "┤" & Bullet & TextLines(0)
                        FormattedLines.AddRange(TextLines)

                    Case EnumAlign.Indent

                        ' Indent lays text out like a bullet item without the marker. It also
                        ' wraps to Width minus BulletWidth, so indented lines line up with the
                        ' text of bulleted lines.
                        Dim VerbiageX As Integer = CInt(Xstart + (Verbiages(Indexx).Tabxs(0) * Scale))
                        Dim TextLines() As String = RtzParse(g, True, Verbiages(Indexx).Texts(0), Width - BulletWidth, 0, 0, False, False)
                        RtzLinesX(TextLines, VerbiageX)
                        TextLines(0) = RtzFontx(Verbiages(Indexx).Fontx, Fontx.Size, CInt(Fontx.Bold), CInt(Fontx.Italic), CInt(Fontx.Underline)) &
                                       TextLines(0)
                        FormattedLines.AddRange(TextLines)

                    Case EnumAlign.Column

                        ' Work out the largest number of lines
                        Dim LineMaxi As Integer = 0
                        ' Column wraps Texts(0) and Texts(1) separately, each to Width minus its
                        ' own tab, and keeps the line count of the taller column.
                        Dim Text As List(Of String())
                        Text = New List(Of String())
                        For IndexxTab = 0 To 1
                            Dim TextLines() As String

                            TextLines = Nothing

                            Dim TextLine As String = RtzFontx(Verbiages(Indexx).Fontx, Fontx.Size, CInt(Fontx.Bold), CInt(Fontx.Italic), CInt(Fontx.Underline))
                            TextLine &= Verbiages(Indexx).Texts(IndexxTab)
                            TextLines = RtzParse(g, True, TextLine, Width - Verbiages(Indexx).Tabxs(IndexxTab), 0, 0, False, False)
                            RtzLinesX(TextLines, LayoutOffsetX + Verbiages(Indexx).Tabxs(IndexxTab))
                            ' Only the first line of the left column gets an RtzDots code, ending
                            ' 2 units before the second tab.
                            If IndexxTab = 0 Then TextLines(0) &= "├RtzDots" & (LayoutOffsetX + Verbiages(Indexx).Tabxs(1) - 2).ToString & "┤"
                            If TextLines.Length > LineMaxi Then LineMaxi = TextLines.Length
                            Text.Add(TextLines)
                        Next

                        'VERBIAGE LINES
                        Dim LinesColumn(LineMaxi - 1) As String
                        ' Wrapped lines are merged row by row, each part prefixed with an X code
                        ' at Xstart plus its tab. Example: if the left column has 3 lines and the
                        ' right has 1, rows 1 and 2 hold only left-column text.
                        For IndexxTab = 0 To Text.Count - 1
                            If Text(IndexxTab) IsNot Nothing Then
                                For IndexLine = 0 To Text(IndexxTab).Length - 1
                                    Dim VerbiageX As Integer = Xstart + Verbiages(Indexx).Tabxs(IndexxTab)
                                    LinesColumn(IndexLine) &= "├X" & VerbiageX.ToString & "┤" & Text(IndexxTab)(IndexLine)
                                Next
                            End If
                        Next
                        FormattedLines.AddRange(LinesColumn)

                    Case Else
                        Debugger.Break()

                End Select
                ' A Font is created for each body record and disposed once that record's lines are
                ' built; heading records never create one.
                Fontx.Dispose()
            End If

        Next

        Return FormattedLines

    End Function

    ''' <summary>
    ''' Adds a Y code only when the position is positive. A zero or negative position leaves
    ''' FormattedLines unchanged.
    ''' </summary>
    Public Sub VerbiageYRTZ(PaperSize As ModPrint.EnumPaperSize, Verbiage As StructVerbiage, ByRef FormattedLines As List(Of String))
        Dim YstartHere As Single = VerbiageY(PaperSize, Verbiage, 0)
        If YstartHere > 0 Then FormattedLines.Add("├Y" & (LayoutOffsetY + YstartHere).ToString & "┤")
    End Sub

    ''' <summary>
    ''' Paper size decides which configured start is used: YstartHorz for Ledger and Tabloid,
    ''' YstartVert for all other sizes. Zero counts as unset.
    ''' </summary>
    Public Function VerbiageY(PaperSize As ModPrint.EnumPaperSize, Verbiage As StructVerbiage, TempPrintY As Single) As Single
        'Determines Y or YVert or YHorz depending on configuration
        Dim Y As Single
        Dim Horz As Boolean
        Select Case PaperSize
            Case ModPrint.EnumPaperSize.Ledger, ModPrint.EnumPaperSize.Tabloid
                Horz = True
        End Select

        ' The other orientation is never used as a fallback. For example, Ledger with YstartHorz 0
        ' and YstartVert 120 skips 120. It returns ModRtz.PrintY if TempPrintY is positive, and
        ' otherwise 0.
        If Not Horz And Verbiage.YstartVert <> 0 Then
            Y = Verbiage.YstartVert
        ElseIf Horz And Verbiage.YstartHorz <> 0 Then
            Y = Verbiage.YstartHorz
        ElseIf TempPrintY > 0 Then
            Y = ModRtz.PrintY
        End If

        Return Y

    End Function

    ''' <summary>
    ''' Draws one image record at the layout's left edge, then moves both ModRtz.PrintY and the RTZ
    ''' Y position to just below the image, so the text that follows continues beneath it.
    ''' </summary>
    Private Sub VerbiageImagePrint(g As Graphics, DocSize As Size, Scale As Single,
                                   Verbiage As StructVerbiage, Optional AddOrgcode As Boolean = False)
        'Skipped Verbiages can use this sub to add text-free graphics.

        'PREPEND PATH
        Dim Path As String = String.Empty
        ' A Texts(0) containing ":\" is treated as a full path; any other value is looked up as a
        ' logo file for the current org code.
        If Verbiage.Texts(0).Contains(":\") Then
            'Image.Path defined in CSV
            Path = Verbiage.Texts(0)
        Else
            'Logo Bitmap folder
            Path = ModSt.LogoGetFile(Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments) & "\GARVIRIO Projects\Graphics\Logos", ModInfo.Orgcodex, EnumDivision.None, False, False, Verbiage.Texts(0), True)
        End If
        Dim Bmp As New Bitmap(Path)

        'OFFSET
        Dim PrintY As Single = LayoutOffsetY + VerbiageY(InResourceParams.PaperSize, Verbiage, ModRtz.PrintY)


        ' X comes from the left margin, gutter and layout offset. PrintYy adds the top margin to
        ' PrintY, while PrintY itself excludes that margin because it is reused for the Y code.
        Dim PrintX As Single = ModRtz.PrintMarginLeft + ModRtz.PrintGutterLeft + LayoutOffsetX
        Dim PrintYy As Single = ModRtz.PrintMarginTop + PrintY

        'DRAW IMAGE
        Dim TabX As Single = 0
        Dim TabY As Single = 0
        Dim ScalePrimary As Single = 1
        ' A positive first tab gives the image a target box of Tabxs(0) by Tabxs(1) at scale 1.
        ' Otherwise the box has zero size and the image is scaled by Scale times ResizeFactor.
        If Verbiage.Tabxs(0) > 0 Then
            TabX = Verbiage.Tabxs(0)
            TabY = Verbiage.Tabxs(1)
        Else
            ScalePrimary = Scale * Verbiage.ResizeFactor
        End If

        ' Skip lines are printed in the Standard font before the image, and only when SkipLines is
        ' positive.
        If Verbiage.SkipLines > 0 Then
            Dim FormattedLines As New List(Of String)

            FormattedLines.Add(RtzFontx(ModSettings.EnumSettingsFonts.Standard, Verbiage.FontSize, 0, 0, 0))
            FormattedLines.AddRange(VerbiagesAddSkipLines(Verbiage.SkipLines))
            PrintLines(g, FormattedLines.ToArray, 0)

        End If

        ' ImageDraw returns the size actually drawn, and that height, not the bitmap's own height,
        ' sets the next Y.
        Dim ActualSize As Size = ModSt.ImageDraw(g, Bmp, Verbiage.Align, ScalePrimary, 0, DocSize.Width, False, Nothing,
                                                New Rectangle(PrintX, PrintYy, TabX, TabY))
        Bmp.Dispose()

        'RESET Y-axis
        ModRtz.PrintY = PrintY + ActualSize.Height
        ' The Y code is printed as well as stored, so RTZ output that follows starts under the
        ' image.
        Dim FormattedLines2 As New List(Of String)
        FormattedLines2.Add("├Y" & (PrintY + ActualSize.Height).ToString & "┤")
        ModRtz.PrintLines(g, FormattedLines2.ToArray, 0)

    End Sub

    ''' <summary>
    ''' Converts a skip amount into RTZ spacing lines and returns an empty list for zero or negative
    ''' values.
    ''' </summary>
    Private Function VerbiagesAddSkipLines(Skiplines As Double) As List(Of String)

        Dim FormattedLines As New List(Of String)
        If Skiplines > 0 Then

            ' Only exact quarters get spacing codes: 0.25 gives a quarter line, 0.5 a half line,
            ' and 0.75 a half line followed by a quarter line.
            Select Case Skiplines
                Case 0.25 : FormattedLines.Add("├Quarterline┤")
                Case 0.5 : FormattedLines.Add("├Halfline┤")
                Case 0.75 : FormattedLines.Add("├Halfline┤") : FormattedLines.Add("├Quarterline┤")
                Case Else
                    ' Other values are rounded by CInt (to even on .5), and the loop starts at 0,
                    ' so it adds one more empty line than the rounded value. Example: 2 and 1.5
                    ' both give three empty lines.
                    For I = 0 To CInt(Skiplines)
                        FormattedLines.Add("")
                    Next
            End Select

        End If

        Return FormattedLines

    End Function

    ''' <summary>
    ''' Returns True for the verse-by-verse and paragraph configurations, including their
    ''' fill-in-the-blank forms and PAR_COLOR. Any other value reaches End Function and returns
    ''' False.
    ''' </summary>
    Private Function StudyTextTypeVXV(Config As EnumStudyTextConfig) As Boolean
        Select Case Config
            Case EnumStudyTextConfig.VXV, EnumStudyTextConfig.PAR, EnumStudyTextConfig.PAR_COLOR,
                EnumStudyTextConfig.FITB_VXV, EnumStudyTextConfig.FITB_PAR
                Return True
        End Select
    End Function

    ''' <summary>
    ''' Returns True for every _COLOR configuration and False for the rest.
    ''' </summary>
    Private Function StudyTextTypeColor(Config As EnumStudyTextConfig) As Boolean
        Select Case Config
            Case EnumStudyTextConfig.VXV_COLOR, EnumStudyTextConfig.PAR_COLOR, EnumStudyTextConfig.SEC_COLOR,
                EnumStudyTextConfig.FITB_VXV_COLOR, EnumStudyTextConfig.FITB_PAR_COLOR
                Return True
        End Select
    End Function

    ''' <summary>
    ''' Returns True only for the four FITB configurations.
    ''' </summary>
    Private Function StudyTextTypeFitb(Config As EnumStudyTextConfig) As Boolean
        Select Case Config
            Case EnumStudyTextConfig.FITB_VXV, EnumStudyTextConfig.FITB_PAR,
                   EnumStudyTextConfig.FITB_VXV_COLOR, EnumStudyTextConfig.FITB_PAR_COLOR
                Return True
        End Select
    End Function

    ''' <summary>
    ''' Returns the SQs whose Refx lies in the inclusive range, in input order and with duplicates
    ''' kept.
    ''' </summary>
    Private Function Sqs_Filter(Sqs() As ModSt.StructSq, RefxLow As Integer, RefxHigh As Integer) As List(Of ModSt.StructSq)

        Dim Retval As New List(Of ModSt.StructSq)
        Dim FoundRefxs As New List(Of Integer)

        For Each Sq In Sqs
            If Sq.Refx >= RefxLow And Sq.Refx <= RefxHigh Then
                Retval.Add(Sq)
                If Not FoundRefxs.Contains(Sq.Refx) Then FoundRefxs.Add(Sq.Refx)
            End If
        Next

        'DETERMINE IF THERE ARE ANY MISSING SQS
        For Refx = RefxLow To RefxHigh
            ' Each reference in the range with no SQ at all adds one message to PrivateMessages.
            If Not FoundRefxs.Contains(Refx) Then
                PrivateMessages.Add("No SQ for: " & ModSt.TextData.Verses(Refx).Ref)
            End If
        Next

        Return Retval

    End Function

    ''' <summary>
    ''' Builds a reference laid out in columns: book abbreviation at Xbook, chapter right-justified
    ''' between its two X values, a colon, and the verse right-justified between its two X values.
    ''' </summary>
    Public Function FormatRefPad(g As Graphics, Fontx As ModSettings.EnumSettingsFonts, Fontsize As Integer,
                                 Refx As Integer, Xbook As Integer, XchapterStart As Integer, XchapterEnd As Integer,
                                 XverseStart As Integer, XverseEnd As Integer) As String
        Dim Verse As String = ModSt.TextData.Verses(Refx).Nbr.ToString
        Dim Chapter As String = ModSt.TextData.Chapters(ModSt.TextData.Verses(Refx).ChapterKey).Nbr.ToString
        Dim Book As String = ModSt.TextData.Books(ModSt.TextData.Chapters(ModSt.TextData.Verses(Refx).ChapterKey).BookKey).Mini

        ' Each column's width is its end X minus its start X. Example: a chapter column from 40 to
        ' 60 is 20 units wide.
        Dim FormattedText As String = "├X" & (LayoutOffsetX + Xbook).ToString & "┤" &
                                        RtzFontx(Fontx, Fontsize, 0, 0, 0) & Book &
                                        RtzJustify(g, HorizontalAlignment.Right, Chapter,
                                                   LayoutOffsetX + XchapterStart, XchapterEnd - XchapterStart, "") & ":" &
                                        RtzJustify(g, HorizontalAlignment.Right, Verse,
                                                   LayoutOffsetX + XverseStart, XverseEnd - XverseStart, "")
        Return FormattedText

    End Function

    ''' <summary>
    ''' Reads leader-guide units from a CSV file. It clears Messages first and collects its
    ''' validation messages there, and returns Nothing when no unit was built or the file is
    ''' missing.
    ''' </summary>
    Public Function LeaderGuideUnitsRead() As StructUnit()

        Dim Rows As List(Of String())
        Dim LineTitles() As String = Nothing
        Dim Units As New List(Of StructUnit)
        Dim Unit As New StructUnit
        Messages.Clear()

        Dim Sqs() As ModSt.StructSq = ModSt.SqDbread(Nothing)
        Dim FiSource As New IO.FileInfo(PathProgFilesInput & "\LeaderGuide_Units.csv")

        If FiSource.Exists Then

            ' The first row names the columns, and each value in a later row is handled by its
            ' column's name; empty cells are skipped.
            Rows = ModCommon.FileReadCSV(FiSource.FullName, False)
            For Each Words In Rows
                Select Case True
                    ' The END row adds the unit in progress. Without it, the last unit is never
                    ' added to the list.
                    Case Words(0) = "END" 'EOF
                        Units.Add(Unit)
                        Exit For
                    Case LineTitles Is Nothing 'FIRST ROW - VARIABLES
                        ReDim LineTitles(Words.GetUpperBound(0))
                        For I = 0 To Words.Length - 1
                            LineTitles(I) = Words(I)
                        Next
                    Case Else
                        For IWord = 0 To Words.Length - 1
                            If Words(IWord) <> "" Then
                                Select Case LineTitles(IWord)
                                    Case "Blockx"
                                        Unit.Blockx = CInt(Val(Words(IWord)))
                                    Case "Id" 'ID
                                        ' An Id starts a new unit, and a positive Id on the
                                        ' previous unit adds that unit first. Id must come before
                                        ' the Part columns in a row, because it replaces Unit and
                                        ' its Parts list.
                                        If Unit.Id > 0 Then Units.Add(Unit)
                                        Unit = New StructUnit
                                        Unit.Parts = New List(Of StructUnitPart)
                                        Unit.Id = CInt(Val(Words(IWord)))
                                    Case "Memoryx"
                                        Unit.Memoryx = CInt(Words(IWord))
                                        ' Memoryx is 1-based, so item Memoryx - 1 supplies
                                        ' MemoryRefx. The lookup is skipped when no Memorys data
                                        ' is loaded.
                                        If Not ModSt.TextData.Memorys Is Nothing Then
                                            Unit.MemoryRefx = ModSt.TextData.Memorys(Unit.Memoryx - 1).RefxLow
                                        End If
                                    Case "Part1", "Part2"
                                        Dim Part As New StructUnitPart
                                        ' Part.Partx is the 0-based position of the part within
                                        ' its unit.
                                        Part.Partx = Unit.Parts.Count
                                        Part.Sqs = New List(Of ModSt.StructSq)
                                        ModSt.RefHighLow(Nothing, "[" & Words(IWord) & "]", Part.RefxLow, Part.RefxHigh)
                                        If Part.RefxLow = 0 Or Part.RefxHigh = 0 Then Debugger.Break()
                                        Part.Sqs = Sqs_Filter(Sqs, Part.RefxLow, Part.RefxHigh)
                                        Unit.Parts.Add(Part)
                                        Dim VersesCount As Integer = Part.RefxHigh - Part.RefxLow + 1
                                        ' Each part should span 2 to 10 verses; a part outside
                                        ' that range only adds a message and is kept.
                                        If Not (VersesCount >= 2 And VersesCount <= 10) Then
                                            Messages.Add("Invalid verse count=" & ModSt.RefxFormat(Part.RefxLow, Part.RefxHigh, ModSt.EnumRefStyle.Maxi))
                                        End If
                                        ' The unit's range runs from the low reference of its
                                        ' first part to the high reference of its last part.
                                        If Unit.RefxLow = 0 Then Unit.RefxLow = Part.RefxLow
                                        Unit.RefxHigh = Part.RefxHigh
                                End Select
                            End If
                        Next
                End Select
            Next
        End If

        Return If(Units.Count > 0, Units.ToArray, Nothing)

    End Function

    ''' <summary>
    ''' Measures Text in the settings font from slot (0, 0) and lowers the size in 0.5 steps until
    ''' the width is no more than WidthMax. Example: too wide at 12 and 11.5 but fitting at 11
    ''' returns 11.
    ''' </summary>
    Private Function ShrinkToFitFontsize(g As Graphics, WidthMax As Integer, Fontsize As Single, Text As String) As Single
        'REDUCES FONTSIZE UNTIL STRING FITS WITHIN ALLOCATED WIDTH

        Dim FontsizeReduced As Single = Fontsize
        While True
            Dim MeasureFont As New Font(ModSettings.SettingsFonts(0, 0).Font.Name, FontsizeReduced)
            Dim Width As Single = MeasureTextWidth(g, Text, MeasureFont)
            MeasureFont.Dispose()
            If Width > WidthMax Then
                FontsizeReduced -= 0.5
            Else
                Exit While
            End If
        End While
        Return FontsizeReduced
    End Function

    ''' <summary>
    ''' Org codes not listed get an empty title.
    ''' </summary>
    Private Function ChapterListsTitle() As String
        Dim Retval As String = String.Empty

        Select Case ModInfo.Orgcodex
            Case EnumOrgcodex.BBT, EnumOrgcodex.BBB
                Retval = "Chapter Lists"
            Case EnumOrgcodex.AG
                Retval = "Chapter Analysis"
            Case EnumOrgcodex.UPCJR, EnumOrgcodex.UPCSR, EnumOrgcodex.NAZ, EnumOrgcodex.SA
                Retval = "Chapter At-a-Glance"
        End Select

        Return Retval

    End Function

    ''' <summary>
    ''' Returns the letter of the first endnote matching both Refx and Index, or an empty string if
    ''' none matches.
    ''' </summary>
    Private Function EndnoteLetterGet(Refx As Integer, Index As Integer) As String

        Dim Retval As String = String.Empty
        For Each Note In StudyTextEndnotes
            If Note.Refx = Refx And Note.Index = Index Then
                Retval = Note.Letter
                Exit For
            End If
        Next

        If Retval = "" Then Debugger.Break()

        Return Retval

    End Function

    Private Sub FenvavoVersesGet(TempForceBreakdownMode As Boolean)

        HoldVerses.Clear()
        ' In the FENVAVO branch, Verses index 0 is skipped and Refx starts at 1.
        If TempForceBreakdownMode Then
            'FORCEBREAKDOWN REC
            HoldVerses.AddRange(ModSt.ForceBreakdownModeAllVerses)
        Else
            'FENVAVO REC
            For Refx = 1 To ModSt.TextData.Verses.GetUpperBound(0)
                HoldVerses.Add(ModSt.TextData.Verses(Refx))
            Next
        End If

        ' IMax is the last valid index of HoldVerses, and -1 when HoldVerses is empty.
        IMax = HoldVerses.Count - 1

    End Sub

    ''' <summary>
    ''' Every entry's Locations are first sorted by locator. The entry array itself is re-sorted
    ''' only when another order is requested, so Locator keeps the entries in their given order.
    ''' </summary>
    Private Sub ForceBreakdownEntrysSort(ByRef Entrys() As ModSt.StructEntry, SortOrder As ModCommon.EnumSortOrder)

        For i = 0 To Entrys.Length - 1
            Array.Sort(Entrys(i).Locations, New ModSt.IComparerSortLocation(ModCommon.EnumSortOrder.Locator))
        Next
        If SortOrder <> ModCommon.EnumSortOrder.Locator Then Array.Sort(Entrys, New ModSt.IComparerSortEntry(SortOrder))

    End Sub

End Module
