' Builds and prints FENVAVO flashcard sheets for a season and division, and routes study-package
' setup to its builders. FenvavoFlashcards_Init must run first. It fills the shared
' FenvavoColorCodedItems list and IMax, and for the Color config it fills the four per-verse
' bottom-note arrays that FenvavoFlashcards_PrintPage_10up reads. The print handler is called once
' per page, and each list entry takes two pages: an odd front with season, division, reference and
' codes, and an even back with the highlighted verse text and bottom notes. FenvavoStudyPkg_Init
' clears HoldEntrys and picks a questions, keyword or list initializer from the config.
Partial Module Rsc
    '===> FENVAVO Flashcards (Color Coded Verses Flags)
    '===> FENVAVO Master Lists
    '===> FENVAVO Study Packages
    '===> FENVAVO Flashcards
#Region "FENVAVO Flashcards"
#End Region

#Region "FENVAVO Flashcards (Color Coded Verses Flags)"
#End Region

#Region "FENVAVO Flashcards"
    ''' <summary>
    ''' Builds FenvavoColorCodedItems, the card list for the print run. With SingleFlag it reorders
    ''' that list into 12-per-page slots. For the Color config it loads the per-verse bottom notes
    ''' from the CCVC Bottom workbook when that file exists.
    ''' </summary>
    Private Sub FenvavoFlashcards_Init(TempConfig As EnumFlashcardsConfig)

        ' The config is kept in a shared field because the print handler branches on it for every
        ' page.
        FenvavoFlashcardsConfig = TempConfig

        '===> Load Lists

        Dim VerseList As New List(Of ModSt.StructTextData.StructVerse)

        ' Breakdown mode draws from its own unique-verse set instead of the full text; both
        ' sources then pass through the same Key filter.
        If ModSt.ForceBreakdownMode Then
            VerseList.AddRange(ModSt.ForceBreakdownModeUniqueVerses)
        Else
            VerseList.AddRange(ModSt.TextData.Verses)
        End If

        ' FenvavoColorCodedItems must already hold a list here, because Clear is called on it without
        ' a check. With SingleFlag on, later runs clear the reordered list that replaced it below.
        FenvavoColorCodedItems.Clear()
        For Each MyVerse In VerseList
            ' Only verses with a positive Key become cards, so key 0 never gets a card.
            If MyVerse.Key > 0 Then
                FenvavoColorCodedItems.Add(MyVerse)
            End If
        Next

        ' SingleFlag lays the cards out 3 columns by 4 rows per page, in an order meant for
        ' stacking the cut pages.
        If InResourceParams.SingleFlag Then
            '===> 12/Page Sequence qty = (Ceiling(RowCtra)) (3 Columns, 4 Rows) 
            Dim MySeqCtra = CInt(Math.Ceiling(FenvavoColorCodedItems.Count / 12))
            ' Indexed as (page, column 0-2, row 0-3). An entry of 0 marks an empty slot, because
            ' real entries are 1-based positions.
            Dim MySeq(MySeqCtra - 1, 2, 3) As Integer
            Dim Ctra As Integer
            ' Page is the innermost loop, so consecutive cards land in the same slot on successive
            ' pages. With 3 pages, cards 1, 2 and 3 fill column 0 row 0 of pages 0, 1 and 2, and
            ' card 4 starts column 1 row 0 on page 0.
            For J = 0 To 3
                For i = 0 To 2
                    For K = 0 To MySeqCtra - 1
                        Ctra += 1
                        ' Positions past the card count stay 0. With 25 cards, positions 26 to 36
                        ' are row 2 column 2 on pages 1 and 2, plus all of row 3 on every page.
                        If Ctra <= FenvavoColorCodedItems.Count Then
                            MySeq(K, i, J) = Ctra
                        End If
                    Next
                Next
            Next
            Dim MyTempList As New List(Of ModSt.StructTextData.StructVerse)
            ' Reads the slots back page by page, row by row and column by column, so the new list
            ' is in print order.
            For I = 0 To MySeqCtra - 1
                For J = 0 To 3
                    For K = 0 To 2
                        If MySeq(I, K, J) > 0 Then
                            MyTempList.Add(FenvavoColorCodedItems.Item(MySeq(I, K, J) - 1))
                        Else
                            ' A Nothing placeholder holds the empty slot so each page still takes
                            ' exactly 12 entries and later pages do not shift.
                            MyTempList.Add(Nothing)
                        End If
                    Next
                Next
            Next
            ' The field now points to the reordered list, and that list is what a later Init call
            ' clears.
            FenvavoColorCodedItems = MyTempList
        End If

        ' When SingleFlag reorders the list, IMax counts the placeholders too; the print handler
        ' uses IMax to decide how many pages remain.
        IMax = FenvavoColorCodedItems.Count

        Select Case FenvavoFlashcardsConfig
            Case EnumFenvavoFlashcardsConfig.Color

                '===> Load FenvavoFlashcards_Bottom Arrays
                FenvavoFlashcards_HasBottom = False

                ' Each array is indexed by verse key and sized to the full text's upper bound,
                ' even in breakdown mode. ReDim also discards notes from a previous run.
                ReDim FenvavoFlashcards_BottomRepeated(ModSt.TextData.Verses.GetUpperBound(0))
                ReDim FenvavoFlashcards_BottomSimilar(ModSt.TextData.Verses.GetUpperBound(0))
                ReDim FenvavoFlashcards_BottomUnique(ModSt.TextData.Verses.GetUpperBound(0))
                ReDim FenvavoFlashcards_Bottom3Times(ModSt.TextData.Verses.GetUpperBound(0))

                '===> Load RedUnderlines 
                FenvavoColorCodedMarkRedUnderlines()

                '===> Load CCVC Bottom (if it exists)
                Dim FIn As New IO.FileInfo($"{PathProgFiles}\From Whitcombe\{ModInfo.Season} {DivTag} CCVC Bottom.xlsx")
                ' When the workbook is absent, HasBottom stays False and the back pages print with
                ' no bottom notes.
                If FIn.Exists Then

                    FenvavoFlashcards_HasBottom = True

                    '===> Open Excel
                    Dim xlapp As New Microsoft.Office.Interop.Excel.Application
                    Dim xlworkbook As Microsoft.Office.Interop.Excel.Workbook = Nothing
                    Try
                    ' The workbook opens read-only. The Finally block below closes it without
                    ' saving and releases the COM objects even if reading throws.
                    xlworkbook = xlapp.Workbooks.Open(FIn.FullName, True, True)
                    ' The Exit For at the end of this body means only the first worksheet is read.
                    For Each xlworksheet As Microsoft.Office.Interop.Excel.Worksheet In xlworkbook.Worksheets

                        ' Row 1 is treated as a header, so data starts at row 2.
                        Dim row As Integer = 2

                        Dim I As Integer
                        Do While True
                            Dim RefA = ModExcel.ExcelImportCell(xlworksheet, row, 1)
                            ' In VB, comparing with "" also treats a Nothing cell as empty, so
                            ' such rows are skipped and only advance the row counter.
                            If RefA <> "" Then
                                ' If(..., "") turns a Nothing cell into an empty string so the
                                ' string calls below do not fail on it.
                                Dim RefB = If(ModExcel.ExcelImportCell(xlworksheet, row, 2), "")
                                Dim VerseBottomUnique = If(ModExcel.ExcelImportCell(xlworksheet, row, 3), "")
                                Dim VerseBottomRepeated = If(ModExcel.ExcelImportCell(xlworksheet, row, 4), "")
                                Dim VerseBottomSimilar = If(ModExcel.ExcelImportCell(xlworksheet, row, 5), "")
                                Dim VerseBottom3Times = If(ModExcel.ExcelImportCell(xlworksheet, row, 6), "")

                                ' Inserts the missing space after the Psalms abbreviation, so
                                ' "PSA23:1" becomes "PSA 23:1" before lookup. References that
                                ' already hold "PSA " are left alone.
                                If RefB.Contains("PSA ") Then
                                Else
                                    RefB = RefB.Replace("PSA", "PSA ")
                                End If

                                ' A row with column A filled and column B blank ends the data.
                                ' Outside breakdown mode, a message appears if the last resolved
                                ' key is not the text's last verse, which flags a sheet that stops
                                ' early.
                                If RefB = "" Then
                                    If ModSt.ForceBreakdownMode = False Then
                                        If I <> ModSt.TextData.Verses.GetUpperBound(0) Then
                                            MessageBox.Show("Error Last bottom found Is Not the last verse Of the text  " + ModSt.TextData.Verses(I).Ref)
                                        End If
                                    End If
                                    Exit Do
                                End If

                                ' RefRefx returns 0 for a reference it cannot resolve.
                                I = ModSt.RefRefx(RefB)
                                If I = 0 Then
                                    ' An upper bound of 1 means the text has a single book at
                                    ' index 1. A reference written without a book name is then
                                    ' retried with that book's Maxi name prepended, so "3:16"
                                    ' becomes "<Maxi> 3:16".
                                    If ModSt.TextData.Books.GetUpperBound(0) = 1 Then
                                        RefB = $"{ModSt.TextData.Books(1).Maxi} {RefB}"
                                        I = ModSt.RefRefx(RefB)
                                    End If
                                End If
                                ' Unresolved rows are reported and skipped, and the loop goes on
                                ' to the next row.
                                If I = 0 Then
                                    MessageBox.Show("Error bottom reference not found  " + RefB)
                                Else

                                ' A later row for the same verse overwrites an earlier one.
                                FenvavoFlashcards_BottomRepeated(I) = VerseBottomRepeated
                                FenvavoFlashcards_BottomSimilar(I) = VerseBottomSimilar
                                FenvavoFlashcards_BottomUnique(I) = VerseBottomUnique
                                FenvavoFlashcards_Bottom3Times(I) = VerseBottom3Times
                                End If
                            End If

                            row += 1
                        Loop

                        ModExcel.ExcelReleaseObject(xlworksheet)
                        Exit For
                    Next

                    Finally
                    '===> Close Excel
                    If xlworkbook IsNot Nothing Then xlworkbook.Close(False)
                    ' Quit and release always run, because xlapp exists before the Try. The
                    ' workbook is closed and released only when Open returned one.
                    xlapp.Quit()
                    ModExcel.ExcelReleaseObject(xlapp)
                    If xlworkbook IsNot Nothing Then ModExcel.ExcelReleaseObject(xlworkbook)
                    End Try
                End If
        End Select
    End Sub

    ''' <summary>
    ''' Draws one page for the current PageCount and needs FenvavoFlashcards_Init to have run. Each
    ''' list entry gets a pair of pages, odd as the front and even as the back. All ten cells on a
    ''' page show the same entry, and more pages are signalled until PageCount reaches IMax * 2.
    ''' </summary>
    Private Sub FenvavoFlashcards_PrintPage_10up(e As Printing.PrintPageEventArgs)

        '===> (Color and B/W)
        '===> Specs: 10Up Landscape (8.5"x14")
        '===>        2 Columns (6.5" Columns x85")
        '===>        5 Rows (10" Rows)

        '===> Margin Rules: Margins Left of 1" or less are required to avoid lost info 
        '                   when converted to PDF.  
        '                   Some Printer Drivers cut off leading spaces and tabs so consider using the following

        If PrintPdf Then
            ' PDF output and printer output get different left and top offsets. The note above
            ' says a left margin over 1 can lose content in PDF conversion.
            PrintMarginLeft = 1
            PrintMarginTop = -3
        Else
            PrintMarginLeft = -2
            PrintMarginTop = -2
        End If

        '===> 1st Set Default Settings
        Dim TitleFontNameCode As ModSettings.EnumSettingsFonts
        Dim BodyFontNameCode As ModSettings.EnumSettingsFonts
        Dim BodyBold As Boolean
        Dim BodyFontSizeSingle As Single
        Dim BodyFontSizeSmall As Single

        '===> UPC - Based on Organization - Settings may vary
        Select Case ModInfo.Orgcodex
            ' Only these two organizations set fonts and sizes; for any other code, the font codes
            ' and sizes keep their default values.
            Case EnumOrgcodex.UPCJR
                TitleFontNameCode = ModSettings.EnumSettingsFonts.TimesNewRoman
                BodyFontNameCode = ModSettings.EnumSettingsFonts.TimesNewRoman
                BodyBold = False
                BodyFontSizeSingle = 12
                BodyFontSizeSmall = 9
            Case EnumOrgcodex.UPCSR
                TitleFontNameCode = ModSettings.EnumSettingsFonts.Tahoma
                BodyFontNameCode = ModSettings.EnumSettingsFonts.Tahoma
                BodyBold = False
                BodyFontSizeSingle = 12
                BodyFontSizeSmall = 9
        End Select
        Dim MyFont As Font

        '===> Declarations
        Dim CardNbr As Integer

        '===> Load Arrays (FenvavoColorCodedItems())
        Dim I As Integer

        I = FenvavoColorCodedItems.Count

        '===> Set Seq 
        Dim Seq As Integer
        ' Maps each page pair to one list index so the front and back of a card share an entry:
        ' pages 1 and 2 give Seq 0, and pages 3 and 4 give Seq 1.
        If IsOdd(PageCount) Then
            Seq = (PageCount + 1) / 2
        Else
            Seq = PageCount / 2
        End If
        Seq -= 1

        '===> Load VerseKey
        Dim VerseKey As Integer = FenvavoColorCodedItems(Seq).Key

        Dim ResultsRtz As String()


        MyFont = New Font(SettingsFonts(0, BodyFontNameCode).Font.Name, BodyFontSizeSingle)

        ' The back-page body is built once per page, before the cell loop, and reused for every
        ' cell.
        If IsEven(PageCount) Then

            Dim TitleFontSize As Single = BodyFontSizeSingle
            Dim TitleFontSizeSmall As Single = BodyFontSizeSmall

            '===> Page #2, 4, ... Show Foreign Language Text and Flags
next_paragraph_size:

            ' A black font header for the body. In the BW branch only Experienced appends the
            ' verse text to it, and BW divisions not listed keep just the header with no text.
            Dim RtzBodyFontCode As String = RtzFontx(BodyFontNameCode, BodyFontSizeSingle, BodyBold, 0, 0) + RtzColorx(ModSettings.EnumSettingsColors.Black, False)
            Dim RtzBodyFontSmall As String = RtzFontx(BodyFontNameCode, BodyFontSizeSmall, 0, 0, 0)


            Select Case FenvavoFlashcardsConfig
                Case EnumFenvavoFlashcardsConfig.BW
                    Select Case InResourceParams.Division
                        Case EnumDivision.UPCSR_Muscovite_I,
                            EnumDivision.UPCSR_Muscovite_II
                            ' The Muscovite divisions get keywords in italic and bold, with at
                            ' most one highlighted occurrence per keyword.
                            Dim HiliteModex As ModSt.StructHiliteMode
                            HiliteModex.Division = InResourceParams.Division
                            HiliteModex.Mode = ModRtz.EnumHiliteMode.Keywords
                            HiliteModex.Refxs = ModSt.RefxsInit(VerseKey, 0)
                            HiliteModex.Style = ModRtz.EnumHiliteStyle.Italic
                            HiliteModex.BoldAlsoKeywords = True
                            HiliteModex.KeywordOccursHiliteLimit = 1
                            HiliteModex.JumpFlag = True
                            ' The HiliteFormat result replaces the header string, so font name and
                            ' size are passed to it instead.
                            RtzBodyFontCode = ModSt.HiliteFormat(FenvavoColorCodedItems(Seq).Text, HiliteModex, Nothing, False, Nothing, Nothing, BodyFontNameCode, TitleFontSize, "")
                        Case EnumDivision.UPCSR_Experienced
                            RtzBodyFontCode += FenvavoColorCodedItems(Seq).Text
                    End Select

                Case EnumFenvavoFlashcardsConfig.Color
                    Dim HiliteModex As ModSt.StructHiliteMode
                    HiliteModex.Division = InResourceParams.Division
                    HiliteModex.Mode = ModRtz.EnumHiliteMode.Keywords
                    HiliteModex.Refxs = ModSt.RefxsInit(VerseKey, 0)
                    HiliteModex.Style = ModRtz.EnumHiliteStyle.KeywordsColors
                    HiliteModex.BoldAlsoKeywords = True
                    HiliteModex.JumpFlag = True

                    Select Case InResourceParams.Division
                        Case EnumDivision.UPCSR_Intermediate,
                             EnumDivision.UPCSR_Experienced
                            ' Only these two divisions also get the jump-ending marking.
                            HiliteModex.JumpEndingFlag = True

                    End Select

                    HiliteModex.RedUnderlinesFlag = True
                    HiliteModex.PeoplePlacesFlag = True
                    HiliteModex.CrossRefFlag = True
                    HiliteModex.ColorCodedFlag = True

                    HiliteModex.SubsetDivisionRefs = SubsetDivisionRefs

                    RtzBodyFontCode = ModSt.HiliteFormat(FenvavoColorCodedItems(Seq).Text, HiliteModex, Nothing, False, Nothing, Nothing, BodyFontNameCode, TitleFontSize, "")

                    ' Bottom notes follow a half-line marker in the small font. Each non-blank
                    ' note gets its own color, in the order unique, similar, repeated, three
                    ' times, separated by "/".
                    If FenvavoFlashcards_HasBottom Then
                        RtzBodyFontSmall += "├Halfline┤"

                        ' In VB a string equals Nothing when it is empty, so this test fails for
                        ' both Nothing and "". AndAlso keeps Trim from running on Nothing, and the
                        ' Trim test then drops whitespace-only notes.
                        If FenvavoFlashcards_BottomUnique(VerseKey) <> Nothing AndAlso
                           FenvavoFlashcards_BottomUnique(VerseKey).Trim <> "" Then
                            RtzBodyFontSmall += RtzColorx(ModSettings.EnumSettingsColors.FENVAVO_FlashcardsBottomUnique, True)
                            RtzBodyFontSmall += FenvavoFlashcards_BottomUnique(VerseKey) + " "
                            RtzBodyFontSmall += "/ "
                        End If
                        If FenvavoFlashcards_BottomSimilar(VerseKey) <> Nothing AndAlso
                           FenvavoFlashcards_BottomSimilar(VerseKey).Trim <> "" Then
                            RtzBodyFontSmall += RtzColorx(ModSettings.EnumSettingsColors.FENVAVO_FlashcardsBottomSimilar, True)
                            RtzBodyFontSmall += FenvavoFlashcards_BottomSimilar(VerseKey) + " "
                            RtzBodyFontSmall += "/ "
                        End If
                        If FenvavoFlashcards_BottomRepeated(VerseKey) <> Nothing AndAlso
                           FenvavoFlashcards_BottomRepeated(VerseKey).Trim <> "" Then
                            RtzBodyFontSmall += RtzColorx(ModSettings.EnumSettingsColors.FENVAVO_FlashcardsBottomRepeated, True)
                            RtzBodyFontSmall += FenvavoFlashcards_BottomRepeated(VerseKey) + " "
                            RtzBodyFontSmall += "/ "
                        End If
                        If FenvavoFlashcards_Bottom3Times(VerseKey) <> Nothing AndAlso
                           FenvavoFlashcards_Bottom3Times(VerseKey).Trim <> "" Then
                            RtzBodyFontSmall += RtzColorx(ModSettings.EnumSettingsColors.FENVAVO_FlashcardsBottom3Times, True)
                            RtzBodyFontSmall += FenvavoFlashcards_Bottom3Times(VerseKey)
                            RtzBodyFontSmall += "/"
                        End If
                    End If
            End Select

            '===> Measure RtzBodyFontCode and RtzBodyFontSmall below the Title

            '===> Check RtzBodyFontCode
            MyFont.Dispose()
            ' The font is rebuilt at TitleFontSize, which equals the body size here, so LineHeight
            ' matches the size passed to HiliteFormat. The old font is disposed first.
            MyFont = New Font(SettingsFonts(0, BodyFontNameCode).Font.Name, TitleFontSize)
            Dim LineHeight = MyFont.GetHeight(e.Graphics)
            '===> Raw Text
            Dim RtzLines1 = RtzParse(e.Graphics, True, RtzBodyFontCode, 375, 0, 0, False, False)
            ' The height estimate adds 15% leading per line, so 8 lines of height 20 give 184.
            Dim BodyHeight As Single = LineHeight * RtzLines1.Length * 1.15F

            Dim MyFontSmall As New Font(SettingsFonts(0, BodyFontNameCode).Font.Name, TitleFontSizeSmall)
            Dim LineHeightSmall = MyFontSmall.GetHeight(e.Graphics)
            MyFontSmall.Dispose()
            Dim RtzLines2 = RtzParse(e.Graphics, True, RtzBodyFontSmall, 375, 0, 0, False, False)
            Dim BottomHeight As Single = LineHeightSmall * RtzLines2.Length * 1.15F

            If True Or BodyHeight + BottomHeight <= 170 Then
                '===> OK
            Else
                TitleFontSizeSmall -= 0.5
                GoTo next_paragraph_size
            End If

            '===> Load ResultsRtz
            Dim ResultsList As New List(Of String)
            ' Body lines come first, then the bottom-note lines, in one array that every cell on
            ' the back page prints.
            ResultsList.AddRange(RtzLines1)
            ResultsList.AddRange(RtzLines2)
            ResultsRtz = ResultsList.ToArray
            FenvavoColorCodedPages_SuperscriptConvertCodes(ResultsRtz, BodyFontNameCode, 5)

        End If

        '===> Print Flashcard(s)
        Call UpdateProgress(True, PageCount, I * 2, "")

        For J = 0 To 4
            For K = 0 To 1

                ' Stops filling cells once Seq passes the end of the list. Exit For leaves only
                ' the column loop, and each later row exits at once because Seq does not change.
                If Seq >= I Then
                    Exit For
                End If

                ' Cell origins form a 425 by 220 grid: columns at x 25 and 450, rows at y 25, 245,
                ' 465, 685 and 905.
                Dim StartX = K * 425 + 25
                Dim StartY = J * 220 + 25

                Dim YvalAdd10 As Integer = StartY + 10

                '===> Get n=Top
                Dim ITop As Integer = StartY
                Dim YvalAdd15 As Integer = ITop + 15

                If IsOdd(PageCount) Then
                    '===> Print Page #1, 3, ...
                    '===> Print Version to Great Commentary; Make the scriptures

                    '===> Odd Pages

                    '===> Version to Great Commentary; Make the scriptures
                    Dim I1 As Integer = YvalAdd10
                    Dim SeasonText As String = String.Empty
                    Select Case ModInfo.Orgcodex
                        Case EnumOrgcodex.UPCJR
                            SeasonText = ModInfo.Season.ToString
                        Case EnumOrgcodex.UPCSR
                            ' Senior seasons show "BQ" followed by the season text from its third
                            ' character on, so the first two characters are dropped.
                            SeasonText = "BQ" & ModInfo.Season.ToString.Substring(2)
                    End Select

                    '===> Division
                    Dim Division As String = String.Empty

                    ' Divisions not listed here leave the name empty, so the middle part of the
                    ' title is blank.
                    Select Case InResourceParams.Division
                        Case EnumDivision.UPCSR_Experienced
                            Division = "Senior"
                        Case EnumDivision.UPCJR_Junior
                            Division = "Junior"
                        Case EnumDivision.UPCJR_Beginner
                            Division = "Beginner"
                    End Select

                    ' The title sits 110 below the cell top, centered over the 375-wide card.
                    Dim ResultsLine As String = $"├Y{(YvalAdd10 + 100).ToString}┤{RtzColorx(ModSettings.EnumSettingsColors.Black, True)}{RtzFontx(TitleFontNameCode, 14, -1, 0, 0)}{ModRtz.RtzJustify(e.Graphics, HorizontalAlignment.Center, $"{SeasonText} - {Division} - {InTheme}", StartX, 375, "")}"

                    ModRtz.PrintLines(e.Graphics, {ResultsLine}, 0)

                    I1 = YvalAdd10 + 25

                    '===> Verse Ref (reduce the font until it fits on one line)
                    Dim RefFontSize As Single = 30
                    ' Starting at size 30, the reference font drops by 0.5 until RtzParse yields a
                    ' single line, and that version is printed.
                    Do
                        Dim ResultsRef As String = $"├Y{I1.ToString}┤{RtzColorx(ModSettings.EnumSettingsColors.Black, True)}{RtzFontx(TitleFontNameCode, RefFontSize, -1, 0, 0)}{ModRtz.RtzJustify(e.Graphics, HorizontalAlignment.Center, ModSt.RefxFormat(VerseKey, 0, ModSt.EnumRefStyle.Full), StartX, 375, "")}"
                        If RtzParse(e.Graphics, True, ResultsRef, 375, 0, 0, False, False).Length = 1 Then
                            ModRtz.PrintLines(e.Graphics, {ResultsRef}, 0)
                            Exit Do
                        End If
                        RefFontSize -= 0.5
                    Loop

                    '===> LEVELS / BEGINNER / JUNIOR / SENIOR
                    Dim VerseRef = ModSt.TextData.Verses(VerseKey).Ref
                    Dim VerseSections As String = ""
                    If ModSt.ForceBreakdownMode Then
                        VerseRef = ModSt.TextData.Verses(VerseKey).Ref
                        ' In breakdown mode, the verse's section ids are appended after the card
                        ' number as "(a,b)".
                        VerseSections = " (" & Join(ModSt.TextData.Verses(VerseKey)._SectionIds.ToArray, ",") & ")"
                    End If
                    ' DivTag is the fallback code for divisions not listed below.
                    Dim DivisionCode = DivTag
                    Select Case InResourceParams.Division
                        Case EnumDivision.UPCSR_Experienced
                            DivisionCode = "I&E"
                            ' Experienced verses found in SubsetDivisionRefs are coded I&E; the
                            ' rest are coded EXP.
                            If Not SubsetDivisionRefs.Contains(VerseRef) Then
                                DivisionCode = "EXP"
                            End If
                        Case EnumDivision.UPCJR_Junior
                            DivisionCode = "JR"
                        Case EnumDivision.UPCJR_Beginner
                            DivisionCode = "BEG"
                    End Select

                    Select Case FenvavoFlashcardsConfig
                        Case EnumFenvavoFlashcardsConfig.BW
                            '===> Verse #
                            ResultsLine = $"├Y{ITop.ToString}┤{RtzFontx(TitleFontNameCode, 10, -1, 0, 0)}{ModRtz.RtzJustify(e.Graphics, HorizontalAlignment.Right, $"#{(Seq + 1).ToString}{VerseSections}", StartX, 375, "")}"
                            ModRtz.PrintLines(e.Graphics, {ResultsLine}, 0)

                            '===> Division Code
                            ResultsLine = $"├Y{YvalAdd15.ToString}┤{RtzFontx(TitleFontNameCode, 10, -1, 0, 0)}{ModRtz.RtzJustify(e.Graphics, HorizontalAlignment.Right, DivisionCode, StartX, 375, "")}"
                            ModRtz.PrintLines(e.Graphics, {ResultsLine}, 0)
                        Case EnumFenvavoFlashcardsConfig.Color
                            ' Color fronts show the uppercased division code with a three-digit
                            ' counter, such as "JR000" in the first cell and "JR009" in the tenth.
                            ' CardNbr is local, so it restarts at 0 on every page.
                            ResultsLine = $"├Y{YvalAdd15.ToString}┤{RtzFontx(TitleFontNameCode, 10, -1, 0, 0)}{ModRtz.RtzJustify(e.Graphics, HorizontalAlignment.Right, DivisionCode.ToUpper & CardNbr.ToString("000"), StartX, 375, "")}"
                            ModRtz.PrintLines(e.Graphics, {ResultsLine}, 0)
                            CardNbr += 1

                            '===> Verse #
                            ResultsLine = $"├Y{ITop.ToString}┤{RtzFontx(TitleFontNameCode, 10, -1, 0, 0)}{ModRtz.RtzJustify(e.Graphics, HorizontalAlignment.Right, $"#{(Seq + 1).ToString}{VerseSections}", StartX, 375, "")}"
                            ModRtz.PrintLines(e.Graphics, {ResultsLine}, 0)
                    End Select
                Else

                    '===> Else Print Page #2, 4, ... Show Foreign Language Text and Flags
                    '===> Even Pages

                    '===> Round Up Half Lines to the next whole number for ITotLns
                    Dim ItotLns As Long = MeasureHeight("X", MyFont)
                    ' The block height is one "X" line height times the number of lines, without
                    ' the 1.15 leading used when measuring above.
                    ItotLns *= ResultsRtz.Length
                    ' Centers the block in a band of height 170. VB's / gives a Double that rounds
                    ' to even when stored in a Long, so 170 - 105 = 65 gives 32.5 and an offset of
                    ' 32.
                    Dim BodyOffsetY As Long = (170 - ItotLns) / 2

                    ' Each cell works on a copy, so the Y prefix added to the first line does not
                    ' pile up in the shared ResultsRtz across cells.
                    Dim RtzArray(ResultsRtz.GetUpperBound(0)) As String
                    ResultsRtz.CopyTo(RtzArray, 0)
                    RtzArray(0) = $"├Y{(StartY + BodyOffsetY).ToString}┤{RtzColorx(ModSettings.EnumSettingsColors.Black, False)}{RtzArray(0)}"
                    ' Shifts the copied lines to this cell's X origin before printing.
                    RtzLinesX(RtzArray, StartX)
                    ModRtz.PrintLines(e.Graphics, RtzArray, 0.15)

                End If

            Next
        Next

        MyFont.Dispose()
        ' Two pages per entry: with IMax at 25, printing continues until page 50.
        e.HasMorePages = PageCount < IMax * 2

        SampleCheck(e, PageCount, 2)
    End Sub
#End Region

#Region "FENVAVO Study Packages"

    ''' <summary>
    ''' Resets HoldEntrys, stores the config and calls the initializer for the config's group: three
    ''' question configs, eight keyword-usage configs or twelve list configs. Any other value stores
    ''' the config and builds nothing.
    ''' </summary>
    Private Sub FenvavoStudyPkg_Init(TempConfig As Integer)

        '===> Erase Holdentrys
        HoldEntrys = Nothing

        FenvavoStudyPkgConfig = TempConfig

        Select Case FenvavoStudyPkgConfig
            Case EnumFenvavoStudyPkgConfig.QuestionsCompleteVerses,
                 EnumFenvavoStudyPkgConfig.QuestionsOnlyByChapterVerse,
                 EnumFenvavoStudyPkgConfig.QuestionsOnlyByVerseChapter
                FenvavoStudyPkg_Questions_Init()

            Case EnumFenvavoStudyPkgConfig.OnceUsedByAlpha,
                 EnumFenvavoStudyPkgConfig.OnceUsedByChrono,
                 EnumFenvavoStudyPkgConfig.TwiceUsedByAlpha,
                 EnumFenvavoStudyPkgConfig.TwiceUsedByChrono,
                 EnumFenvavoStudyPkgConfig.TwiceUsedByLast,
                 EnumFenvavoStudyPkgConfig.ThriceUsedByAlpha,
                 EnumFenvavoStudyPkgConfig.ThriceUsedByChrono,
                 EnumFenvavoStudyPkgConfig.ThriceUsedByLast
                FenvavoStudyPkg_Keywords_Init()

            Case EnumFenvavoStudyPkgConfig.AnimalsByAlpha,
                 EnumFenvavoStudyPkgConfig.AnimalsByChrono,
                 EnumFenvavoStudyPkgConfig.AnimalsByVerseNbr,
                 EnumFenvavoStudyPkgConfig.BodyPartsByAlpha,
                 EnumFenvavoStudyPkgConfig.BodyPartsByChrono,
                 EnumFenvavoStudyPkgConfig.BodyPartsByVerseNbr,
                 EnumFenvavoStudyPkgConfig.GeoByAlpha,
                 EnumFenvavoStudyPkgConfig.GeoByChrono,
                 EnumFenvavoStudyPkgConfig.GeoByVerseNbr,
                 EnumFenvavoStudyPkgConfig.ProperByAlpha,
                 EnumFenvavoStudyPkgConfig.ProperByChrono,
                 EnumFenvavoStudyPkgConfig.ProperByVerseNbr
                FenvavoStudyPkg_Lists_Init()

        End Select

    End Sub
#End Region

End Module
