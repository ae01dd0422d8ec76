Partial Module Rsc

#Region "Declarations"

    'Backup copy of all possible parameters that can be set for a resource.  
    'When a resource is run, all parameters from this low level data structure are copied into the application level data structure,
    'InResourceParams (also defined in Public.vb) and whatever values have been selected in the GUI are placed in here.

#Region "Print Image"

#End Region

#Region "Print Blanks (General)"

#End Region

#Region "Print Crosswords"

#End Region

#Region "Discussion Questions"

#End Region

#Region "Endnotes"

#End Region

#End Region

#Region "Methods"

    Private Sub Crosswords_Process(ByVal Range As StructRange, ByVal RaiseErrorFlag As Boolean)

        'Purpose: Create crossword and WORD search grids.

        'Algorithm applies to both BLANKS and IncludeFlag WORD Search & interspersed WORD Search.

        'Each answer is examined to determine if it can be added to an existing word without violating any 'write' rules
        'If answer can not be added to clue words there it is checked for addition at other intercept locations until
        'it either can be written or exhausts all intercepts and is then assigned to next word. 

        If Blanks Is Nothing = True Then
            ' With no Blanks there is nothing to place, so the grid and point list are cleared.
            CrosswordsPt = Nothing
            CrosswordsPtMax = 0
            ReDim CrosswordsGrid(GridXMax, GridYMax)
            Return
        End If

        CrosswordsPt = Nothing
        CrosswordsPtMax = 0
        ' Placed answers are kept between "~" separators.
        GridUsedWords = "~"
        ReDim CrosswordsGrid(GridXMax, GridYMax)

        Dim iX As Integer
        Dim iY As Integer

        For iX = 0 To GridXMax - 1
            For iY = 0 To GridYMax - 1
                ' Clues is indexed by the EnumCompass value; the page print lists index 1 under
                ' ACROSS and index 2 under DOWN.
                CrosswordsGrid(iX, iY).Clues = New String(4) {}
            Next
        Next

        Dim i As Integer
        Dim CompassToggle As Boolean 'Toggles between placing word over or across

        Dim Compass As EnumCompass

        Compass = CType(RandomGet(1, 2), EnumCompass)

        Dim XStart As Integer
        Dim YStart As Integer

        Select Case Compass
            Case EnumCompass.East
                YStart = 12
                ' Centres the first answer on column 17 (row 12 when South). CInt rounds halves to
                ' even, so a 5-letter answer gives 17 - 2.5 = 14.5, which becomes 14.
                XStart = CInt(17.0 - (Blanks(0).Qa(0).Answer.Length / 2))
                Call Crosswords_GridAssign(Compass, New Point(XStart, YStart), 0, 1, 0)

            Case EnumCompass.South
                YStart = CInt(12.0 - (Blanks(0).Qa(0).Answer.Length / 2))
                XStart = 17
                Call Crosswords_GridAssign(Compass, New Point(XStart, YStart), 0, 0, 1)

        End Select

        ' Each pass places at most one answer, scanning all unused Blanks. The first answer is
        ' already placed, so at most BlanksMax - 1 passes are needed.
        For i = 1 To BlanksMax - 1

            Call UpdateProgress(True, i, BlanksMax, "Found: " & BlanksAssigned.ToString)

            Dim Written As Boolean = False
            Dim i2 As Integer

            'Test over, then across 

            For i2 = 0 To Blanks.GetUpperBound(0)

                If Blanks(i2).Used = True Then
                    Continue For ' Already been assigned to grid

                End If

                ' With UniqueAnswers off, an answer may be placed more than once. The answer is
                ' matched together with its "~" separators, so only an identical earlier placed
                ' answer counts as used.
                If InResourceParams.UniqueAnswers = False Or GridUsedWords.IndexOf("~" & Blanks(i2).Qa(0).Answer & "~") = -1 Then

                    ' Check marks letter positions already tried, so RandomGetUsed returns each
                    ' index once, giving a random order over all letters.
                    Dim Check(0 To Blanks(i2).Qa(0).Answer.Length - 1) As Boolean ' Flags previously Check characters to avoid repeating

                    Dim iO As Integer
                    Dim iRandomGet As Integer

                    For iO = 0 To Blanks(i2).Qa(0).Answer.Length - 1
                        iRandomGet = RandomGetUsed(0, Blanks(i2).Qa(0).Answer.Length - 1, Check)
                        Dim ThisChar As Char = Blanks(i2).Qa(0).Answer.Substring(iRandomGet, 1) 'randomly select a character in the word and look for a match, try all letters in a complet random sequence

                        For Each P As Point In CrosswordsPt
                            If P.X >= 0 And P.Y >= 0 And CrosswordsGrid(P.X, P.Y).Letter = ThisChar Then
                                Dim iX2 As Integer
                                ' CompassToggle is not reset between candidates, so the direction
                                ' tried first alternates from one attempt to the next.
                                For iX2 = 0 To 1 'Switch compass on each loop
                                    CompassToggle = Not CompassToggle
                                    If CompassToggle = True Then ' Toggle compass between SOUTH and EAST
                                        ' The start is moved back by iRandomGet so that letter
                                        ' iRandomGet of the answer lands on P. A match at index 3
                                        ' with P = (10, 5) tries South from (10, 2).
                                        If Crosswords_GridCheck(EnumCompass.South, New Point(P.X, P.Y - iRandomGet), P, i2) = True Then

                                            Written = True
                                            Exit For

                                        End If

                                    Else
                                        If Crosswords_GridCheck(EnumCompass.East, New Point(P.X - iRandomGet, P.Y), P, i2) = True Then

                                            Written = True
                                            Exit For

                                        End If

                                    End If


                                Next

                                If Written = True Then
                                    P.X = -1
                                    P.Y = -1
                                    Exit For

                                End If

                            End If

                        Next

                        If Written = True Then
                            Exit For

                        End If

                    Next

                    If Written = True Then
                        Exit For

                    End If

                End If

            Next

            ' A pass that places nothing ends the build, and the remaining Blanks stay unused.
            If Written = False Then
                Exit For

            End If

        Next

        Call UpdateProgress(True, 0, 0, "")

    End Sub
    Private Function Crosswords_GridCheck(ByVal Compass As EnumCompass, ByVal Pt As Point, ByVal HotPt As Point, ByVal S As Integer) As Boolean

        Dim ReturnFlag As Boolean
        Dim XAdd As Integer
        Dim YAdd As Integer
        Dim XC As Integer
        Dim YC As Integer
        Dim XC_End As Integer
        Dim YC_End As Integer

        CompassAddEnd(Compass, Blanks(S).Qa(0).Answer, Pt, XAdd, YAdd, XC_End, YC_End)

        'Check is made against list of first letters of all words to determine if it will cause an error (join with another word)
        If Pt.X >= 0 And XC_End <= GridXMax - 1 And XC_End >= 0 And Pt.Y >= 0 And YC_End <= GridYMax - 1 And YC_End >= 0 Then

            ' The start cell must not already begin a word in the same direction.
            If CrosswordsGrid(Pt.X, Pt.Y).Clues(Compass) = "" Then 'Headed another way already

                Dim Check As Boolean = False

                Select Case Compass

                    Case EnumCompass.East
                        ' Off-grid cells count as not white, so the cells just before and after a
                        ' word must be on the grid and empty. A word therefore never starts in row
                        ' or column 0 nor ends in the last placeable one.
                        Check = Crosswords_GridCheckWhite(Pt.X - 1, Pt.Y) And Crosswords_GridCheckWhite(XC_End + 1, Pt.Y)

                    Case EnumCompass.South
                        Check = Crosswords_GridCheckWhite(Pt.X, Pt.Y - 1) And Crosswords_GridCheckWhite(Pt.X, YC_End + 1)

                End Select

                If Check = True Then

                    ReturnFlag = True

                    XC = Pt.X
                    YC = Pt.Y

                    Dim AnswerChar As Char

                    For Each AnswerChar In Blanks(S).Qa(0).Answer

                        ' The crossing cell already holds the matching letter and its side
                        ' neighbours belong to the crossed word, so it is exempt from both tests.
                        If New Point(XC, YC) <> HotPt Then

                            ' Every other cell must be empty or already hold the same letter. The
                            ' two cells beside it, across the word's direction, must be empty, so
                            ' the new word never lies alongside another.
                            If CrosswordsGrid(XC, YC).Letter = "" Or CrosswordsGrid(XC, YC).Letter = AnswerChar Then

                                Select Case Compass

                                    Case EnumCompass.East
                                        If Crosswords_GridCheckWhite(XC, Pt.Y - 1) = False _
                                        Or Crosswords_GridCheckWhite(XC, Pt.Y + 1) = False Then

                                            ReturnFlag = False
                                            Exit For

                                        End If

                                    Case EnumCompass.South
                                        If Crosswords_GridCheckWhite(Pt.X - 1, YC) = False _
                                        Or Crosswords_GridCheckWhite(Pt.X + 1, YC) = False Then

                                            ReturnFlag = False
                                            Exit For

                                        End If

                                End Select

                            Else
                                ReturnFlag = False
                                Exit For

                            End If

                        End If

                        XC += XAdd
                        YC += YAdd

                    Next

                    If ReturnFlag = True Then
                        ' Nothing is written unless every cell passed.
                        Call Crosswords_GridAssign(Compass, Pt, S, XAdd, YAdd)

                    End If

                End If

            End If

        End If

        Return ReturnFlag

    End Function
    Private Function Crosswords_GridCheckWhite(ByVal x As Integer, ByVal y As Integer)

        'Checks if grid <x,y> is 1) within grid 2) Set to white

        Dim ReturnFlag As Boolean

        ' Returns False outside the placeable area as well as on a lettered cell.
        If x >= 0 And x <= GridXMax - 1 And y >= 0 And y <= GridYMax - 1 Then
            If CrosswordsGrid(x, y).Letter = "" Then
                ReturnFlag = True

            End If
        End If

        Return ReturnFlag

    End Function
    Private Sub Crosswords_GridAssign(ByVal Compass As EnumCompass, ByVal Pt As Point, ByVal s As Integer, ByVal XAdd As Integer, ByVal YAdd As Integer)

        'Accepts proven answer and adds to grid location
        Dim XC As Integer
        Dim YC As Integer

        With CrosswordsGrid(Pt.X, Pt.Y)
            .Start = True
            .Clues(Compass) = Blanks(s).Qa(0).Question
        End With

        XC = Pt.X
        YC = Pt.Y

        Dim AnswerChar As Char
        For Each AnswerChar In Blanks(s).Qa(0).Answer

            CrosswordsGrid(XC, YC).Letter = AnswerChar

            ' Each word through a crossing cell appends it again, so CrosswordsPt can hold the
            ' same point more than once.
            ReDim Preserve CrosswordsPt(CrosswordsPtMax)
            With CrosswordsPt(CrosswordsPtMax)
                .X = XC
                .Y = YC

            End With

            CrosswordsPtMax += 1

            XC += XAdd
            YC += YAdd

        Next

        GridUsedWords &= Blanks(s).Qa(0).Answer & "~"
        Blanks(s).Used = True
        BlanksAssigned += 1

    End Sub
    Private Sub Crosswords_Printpage(ByVal e As System.Drawing.Printing.PrintPageEventArgs)

        'n              used to temporarily hold grid assigment number 
        'FooterText     Default is Reference range, BLANK 2 override, BLANK 1 and 2 override
        'Color          Grid background
        'f              Default font
        'fNumber        1/2 default font, used for assignment numbers

        Dim n As Integer
        Dim FooterText As String = String.Empty
        Dim BackColor As Color
        Dim f As Font
        Dim fNumber As Font

        Dim TextAcross As String
        Dim TextDown As String

        Dim YEndClues As Integer 'Y position after ACROSS and DOWN clues are printed

        Dim X As Integer
        Dim Y As Integer
        Dim iY As Integer

        ' On Pririlor each range takes two passes. An even IStart builds the grid for
        ' BlanksRange(IStart / 2) and prints it empty. The following odd IStart reuses that same
        ' grid and draws the letters as the answer page, so IStart 4 and 5 both show range 2.
        Dim Odd As Boolean = IsOdd(IStart)

        Select Case ProgInfo.Id

            Case EnumProgId.Pririlor
                Dim BlanksStart As Integer
                If Odd = False Then
                    BlanksStart = CInt(IStart / 2)
                    FooterText = RangeDescrip(BlanksRange(BlanksStart), EnumRefStyle.Full, False, False)

                    'Make assignments to GRID and WORD BANK

                    Blanks = Blanks_Pop(EnumResource.Crosswords, BlanksRange(BlanksStart))
                    Call Crosswords_Process(BlanksRange(BlanksStart), False)

                End If

            Case Else
                FooterText = RangeDescrip(InResourceParams.Range, EnumRefStyle.Full, False, False) & vbLf & InResourceParams.Subtitle.Trim

        End Select

        'Header
        PrintHeader(e, ResourceDescrip(EnumResource.Crosswords), FooterText, "", -1, e.MarginBounds.Width, 0, True, Odd, False)

        BackColor = Color.WhiteSmoke
        f = New Font(SettingsFonts(0, CInt(EnumSettingsFonts.ScriptureReference)).Font.Name, 9, FontStyle.Bold)
        fNumber = New Font(SettingsFonts(0, CInt(EnumSettingsFonts.ScriptureReference)).Font.Name, 5)
        Dim CellBrush As New SolidBrush(BackColor)
        Dim CellPen As New Pen(Color.Black, 0.5)
        Dim TextBrush As New SolidBrush(Color.Black)

        TextAcross = "├\ul1┤├\b1┤ACROSS├\b0┤├\ul0┤"
        TextDown = "├\ul1┤├\b1┤DOWN├\b0┤├\ul0┤"

        YEndClues = CInt(PrintY)

        ' Starts 20 above the print position because the first lettered row adds 20 before
        ' drawing.
        Y = PrintMarginTop + YEndClues - 20

        ' Y advances only on the first letter in a row, so rows holding no letter take no vertical
        ' space. Cells are 20 units square.
        For iY = 0 To GridYMax

            Dim bStart As Boolean = False

            For X = 0 To GridXMax

                Dim PX As Integer = PrintMarginLeft + (X * 20)

                If CrosswordsGrid(X, iY).Letter <> "" Then
                    If bStart = False Then
                        bStart = True
                        Y += 20

                    End If

                    e.Graphics.FillRectangle(CellBrush, PX, Y, 20, 20)
                    e.Graphics.DrawRectangle(CellPen, PX, Y, 20, 20)

                    If CrosswordsGrid(X, iY).Start = True Then
                        ' Numbers go to start cells in row-major order. A cell starting both an
                        ' across and a down word gets one number shared by both lists.
                        n = n + 1
                        e.Graphics.DrawString(n.ToString, fNumber, TextBrush, PX, Y)

                        For i As Integer = 1 To 4

                            'Build list of clues for vertical and horizontal
                            If CrosswordsGrid(X, iY).Clues(i) <> "" Then

                                Select Case i
                                    Case EnumCompass.East
                                        TextAcross &= vbLf & n.ToString & "├Li" & 25 & "┤" & CrosswordsGrid(X, iY).Clues(i)
                                    Case EnumCompass.South
                                        TextDown &= vbLf & n.ToString & "├Li" & 25 & "┤" & CrosswordsGrid(X, iY).Clues(i)

                                End Select

                            End If

                        Next

                    End If

                    Dim XIndent As Integer = CInt(MeasureTextWidth(e.Graphics, CrosswordsGrid(X, iY).Letter, f))

                    ' 10 is half the 20-unit cell, so a letter 8 wide is drawn 6 in from the left
                    ' edge.
                    Dim XAdd As Integer = CInt((5 * 2) - (XIndent / 2)) 'Use 10 to better center letter

                    Dim YIndent As Integer = CInt(MeasureTextHeight(e.Graphics, CrosswordsGrid(X, iY).Letter, f))

                    Dim YAdd As Integer = CInt((5 * 2) - (YIndent / 2)) 'Use 10 to better center letter

                    If Odd = True Then
                        e.Graphics.DrawString(CrosswordsGrid(X, iY).Letter, f, TextBrush, PX + XAdd, Y + YAdd)

                    End If

                End If

            Next

        Next

        'Clues

        Y += 5

        CluesPrint(e, 9, 25, Y, TextAcross, TextDown)

        CellBrush.Dispose()
        CellPen.Dispose()
        TextBrush.Dispose()
        f.Dispose()
        fNumber.Dispose()

        'Increment counter (Always before reaching last end of page!)

        IStart += 1

        'Footer
        PrintFooter(e, ModListViewExReport.EnumReportsFooter.Permitted, "", EnumSettingsFonts.Standard, e.MarginBounds.Width, e.MarginBounds.Height, True, False)

        ' Uses IStart after the increment above, so the page for IMax is still printed.
        e.HasMorePages = IStart <= IMax

    End Sub
    Private Sub Discussion_Init(ByVal TempConfig As EnumDiscussionConfig)

        DiscussionConfig = TempConfig

        Discussion = DiscussionDbread(InResourceParams.Range)

        If Discussion IsNot Nothing Then
            ' When no questions are read, IMax keeps its previous value.
            IMax = Discussion.GetUpperBound(0)

        End If

    End Sub
    Private Sub Discussion_PrintPage(ByVal e As System.Drawing.Printing.PrintPageEventArgs)

        Dim FontSize As Single

        ' After the last entry on Pririlor, this page is a filler with an empty subtitle, so the
        ' next book title starts on the following page.
        If IStart > IMax And ProgInfo.Id = EnumProgId.Pririlor Then

            'Print a filler page so that first book title will appear on subsequent page
            FillerPageFlag = True
            InResourceParams.Subtitle = ""

        ElseIf ProgInfo.Id = EnumProgId.Pririlor Then
            ' The subtitle is the book of the first question printed on this page.
            InResourceParams.Subtitle = TextData.Books(RefxBookx(Discussion(IStart).Refx, False)).Full

        End If

        PrintHeader(e, ResourceDescrip(EnumResource.Discussion), InResourceParams.Subtitle, "", PageCount, e.MarginBounds.Width, 0, True, False, FillerPageFlag)

        Select Case InResourceParams.PaperSize
            Case EnumPaperSize.Letter
                FontSize = 10
            Case EnumPaperSize.DELUXE, EnumPaperSize.Stapled, EnumPaperSize.BASIC, EnumPaperSize.BASIC_VIRTUAL

            Case EnumPaperSize.DELUXE_VIRTUAL
                FontSize = 9.5

        End Select

        Dim BookPrev As Integer
        Dim LineIndentAuto As Integer

        If FillerPageFlag = False Then

            ' The indent is 65 units at size 10, scaled by font size; size 9.5 gives 61.75,
            ' rounded to 62.
            LineIndentAuto = CInt(65 * (FontSize / 10))

            For i3 As Integer = IStart To IMax
                UpdateProgress(True, i3, IMax, "")

                If ControlBreak(RefxBookx(Discussion(i3).Refx, False), i3, IStart, BookPrev, e) = True Then
                    Exit For

                End If

                Dim Text As String = ""

                Text = "├X0┤" & RtzFontx(EnumSettingsFonts.Text, FontSize, 0, 0, 0) & RefxFormat(Discussion(i3).Refx, 0, EnumRefStyle.Mini) & "├Li" & LineIndentAuto.ToString & "┤├\b1┤" & Discussion(i3).Question & "├\b0┤"

                If DiscussionConfig = EnumDiscussionConfig.QA Then
                    'Options include answer or answer only.  Answer only requires page to be stapled or bound with extra blank pages, therefore with this option (third) answers are added.
                    Text &= vbLf & "├Li" & LineIndentAuto.ToString & "┤" & Discussion(i3).Answer

                End If

                Text &= "├Halfline┤"

                Dim LineArray() As String = RtzParse(e.Graphics, True, Text, e.MarginBounds.Width, 0, 0, False, False)

                Dim LineHeight As Integer = CInt(PrintFont.GetHeight(e.Graphics))
                Dim Addheight As Integer = LineArray.Length * LineHeight

                ' An entry that would run into the footer area is not printed. IStart points at it
                ' so the next page begins with it.
                If Addheight + PrintY > e.MarginBounds.Height - PrintFooterHeight - PrintFooterGap Then
                    IStart = i3
                    e.HasMorePages = True
                    Exit For

                End If

                Call PrintLines(e.Graphics, LineArray, 0)

            Next

            ' HasMorePages still False here means no page break was requested. IStart is moved
            ' past IMax so the list counts as finished.
            If e.HasMorePages = False Then
                IStart = IMax + 1

            End If

        End If

        If IStart > IMax Then

            ' An odd page count with MakePageCountEvenFlag asks for one more page, which the
            ' filler branch at the top then prints.
            If IsOdd(PageCount) = True And InResourceParams.MakePageCountEvenFlag = True Then
                If ProgInfo.Id = EnumProgId.Pririlor Then
                    e.HasMorePages = True

                End If

            End If

        End If

        PrintFooter(e, ModListViewExReport.EnumReportsFooter.Permitted, "", EnumSettingsFonts.Standard, e.MarginBounds.Width, e.MarginBounds.Height, True, False)

        SampleCheck(e, PageCount, 1)

    End Sub
    Private Sub Endnotes_Init(ByVal TempConfig As EnumEndnotesConfig)

        'Purpose:  Creates Intermediate Store Endnotes from an  Array
        'Sort order is by column

        EndnotesConfig = TempConfig

        'The building and storage of a line is done using an intermediate array of structures

        Dim ColumnHeight As Integer

        Select Case InResourceParams.PaperSize

            Case EnumPaperSize.DELUXE_VIRTUAL, EnumPaperSize.DELUXE
                ResourceFontsize = 7 : ResourceColWidth = 215 : ColumnHeight = 725 ' Scaled print size

            Case EnumPaperSize.BASIC_VIRTUAL, EnumPaperSize.BASIC, EnumPaperSize.Stapled
                'Column width of 150 allows the Endnote to appear in a narrower width thereby reducing the required column width (reduce DASH dot distance)
                ResourceFontsize = 7 : ResourceColWidth = 150 : ColumnHeight = 630 ' Scaled print size

            Case EnumPaperSize.Letter
                ResourceFontsize = 9 : ResourceColWidth = 350 : ColumnHeight = 975   ' Normal print size

        End Select

        'Gap allowance required for SUB1 (where Endnote reference is printed)
        ResourceColSub1Width = CInt((ResourceColWidth * 0.7))

        Dim TempFont As New Font(SettingsFonts(0, EnumSettingsFonts.Standard).Font.Name, ResourceFontsize)
        Dim LineHeight As Integer = TempFont.Height

        ' The column holds ColumnHeight / LineHeight rows. For example, a 12-unit line on Letter
        ' gives CInt(975 / 12) = 81 rows.
        ResourceRowMax = CInt(ColumnHeight / LineHeight)

        'Add Literal elements to controls calculated width
        'One time calculation per resource

        Dim TempDocPrint As New System.Drawing.Printing.PrintDocument
        ' Lines are wrapped with printer measurement graphics so the widths match the printed
        ' output.
        Dim TempGraphics As System.Drawing.Graphics = TempDocPrint.PrinterSettings.CreateMeasurementGraphics

        PrintFont = TempFont

        'TempRtzList is an intermediate array holding what will be printed in endnotes
        Dim TempRtzList As New List(Of StructEntry)

        Dim ThisRefx As Integer

        'Is saved with the reference and the Tag
        Dim TextSplit() As String
        For Each T As String In TextSyncGetFromLocal_Footnotes(InResourceParams.TextInputs(0), False)
            ' Each record must split into reference, tag and text; fewer than three "~" parts
            ' throws an index error.
            TextSplit = T.Split(CType("~", Char))

            ThisRefx = RefRefx(TextSplit(0))

            Dim Private_Tag As String = TextSplit(1)
            Dim Private_Text As String = TextSplit(2)

            'Add only references who's chapters are stored in the ranges being processed
            If RangeRefxIn(InResourceParams.Range, ThisRefx, False, False) = True Then

                'All text goes in this variable and is parsed prior to being moved to BUFFER.PARAGRAPH(i)

                Dim LineMax As Integer
                Dim LineCount As Integer

                ' Text is wrapped to ResourceColSub1Width, 70% of the column width: 245 on Letter,
                ' 105 on the BASIC sizes.
                Dim TextLine() As String = RtzParse(TempGraphics, True, Private_Text, ResourceColSub1Width, 0, 0, False, False)
                LineMax = TextLine.Length - 1

                For LineCount = 0 To LineMax

                    Dim TempEntry As New StructEntry

                    'Extra line spacing between new entries
                    TempEntry.Text = TextLine(LineCount) 'Use same two variables for printing reference and tag, saves parsing later. 

                    ' Only the first line of an entry carries reference and tag. Continuation
                    ' lines leave them empty, and the print page then skips the reference and dot
                    ' leader.
                    If LineCount = 0 Then
                        'Assign the Paragraph variable to create display sort comparison
                        TempEntry.DisplayRefs = TextData.Verses(ThisRefx).Ref
                        TempEntry.DisplayTag = Private_Tag

                    End If

                    TempRtzList.Add(TempEntry)

                Next

            End If

        Next

        'Create an array that contains all entries that will be printed 

        TempGraphics.Dispose()
        TempDocPrint.Dispose()

        Dim iLayoutCol As Integer
        Dim iLayoutRow As Integer ' Tracks the last "row" entry (1 line of data) to be entered into the array
        Dim iLayoutColRow As Integer

        Dim TempHold() As String = Nothing
        Dim Text As String

        For Each TempEntry As StructEntry In TempRtzList

            'Sort DISPLAY
            If iLayoutRow = 0 And iLayoutColRow = 0 Then
                ReDim Preserve TempHold(((iLayoutCol + 1) * ResourceRowMax) + iLayoutRow - 1)

            End If

            'Initiate string array with no delimiters
            Text = TempEntry.DisplayRefs & "~[" & TempEntry.DisplayTag & "]~" & TempEntry.Text

            ' The print page splits a slot on "|" and prints part 0 at ColX(0) and part 1 at
            ' ColX(1), so a slot holds at most two parts.
            StringAddDelim(TempHold((iLayoutCol * ResourceRowMax) + iLayoutRow), "|")

            TempHold((iLayoutCol * ResourceRowMax) + iLayoutRow) = TempHold((iLayoutCol * ResourceRowMax) + iLayoutRow) & Text

            iLayoutRow = iLayoutRow + 1

            If iLayoutRow = ResourceRowMax Then
                'This column is FULL, go to the next column

                iLayoutColRow = iLayoutColRow + 1
                If iLayoutColRow = 2 Then
                    iLayoutCol = iLayoutCol + 1
                    iLayoutColRow = 0
                End If

                iLayoutRow = 0
            End If

        Next

        If TempHold Is Nothing Then
            ReDim TempHold(ResourceRowMax - 1)
        End If

        ReDim HoldEntrys(TempHold.Length - 1)

        Dim i As Integer
        For i = 0 To TempHold.Length - 1
            HoldEntrys(i).Text = TempHold(i)

        Next

        ' IMax is the last slot, including any empty trailing slots of the last block.
        IMax = HoldEntrys.GetUpperBound(0)

    End Sub
    Private Sub Endnotes_PrintPage(ByVal e As System.Drawing.Printing.PrintPageEventArgs)

        'This division handles multiple columns on the page

        Dim TempSize As New Size(LayoutMarginBounds.Width, CInt(LayoutMarginBounds.Height - TopOfPageY))

        PrintGutterLeft = CalcGutter(PageCount)

        If FillerPageFlag = False Then

            Dim PrintText() As String

            Dim RereferenceSpacing As Integer '(also used for shorteners, all items appearing between . and tag)

            Dim ColX(0 To 1) As Integer
            ColX(0) = 0

            ' The right sub-column starts one column width plus a 30-unit gap after the left.
            ColX(1) = ColX(0) + ResourceColWidth + 30

            Dim Col1Width As Integer
            Dim Col2Width As Integer
            Dim TagWidth As Integer

            ' Col1Width is always 0, so TagWidth is the scaled 65. Size 9 gives 58.5, rounded to
            ' even 58; size 7 gives 45.5, rounded to 46. Text starts 20 beyond that.
            Col1Width = CInt(0 * (ResourceFontsize / 10))
            Col2Width = CInt(65 * (ResourceFontsize / 10))
            TagWidth = Col1Width + Col2Width

            RereferenceSpacing = TagWidth + 20

            ' IStart is reset for every virtual page, so each virtual page on the sheet prints the
            ' same run of ResourceRowMax slots. Only the last pass leaves IStart one block further
            ' on.
            Dim TempLayoutRowStart As Integer = IStart

            For iLayoutCol As Integer = 0 To LayoutColMax - 1
                'Adds the width for the preceding columns to the PrintY for the current column so the starting point begins in the correct "virtual page"
                'One at 0 to 500 and one from 500 to 1000, this depends on the paper size and number of columns per sheet

                IStart = TempLayoutRowStart
                ' Each of the LayoutColMax virtual pages takes an equal share of the page width.
                ' With width 1100 and two columns the offsets are 0 and 550.
                LayoutOffsetX = CInt((iLayoutCol * PdocLocal.DefaultPageSettings.Bounds.Width) / LayoutColMax)

                'Print Header
                'Uses a listing viewer format header

                'Print the descriptor on every sub page
                'Endnote HeaderBox
                PrintHeaderAlternating(e.Graphics, ResourceDescrip(EnumResource.Endnotes), "", PrintedPageCount, TempSize.Width, 0, True, TopOfPageY, FillerPageFlag, True, False)

                'Increment printy by PrintHeaderHeight (there is always a least one header per virtual page)
                PrintY = PrintHeaderAlternatingHeight()

                'Print Text for all rows

                For iLayoutColRow As Integer = 0 To ResourceRowMax - 1

                    ' Reading ResourceRowMax slots stays inside HoldEntrys as long as IStart
                    ' begins on a block boundary, because the array length is a whole number of
                    ' blocks.
                    If HoldEntrys(IStart).Text <> "" Then

                        Dim Text As String = "├Y" & PrintY.ToString & "┤"

                        PrintText = HoldEntrys(IStart).Text.Split(CType("|", Char))

                        Dim RowTextBreakedIndex As Integer
                        Dim RowMaxBreaked As Integer = PrintText.Length - 1

                        For RowTextBreakedIndex = 0 To RowMaxBreaked

                            Dim LineArray() As String = PrintText(RowTextBreakedIndex).Split(CType("~", Char))

                            Dim TextRe As String = LineArray(0) 'Column 1

                            Text = Text & RtzFontx(EnumSettingsFonts.Standard, ResourceFontsize, 0, 0, 0)

                            If TextRe <> "" Then
                                Text = Text & "├X" & (LayoutOffsetX + ColX(RowTextBreakedIndex)).ToString & "┤" & LineArray(0) & "├RtzDots" & (LayoutOffsetX + ColX(RowTextBreakedIndex) + TagWidth - 2).ToString & "┤" &
                                    "├X" & (LayoutOffsetX + ColX(RowTextBreakedIndex) + TagWidth).ToString & "┤" & LineArray(1)

                            End If

                            Text = Text & "├X" & (LayoutOffsetX + ColX(RowTextBreakedIndex) + RereferenceSpacing).ToString & "┤" & LineArray(2)

                        Next

                        PrintLines(e.Graphics, New String() {Text}, 0)

                    End If

                    IStart = IStart + 1

                Next

            Next

        End If

        ' After a page IStart sits on a block boundary, so this stays True until the last block is
        ' printed.
        e.HasMorePages = IStart < IMax

        'Insert a single blank page if needed when HasMorePages equals true, page count is odd and last page of PDF is printed when suitible
        If ProgInfo.Id = EnumProgId.Pririlor Then
            If IStart > IMax Then
                If InResourceParams.MakePageCountEvenFlag = True Then
                    If IsOdd(PageCount) = True Then
                        ' Inside a package the filler is only added after the last resource, so
                        ' the padding goes at the end of the whole package.
                        If PackageFlag = False Or PackageCount = PackageResources.Count - 1 Then
                            FillerPageFlag = True
                            e.HasMorePages = True
                        End If
                    End If
                End If
            End If
        End If

        'Footer
        If InResourceParams.FooterFlag = True Then
            PrintFooter(e, ModListViewExReport.EnumReportsFooter.Prohibited, "", EnumSettingsFonts.Standard, TempSize.Width, e.MarginBounds.Height, True, FillerPageFlag)
        End If

    End Sub

#End Region


End Module
