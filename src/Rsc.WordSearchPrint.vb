' Prints word-search pages and supplies helpers for fitting, placing and scaling print content,
' plus a loader that pulls layout text from a CSV dictionary. Each call to WordSearch_PrintPage
' draws one page: the cell grid from WordSearchGrid, then two clue columns through CluesPrint.
' Pages alternate on the shared IStart counter, so even pages are puzzles and odd pages are answer
' keys that reuse the grid built for the page before. VerbiageGetFromCsv filters dictionary rows
' by division, package, tag, subtag and section. VerbiageAssign takes the Option of the first
' matching row.
Imports System.Drawing.Printing
Imports NorvoVex.ModCommon
Imports NorvoVex.ModRtz
Imports NorvoVex.ModPrint
Imports NorvoVex.ModRtfImage
Imports NorvoVex.ModSt
Imports NorvoVex.ModBuild

Partial Module Rsc

#Region "Print Routines"

#Region "Print - WordSearch"
   ''' <summary>
   ''' Draws one page and advances IStart; the print loop calls it until IStart passes IMax. The
   ''' grid pass must run before the clue pass, because it writes each starting cell's number into
   ''' WordSearchGrid and the answer-key clues read that number back.
   ''' </summary>
   Private Sub WordSearch_PrintPage(e As PrintPageEventArgs)
      Dim GridX As Integer
      Dim GridY As Integer
      Dim Cellx As Integer
      Dim CompassArrowChar As Char
      ' Odd page indexes are answer keys. For example, IStart 4 is puzzle page 4 and IStart 5 is
      ' its key, which draws the same grid.
      Dim AnswerKey As Boolean = IsOdd(IStart)
      Dim StringX As String = String.Empty
      With ProgInfo
         Select Case .Id
            Case EnumProgId.Georg
               ' Only puzzle pages rebuild the grid. The answer page after a puzzle page prints
               ' whatever that puzzle page left in WordSearchGrid and WordSearchPt.
               If Not AnswerKey Then
                  ' IStart is even here, so the division is exact: IStart 4 gives Pagex 2.
                  Dim Pagex As Integer = CInt(IStart / 2) 'Pagex is array pointer (0 through n)
                  StringX = RangeDescrip(BlanksRange(Pagex), EnumRefStyle.Full, False, False)
                  Blanks = Blanks_Pop(EnumResource.WordSearch, BlanksRange(Pagex))
                  WordSearch_Process(BlanksRange(Pagex), False)
               End If
            Case Else
               StringX = RangeDescrip(InResourceParams.Range, EnumRefStyle.Full, False, False) & vbLf & InResourceParams.Subtitle.Trim
         End Select
      End With
      PrintHeader(e, ResourceDescrip(EnumResource.WordSearch), StringX, "", -1, e.MarginBounds.Width, 0, True, AnswerKey, False)
      Dim PrintFontLetter As New Font(SettingsFonts(0, EnumSettingsFonts.Forms).Font.Name, 9.0F, FontStyle.Bold)
      Dim PrintFontCellx As New Font(SettingsFonts(0, EnumSettingsFonts.Forms).Font.Name, 5.0F)
      Dim GridPen As New Pen(Color.Black, 0.5)
      Dim PrintY As Integer = CInt(ModRtz.PrintY)
      Dim Yposition As Integer = ModRtz.PrintMarginTop + PrintY
      ' Rows are the outer loop, so start numbers run row by row, left to right. The Y position
      ' grows by 20 before each row, so the first row sits 20 units below the header's end.
      For GridY = 0 To GridYMax
         Yposition += 20
         For GridX = 0 To GridXMax
            Dim Xposition As Integer = ModRtz.PrintMarginLeft + (GridX * 20)
            e.Graphics.DrawRectangle(GridPen, Xposition, Yposition, 20, 20)
            If WordSearchGrid(GridX, GridY).Compass <> EnumCompass.None Then
               ' Only cells with a Compass direction get a number. The counter starts at zero on
               ' each page, so puzzle and key number the same grid identically.
               Cellx += 1
               WordSearchGrid(GridX, GridY).Cellx = Cellx
               If AnswerKey Then
                  e.Graphics.DrawString(Cellx.ToString, PrintFontCellx, Brushes.Black, Xposition, Yposition)
               End If
            End If
            Dim LetterPrint As Char = " "
            If WordSearchGrid(GridX, GridY).Letter <> "" Then
               LetterPrint = CChar(WordSearchGrid(GridX, GridY).Letter)
            Else
               ' Empty cells get a random filler letter on puzzle pages only. On the key they stay
               ' blank, so only the placed answers show. If RandomGet returns 1 to 26, Chr(64 + n)
               ' gives A through Z.
               If Not AnswerKey Then LetterPrint = Chr(64 + RandomGet(1, 26))
            End If
            If LetterPrint <> " " Then
               Dim LetterWidth As Integer = CInt(MeasureTextWidth(e.Graphics, LetterPrint, PrintFontLetter))
               ' Centres the glyph in the 20-unit cell. A letter 8 units wide gets offset 10 - 4 =
               ' 6.
               Dim LetterXOffset As Integer = CInt(10 - LetterWidth / 2)
               Dim LetterHeight As Integer = CInt(MeasureTextHeight(e.Graphics, LetterPrint, PrintFontLetter))
               Dim LetterYOffset As Integer = CInt(10 - LetterHeight / 2)
               e.Graphics.DrawString(LetterPrint, PrintFontLetter, Brushes.Black, Xposition + LetterXOffset, Yposition + LetterYOffset)
            End If
         Next
      Next
      PrintFontLetter.Dispose()
      PrintFontCellx.Dispose()
      GridPen.Dispose()
      ' Leaves a 5-unit gap between the bottom of the grid and the clue columns.
      Yposition += 5
      If WordSearchPt IsNot Nothing Then
         Dim Items As Integer = 0
         If WordSearchPt IsNot Nothing Then Items = WordSearchPt.Length
         Dim Clues(1) As String
         ' Both columns start with the same code, built from the Y position just below the grid.
         Clues(0) = "├Y" & Yposition.ToString & "┤"
         Clues(1) = Clues(0)
         ' Rounds half the item count up, so the first column takes the odd item. 7 items gives
         ' Int(4.4) = 4, and 6 items gives Int(3.9) = 3.
         Dim PtsPerColumn As Integer = Int(Items / 2 + 0.9)
         Dim Column As Integer
         For Column = 0 To 1
            For ItemPerColumn = 0 To PtsPerColumn - 1
               ' Column 0 holds items 0 to PtsPerColumn-1 and column 1 holds the rest. With 7
               ' items, column 1 gets items 4 to 6. Its fourth slot is out of range and receives
               ' only a line break.
               Dim ItemX As Integer = (Column * PtsPerColumn) + ItemPerColumn
               If ItemX <= Items - 1 Then
                  Dim Clue As String = String.Empty
                  If AnswerKey Then
                     ' Picks the character that the Wingdings font switch in the clue text turns
                     ' into an arrow for the word's direction.
                     Select Case WordSearchGrid(WordSearchPt(ItemX).X, WordSearchPt(ItemX).Y).Compass
                        Case EnumCompass.East
                           CompassArrowChar = "à"
                        Case EnumCompass.South
                           CompassArrowChar = "â"
                        Case EnumCompass.West
                           CompassArrowChar = "ß"
                        Case EnumCompass.North
                           CompassArrowChar = "á"
                        Case EnumCompass.NorthEast
                           CompassArrowChar = "ä"
                        Case EnumCompass.SouthEast
                           CompassArrowChar = "æ"
                        Case EnumCompass.SouthWest
                           CompassArrowChar = "å"
                        Case EnumCompass.NorthWest
                           CompassArrowChar = "ã"
                     End Select
                     ' The answer-key line gives the word, the start number assigned in the grid
                     ' pass, and the arrow. The font is switched to Wingdings for the arrow and
                     ' back to Standard straight after.
                     Clue = WordSearchGrid(WordSearchPt(ItemX).X, WordSearchPt(ItemX).Y).Answer & " - start at " & WordSearchGrid(WordSearchPt(ItemX).X, WordSearchPt(ItemX).Y).Cellx & " and go " & RtzFontx(EnumSettingsFonts.Wingdings, 9.0F, 0, 0, 0) & CompassArrowChar & RtzFontx(EnumSettingsFonts.Standard, 9.0F, 0, 0, 0)
                  Else
                     Clue = WordSearchGrid(WordSearchPt(ItemX).X, WordSearchPt(ItemX).Y).Clue
                  End If
                  ' Clue numbers are 1-based and running across both columns. The inline code
                  ' before each clue carries 25, the same value passed as XIndent to CluesPrint,
                  ' which looks for exactly this code.
                  Clues(Column) &= (ItemX + 1).ToString & ".├Li" & 25 & "┤" & Clue
               End If
               Clues(Column) &= vbNewLine
            Next
         Next
         CluesPrint(e, 9.0F, 25, Yposition, Clues(0), Clues(1))
      End If
      IStart += 1
      ' Ends the job once IStart passes IMax. The footer is still printed on this final page.
      e.HasMorePages = IStart <= IMax
      PrintFooter(e, EnumReportsFooter.Permitted, "", EnumSettingsFonts.Standard, e.MarginBounds.Width, e.MarginBounds.Height, True, False)
   End Sub
#End Region

#Region "Print - Word Search Subs"
   ''' <summary>
   ''' Turns a compass direction into a step per axis and computes the last cell of a word. Y grows
   ''' toward South. Only the nonzero axes are written, so the caller must zero XAdd and YAdd first.
   ''' The end is start plus (length - 1) steps: "CAT" East from (3,5) ends at (5,5).
   ''' </summary>
   Private Sub CompassAddEnd(Compass As EnumCompass, Answer As String, Pt As Point, ByRef XAdd As Integer, ByRef YAdd As Integer, ByRef XEnd As Integer, ByRef YEnd As Integer)
      Select Case Compass
         Case EnumCompass.East
            XAdd = 1
         Case EnumCompass.South
            YAdd = 1
         Case EnumCompass.West
            XAdd = -1
         Case EnumCompass.North
            YAdd = -1
         Case EnumCompass.NorthEast
            XAdd = 1
            YAdd = -1
         Case EnumCompass.SouthEast
            XAdd = 1
            YAdd = 1
         Case EnumCompass.SouthWest
            XAdd = -1
            YAdd = 1
         Case EnumCompass.NorthWest
            XAdd = -1
            YAdd = -1
      End Select
      XEnd = Pt.X + (Answer.Length * XAdd) + (XAdd * -1)
      YEnd = Pt.Y + (Answer.Length * YAdd) + (YAdd * -1)
   End Sub
   ''' <summary>
   ''' Prints two clue columns side by side from YStart. The font shrinks by half a point until each
   ''' wrapped column fits between YStart and the footer.
   ''' </summary>
   Private Sub CluesPrint(e As PrintPageEventArgs, FontSizeClues As Single, XIndent As Integer, YStart As Integer, CluesColumn0 As String, CluesColumn1 As String)
      Dim FontSizeCluesx As Single = FontSizeClues
SizeSet:
      Dim CluesFont As New Font(SettingsFonts(0, EnumSettingsFonts.Forms).Font.Name, FontSizeCluesx)
      ' The shared PrintFont is set before the line height is measured and the columns are parsed,
      ' so both use the size being tried.
      PrintFont = CluesFont
      Dim LineHeight As Integer = CInt(PrintFont.GetHeight(e.Graphics))
      ' The number of lines available below YStart after the footer's height is reserved.
      Dim PageLines As Integer = CInt((e.MarginBounds.Height - YStart - PrintFooterHeight) / LineHeight)
      ' Both columns are wrapped to a width of 350. The second column is later placed at X 360, so
      ' the two columns do not overlap.
      Dim ColumnText0() As String = RtzParse(e.Graphics, True, CluesColumn0, 350, 0, 0, False, False)
      Dim ColumnText1() As String = RtzParse(e.Graphics, True, CluesColumn1, 350, 0, 0, False, False)
      Dim ColumnLines0 As Integer = 0
      Dim ColumnLines1 As Integer = 0
      If ColumnText0 IsNot Nothing Then ColumnLines0 = ColumnText0.Length
      If ColumnText1 IsNot Nothing Then ColumnLines1 = ColumnText1.Length
      If ColumnLines0 <= PageLines And ColumnLines1 <= PageLines Then
         Dim ColumnLinesMax As Integer
         If ColumnLines0 > ColumnLines1 Then
            ColumnLinesMax = ColumnLines0
         Else
            ColumnLinesMax = ColumnLines1
         End If
         ' The array has ColumnLinesMax + 1 slots. The loop fills only the first ColumnLinesMax,
         ' which leaves the last slot unset.
         Dim TextCluesNew(ColumnLinesMax) As String
         For Line = 0 To ColumnLinesMax - 1
            If Line <= ColumnLines0 - 1 Then TextCluesNew(Line) &= "├X0┤" & ColumnText0(Line) & RtzFontx(EnumSettingsFonts.Standard, FontSizeCluesx, 0, 0, 0)
            If Line <= ColumnLines1 - 1 Then
               ' Moves the second column's clue indent right by 360 so its wrapped lines align
               ' under that column. Only codes whose value equals XIndent are rewritten.
               If ColumnText1(Line) <> "" Then TextCluesNew(Line) &= "├X360┤" & ColumnText1(Line).Replace("├Li" & XIndent.ToString & "┤", "├Li" & (360 + XIndent).ToString & "┤")
            End If
         Next
         ' Adds the YStart code to the first line so printing begins at YStart.
         TextCluesNew(0) = "├Y" & YStart.ToString & "┤" & TextCluesNew(0)
         PrintLines(e.Graphics, TextCluesNew, 0.0F)
      Else
         CluesFont.Dispose()
         FontSizeCluesx -= 0.5
         ' Retries the whole measurement at the smaller size after disposing the font that did not
         ' fit.
         GoTo SizeSet
      End If
   End Sub
   ''' <summary>
   ''' Returns a horizontal offset that depends on page parity. Even pages shift left and odd pages
   ''' shift right. For example, a Basic even page gives -15 and an odd page gives +5. Paper sizes
   ''' not listed return 0.
   ''' </summary>
   Private Function CalcGutter(InPage As Integer) As Integer
      Dim Gutter As Integer
      Select Case InResourceParams.PaperSize
         Case EnumPaperSize.Letter, EnumPaperSize.Legal
            ' On Letter and Legal paper, the AG organisations use a wider offset of plus or minus
            ' 10. All others use plus or minus 7.
            Select Case ModInfo.Orgcodex
               Case EnumOrgcodex.AG, EnumOrgcodex.AG_Michigan
                  If IsEven(InPage) Then
                     Gutter = -10
                  Else
                     Gutter = +10
                  End If
               Case Else
                  If IsEven(InPage) Then
                     Gutter = -7
                  Else
                     Gutter = 7
                  End If
            End Select
         Case EnumPaperSize.DELUXE_VIRTUAL, EnumPaperSize.DELUXE
            If IsEven(InPage) Then
               Gutter = -5
            Else
               Gutter = +5
            End If
         Case EnumPaperSize.BASIC_VIRTUAL, EnumPaperSize.BASIC, EnumPaperSize.Stapled
            If IsEven(InPage) Then
               Gutter = -15
            Else
               Gutter = +5
            End If
         Case EnumPaperSize.HORZ_VIRTUAL, EnumPaperSize.HORZ
            If IsEven(InPage) Then
               Gutter = -10
            Else
               Gutter = +10
            End If
      End Select
      Return Gutter
   End Function
   ''' <summary>
   ''' Maps a paper size to a layout scale. The deluxe-image size takes ModPrint.ImageFactor, and
   ''' sizes not listed, such as Legal, return 0.
   ''' </summary>
   Private Function CalcScale(PaperSize As EnumPaperSize) As Single
      Dim Scale As Single
      Select Case PaperSize
         Case EnumPaperSize.Letter
            Scale = 1.29
         Case EnumPaperSize.HORZ_VIRTUAL, EnumPaperSize.HORZ, EnumPaperSize.DELUXE_VIRTUAL, EnumPaperSize.DELUXE
            Scale = 1
         Case EnumPaperSize.BASIC_VIRTUAL, EnumPaperSize.BASIC, EnumPaperSize.Stapled
            Scale = 0.8
         Case EnumPaperSize.DELUXE_IMAGE
            Scale = ModPrint.ImageFactor
      End Select
      Return Scale
   End Function
   ''' <summary>
   ''' Returns 1 unless one of the three organisation cases applies. AG gets 1.25 only in the AG_XP5
   ''' division, and FM gets 1.1 only on deluxe paper.
   ''' </summary>
   Private Function CalcFactor() As Single
      Dim Factor As Single = 1
      Select Case ModInfo.Orgcodex
         Case EnumOrgcodex.BBB
            Factor = 1.2
         Case EnumOrgcodex.AG
            Select Case InResourceParams.Division
               Case EnumDivision.AG_XP5
                  Factor = 1.25
            End Select
         Case EnumOrgcodex.FM
            Select Case InResourceParams.PaperSize
               Case EnumPaperSize.DELUXE_VIRTUAL, EnumPaperSize.DELUXE
                  Factor = 1.1
            End Select
      End Select
      Return Factor
   End Function
   ''' <summary>
   ''' Finds the largest size, stepping down by 0.5 from Fontsize, at which Arg measures no wider
   ''' than Width. For example, 12 is tried, then 11.5, and so on. The starting size is returned
   ''' unchanged if it already fits.
   ''' </summary>
   Private Function FindFontsize(e As PrintPageEventArgs, Arg As String, Fontx As EnumSettingsFonts, Fontsize As Single, Bold As Boolean, Italic As Boolean, Width As Single) As Single
      Dim Fontsizex As Single = Fontsize
      Dim Style As FontStyle = FontStyle.Regular
      If Bold Then Style = Style Or FontStyle.Bold
      If Italic Then Style = Style Or FontStyle.Italic
SizeSet:
      Dim FontMeasure As New Font(SettingsFonts(0, Fontx).Font.Name, Fontsizex, Style)
      Dim ArgWidth As Single = MeasureTextWidth(e.Graphics, Arg, FontMeasure)
      FontMeasure.Dispose()
      If ArgWidth > Width Then
         Fontsizex -= 0.5
         GoTo SizeSet
      End If
      Return Fontsizex
   End Function
#End Region

#End Region

#Region "Verbiage"
   ''' <summary>
   ''' Reads the organisation's verbiage CSV and returns the rows matching the targets. The first
   ''' row supplies column names, and each later row is mapped field by field through those names,
   ''' so column order matters: Fontsize must come before the text columns, and Align before
   ''' LetterOffset.
   ''' </summary>
   Public Function VerbiageGetFromCsv(TargetDivision As EnumDivision, TargetPackage As String, TargetTag As String, TargetSubTag As String, TargetSectionx As Integer, PaperSize As EnumPaperSize, Scale As Single, ColorFlag As Boolean) As List(Of StructVerbiage)
      Dim Verbiages As New List(Of StructVerbiage)
      Dim PackageCurrent As String = String.Empty
      Dim TagCurrent As String = String.Empty
      Dim Headers() As String = Nothing
      Dim Rows As List(Of String()) = FileReadCSV(PathProgFilesInput & "\Verbiage Dictionary " & ModInfo.Orgcodex.ToString & ".csv", False)
      For Each Fields As String() In Rows
         If Headers Is Nothing Then
            ReDim Headers(Fields.GetUpperBound(0))
            For Field = 0 To Fields.Length - 1
               Headers(Field) = Fields(Field)
            Next
         Else
            Dim Verbiage As New StructVerbiage
            ' Each row starts with two tab stops, two texts, the Standard font and size 10. These
            ' defaults stand when a column is missing or blank.
            Verbiage.Tabxs = New Integer(1) {}
            Verbiage.Texts = New String(1) {}
            Verbiage.Fontx = EnumSettingsFonts.Standard
            Verbiage.FontSize = 10.0F
            For Field = 0 To Fields.Length - 1
               Select Case Headers(Field)
                  Case "Division"
                     Verbiage.Division = DivisionFromString(Fields(Field))
                  Case "Package"
                     Verbiage.Package = Fields(Field)
                  Case "Tag"
                     Verbiage.Tag = Fields(Field)
                  Case "SubTag"
                     Verbiage.SubTag = Fields(Field)
                  Case StudyTextLayoutTagSectionx
                     Verbiage.Sectionx = CInt(Val(Fields(Field)))
                  Case "Option"
                     Verbiage.[Option] = Fields(Field)
                  Case "Heading"
                     Verbiage.Heading = Fields(Field)
                  Case "Fontname"
                     Verbiage.Fontname = Fields(Field)
                     If Verbiage.Fontname <> "" Then
                        ' An unmatched font name leaves the Standard default in place.
                        For Each FontxTest As EnumSettingsFonts In [Enum].GetValues(GetType(EnumSettingsFonts))
                           If FontxTest.ToString = Verbiage.Fontname Then Verbiage.Fontx = FontxTest
                        Next
                     End If
                  Case "Fontsize"
                     ' The size is scaled before rounding, so 10 at Scale 0.8 gives
                     ' FontsizeRound(8).
                     Verbiage.FontSize = FontsizeRound(CSng(Val(Fields(Field)) * Scale))
                  Case "Bold"
                     Verbiage.FontBold = Fields(Field) = "Y"
                  Case "Italic"
                     Verbiage.FontItalic = Fields(Field) = "Y"
                  Case "PageTarget"
                     Verbiage.PageTarget = CInt(Val(Fields(Field)))
                  Case "Price"
                     Verbiage.Price = CSng(Val(Fields(Field)))
                  Case "Align"
                     For Each AlignTest As EnumAlign In [Enum].GetValues(GetType(EnumAlign))
                        If Fields(Field) = AlignTest.ToString Then
                           Verbiage.Align = AlignTest
                           Exit For
                        End If
                     Next
                  Case "LetterOffset"
                     ' Seeds both tab stops only for right-aligned rows on Letter paper. Tabx1 and
                     ' Tabx2 then add their scaled values on top: offset 20 plus Tabx1 10 at scale
                     ' 0.8 gives 28.
                     If PaperSize = EnumPaperSize.Letter And Verbiage.Align = EnumAlign.Right Then
                        Verbiage.Tabxs(0) = CInt(Val(Fields(Field)))
                        Verbiage.Tabxs(1) = CInt(Val(Fields(Field)))
                     End If
                  Case "Tabx1"
                     Verbiage.Tabxs(0) = CInt(Verbiage.Tabxs(0) + Val(Fields(Field)) * Scale)
                  Case "Tabx2"
                     Verbiage.Tabxs(1) = CInt(Verbiage.Tabxs(1) + Val(Fields(Field)) * Scale)
                  Case "SkipLines"
                     Verbiage.SkipLines = CSng(Val(Fields(Field)))
                  Case "YstartVert"
                     Verbiage.YstartVert = CSng(Val(Fields(Field)) * Scale)
                  Case "YstartHorz"
                     Verbiage.YstartHorz = CSng(Val(Fields(Field)) * Scale)
                  Case "ResizeFactor"
                     Verbiage.ResizeFactor = CSng(Val(Fields(Field)))
                  Case StudyTextLayoutTagText
                     ' Uses the font size parsed so far for this row, which is why Fontsize must
                     ' precede this column.
                     Verbiage.Texts(0) = VerbiageGetFromCsv_Replace(Fields(Field), Verbiage.FontSize, ColorFlag)
                  Case "Text2"
                     Verbiage.Texts(1) = VerbiageGetFromCsv_Replace(Fields(Field), Verbiage.FontSize, ColorFlag)
               End Select
            Next
            ' Rows with no key fields are skipped entirely. Key rows update the tag and package
            ' that later rows inherit when they leave these fields blank.
            If Verbiage.Package <> "" Or Verbiage.Tag <> "" Or Verbiage.SubTag <> "" Or Verbiage.Sectionx > 0 Then
               ' A new tag clears the inherited package, so a package set under one tag does not
               ' leak into the next.
               If Verbiage.Tag <> "" Then
                  TagCurrent = Verbiage.Tag
                  PackageCurrent = ""
               End If
               If Verbiage.Package <> "" Then PackageCurrent = Verbiage.Package
               ' A blank division or blank inherited package acts as a wildcard. Likewise an empty
               ' target subtag or a target section of 0 accepts any row. The tag must always match
               ' exactly.
               If Verbiage.Division = EnumDivision.None Or TargetDivision = Verbiage.Division Then
                  If PackageCurrent = "" Or PackageCurrent = TargetPackage Then
                     If TagCurrent = TargetTag Then
                        If TargetSubTag = "" Or TargetSubTag = Verbiage.SubTag Then
                           If TargetSectionx = 0 Or TargetSectionx = Verbiage.Sectionx Then Verbiages.Add(Verbiage)
                        End If
                     End If
                  End If
               End If
            End If
         End If
      Next
      Return Verbiages
   End Function
   ''' <summary>
   ''' Returns the Option of the first matched row, or an empty string when the list is empty.
   ''' </summary>
   Public Function VerbiageAssign(Args As List(Of StructVerbiage)) As String
      Dim Verbiage As String = String.Empty
      If Args.Count > 0 Then Verbiage = Args(0).[Option]
      Return Verbiage
   End Function
#End Region

End Module
