' Draws the printed elements around each color-coded resource page: a centered header, a color
' legend and notice footer, stacked letter labels in the left margin, and a barcode with a price.
' Every routine branches on the module-level FenvavoColorCodedPagesConfig, and most also read
' ModSt.ForceBreakdownMode and the division, so one page layout yields the full-size, alpha,
' cross-verse, pocket and unique-beginnings variants. The header and footer routines build markup
' strings with the Rtz helpers. They then shrink the font in half-point steps until RtzParse
' returns the needed number of lines, and return those lines to the caller. The vertical-label and
' barcode routines draw directly on the PrintPageEventArgs graphics. Page content comes from the
' shared FenvavoColorCodedItems list, from IStart up to but not including IEnd, together with the
' shared PageCount and FillerPageFlag.
Imports System.Drawing.Text
Imports System.Drawing.Imaging
Imports System.IO
Imports NorvoVex.ModCommon

Partial Module Rsc


#Region "FENVAVO"

#Region "FenvavoColorCodedPages"

    ''' <summary>
    ''' Returns "NOTFOUND" for any resource other than FenvavoColorCodedPages. The title suffix
    ''' depends on the module-level FenvavoColorCodedPagesConfig and on ModSt.ForceBreakdownMode.
    ''' </summary>
    Private Function FenvavoItemTitle(Resource As EnumResource, TempConfig As Integer) As String
        ' FullSizeJumbo_B gives "Color Coded Pages - BIBLE". FullSizeRegular gives "Color Coded
        ' Pages - STUDY" in breakdown mode and plain "Color Coded Pages" otherwise. Pocket_B gives
        ' "Pocket Verses - Bible Order". A configuration that matches no case below keeps
        ' NOTFOUND.
        Dim RetVal As String = "NOTFOUND"

        Select Case Resource
            Case EnumResource.FenvavoColorCodedPages
                Select Case FenvavoColorCodedPagesConfig
                    Case EnumFenvavoColorCodedPagesConfig.FullSizeRegular, EnumFenvavoColorCodedPagesConfig.FullSizeJumbo, EnumFenvavoColorCodedPagesConfig.FullSizeJumbo_B, EnumFenvavoColorCodedPagesConfig.AlphaFullSizeRegular, EnumFenvavoColorCodedPagesConfig.AlphaFullSizeJumbo
                        RetVal = "Color Coded Pages"
                        ' The inner Select adds the variant suffix. FullSizeRegular and
                        ' FullSizeJumbo get one only in breakdown mode, while the Bible and alpha
                        ' variants always get theirs.
                        Select Case FenvavoColorCodedPagesConfig
                            Case EnumFenvavoColorCodedPagesConfig.FullSizeRegular, EnumFenvavoColorCodedPagesConfig.FullSizeJumbo
                                If ModSt.ForceBreakdownMode Then
                                    RetVal &= " - STUDY"
                                End If
                            Case EnumFenvavoColorCodedPagesConfig.FullSizeJumbo_B
                                RetVal &= " - BIBLE"
                            Case EnumFenvavoColorCodedPagesConfig.AlphaFullSizeRegular, EnumFenvavoColorCodedPagesConfig.AlphaFullSizeJumbo
                                RetVal &= " - ALPHA BOOK"
                        End Select

                    Case EnumFenvavoColorCodedPagesConfig.CrossVerses
                        RetVal = "Cross Verse Color Coded Pages"
                    Case EnumFenvavoColorCodedPagesConfig.Pocket, EnumFenvavoColorCodedPagesConfig.Pocket_B, EnumFenvavoColorCodedPagesConfig.AlphaPocket
                        RetVal = "Pocket Verses"
                        Select Case FenvavoColorCodedPagesConfig
                            Case EnumFenvavoColorCodedPagesConfig.Pocket
                                If ModSt.ForceBreakdownMode Then
                                    RetVal &= " - Study Order"
                                End If
                            Case EnumFenvavoColorCodedPagesConfig.Pocket_B
                                RetVal &= " - Bible Order"
                            Case EnumFenvavoColorCodedPagesConfig.AlphaPocket
                                RetVal &= " - Alpha Order"
                        End Select
                    Case EnumFenvavoColorCodedPagesConfig.UniqueBeginnings
                        RetVal = "Unique Beginnings"
                End Select
        End Select

        Return RetVal
    End Function

    ''' <summary>
    ''' Builds the header text for the current page and returns one fitted markup line per header
    ''' entry. Pocket configurations produce two entries, a title line and a season/grade line, and
    ''' every other configuration produces one. IEnd is exclusive: the first and last items on the
    ''' page are FenvavoColorCodedItems(IStart) and FenvavoColorCodedItems(IEnd - 1).
    ''' </summary>
    Private Function FenvavoColorCodedPages_PrintPageHeaders(e As System.Drawing.Printing.PrintPageEventArgs, IEnd As Integer, DivisionBackcolorx As Integer, Xstart As Integer, YstartHeader As Integer, WidthText As Integer, TextHeightHeader As Integer, HeaderLineLimit As Integer, Fontx As ModSettings.EnumSettingsFonts, FontsizeHeader As Single) As List(Of String)
        Dim RetVal As New List(Of String)

        ' The resource title is used only by the cross-verse, pocket and unique-beginnings
        ' branches. The full-size branches spell out their own order word instead.
        Dim ResourceTitle As String = FenvavoItemTitle(EnumResource.FenvavoColorCodedPages, FenvavoColorCodedPagesConfig)
        Dim HeaderDetailList As New List(Of String)

        Select Case FenvavoColorCodedPagesConfig
            Case EnumFenvavoColorCodedPagesConfig.FullSizeRegular, EnumFenvavoColorCodedPagesConfig.FullSizeJumbo, EnumFenvavoColorCodedPagesConfig.FullSizeJumbo_B, EnumFenvavoColorCodedPagesConfig.AlphaFullSizeRegular, EnumFenvavoColorCodedPagesConfig.AlphaFullSizeJumbo
                ' The order word defaults to BIBLE. It becomes STUDY only when breakdown mode is
                ' on and the Bible-order flag is off. The two alpha configurations force it to
                ' ALPHA BOOK in any mode.
                Dim BibleOrder As String = "BIBLE"
                If ModSt.ForceBreakdownMode And FenvavoColorCodedPagesBibleOrder = False Then
                    BibleOrder = "STUDY"
                End If
                Select Case FenvavoColorCodedPagesConfig
                    Case EnumFenvavoColorCodedPagesConfig.AlphaFullSizeRegular, EnumFenvavoColorCodedPagesConfig.AlphaFullSizeJumbo
                        BibleOrder = "ALPHA BOOK"
                End Select
                Dim HeaderDetailSyn As String = ModInfo.Season.ToString() & " " & DivisionDescrip(InResourceParams.Division, False, (InResourceParams.Division = EnumDivision.UPCSR_Experienced)) & " Division – " & BibleOrder & " – Color Coded Pages" & " – " & InTheme & " –"
                ' Filler pages skip the item range, so their header ends with only the page
                ' number.
                If FillerPageFlag = False Then
                    Dim SectionId As String = String.Empty
                    ' In breakdown mode the full-size regular and jumbo layouts label the page by
                    ' the section ids of its first and last item, for example "Section 3–5". Every
                    ' other case leaves SectionId empty, so the check below fills in a full
                    ' reference range instead.
                    If ModSt.ForceBreakdownMode Then
                        Select Case FenvavoColorCodedPagesConfig
                            Case EnumFenvavoColorCodedPagesConfig.FullSizeRegular, EnumFenvavoColorCodedPagesConfig.FullSizeJumbo
                                SectionId = "Section " & FenvavoColorCodedItems(IStart)._SectionId & "–" & FenvavoColorCodedItems(IEnd - 1)._SectionId
                        End Select
                    End If
                    If SectionId = "" Then
                        SectionId = ModSt.RefxFormat(FenvavoColorCodedItems(IStart).Key, FenvavoColorCodedItems(IEnd - 1).Key, ModSt.EnumRefStyle.Full)
                    End If
                    HeaderDetailSyn &= " " & SectionId & " –"
                End If
                ' Every full-size header ends with the page number, as in "... – Page 12".
                HeaderDetailSyn &= " Page " & PageCount.ToString
                HeaderDetailList.Add(HeaderDetailSyn)
            Case EnumFenvavoColorCodedPagesConfig.CrossVerses
                Dim HeaderDetailSyn As String = ModInfo.Season.ToString() & " " & DivisionDescrip(InResourceParams.Division, False, False) & " Division – Bible Quizzing – " & ResourceTitle & " – " & InTheme & " –"
                If FillerPageFlag = False Then
                    ' Cross-verse pages show the range as verse numbers (VerseNbr style) of the
                    ' first and last item rather than as full references.
                    HeaderDetailSyn &= " Vs. " & ModSt.RefxFormat(FenvavoColorCodedItems(IStart).Key, FenvavoColorCodedItems(IEnd - 1).Key, ModSt.EnumRefStyle.VerseNbr) & " –"
                End If
                HeaderDetailSyn &= " Page " & PageCount.ToString
                HeaderDetailList.Add(HeaderDetailSyn)
            Case EnumFenvavoColorCodedPagesConfig.Pocket, EnumFenvavoColorCodedPagesConfig.Pocket_B, EnumFenvavoColorCodedPagesConfig.AlphaPocket
                ' Pocket headers use the short division description and shorten Beginner to Bgnr.
                ' They carry no page number; the pocket footer shows it instead.
                Dim GradeName As String = DivisionDescrip(InResourceParams.Division, False, True)
                GradeName = GradeName.Replace("Beginner", "Bgnr")
                Dim HeaderDetailSyn As String = "Northgate Study Aids " & ResourceTitle
                HeaderDetailList.Add(HeaderDetailSyn)
                HeaderDetailList.Add(ModInfo.Season.ToString() & " " & GradeName & " Bible Quizzing – " & InTheme)
            Case EnumFenvavoColorCodedPagesConfig.UniqueBeginnings
                ' Unique-beginnings headers never include an item range; only the page number
                ' follows the theme.
                Dim HeaderDetailSyn As String = ModInfo.Season.ToString() & " " & DivisionDescrip(InResourceParams.Division, False, True) & " Division – " & ResourceTitle & " – " & InTheme & " –"
                HeaderDetailSyn &= " Page " & PageCount.ToString
                HeaderDetailList.Add(HeaderDetailSyn)
        End Select

        ' Each header entry sits two units less than TextHeightHeader below the previous one. With
        ' YstartHeader 40 and TextHeightHeader 20, entry 0 is at Y 40 and entry 1 at Y 58.
        For lHeader As Integer = 0 To HeaderDetailList.Count - 1
            Dim FontsizeHeaderx As Single = FontsizeHeader
            Dim HeadersHeaderx As String = String.Empty
            ' Each pass rebuilds the centered, boxed markup at the current size and parses it to
            ' the text width. Once the line count is within HeaderLineLimit, the first parsed line
            ' is kept. Otherwise the size drops by half a point, so a 14-point header that wraps
            ' too far is retried at 13.5, then 13, and so on.
            Do
                Dim LinesHeaderx() As String
                ' The box is filled with the division color. The ├Y…┤ token embeds the computed Y
                ' position in the markup, and ├BoxOFF┤ closes the box opened by RtzBoxONx.
                Dim HeaderLinex As String = "├Y" & (YstartHeader + lHeader * (TextHeightHeader - 2)).ToString & "┤" & RtzFontx(Fontx, FontsizeHeaderx) & RtzJustify(e.Graphics, HorizontalAlignment.Center, HeaderDetailList(lHeader), Xstart, WidthText, RtzBoxONx(EnumBoxStyle.Square, , DivisionBackcolorx, EnumSettingsColors.Black)) & "├BoxOFF┤"
                LinesHeaderx = RtzParse(e.Graphics, True, HeaderLinex, WidthText)
                If LinesHeaderx.Length <= HeaderLineLimit Then
                    HeadersHeaderx = LinesHeaderx(0)
                    Exit Do
                End If
                FontsizeHeaderx -= 0.5
            Loop
            RetVal.Add(HeadersHeaderx)
        Next

        Return RetVal
    End Function

    Private Function FenvavoColorCodedPages_PrintPageFooters(e As System.Drawing.Printing.PrintPageEventArgs, Division As ModCommon.EnumDivision, DivisionBackcolorx As Integer, Xstart As Integer, YstartFooter As Integer, WidthText As Integer, Fontx As ModSettings.EnumSettingsFonts, FontsizeFooter As Single) As List(Of String)
        Dim XstartLegend As Integer
        Dim XstartNotice As Integer
        Dim SlotsCount As Integer = 2
        Select Case FenvavoColorCodedPagesConfig
            Case EnumFenvavoColorCodedPagesConfig.FullSizeRegular, EnumFenvavoColorCodedPagesConfig.FullSizeJumbo, EnumFenvavoColorCodedPagesConfig.FullSizeJumbo_B, EnumFenvavoColorCodedPagesConfig.CrossVerses, EnumFenvavoColorCodedPagesConfig.AlphaFullSizeRegular, EnumFenvavoColorCodedPagesConfig.AlphaFullSizeJumbo
                ' Legend and notice start positions are fixed per division: the senior divisions
                ' use 5 and 35, Junior uses 65 and 12, and Beginner uses 180 and 12. A division
                ' outside these four leaves both at 0.
                Select Case Division
                    Case EnumDivision.UPCSR_Experienced, EnumDivision.UPCSR_Intermediate
                        XstartLegend = 5
                        XstartNotice = 35
                    Case EnumDivision.UPCJR_Junior
                        XstartLegend = 65
                        XstartNotice = 12
                    Case EnumDivision.UPCJR_Beginner
                        XstartLegend = 180
                        XstartNotice = 12
                End Select
            Case EnumFenvavoColorCodedPagesConfig.Pocket, EnumFenvavoColorCodedPagesConfig.Pocket_B, EnumFenvavoColorCodedPagesConfig.AlphaPocket
                ' Pocket footers are a single boxed line starting at the text margin.
                ' XstartLegend stays 0 because this branch never reads it.
                SlotsCount = 1
                XstartNotice = Xstart
            Case EnumFenvavoColorCodedPagesConfig.UniqueBeginnings
                ' Unique-beginnings footers carry no category boxes, and their legend starts at
                ' 230.
                XstartLegend = 230
                XstartNotice = 35
        End Select

        Dim FontsizeFooterx As Single = FontsizeFooter
        Dim LinesFooterx() As String = Nothing
        Dim RetVal As List(Of String)
        ' The loop exits only when RtzParse returns exactly SlotsCount lines. Any other count,
        ' more or fewer, drops the size by half a point. For example, a 9-point two-slot footer
        ' whose legend wraps onto three lines is retried at 8.5.
        Do
            Dim FootersFooterx As String = String.Empty

            Select Case FenvavoColorCodedPagesConfig
                Case EnumFenvavoColorCodedPagesConfig.FullSizeRegular, EnumFenvavoColorCodedPagesConfig.FullSizeJumbo, EnumFenvavoColorCodedPagesConfig.FullSizeJumbo_B, EnumFenvavoColorCodedPagesConfig.CrossVerses, EnumFenvavoColorCodedPagesConfig.UniqueBeginnings, EnumFenvavoColorCodedPagesConfig.AlphaFullSizeRegular, EnumFenvavoColorCodedPagesConfig.AlphaFullSizeJumbo
                    ' The legend opens with a black high bar for unique beginnings and a 1X box
                    ' drawn with the Used1 color. Junior and beginner divisions then add 2X, the
                    ' <prior following> marker (left out for unique beginnings), and 3X.
                    FootersFooterx = RtzColorx(EnumSettingsColors.Black, True) & "├X" & XstartLegend.ToString & "┤├Y" & YstartFooter.ToString() & "┤" & RtzFontx(Fontx, FontsizeFooterx) & RtzBarHighONx(EnumBarStyle.Thick, EnumSettingsColors.Black) & "Unique Beg. (QC)/├BarHighOFF┤ " & RtzBoxONx(EnumBoxStyle.Square, , EnumSettingsColors.White, EnumSettingsColors.Used1) & "1X├BoxOFF┤ "
                    Select Case Division
                        Case EnumDivision.UPCJR_Junior, EnumDivision.UPCJR_Beginner
                            FootersFooterx &= RtzBoxONx(EnumBoxStyle.Square, , EnumSettingsColors.White, EnumSettingsColors.Used2) & "2X├BoxOFF┤ "
                            Select Case FenvavoColorCodedPagesConfig
                                Case EnumFenvavoColorCodedPagesConfig.UniqueBeginnings
                                Case Else
                                    Select Case Division
                                        Case EnumDivision.UPCJR_Junior, EnumDivision.UPCJR_Beginner
                                            FootersFooterx &= "<prior following> "
                                    End Select
                            End Select
                            FootersFooterx &= RtzBoxONx(EnumBoxStyle.Square, , EnumSettingsColors.White, EnumSettingsColors.Used3) & "3X├BoxOFF┤ "
                    End Select
                    Dim BodyPartsx As String = String.Empty
                    ' Body Parts is built first and only for junior and beginner divisions. It is
                    ' spliced between Animals and Geo Loc. in the category row, and stays empty
                    ' otherwise.
                    Select Case Division
                        Case EnumDivision.UPCJR_Junior, EnumDivision.UPCJR_Beginner
                            BodyPartsx = RtzBoxONx(EnumBoxStyle.Square, , EnumSettingsColors.FENVAVO_BodyParts, EnumSettingsColors.Black) & "Body Parts├BoxOFF┤ "
                    End Select
                    ' Unique-beginnings footers leave out the category boxes entirely. Every other
                    ' layout shows Animals, the optional Body Parts, Geo Loc. and Proper Name.
                    Select Case FenvavoColorCodedPagesConfig
                        Case EnumFenvavoColorCodedPagesConfig.UniqueBeginnings
                        Case Else
                            FootersFooterx &= RtzBoxONx(EnumBoxStyle.Square, , EnumSettingsColors.FENVAVO_Animals, EnumSettingsColors.Black) & "Animals├BoxOFF┤ " & BodyPartsx & RtzBoxONx(EnumBoxStyle.Square, , EnumSettingsColors.FENVAVO_Places, EnumSettingsColors.Black) & "Geo Loc.├BoxOFF┤ " & RtzBoxONx(EnumBoxStyle.Square, , EnumSettingsColors.FENVAVO_People, EnumSettingsColors.Black) & "Proper Name├BoxOFF┤ "
                    End Select
                    ' The Questions and Exclamations low bars and the Unique End high bar appear
                    ' only for junior and beginner divisions, and never for unique beginnings.
                    Select Case Division
                        Case EnumDivision.UPCJR_Junior, EnumDivision.UPCJR_Beginner
                            Select Case FenvavoColorCodedPagesConfig
                                Case EnumFenvavoColorCodedPagesConfig.UniqueBeginnings
                                Case Else
                                    FootersFooterx &= " " & RtzBarLowONx(EnumBarStyle.Thick, EnumSettingsColors.Red) & "Questions├BarLowOFF┤ "
                                    FootersFooterx &= " " & RtzBarLowONx(EnumBarStyle.Thick, EnumSettingsColors.Blue) & "Exclamations├BarLowOFF┤ "
                                    FootersFooterx &= RtzBarHighONx(EnumBarStyle.Thick, EnumSettingsColors.Black) & "\Unique End├BarHighOFF┤"
                            End Select
                    End Select
                    ' The legend is closed with the ├\b0┤ token before the notice is appended
                    ' after a line break. A good fit therefore parses to the legend line followed
                    ' by the notice line.
                    FootersFooterx &= "├\b0┤"
                    ' The notice starts at XstartNotice with no Y token of its own. Its year is
                    ' one less than ModInfo.Season, so a season of 2025 prints ©2024, and the
                    ' masters version number is appended with trailing spaces trimmed.
                    Dim NoticeFooterx As String = "├X" & XstartNotice.ToString & "┤" & RtzFontx(Fontx, FontsizeFooterx) & "©" & (ModInfo.Season - 1).ToString & " IxlaVex –" & RtzColorx(EnumSettingsColors.Red, True) & " DUPLICATION or SCANNING PROHIBITED " & RtzColorx(EnumSettingsColors.Black, True) & "– Additional copies available at " & RtzBarHighONx(EnumBarStyle.Thin, EnumSettingsColors.FENVAVO_KeyBlue) & RtzColorx(EnumSettingsColors.FENVAVO_KeyBlue, True) & "www.ixlavex.example├BarHighOFF┤" & RtzColorx(EnumSettingsColors.Black, True) & " " & InResourceParams.FenvavoMastersVersionNbr.TrimEnd
                    FootersFooterx &= vbNewLine & NoticeFooterx
                Case EnumFenvavoColorCodedPagesConfig.Pocket, EnumFenvavoColorCodedPagesConfig.Pocket_B, EnumFenvavoColorCodedPagesConfig.AlphaPocket
                    ' The pocket footer is one box in the division color at the text margin. Its
                    ' code is the first letter of the division description followed by the page
                    ' number padded to two digits, so page 7 for a description starting with J
                    ' gives J07. The version follows a space, and TrimEnd also drops that space
                    ' when the version is blank.
                    FootersFooterx = "├X" & XstartNotice.ToString & "┤├Y" & YstartFooter.ToString() & "┤" & RtzFontx(Fontx, FontsizeFooterx) & RtzBoxONx(EnumBoxStyle.Square, , DivisionBackcolorx, EnumSettingsColors.Black) & "©" & (ModInfo.Season - 1).ToString & " IxlaVex Materials - 555-555-0100 - Do Not Copy " & DivisionDescrip(Division, False, (Division = EnumDivision.UPCSR_Experienced)).Substring(0, 1) & PageCount.ToString("00") & (" " & InResourceParams.FenvavoMastersVersionNbr).TrimEnd & "├BoxOFF┤"
            End Select
            LinesFooterx = RtzParse(e.Graphics, True, FootersFooterx, WidthText)
            If LinesFooterx.Length = SlotsCount Then
                Exit Do
            End If
            FontsizeFooterx -= 0.5
        Loop
        RetVal = New List(Of String)
        ' Only the lines from the final, fitting parse are returned.
        RetVal.AddRange(LinesFooterx)

        Return RetVal
    End Function


    ''' <summary>
    ''' Draws three labels as columns of stacked letters, 35 units left of PrintMarginLeft, each
    ''' starting at its own Y, plus the page number near the bottom. Label 0 names the division;
    ''' label 1 gives the order, size or item range; label 2 is a fixed notice. An empty label draws
    ''' nothing.
    ''' </summary>
    Private Sub FenvavoColorCodedPages_PrintPageVertical(e As System.Drawing.Printing.PrintPageEventArgs, IEnd As Integer, DivisionBackcolorx As Integer, PrintMarginBottom As Integer)
        Dim Ystartx(2), Xstartx As Single
        Dim VerticalPages(2) As String

        ' Label 0 starts at the top margin. It stays empty for cross verses and in breakdown mode,
        ' where label 1 instead starts 140 below the top margin.
        Ystartx(0) = ModRtz.PrintMarginTop
        VerticalPages(0) = ""
        VerticalPages(1) = ""
        Select Case FenvavoColorCodedPagesConfig
            Case EnumFenvavoColorCodedPagesConfig.CrossVerses
                Ystartx(1) = ModRtz.PrintMarginTop + 140
                ' Cross-verse pages label the range by the Nbr values of the first and last item
                ' on the page, for example CRS VS 12/18.
                VerticalPages(1) = "CRS VS " & FenvavoColorCodedItems(IStart).Nbr.ToString & "/" & FenvavoColorCodedItems(IEnd - 1).Nbr.ToString
            Case Else
                ' In breakdown mode only the order/size label is shown. Pocket configurations
                ' match none of these cases and leave it empty.
                If ModSt.ForceBreakdownMode Then
                    Ystartx(1) = ModRtz.PrintMarginTop + 140
                    Select Case FenvavoColorCodedPagesConfig
                        Case EnumFenvavoColorCodedPagesConfig.FullSizeRegular
                            VerticalPages(1) = "STUDY ORDER"
                        Case EnumFenvavoColorCodedPagesConfig.FullSizeJumbo
                            VerticalPages(1) = "STUDY LARGE"
                        Case EnumFenvavoColorCodedPagesConfig.FullSizeJumbo_B
                            VerticalPages(1) = "BIBLE ORDER"
                        Case EnumFenvavoColorCodedPagesConfig.UniqueBeginnings
                            VerticalPages(1) = "ALPHA ORDER"
                        Case EnumFenvavoColorCodedPagesConfig.AlphaFullSizeRegular
                            VerticalPages(1) = "ALPHA ORDER"
                        Case EnumFenvavoColorCodedPagesConfig.AlphaFullSizeJumbo
                            VerticalPages(1) = "ALPHA LARGE"
                    End Select
                Else
                    ' Outside breakdown mode the division label starts 140 below the top margin
                    ' and the second label 340 below. If HeightX were 28, SENIOR would run from
                    ' top+140 to top+308, clear of the label starting at top+340.
                    Ystartx(0) = ModRtz.PrintMarginTop + 140
                    Select Case FenvavoColorCodedPagesConfig
                        ' Unique beginnings uses only JR or SR; the other layouts name each of the
                        ' four divisions separately.
                        Case EnumFenvavoColorCodedPagesConfig.UniqueBeginnings
                            Select Case InResourceParams.Division
                                Case EnumDivision.UPCJR_Junior, EnumDivision.UPCJR_Beginner
                                    VerticalPages(0) = "JR"
                                Case EnumDivision.UPCSR_Experienced, EnumDivision.UPCSR_Intermediate
                                    VerticalPages(0) = "SR"
                            End Select
                        Case Else
                            Select Case InResourceParams.Division
                                Case EnumDivision.UPCSR_Experienced
                                    VerticalPages(0) = "SENIOR"
                                Case EnumDivision.UPCSR_Intermediate
                                    VerticalPages(0) = "INTER"
                                Case EnumDivision.UPCJR_Junior
                                    VerticalPages(0) = "JUNR"
                                Case EnumDivision.UPCJR_Beginner
                                    VerticalPages(0) = "BEGR"
                            End Select
                    End Select

                    Ystartx(1) = ModRtz.PrintMarginTop + 340
                    ' FullSizeRegular gets BIBLE and the two jumbo layouts get LARGE. Unique
                    ' beginnings moves its QC range label up to 250 below the top margin. All
                    ' remaining configurations leave label 1 empty.
                    Select Case FenvavoColorCodedPagesConfig
                        Case EnumFenvavoColorCodedPagesConfig.FullSizeRegular
                            VerticalPages(1) = "BIBLE"
                        Case EnumFenvavoColorCodedPagesConfig.FullSizeJumbo, EnumFenvavoColorCodedPagesConfig.FullSizeJumbo_B
                            VerticalPages(1) = "LARGE"
                        Case EnumFenvavoColorCodedPagesConfig.UniqueBeginnings
                            Ystartx(1) = ModRtz.PrintMarginTop + 250
                            VerticalPages(1) = "QC " & FenvavoColorCodedVerticalPageRangeStart & "-" & FenvavoColorCodedVerticalPageRangeEnd
                    End Select
                End If
        End Select
        ' The DO NOT COPY label is drawn for every configuration, 575 below the top margin.
        Ystartx(2) = ModRtz.PrintMarginTop + 575
        VerticalPages(2) = "DO NOT COPY"

        Dim FontVertical As New Font("Arial", 18, FontStyle.Bold)
        ' Every letter patch uses the width and height of X in this font, so the colored column
        ' keeps a constant width whatever letters it holds.
        Dim WidthX As Single = MeasureWidth("X", FontVertical)
        Dim HeightX As Single = MeasureHeight("X", FontVertical)
        Dim BackShim As Integer = 2
        Dim VertShim As Integer = 2
        Xstartx = ModRtz.PrintMarginLeft - 35
        Dim BackBrush As New SolidBrush(ModSettings.SettingsColors(EnumSettingsTypes.Divisions, DivisionBackcolorx).Color)
        For lVertical As Integer = 0 To VerticalPages.Length - 1
            For lc As Integer = 0 To VerticalPages(lVertical).Length - 1
                Dim Letterx As String = VerticalPages(lVertical).Substring(lc, 1)
                ' An underscore leaves a gap: its patch and glyph are skipped, but the position
                ' still advances by one letter height.
                If Letterx <> "_" Then
                    ' The patch starts BackShim left of the letter and extends VertShim above and
                    ' below it. This gives the letter a margin inside the coloured block.
                    e.Graphics.FillRectangle(BackBrush, Xstartx - BackShim, Ystartx(lVertical) - VertShim, WidthX, HeightX + VertShim * 2)
                    e.Graphics.DrawString(Letterx, FontVertical, Brushes.Black, Xstartx, Ystartx(lVertical), StringFormat.GenericTypographic)
                End If
                Ystartx(lVertical) += HeightX
            Next
        Next

        ' The page number sits at a fixed Y derived from the constant 1100. With top and bottom
        ' margins of 50, it lands at 1100 - 50 - 50 - 25 = 975.
        Dim Ystart As Single = 1100 - ModRtz.PrintMarginTop - PrintMarginBottom - 25
        FontVertical.Dispose()
        ' The number uses a smaller 15-point font but reuses the 18-point X metrics for its patch,
        ' so the patch matches the width of the letter column above.
        FontVertical = New Font("Arial", 15, FontStyle.Bold)
        e.Graphics.FillRectangle(BackBrush, Xstartx - BackShim, Ystart - VertShim, WidthX, HeightX + VertShim * 2)
        e.Graphics.DrawString(PageCount.ToString, FontVertical, Brushes.Black, Xstartx, Ystart, StringFormat.GenericTypographic)
        FontVertical.Dispose()
        BackBrush.Dispose()
    End Sub

    ''' <summary>
    ''' Returns the barcode image path for a product number and sets the drawing sizes through the
    ''' ByRef arguments. Pocket configurations get half size, so Gap and Height become 10 and 40
    ''' instead of 20 and 80. The image is the product's .tif in a fixed barcode folder. When that
    ''' file does not exist, a MISSING image from the same folder is returned, so the caller gets a
    ''' path even for an unknown product.
    ''' </summary>
    Private Function FenvavoColorCodedPages_PrintPageBarcodeFilename(ProductNbr As String, ByRef Height As Single, ByRef Gap As Single, ByRef SizeFactor As Single) As String
        Dim RetVal As String = String.Empty
        SizeFactor = 1.0
        Select Case FenvavoColorCodedPagesConfig
            Case EnumFenvavoColorCodedPagesConfig.Pocket, EnumFenvavoColorCodedPagesConfig.Pocket_B, EnumFenvavoColorCodedPagesConfig.AlphaPocket
                SizeFactor = 0.5
        End Select
        Gap = 20
        Height = 80
        Gap *= SizeFactor
        Height *= SizeFactor
        Dim FInfox As New FileInfo("C:\Users\Belvabex\Pictures\FENVAVO Barcodes\" & ProductNbr & ".tif")
        If FInfox.Exists Then
            RetVal = FInfox.FullName
        Else
            RetVal = "C:\Users\Belvabex\Pictures\FENVAVO Barcodes\MISSING.tif"
        End If
        Return RetVal
    End Function

    ''' <summary>
    ''' Draws the barcode block for the non-pocket configurations: a grayscale barcode image ending
    ''' just left of the text-area center, a price box in the division color starting at the center,
    ''' and a centered description line below. Pocket configurations match no case and draw nothing
    ''' here.
    ''' </summary>
    Private Sub FenvavoColorCodedPages_PrintPageBarcode(e As System.Drawing.Printing.PrintPageEventArgs, X As Single, Y As Single, WidthText As Single, DivisionBackcolorx As Integer)
        Select Case FenvavoColorCodedPagesConfig
            Case EnumFenvavoColorCodedPagesConfig.FullSizeRegular, EnumFenvavoColorCodedPagesConfig.FullSizeJumbo, EnumFenvavoColorCodedPagesConfig.FullSizeJumbo_B, EnumFenvavoColorCodedPagesConfig.CrossVerses, EnumFenvavoColorCodedPagesConfig.UniqueBeginnings, EnumFenvavoColorCodedPagesConfig.AlphaFullSizeRegular, EnumFenvavoColorCodedPagesConfig.AlphaFullSizeJumbo
                Dim ProductDescrip_1 As String = String.Empty
                Dim ProductDescrip_2 As String = String.Empty
                Dim ProductDescrip_Order As String = "Bible Order"
                If ModSt.ForceBreakdownMode Then ProductDescrip_Order = "STUDY (Quizzer) Order"
                Select Case FenvavoColorCodedPagesConfig
                    Case EnumFenvavoColorCodedPagesConfig.FullSizeRegular
                        ProductDescrip_1 = "Color Coded Page"
                    Case EnumFenvavoColorCodedPagesConfig.FullSizeJumbo, EnumFenvavoColorCodedPagesConfig.FullSizeJumbo_B
                        ProductDescrip_1 = "Color Coded Page"
                        ProductDescrip_2 = "LARGE PRINT"
                    Case EnumFenvavoColorCodedPagesConfig.CrossVerses
                        ProductDescrip_1 = "Color Coded Page"
                        ProductDescrip_2 = "Cross Verse"
                    Case EnumFenvavoColorCodedPagesConfig.Pocket
                        ProductDescrip_1 = "Color Coded Page"
                        ProductDescrip_2 = "Pocket Verses"
                    Case EnumFenvavoColorCodedPagesConfig.UniqueBeginnings
                        ProductDescrip_1 = "Unique Beginnings"
                    Case EnumFenvavoColorCodedPagesConfig.AlphaFullSizeRegular
                        ProductDescrip_1 = "Color Coded Page"
                        ProductDescrip_2 = "ALPHA Book"
                        ProductDescrip_Order = "(Coaches) Order"
                    Case EnumFenvavoColorCodedPagesConfig.AlphaFullSizeJumbo
                        ProductDescrip_1 = "Color Coded Pages"
                        ProductDescrip_2 = "LARGE PRINT ALPHA Book"
                        ProductDescrip_Order = "(Coaches) Order"
                    Case EnumFenvavoColorCodedPagesConfig.AlphaPocket
                        ProductDescrip_1 = "Color Coded Page – Pocket Verses"
                End Select
                ' The description joins the product number, the division name, the two description
                ' parts and the order phrase. For FullSizeJumbo outside breakdown mode it reads
                ' "<nbr>) <division> Color Coded Page - LARGE PRINT Bible Order".
                Dim Message As String = FenvavoProductNbr & ") " & InResourceParams.Division.ToString & " " & ProductDescrip_1 & " - " & ProductDescrip_2 & (" " & ProductDescrip_Order).TrimEnd
                Dim StringFormatx As New StringFormat
                StringFormatx.LineAlignment = StringAlignment.Center
                StringFormatx.Alignment = StringAlignment.Center

                Dim BarcodeHeight As Single
                Dim BarcodeSpacer As Single
                Dim BarcodeSizeFactor As Single
                ' For the configurations that reach this point, the returned size factor is 1. The
                ' barcode is therefore 250 wide and 80 high, with a spacer of 20.
                Dim BarcodeImagex As String = FenvavoColorCodedPages_PrintPageBarcodeFilename(FenvavoProductNbr, BarcodeHeight, BarcodeSpacer, BarcodeSizeFactor)
                Dim PriceFont As New Font("Tahoma", 25 * BarcodeSizeFactor, FontStyle.Bold)
                Dim rectImage As New Rectangle
                rectImage.Width = CType(250 * BarcodeSizeFactor, Integer)
                rectImage.Height = CType(BarcodeHeight * BarcodeSizeFactor, Integer)
                ' The barcode's right edge sits one spacer left of the text-area center. With
                ' PrintMarginLeft 50, X 0 and WidthText 700, it spans X 130 to 380, and the price
                ' box starts at 130 + 250 + 20 = 400, which is the center.
                rectImage.X = CType(ModRtz.PrintMarginLeft + X + WidthText / 2 - rectImage.Width / 1 - BarcodeSpacer, Integer)
                rectImage.Y = CType(Y, Integer)

                'Grayscale
                Dim colorMatrix As New ColorMatrix(New Single()() _
                                                                        {
                                                                            New Single() {0.3, 0.3, 0.3, 0, 0},
                                                                            New Single() {0.59, 0.59, 0.59, 0, 0},
                                                                            New Single() {0.11, 0.11, 0.11, 0, 0},
                                                                            New Single() {0, 0, 0, 1, 0},
                                                                            New Single() {0, 0, 0, 0, 1}
                                                                        })
                ' Each RGB output channel receives 0.3 R + 0.59 G + 0.11 B of the source pixel,
                ' the common luminance weights. The barcode is therefore drawn in gray while its
                ' alpha is kept.
                Dim imageAttributes As New ImageAttributes()
                imageAttributes.SetColorMatrix(colorMatrix)

                ' The image file is loaded, drawn scaled into rectImage with bicubic
                ' interpolation, and disposed right away, so the file is released after each page.
                Dim img1 As Image = Image.FromFile(BarcodeImagex)
                e.Graphics.InterpolationMode = Drawing2D.InterpolationMode.HighQualityBicubic
                e.Graphics.DrawImage(img1, rectImage, 0, 0, img1.Width, img1.Height, GraphicsUnit.Pixel, imageAttributes)
                img1.Dispose()

                ' The price box is as wide as the barcode, one price-font line high, and starts 30
                ' units below the barcode top. The price is centered in it with two decimals, so
                ' 4.5 prints as $4.50.
                Dim BoxImage As New Rectangle(CType(rectImage.X + rectImage.Width + BarcodeSpacer, Integer), CType(rectImage.Y + 30 * BarcodeSizeFactor, Integer), rectImage.Width, PriceFont.Height)
                e.Graphics.FillRectangle(New SolidBrush(ModSettings.SettingsColors(EnumSettingsTypes.Divisions, DivisionBackcolorx).Color), BoxImage)
                Dim Price As String = "$" & FenvavoPrice.ToString("#0.00")
                e.Graphics.DrawString(Price, PriceFont, Brushes.Black, BoxImage, StringFormatx)
                Dim DescripFont As New Font("Tahoma", 12 * BarcodeSizeFactor, FontStyle.Bold)
                ' The description line sits 3 units below the barcode and is centered across the
                ' whole text width, not only under the barcode.
                Y += rectImage.Height + 3
                Dim BoxImageMessage As New Rectangle(CType(ModRtz.PrintMarginLeft + X, Integer), CType(Y, Integer), CType(WidthText, Integer), DescripFont.Height)
                e.Graphics.DrawString(Message, DescripFont, Brushes.Black, BoxImageMessage, StringFormatx)
        End Select
    End Sub


#End Region
#End Region

End Module
