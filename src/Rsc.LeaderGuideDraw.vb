' Draws the leader guide blocks and the pre-title pages by building strings of ModRtz position and
' font markup and passing them to ModRtz.PrintLines; GDI+ is called directly only for rotated
' vertical text. LeaderGuide_PrintPage_DrawBlock places an optional vertical heading and a heading
' from LeaderGuide_PrintPage_DrawHeading, then lays out bulleted paragraphs, shrinking the font
' until they fit. It then either wraps them in a rounded box through
' LeaderGuide_PrintPage_DrawBubble or prints them indented. PreTitle_Init must run before
' PreTitle_PrintPage: it picks the next package resource and resets TitlesPageCount, which
' PreTitle_PrintPage advances over successive calls to move from an optional blank page to a grid
' of title cells and then to a notice page. Layout state is shared through module-level values
' such as LayoutOffsetX, LayoutOffsetY, ModRtz.PrintY and ModRtz.PrintGutterLeft.
Imports System.Drawing.Printing

Partial Module Rsc

#Region "Leader Guide"

    ''' <summary>
    ''' Lays out one leader guide block at Ystart and reports through ActualHeight how far printing
    ''' advanced below the heading, raised to MinimumHeight if shorter. A MaximumHeight of 0 turns
    ''' off shrinking; any other value makes the paragraph font drop in 0.5 steps until the wrapped
    ''' lines fit under it. With DrawBubble the paragraphs go inside a rounded box and bullets do
    ''' not bleed left.
    ''' </summary>
    Private Sub LeaderGuide_PrintPage_DrawBlock(g As Graphics, VertHeading As String, Heading As String, Verbiages As List(Of String), Bullets As Boolean, Fontsize As Single, BoldFlag As Boolean, Xstart As Single, Width As Single,
                                                Ystart As Single, Optional MinimumHeight As Single = 0, Optional MaximumHeight As Single = 0, Optional DrawBubble As Boolean = False, Optional ByRef ActualHeight As Single = 0)

        ' The vertical heading is placed 35 units left of the block start, measured from the page
        ' margin and gutter, so it sits beside the text column.
        Dim X As Single = ModRtz.PrintMarginLeft + ModRtz.PrintGutterLeft + Xstart - 35                                             'Adjust Xstart as required
        Dim Y As Single = Ystart
        Dim HeadingHeight As Single

        'Draw VERTICAL heading
        '---------------------
        If Not VertHeading = "" Then

            Dim VertFontSize As Single = 11                                                                                         'Size of "VERTICAL HEADING" Font
            Dim VertFont As New Font("Arial", VertFontSize, FontStyle.Bold)
            Dim VertTextSize As Single = ModCommon.MeasureTextHeight(g, "X", VertFont)
            ' A heading holding a line break is drawn as two rotated columns, so it moves left by
            ' the height of one letter to keep the second column clear of the text.
            If VertHeading.Contains(vbNewLine) Then
                X = X - VertTextSize
            End If
            DrawTextVertical(g, Color.Gray, Color.White, VertFont, ModCommon.EnumAlign.Left, VertHeading, Nothing,
                             X, ModRtz.PrintMarginTop + Y, Nothing)

        End If

        'Draw HEADING
        If Not Heading = "" Then
            Dim HeadingFontx As ModSettings.EnumSettingsFonts = ModSettings.EnumSettingsFonts.TimesNewRoman
            Dim HeadingFontsize As Single = 12
            ' The heading is placed at Xstart, not at X, because X already holds the offset used
            ' by the vertical heading.
            Dim HeadingLines() As String = LeaderGuide_PrintPage_DrawHeading(g, HeadingFontx, HeadingFontsize, Xstart, -1, Ystart, Heading, "", HeadingHeight)
            ModRtz.PrintLines(g, HeadingLines, 0)
            If DrawBubble Then
                ' Inside a bubble the text starts 5 units lower, leaving room below the heading
                ' for the box edge.
                HeadingHeight = HeadingHeight + 5
            End If
        End If

        ' XOffset is taken off Xstart to get Xmargin, so with the full-page layout the bullet sits
        ' 10 units left of the nominal start.
        Dim XOffset As Single = 10                                                                                                  'Allow bullets to bleed into margin for full page leader guide
        If DrawBubble Then
            XOffset = 0
        End If

        'Print bullet: Important: MUST also reduce ARGUMENT WIDTH by THE SAME AMOUNT
        Dim Xmargin As Single = Xstart - XOffset

        ' Paragraphs start 4 units below the heading. For example, with Ystart 100 and
        ' HeadingHeight 18 they start at 122, or at 127 inside a bubble, where 5 was added above.
        Dim Ymargin As Single = Y + HeadingHeight + 4

        Dim Sefx As ModSettings.EnumSettingsFonts = ModSettings.EnumSettingsFonts.TimesNewRoman

        Dim Lines() As String = Nothing
        Dim LineHeight As Single
        Dim Fontsizex As Single = Fontsize
        ' Each pass rebuilds every paragraph at Fontsizex. For example, with 10 wrapped lines of
        ' height 15 the total is 150; a MaximumHeight of 140 forces another pass at 0.5 smaller.
        ' The quarter-line gaps between paragraphs are left out of this total.
        Do While True
            ' The Using block disposes each trial font at the end of its pass. The pass that exits
            ' keeps only Lines and LineHeight.
            Using Font As Font = New Font(ModSettings.SettingsFonts(0, Sefx).Font.Name, Fontsizex)
            LineHeight = ModCommon.MeasureTextHeight(g, "X", Font)

            Dim BulletIndent As Single = 0                                                                                  'Bullets are indented below text-line
            Dim TextIndent As Single = Xmargin
            If Bullets Then
                BulletIndent = 15
                ' The text moves 15 units right of the bullet, and RtzParse below gets a width 15
                ' smaller, so wrapped text keeps to the same right edge as unbulleted text.
                TextIndent = Xmargin + BulletIndent                             'Text width must be reduced
            End If
            Dim VerbiageY As Single = Ymargin
            Dim Verbiage As New List(Of String)
            For I = 0 To Verbiages.Count - 1
                If Not I = 0 Then
                    ' Every paragraph after the first starts a quarter line lower, which opens a
                    ' small gap between paragraphs.
                    VerbiageY = VerbiageY + (LineHeight * 0.25)
                End If

                ' The font and bold markup goes in front of each paragraph, so RtzParse wraps it
                ' at the current trial size. CInt of True gives -1.
                Dim RtzText As String = ModRtz.RtzFontx(Sefx, Font.Size, CInt(BoldFlag), 0, 0) & Verbiages(I)
                Dim Lines2() As String = ModRtz.RtzParse(g, True, RtzText, Width - BulletIndent, 0, 0, False, False)
                ModRtz.RtzLinesX(Lines2, TextIndent)

                ' Only the first wrapped line of each paragraph gets the colour and an absolute Y.
                ' When bullets are on, it also gets an X reset to Xmargin followed by the bullet
                ' glyph, so the bullet hangs left of the indented text.
                Dim TextY As String = ModRtz.RtzColorx(ModSettings.EnumSettingsColors.Used0, False) & "├Y" & VerbiageY.ToString & "┤"      'Used0, false
                If Bullets Then
                    TextY = TextY & "├X" & Xmargin.ToString & "┤●"                                                    'Black bullet
                End If
                Lines2(0) = TextY & Lines2(0)

                Verbiage.AddRange(Lines2)
                ' VerbiageY moves on by one line height per wrapped line, so the next paragraph's
                ' Y tag follows this one.
                VerbiageY = VerbiageY + (LineHeight * Lines2.Length)
            Next
            Dim VerbiageHeight As Single = Verbiage.Count * LineHeight
            If MaximumHeight = 0 Or VerbiageHeight < MaximumHeight Then
                Lines = Verbiage.ToArray
                Exit Do
            Else

                Fontsizex = Fontsizex - 0.5
            End If
            End Using

        Loop

        'Draw BUBBLE background
        If DrawBubble Then
            ' The box is made a little shorter than the full text: 95% of each line plus the
            ' paragraph gaps. For example, 8 lines at height 20 across 3 paragraphs give 8*19 +
            ' 2*5 = 162.
            Dim BubbleHeight As Single = (Lines.Length * (LineHeight * 0.95)) + ((Verbiages.Count - 1) * (LineHeight * 0.25))     'Make bubble height a bit less than all the lines
            LeaderGuide_PrintPage_DrawBubble(g, "", "", Lines, Xmargin, Width, Ymargin, BubbleHeight,
                                                 ModSettings.EnumSettingsColors.used12, ModSettings.EnumSettingsColors.used22, Nothing)
        Else
            ' Without a bubble, every line gets an indent tag at Xmargin before printing.
            ModRtz.RtzLinesPrefix(Lines, "├Li" & Xmargin.ToString & "┤")                                                                'Indent
            ModRtz.PrintLines(g, Lines, 0)
        End If

        'Set the Actual Height
        ActualHeight = ModRtz.PrintY - Ymargin

        If ActualHeight < MinimumHeight Then                                                                                        'More than set minimum
            ActualHeight = MinimumHeight
        End If

    End Sub

    ''' <summary>
    ''' Prints a rounded box, then an optional heading and the content lines on top of it, then an
    ''' optional vertical heading left of the box. BubbleHeight returns the box height. ContentLines
    ''' is an array, so the Y tag put on its first element is also seen by the caller.
    ''' </summary>
    Private Sub LeaderGuide_PrintPage_DrawBubble(g As Graphics, Vertical As String, Heading As String, ContentLines() As String, Xstart As Single, Width As Single,
                                         Ystart As Single, ContentHeight As Single, BoxBackgroundColorx As ModSettings.EnumSettingsColors,
                                         BoxBorderColorx As ModSettings.EnumSettingsColors, ByRef BubbleHeight As Single)

        'HEADING
        Dim HeadingHeight As Single
        ' Heading2 stays Nothing when there is no heading, and HeadingHeight stays 0, so the
        ' content then starts at Ystart.
        Dim Heading2() As String = Nothing
        If Not Heading = "" Then
            Dim Fontx As ModSettings.EnumSettingsFonts = ModSettings.EnumSettingsFonts.ArialBlack
            Dim Fontsize As Single = 16                                         'Only single line heading
            Heading2 = LeaderGuide_PrintPage_DrawHeading(g, Fontx, Fontsize, Xstart, Width, Ystart, Heading, "", HeadingHeight)
        End If

        'Draw BUBBLE background
        Dim BubbleBoldMargin As Single = 5                                                                                                 'Rounded box
        ' For example, a heading 18 high over content 162 high gives a box 185 high.
        BubbleHeight = HeadingHeight + ContentHeight + BubbleBoldMargin

        ' The box starts 5 units left of Xstart, and its width below adds 5 on each side, so it
        ' frames the text evenly.
        Dim GripX As Single = ModRtz.PrintGutterLeft + Xstart - BubbleBoldMargin

        Dim Bubblex As String = "~1~0~1"

        Dim Contents As New List(Of String)
        ' The rounded-box command goes first in Contents, so the heading and content that follow
        ' are printed over its background.
        Contents.Add("├Y" & Ystart.ToString & "┤" & "├X" & GripX.ToString & "┤├Z" &
                          "DrawRounded§" & (Width + (BubbleBoldMargin * 2)).ToString & "~" & BubbleHeight.ToString & "~" & CInt(BoxBackgroundColorx) & "~" & CInt(BoxBorderColorx) & Bubblex & "┤")

        'Add Heading
        If Heading2 IsNot Nothing Then
            Contents.AddRange(Heading2)
        End If

        Dim Ytxtstart As Single = Ystart + HeadingHeight
        ' The content's first line is moved to just below the heading, which overrides any earlier
        ' Y on that line that the new tag comes before.
        ContentLines(0) = "├Y" & Ytxtstart.ToString & "┤" & ContentLines(0)

        Contents.AddRange(ContentLines)
        ModRtz.PrintLines(g, Contents.ToArray, 0)

        'Draw VERTICAL heading
        If Not Vertical = "" Then
            Const VertFontHeight As Single = 10                                                                                   'size of "VERTICAL HEADING" Font
            Dim VertFont As New Font("Arial", VertFontHeight, FontStyle.Bold)
            ' The vertical heading sits one and a half font heights left of the box start,
            ' measured from margin and gutter. A two-line heading moves a further 12 units left.
            Dim VertX As Single = ModRtz.PrintMarginLeft + ModRtz.PrintGutterLeft + Xstart - (VertFont.Height * 1.5)
            If Vertical.Contains(vbNewLine) Then
                VertX = VertX - 12
            End If
            Dim VertY As Single = ModRtz.PrintMarginTop + Ystart

            DrawTextVertical(g, Nothing, Color.Black, VertFont, ModCommon.EnumAlign.Left, Vertical, Nothing,
                             VertX, VertY, Nothing)
        End If

    End Sub

    ''' <summary>
    ''' Builds the markup lines for a heading at Ystart and Xstart without printing them; the caller
    ''' prints or embeds them. The heading uses font flag -1, and the optional subheading is set at
    ''' 55% size and a quarter line lower. HeadingHeight is 90% of one letter height whatever the
    ''' number of wrapped lines. For example, a measured height of 20 gives 18.
    ''' </summary>
    Private Function LeaderGuide_PrintPage_DrawHeading(g As Graphics, Fontx As ModSettings.EnumSettingsFonts, Fontsize As Single,
                                                       Xstart As Single, Width As Single, Ystart As Single, Heading As String,
                                                       Subheading As String, ByRef HeadingHeight As Single) As String()

        Dim Font As Font = New Font(ModSettings.SettingsFonts(0, Fontx).Font.Name, Fontsize)
        Dim TextHeight As Single = ModCommon.MeasureTextHeight(g, "X", Font)

        Dim HeadingRtz As String = "├Y" & Ystart.ToString & "┤" & ModRtz.RtzColorx(ModSettings.EnumSettingsColors.Used0, False) & ModRtz.RtzFontx(Fontx, Font.Size, -1, 0, 0) & Heading  'Used0
        If Not Subheading = "" Then
            HeadingRtz = HeadingRtz & "├RtzYOffset" & (TextHeight * 0.25).ToString & "┤" & ModRtz.RtzFontx(Fontx, (Font.Size * 0.55), 0, 0, 0) & " " & Subheading
        End If

        HeadingHeight = TextHeight * 0.9
        Dim Lines() As String = ModRtz.RtzParse(g, True, HeadingRtz, Width, 0, 0, False, False)
        ModRtz.RtzLinesX(Lines, Xstart)

        Return Lines

    End Function

    ''' <summary>
    ''' Prints the page number at the bottom of the current layout cell, 2 units above the cell's
    ''' lower edge.
    ''' </summary>
    Private Sub LeaderGuide_PrintPage_DrawPageNbr(g As Graphics, DocSize As Size, PageNbr As Integer)

        Dim Sefx As ModSettings.EnumSettingsFonts = ModSettings.EnumSettingsFonts.Standard
        ' Odd pages put the number 10 in from the right of the cell; even pages put it 10 left
        ' of the cell start.
        Dim Y As Integer = LayoutOffsetY + DocSize.Height - 2             'bottom
        Dim X As Integer = LayoutOffsetX
        If IsOdd(PageNbr) Then
            X = X + (DocSize.Width - 10)
        Else
            X = X + -10
        End If
        ' The font is built only to supply its size and bold flag to RtzFontx. CInt of Font.Bold
        ' gives -1 when bold.
        Dim Font As New Font(ModSettings.SettingsFonts(0, Sefx).Font.Name, 12, FontStyle.Bold)
        Dim RtzText As String = "├Y" & Y.ToString & "┤" & ModRtz.RtzColorx(ModSettings.EnumSettingsColors.Used0, False) & ModRtz.RtzFontx(Sefx, Font.Size, CInt(Font.Bold), 0, 0) & "├X" & X.ToString & "┤" & PageNbr.ToString
        Dim Lines() As String = {RtzText}

        ModRtz.PrintLines(g, Lines, 0)
    End Sub

    ''' <summary>
    ''' Turns the simple tags in stored text into ModRtz markup: &lt;br&gt; becomes a line feed,
    ''' &lt;half&gt; a half-line step, &lt;i&gt;/&lt;b&gt; pairs turn italic and bold on and off,
    ''' and a double hyphen becomes an em dash. An empty string is returned unchanged.
    ''' </summary>
    Private Function LeaderGuide_PrintPage_Format(Arg As String) As String
        Dim Res As String = Arg
        If Not Arg = "" Then
            Res = Res.Replace("<br>", vbLf)
            Res = Res.Replace("<half>", "├Halfline┤")
            Res = Res.Replace("<i>", "├\i1┤")
            Res = Res.Replace("</i>", "├\i0┤")
            Res = Res.Replace("<b>", "├\b1┤")
            Res = Res.Replace("</b>", "├\b0┤")
            Res = Res.Replace("--", "—")
        End If
        Return Res
    End Function

#End Region
#Region "Game Titles Left"

    ''' <summary>
    ''' Draws "SEGMENT" and the unit id rotated down the left side with an outline, then the unit's
    ''' reference range in smaller grey text further down the same side.
    ''' </summary>
    Private Sub DrawGameTitleLeft(g As Graphics, DocSize As Size, Resource As EnumResource, Unit As StructUnit, Xstart As Single, Ystart As Single)

        Dim Fontx As Font = New Font(ModSettings.SettingsFonts(0, ModSettings.EnumSettingsFonts.PrintBoxHeading).Font.Name, 25, FontStyle.Bold)

        Dim MainSegmentX As Single = Xstart
        Dim MainSegmentY As Single = Ystart + 25
        Dim MainSegmentText As String = "SEGMENT " & Unit.Id.ToString
        Dim Width As Single
        ' Width comes back as the measured length of the segment text, which is used below to
        ' start the reference text after it.
        DrawTextVertical(g, Color.Black, ModSettings.SettingsColors(0, ModSettings.EnumSettingsColors.Black).Color,
                         Fontx, ModCommon.EnumAlign.Left, MainSegmentText, DocSize, Xstart, MainSegmentY, Width)

        Dim RefText As String = ModSt.RefxFormat(Unit.RefxLow, Unit.RefxHigh, ModSt.EnumRefStyle.Mini)
        Dim RefFontSize As Single = 13
        Dim RefFont As New Font(ModSettings.SettingsFonts(0, ModSettings.EnumSettingsFonts.PrintBoxHeading).Font.Name, RefFontSize, FontStyle.Bold)

        ' The reference text moves right by 40% of the title font height and starts 9 units past
        ' the end of the title. For example, a title measuring 200 from Y 125 puts it at Y 334.
        Dim RefX As Single = MainSegmentX + (Fontx.Height * 0.4)
        Dim RefY As Single = MainSegmentY + Width + 9                                                           'Adjust
        DrawTextVertical(g, Nothing, Color.Gray, RefFont, ModCommon.EnumAlign.Left, RefText, Nothing, RefX, RefY, Nothing)

    End Sub

    ''' <summary>
    ''' Draws Title rotated with a vertical-direction StringFormat and returns its measured length
    ''' in Width. Left alignment starts at Ystart and ignores DocSize. Center alignment places the
    ''' text's midpoint at half of DocSize.Height below Ystart. Any other Align leaves Y at 0.
    ''' </summary>
    Private Sub DrawTextVertical(g As Graphics, OutlineColor As Color, Color As Color, Font As Font, Align As ModCommon.EnumAlign, Title As String, DocSize As Size, Xstart As Single, Ystart As Single, Optional ByRef Width As Single = 0)

        Width = ModCommon.MeasureWidth(Title, Font)
        Dim X As Single = Xstart
        Dim Y As Single
        Select Case Align
            Case ModCommon.EnumAlign.Left
                Y = Ystart
            Case ModCommon.EnumAlign.Center                                         'IMPORTANT: when Center, NEVER adjust x or y for a margin, as is drawn on center
                Y = Ystart + (DocSize.Height / 2) - (Width / 2)                     'Center
        End Select

        Dim Sf As New StringFormat
        Sf.FormatFlags = StringFormatFlags.DirectionVertical
        g.TextRenderingHint = System.Drawing.Text.TextRenderingHint.AntiAlias

        ' Passing Nothing for OutlineColor compares equal to the default Color, which selects the
        ' plain brush path without an outline.
        If Not OutlineColor = Nothing Then
            ' Point holds integers, so in the outline path X and Y are rounded to whole units.
            DrawTextWithOutline(g, OutlineColor, Color, Font, Title, New Point(X, Y), Sf)
        Else
            Dim br As Brush = New SolidBrush(Color)
            g.DrawString(Title, Font, br, X, Y, Sf)
            br.Dispose()
        End If

    End Sub

    ''' <summary>
    ''' Fakes an outline by drawing the text eight times in OutlineColor, shifted one unit in each
    ''' direction including diagonals, then draws it once in InsideColor at the exact point on top.
    ''' </summary>
    Private Sub DrawTextWithOutline(ByVal g As Graphics, ByVal OutlineColor As Color, ByVal InsideColor As Color, ByVal Font As Font, ByVal Text As String, ByVal Pt As Point, ByVal Sf As StringFormat)

        'Outline: Draw the text with the OutlineColor.
        Dim brush As New SolidBrush(OutlineColor)
        Dim InsideBrush As New SolidBrush(InsideColor)
        With g
            .DrawString(Text, Font, brush, Pt.X - 1, Pt.Y, Sf)
            .DrawString(Text, Font, brush, Pt.X, Pt.Y + 1, Sf)
            .DrawString(Text, Font, brush, Pt.X + 1, Pt.Y, Sf)
            .DrawString(Text, Font, brush, Pt.X, Pt.Y - 1, Sf)
            .DrawString(Text, Font, brush, Pt.X - 1, Pt.Y - 1, Sf)
            .DrawString(Text, Font, brush, Pt.X - 1, Pt.Y + 1, Sf)
            .DrawString(Text, Font, brush, Pt.X + 1, Pt.Y - 1, Sf)
            .DrawString(Text, Font, brush, Pt.X + 1, Pt.Y + 1, Sf)
            'Inside
            .DrawString(Text, Font, InsideBrush, Pt, Sf)
        End With
        brush.Dispose()
        InsideBrush.Dispose()
    End Sub


#End Region

#Region "PreTitle"

    ''' <summary>
    ''' Must run before the pre-title pages print. It looks up the resource and config that follow
    ''' the current package position, or leaves None and 0 when there are no more configs, and
    ''' resets TitlesPageCount so PreTitle_PrintPage starts from its first case.
    ''' </summary>
    Private Sub PreTitle_Init()

        'PackageResource and Package page counts is set in caller

        'Set next resource
        TitlesNextResource = EnumResource.None             'Invalid
        TitlesNextConfig = 0

        ' The next entry is read at PackageCount + 1, so this runs only while PackageCount is
        ' below the number of configs.
        If PackageCount < PackageConfigs.Count Then
            TitlesNextResource = PackageResources(PackageCount + 1)
            TitlesNextConfig = PackageConfigs(PackageCount + 1)
        End If

        'Set ResourcePageCount
        TitlesPageCount = 0
        IMax = -1

    End Sub

    ''' <summary>
    ''' Handles one page event for the pre-title section. Select Case True takes the first case that
    ''' holds. An even PageCount with no title page yet gives a blank page that is not counted.
    ''' Otherwise, with TitlesPageCount 0 it draws title cells, and after that the notice page,
    ''' which ends the print job.
    ''' </summary>
    Private Sub PreTitle_PrintPage(e As PrintPageEventArgs)

        Dim DocSize As New Size(NorvoVex.Rsc.LayoutMarginBounds.Width, NorvoVex.Rsc.LayoutMarginBounds.Height - ModCommon.TopOfPageY)
        ' 25 units are kept back from the width for the page number. The text notices are fitted
        ' to this width less a further 60.
        Dim DocWidth As Single = NorvoVex.Rsc.LayoutMarginBounds.Width - ModRtz.PrintMarginLeft - 25         '25=Margin for page number
        ModRtz.PrintGutterLeft = CalcGutter(PageCount)
        Dim Scale As Single = CalcScale(InResourceParams.PaperSize)

        'FITB
        Dim Sectionx As Integer = 0
        Dim ColorX As String = "BW"
        Dim FitbTag As String = ""
        ' Only StudyText changes the tags. A color config switches the about sub-tag from
        ' "AboutBW" to "AboutColor", and a Fitb config adds "Fitb" to the resource tag used for
        ' lookups.
        Select Case TitlesNextResource
            Case EnumResource.StudyText
                If StudyTextTypeColor(TitlesNextConfig) Then
                    ColorX = "Color"
                End If
                If StudyTextTypeFitb(TitlesNextConfig) Then
                    FitbTag = "Fitb"                                        'Fitb
                End If
        End Select


        'Make DIVISION disk folder from enum
        Dim Package As String = InResourceParams.Resource.ToString.Replace("Package", "")

        Select Case True
            ' TitlesPageCount is not advanced here, so the next call checks the cases again using
            ' whatever PageCount is by then.
            Case IsEven(PageCount) And TitlesPageCount = 0
                ResourcePageCount = 0
                e.HasMorePages = True

            Case TitlesPageCount = 0
                'The emblem
                For I = 0 To LayoutRowMax - 1
                    ' The page splits into LayoutRowMax by LayoutColMax cells, each offset by an
                    ' equal share of the page bounds. For example, a height of 1100 with 2 rows
                    ' gives rows at 0 and 550, or -40 and 510 for the two Axn paper sizes.
                    LayoutOffsetY = (I * PdocLocal.DefaultPageSettings.Bounds.Height) / LayoutRowMax
                    Select Case InResourceParams.PaperSize
                        Case ModPrint.EnumPaperSize.AxnLetter, ModPrint.EnumPaperSize.AxnLandscape
                            LayoutOffsetY = LayoutOffsetY - 40
                    End Select

                    For J = 0 To LayoutColMax - 1
                        ' ModRtz.PrintY is reset to the top of each cell, so titles in one cell do
                        ' not continue from the last position of the one before.
                        ModRtz.PrintY = LayoutOffsetY
                        LayoutOffsetX = (J * PdocLocal.DefaultPageSettings.Bounds.Width) / LayoutColMax
                        PreTitle_PrintPage_PrintTitles(e.Graphics, DocSize, Scale, Package, 0, FitbTag)
                    Next J
                Next I

                TitlesPageCount = TitlesPageCount + 1
                e.HasMorePages = True

            Case Else

                Dim InsetYx As Single = 0
                For I = 0 To LayoutRowMax - 1
                    LayoutOffsetY = (I * PdocLocal.DefaultPageSettings.Bounds.Height) / LayoutRowMax
                    For J = 0 To LayoutColMax - 1
                        ModRtz.PrintY = LayoutOffsetY + InsetYx
                        LayoutOffsetX = (J * PdocLocal.DefaultPageSettings.Bounds.Width) / LayoutColMax

                        'Get copyright location
                        Dim PicX As Integer = LayoutOffsetX

                        'Adjust HeightX
                        ModRtz.PrintLines(e.Graphics, {"├Y" & ModRtz.PrintY.ToString & "┤"}, 0)

                        'Print description
                        Dim Verbiagejx As List(Of StructVerbiage)
                        Dim Verbiages As List(Of String)
                        ' The description rows are looked up by division, package folder, resource
                        ' tag (with the Fitb suffix if any) and the About sub-tag chosen above.
                        ' When none are found, nothing is printed here.
                        Verbiagejx = VerbiageGetFromCsv(InResourceParams.Division, Package, TitlesNextResource.ToString & FitbTag, "About" & ColorX, Sectionx, InResourceParams.PaperSize, Scale, InResourceParams.ColorFlag)
                        If Verbiagejx.Count > 0 Then

                            Verbiages = New List(Of String)
                            Verbiages.Add("├Y" & ModRtz.PrintY.ToString & "┤")
                            Verbiages.AddRange(VerbiagesPrint(e.Graphics, Scale, Verbiagejx, LayoutOffsetX, DocSize.Width, 0))

                            ModRtz.PrintLines(e.Graphics, Verbiages.ToArray, 0)
                        End If

                        'Print PLEASE DO NOT SCAN
                        Dim DoNotScan As Boolean = True
                        ' The notice is kept for every resource except Questions and, in the
                        ' AG_XP5 division only, OfficialLists.
                        Select Case TitlesNextResource
                            Case EnumResource.OfficialLists
                                If InResourceParams.Division = EnumDivision.AG_XP5 Then
                                    DoNotScan = False
                                End If
                            Case EnumResource.Questions
                                DoNotScan = False
                        End Select

                        'Get copyright location
                        Dim CopyrightJx As List(Of StructVerbiage) = VerbiageGetFromCsv(InResourceParams.Division, Package, "Copyright", "", 1, InResourceParams.PaperSize, Scale, InResourceParams.ColorFlag)
                        Dim CopyrightFont As New Font(ModSettings.SettingsFonts(0, ModSettings.EnumSettingsFonts.Standard).Font.Name, CopyrightJx(0).FontSize)
                        Select Case TitlesNextResource
                            Case EnumResource.RapidFire, EnumResource.KeywordBook, EnumResource.LeaderGuide, EnumResource.StudyText
                                CopyrightJx.AddRange(VerbiageGetFromCsv(InResourceParams.Division, Package, "Copyright", "", 2, InResourceParams.PaperSize, Scale, InResourceParams.ColorFlag))
                        End Select

                        'Print copyright
                        Dim CopyrightLines As New List(Of String)
                        CopyrightLines.AddRange(VerbiagesPrint(e.Graphics, Scale, CopyrightJx, LayoutOffsetX, DocSize.Width, 0))

                        'Get FMV
                        Dim FmvLines() As String = Nothing

                        If InResourceParams.MissionFlag Then
                            FmvLines = New String() {"Foreign Mission Version", "Not for distribution or use in North America"}
                        Else
                            FmvLines = New String() {"Please do not copy or scan.", "Thank you for your cooperation and integrity!"}
                        End If

                        Dim FmvFontSizes(1) As Single
                        ' The first notice line is fitted to the width, with 32.5 passed as the
                        ' starting size. The second line is 55% of that. For example, 20 gives 11.
                        FmvFontSizes(0) = FindFontsize(e, FmvLines(0), ModSettings.EnumSettingsFonts.Standard, 32.5, True, False, DocWidth - 60)
                        FmvFontSizes(1) = FmvFontSizes(0) * 0.55
                        Dim FmvHeight(1) As Single
                        For IFmv = 0 To 1
                            FmvHeight(IFmv) = ModCommon.MeasureTextHeight(e.Graphics, "X", New Font(ModSettings.SettingsFonts(0, ModSettings.EnumSettingsFonts.Standard).Font.Name, FmvFontSizes(IFmv), -1, GraphicsUnit.World))
                            ' Each line gets font markup and is centred between a left edge
                            ' 35*Scale inside the cell and DocWidth. The fourth RtzFontx argument
                            ' is 0 for the first line and -1 for the second.
                            FmvLines(IFmv) = ModRtz.RtzFontx(ModSettings.EnumSettingsFonts.Standard, FmvFontSizes(IFmv), -1, CInt(IFmv = 1), 0) & ModRtz.RtzJustify(e.Graphics, HorizontalAlignment.Center, FmvLines(IFmv), CInt(PicX + (35 * Scale)), CInt(DocWidth), "")
                        Next

                        'Write copyright and FMV
                        Dim MarginAbove As Single = ((FmvHeight(0) + FmvHeight(1)) * 1.5)
                        Dim FmvY As Single = LayoutOffsetY + DocSize.Height - MarginAbove
                        Dim CopyrightHeight As Integer = CalculateHeight(e.Graphics, CopyrightFont, CopyrightLines)
                        Dim CopyrightY As Integer = FmvY - CopyrightHeight - (10 * Scale)

                        CopyrightLines(0) = "├Y" & CopyrightY.ToString & "┤" & CopyrightLines(0)
                        ModRtz.PrintLines(e.Graphics, CopyrightLines.ToArray, 0)

                        Select Case TitlesNextResource
                            Case EnumResource.LeaderGuideSampler
                                'Draw as part of Leader Guide sampler    'NOT A copyright line
                            Case Else
                                'Draw FMV as copyright line
                                FmvLines(0) = "├Y" & FmvY.ToString & "┤" & FmvLines(0)
                                Dim x As String = String.Empty
                                Dim BoxBorderColorx As ModSettings.EnumSettingsColors                'do not change border on text
                                Dim BoxBackgroundColorx As ModSettings.EnumSettingsColors
                                Dim CopyrightBorder As String
                                Select Case InResourceParams.PaperSize
                                    Case ModPrint.EnumPaperSize.Axs
                                        ' The trailing box fields change with paper size: "~2~0~2"
                                        ' for Axs and "~1~0~1" for other sizes.
                                        x = "~2~0~2"                                        'Axs tiny pages
                                    Case Else
                                        x = "~1~0~1"                                        'Axn regular size
                                End Select
                                BoxBorderColorx = ModSettings.EnumSettingsColors.Black
                                BoxBackgroundColorx = ModSettings.EnumSettingsColors.White
                                CopyrightBorder = "├Y" & FmvY.ToString & "┤├X" & (LayoutOffsetX + ModRtz.PrintGutterLeft).ToString & "┤├ZDrawRounded§" &
                                                                    DocSize.Width.ToString & "~" & MarginAbove.ToString & "~" & CInt(BoxBackgroundColorx) & "~" & CInt(BoxBorderColorx) & x & "┤"
                                ' The box is printed before the notice lines so they are drawn on
                                ' top of it. Without DoNotScan only the mission notice is drawn.
                                If DoNotScan Or InResourceParams.MissionFlag Then
                                    ModRtz.PrintLines(e.Graphics, {CopyrightBorder}, 0)
                                    ModRtz.PrintLines(e.Graphics, FmvLines, 0)
                                End If
                        End Select

                    Next J
                Next I

                TitlesPageCount = TitlesPageCount + 1
                ' Setting HasMorePages to False ends the print job after this notice page.
                ' TitlesPageCount is still advanced.
                e.HasMorePages = False

        End Select

    End Sub

    ''' <summary>
    ''' Prints the PreTitle rows for a section in CSV order. Image rows are drawn as pictures. A
    ''' "Title" row is replaced by the title rows for the next resource (with any Fitb suffix) under
    ''' the given package. Every other row is printed as it stands at the current cell's X offset.
    ''' </summary>
    Private Sub PreTitle_PrintPage_PrintTitles(g As Graphics, DocSize As Size, Scale As Single, Package As String, Sectionx As Integer, FitbTag As String)

        'Config dependent on PACKAGE and SECTION only, not division 
        Dim Verbiages As List(Of StructVerbiage) = VerbiageGetFromCsv(InResourceParams.Division, "", "PreTitle", "", Sectionx, InResourceParams.PaperSize, Scale, InResourceParams.ColorFlag)
        If Verbiages.Count > 0 Then
            For Each Verbiage In Verbiages

                If Verbiage.SubTag = "Image" Then
                    VerbiageImagePrint(g, DocSize, Scale, Verbiage, True)
                Else
                    Dim VerbiagesX As New List(Of StructVerbiage)
                    Dim VerbiagesExpanded As List(Of String)
                    If Verbiage.SubTag = "Title" Then
                        Dim VerbiagejxCfg As List(Of StructVerbiage) = VerbiageGetFromCsv(InResourceParams.Division, Package, TitlesNextResource.ToString & FitbTag, "Title", Sectionx, InResourceParams.PaperSize, Scale, InResourceParams.ColorFlag)
                        VerbiagesX.AddRange(VerbiagejxCfg)
                    Else
                        VerbiagesX.Add(Verbiage)
                    End If
                    VerbiagesExpanded = New List(Of String)
                    VerbiagesExpanded.AddRange(VerbiagesPrint(g, Scale, VerbiagesX, LayoutOffsetX, DocSize.Width, 0))
                    ModRtz.PrintLines(g, VerbiagesExpanded.ToArray, 0)
                End If

            Next
        End If
    End Sub

#End Region

#Region "Helpers"

    ''' <summary>
    ''' Returns the highest Sectionx among the resource's rows for the current paper size and colour
    ''' flag. It returns 0 when there are no rows or none is above 0.
    ''' </summary>
    Private Function AuxPageMaxSection(Division As ModCommon.EnumDivision, Resource As EnumResource) As Integer

        Dim MaxSection As Integer
        Dim Verbiages As List(Of StructVerbiage) = VerbiageGetFromCsv(Division, "", Resource.ToString, "", 0, InResourceParams.PaperSize, 0, InResourceParams.ColorFlag)
        If Verbiages.Count > 0 Then
            For Each Verbiage In Verbiages
                If Verbiage.Sectionx > MaxSection Then
                    MaxSection = Verbiage.Sectionx
                End If
            Next
        End If
        Return MaxSection

    End Function

    ''' <summary>
    ''' Adds up the printed height of a set of markup lines. A line that is exactly a quarter-line
    ''' or half-line tag adds that fraction of the letter height. A line that is empty after
    ''' stripping markup adds nothing, and every other line adds one full line. LineHeight is an
    ''' Integer, so the measured height is rounded first. For example, with height 16, a text line,
    ''' a half-line, a text line and an empty line give 16 + 8 + 16 = 40.
    ''' </summary>
    Private Function CalculateHeight(g As Graphics, Font As Font, Lines As List(Of String)) As Single

        Dim Height As Single
        Dim LineHeight As Integer = ModCommon.MeasureTextHeight(g, "X", Font)
        For Each Line In Lines
            Select Case Line
                Case "├Quarterline┤"
                    Height = Height + (LineHeight / 4)
                Case "├Halfline┤"
                    Height = Height + (LineHeight / 2)
                Case Else
                    Line = ModRtz.RtzStrip(Line)
                    If Not Line = "" Then
                        Height = Height + LineHeight
                    End If
            End Select
        Next
        Return Height

    End Function

#End Region

End Module
