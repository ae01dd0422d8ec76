Imports System.ComponentModel
Imports System.Drawing
Imports System.Drawing.Drawing2D
Imports System.Drawing.Imaging
Imports System.Net.Http
Imports System.Runtime.InteropServices
Imports System.Text.RegularExpressions
Imports DevComponents.DotNetBar
Imports NetSpell.SpellChecker

Partial Module Rsc


    ''' <summary>
    ''' Returns the printed title for a resource, and some titles depend on ModInfo.Orgcodex.
    ''' </summary>
    Public Function ResourceDescrip(Arg As EnumResource) As String
        Dim StrX As String = String.Empty

        Select Case Arg
            Case EnumResource.BlankPageNotes
                StrX = "NOTES"
            Case EnumResource.RuleBook
                StrX = "Rule Book"
            Case EnumResource.Crosswords
                StrX = "Crosswords"
            Case EnumResource.WordSearch
                StrX = "Word Search"
            Case EnumResource.BubbleTest
                StrX = "Bubble Test"
            Case EnumResource.KeywordTest
                StrX = "Keyword Test"
            Case EnumResource.Fitb
                StrX = "Fill in the Blank Text"
            Case EnumResource.Prompterizer
                StrX = "Prompterizer"
            Case EnumResource.Commentary
                StrX = "Commentary"
            Case EnumResource.Discussion
                StrX = "Discussion Questions"
            Case EnumResource.SqTest
                StrX = "Study Question Test"
            Case EnumResource.Sq
                StrX = "Study Questions"
            Case EnumResource.RapidFire
                StrX = "Rapid Fire Guide"
            ' Both memory verse resources share one title.
            Case EnumResource.MemoryVerseSheets, EnumResource.MemoryVerseChart
                StrX = "Memory Verses"
            Case EnumResource.KeywordBook
                StrX = "Once & Twice Used Word Book"
            Case EnumResource.LeaderGuide
                StrX = "Leader Guide"
            Case EnumResource.LeaderGuideSampler
                StrX = "Leader Guide Sampler"
            Case EnumResource.Homework
                StrX = "Segments"
            Case EnumResource.StudyText
                Select Case ModInfo.Orgcodex
                    Case EnumOrgcodex.BBT, EnumOrgcodex.PATH, EnumOrgcodex.AG, EnumOrgcodex.AUW
                        StrX = "Study Text"
                    Case Else
                        StrX = "Scripture Portion"
                End Select
            Case EnumResource.SectionList
                StrX = "Section Index"
            Case EnumResource.Endnotes
                StrX = "Endnotes"
            ' VersesFull returns an empty string, not the enum name.
            Case EnumResource.VersesFull
            Case EnumResource.Jump
                Select Case ModInfo.Orgcodex
                    Case EnumOrgcodex.FENVAVO, EnumOrgcodex.UPCIJR, EnumOrgcodex.AG, EnumOrgcodex.AUW
                        StrX = "Unique Beginnings"
                    Case EnumOrgcodex.STT, EnumOrgcodex.LST, EnumOrgcodex.CST
                        StrX = "Unique Verse Beginnings"
                    Case Else
                        StrX = "Pre-Jump List"
                End Select
            Case EnumResource.OfficialLists
                Select Case ModInfo.Orgcodex
                    Case EnumOrgcodex.BBT, EnumOrgcodex.PATH
                        StrX = "Official Lists"
                    Case Else
                        StrX = "Lists"
                End Select
            Case EnumResource.FenvavoColorCodedPages
                StrX = "Color Coded Pages"
            Case EnumResource.Flashcards
                StrX = "Flashcards 12up"
            Case EnumResource.FlashcardsBorder
                StrX = "Flashcards"
            ' Any resource without its own title is shown by its enum name.
            Case Else
                StrX = Arg.ToString
        End Select

        Return StrX

    End Function
    ''' <summary>
    ''' ColorHold needs at least three slots, and PrintedSectionxs and PrintedRefxs need two each,
    ''' before this runs. The arrays are declared here without a size.
    ''' </summary>
    Private Sub BeginPrint(sender As Object, e As System.Drawing.Printing.PrintEventArgs)

        'on the BASIC version of a document
        'reset the forecolors to the basic report layout
        ColorHold(0) = SettingsColors(0, EnumSettingsColors.Used3).Color
        ColorHold(1) = SettingsColors(0, EnumSettingsColors.Used1).Color
        ColorHold(2) = SettingsColors(0, EnumSettingsColors.Used2).Color
        Select Case ModInfo.Orgcodex
            ' AG and AUW keep their own colors.
            Case EnumOrgcodex.AG, EnumOrgcodex.AUW
            Case Else
                SettingsColors(0, EnumSettingsColors.Used1).Color = Color.LawnGreen
                SettingsColors(0, EnumSettingsColors.Used2).Color = Color.RoyalBlue
                SettingsColors(0, EnumSettingsColors.Used3).Color = Color.Firebrick
        End Select


        FillerPageFlag = False
        ' PageCount is incremented before each page, so the first page printed is PageOffset + 1.
        PageCount = InResourceParams.PageOffset 'start page with an odd number for duplex, this helps when printng WriteTools/WordSearch/xword etc.
        ResourcePageCount = 0 'WordsearchMod_TotalPages depends on this to start with 0, just like PageCount
        PrintedPageCount = 0
        IStart = 0
        ' Each run starts with empty section and reference lists in both slots.
        For I As Integer = 0 To 1
            PrintedSectionxs(I) = New List(Of Integer)
            PrintedRefxs(I) = New List(Of Integer)
        Next
        ' The left margin adjust is 0 here. The per-resource adjust is applied only on the
        ' VirtualPdoc when a resource changes.
        ModPrint.PdocBeginPrint(CType(sender, Printing.PrintDocument), e.PrintAction, InResourceParams.PaperSize, Landscape, 0, PrintMarginTopAdjust, PrintMarginLeft, PrintMarginTop, PrintPdf)

    End Sub
    Private Sub PrintPage(sender As Object, e As System.Drawing.Printing.PrintPageEventArgs)

        PrintPageDraw(e)

        'After the last page, capture the final HasMorePages is False condition, turn ShrinkTargetPageCount flag off.
        Select Case True
            ' Reaching the target page count with pages still to come means the content does not
            ' fit, so the font is made smaller by ShrinkFactor and the run is cancelled rather
            ' than finished. A target of 0 never triggers this.
            Case e.HasMorePages And ShrinkTargetPageCount > 0 And PageCount >= ShrinkTargetPageCount
                'got one more page after the pagecount is reached, shrink font!
                ShrinkFontsize -= ShrinkFactor
                e.HasMorePages = False
                e.Cancel = True
                ModCommon.UpdateMessage(True, "Shrinking to " + ShrinkFontsize.ToString, False)
            ' ShrinkTargetPageCount is cleared only when a run ends on its own, so a cancelled run
            ' keeps its target and the smaller ShrinkFontsize for the next attempt.
            Case Not e.HasMorePages
                ShrinkTargetPageCount = 0
        End Select

    End Sub
    Private Sub PrintPageDraw(e As System.Drawing.Printing.PrintPageEventArgs)

        'ROOM LAYOUT

        Dim StrX As String

        ' When IMax is 0 no page is drawn, but the catboard and the move to the next resource
        ' below still run.
        If IMax <> 0 Then

PrintNextPage:

            ' This check must stay ahead of the assignment of PackagePrintingResourceLast below.
            ' Once that assignment runs, the two values match and the margin and virtual page
            ' setup would never run for a new resource.
            If PackagePrintingResourceThis <> PackagePrintingResourceLast Then
                'when we come into a print run we have already initialized global print vars to the first resource

                PrintPage_MarginAdjustments()
                'Write templates use this trigger to translate PrintDocument's Pagesize to printing orientation
                'the LayoutVirtualPapersize cannot be declared as public and set to a constant because the Devicename is based on user Default printer!
                ModPrint.PdocBeginPrint(VirtualPdoc, Printing.PrintAction.PrintToPrinter, LayoutVirtualPapersize, Landscape, PrintMarginLeftAdjust, PrintMarginTopAdjust, PrintMarginLeft, PrintMarginTop, PrintPdf)
                LayoutMarginBounds = New Rectangle
                ' The margin is taken off both sides. A page 850 wide with a PrintMarginLeft of 50
                ' leaves a layout width of 750.
                LayoutMarginBounds.Width = VirtualPdoc.DefaultPageSettings.Bounds.Width - (PrintMarginLeft * 2)
                LayoutMarginBounds.Height = VirtualPdoc.DefaultPageSettings.Bounds.Height - (PrintMarginTop * 2)

            End If

            ' PageCount counts up before drawing, so the first page is PageOffset + 1.
            PrintY = TopOfPageY

            PageCount += 1 'all resources in aggregate; print always 1 overall incremented; for duplex modes its a sheet
            'if 0 then don't print except to account for page # incrementing

            If PackagePrintingResourceThis <> PackagePrintingResourceLast Then
                PackagePrintingResourceLast = PackagePrintingResourceThis
                ResourcePageCount = 0 'this doubles as a way of knowing when a resource is on a new page
            End If

            ResourcePageCount += 1 'current resource; print always 1
            PrintedPageCount += 1 'used by Law of Treasure and any other source that pulls one page at time

            e.Graphics.Clear(Color.White) 'necessary for duplex to clear the opposite of a face

            ' Each page routine must set this back to True if its resource needs another page. If
            ' it stays False, the next resource in the package is started.
            e.HasMorePages = False

            'note that if a resource overflows into a second page then additional resources may be printed.
            'resource pkg pagecount going nto odd # may insert a blank page to bring it into even pagecount
            'this may or maynot happen in the middle of another resource as the last section, leaving it a half page
            'test here for the first page of a resource (not for 1 but for 1 along with a first section #..can cause compile errors and trigger false affirmatives).
            StrX = String.Empty
            ' The first page of a BBT ChapterLists resource or of Homework only shows a "... on
            ' next page" notice. The content starts on ResourcePageCount 2, which is why
            ' HasMorePages is forced True.
            If ResourcePageCount = 1 Then
                Select Case PackagePrintingResourceThis
                    Case EnumResource.OfficialLists
                        If OfficiallistsConfig = EnumOfficialListsConfig.ChapterLists Then
                            If ModCommon.OrgcodexIn(ModCommon.EnumOrgcodex.BBT) Then
                                StrX = ChapterListsTitle() + " start"
                            End If
                            'SELF PA appendix must begin on the first page of a chapter
                        End If
                    Case EnumResource.Homework
                        StrX = ResourceDescrip(EnumResource.Homework) + " start"
                End Select
            End If
            If StrX <> "" Then
                'the first page of a resource begins each section, print transitional content notes instead of the section
                Dim SizeX As New Size(LayoutMarginBounds.Width, LayoutMarginBounds.Height + PrintHeightAdjust)
                Dim Scale As Single = CalcScale(InResourceParams.PaperSize)
                Dim SafePrintY As Single = PrintY

                'the collection .Sort order ensures that all content of a dated section is printed together
                For I As Integer = 0 To LayoutColMax - 1
                    'for sections that print starting in the "talent" columns must begin at the top of the section list
                    PrintY = SafePrintY
                    'setup variables for the datawindow's column layout
                    LayoutOffsetX = CInt(I * PdocLocal.DefaultPageSettings.Bounds.Width / LayoutColMax)
                    ' The notice sits a quarter of the layout height below the top. With a height
                    ' of 1000 it is placed 250 lower. The font size is 12 times the paper scale.
                    Dim LineX As String = "├Y" + (SafePrintY + (SizeX.Height * 0.25)).ToString + "┤" + RtzFontx(EnumSettingsFonts.Standard, 12 * Scale, -1, -1, 0) + StrX + " on next page..."
                    PrintLines(e.Graphics, {RtzJustify(e.Graphics, HorizontalAlignment.Center, LineX, LayoutOffsetX, SizeX.Width, "")}, 0)

                Next

                e.HasMorePages = True

            Else

                'call the individual print page routines
                Select Case PackagePrintingResourceThis

                    Case EnumResource.ColorTest
                        TestingColor_PrintPage(e)

                    Case EnumResource.BlankPageNotes
                        BlankPageNotes_PrintPage(e)

                    Case EnumResource.AuxPageBlank
                        AuxPageBlank_PrintPage(e)

                    Case EnumResource.AuxPageAd
                        AuxPageAd_PrintPage(e)

                    Case EnumResource.AuxPageForward
                        AuxPageForward_PrintPage(e)

                    Case EnumResource.AuxPageBreakdown
                        AuxPageBreakdown_PrintPage(e)

                    Case EnumResource.AuxPageChartChapters, EnumResource.AuxPageChartVerses
                        AuxPageChart_PrintPage(e)

                    Case EnumResource.AuxPageMemories
                        AuxPageMemories_PrintPage(e)

                    Case EnumResource.PreTitle
                        PreTitle_PrintPage(e)

                    Case EnumResource.RuleBook
                        RuleBook_PrintPage(e)

                    Case EnumResource.ScoreBook, EnumResource.ScorePad
                        ScoreBook_PrintPage(e)

                    Case EnumResource.BubbleTest
                        BubbleTest_Printpage(e)

                    Case EnumResource.Crosswords
                        Crosswords_Printpage(e)

                    Case EnumResource.WordSearch
                        WordSearch_PrintPage(e)

                    Case EnumResource.KeywordTest
                        KeywordTest_PrintPage(e)

                    Case EnumResource.Fitb
                        Fitb_PrintPage(e)

                    Case EnumResource.Prompterizer
                        Prompterizer_PrintPage(e)

                    Case EnumResource.Commentary
                        Commentary_PrintPage(e)

                    Case EnumResource.Discussion
                        Discussion_PrintPage(e)

                    Case EnumResource.SqTest
                        SqTest_PrintPage(e)

                    Case EnumResource.Sq
                        Select Case StudyQuestionsConfig

                            Case EnumSqConfig.DiscussionStacked
                                SqStacked_PrintPage(e)

                            Case EnumSqConfig.QuestionTextSeparateAnswers, EnumSqConfig.QuestionTextStackedAnswers
                                SqColumns_PrintPage(e)

                        End Select

                    Case EnumResource.RapidFire
                        RapidFire_PrintPage(e)

                    Case EnumResource.MemoryVerseSheets
                        MemoryVerseSheets_PrintPage(e)

                    Case EnumResource.MemoryVerseChart
                        MemoryVerseChart_PrintPage(e)

                    Case EnumResource.KeywordBook
                        KeywordBook_PrintPage(e)

                    Case EnumResource.LeaderGuide, EnumResource.LeaderGuideSampler
                        Select Case CurrentConfig
                            Case EnumLeaderGuideConfig.MemoryVerseSheets
                                MemoryVerseSheets_PrintPage(e)
                            Case Else
                                LeaderGuide_PrintPage(e)
                        End Select

                    Case EnumResource.Homework
                        Homework_PrintPage(e)

                    Case EnumResource.StudyText
                        StudyText_PrintPage(e)

                    Case EnumResource.SectionList
                        SectionList_PrintPage(e)

                    Case EnumResource.Endnotes
                        Endnotes_PrintPage(e)

                    Case EnumResource.Custom
                        Custom_PrintPage(e)

                    Case EnumResource.VersesFull
                        VersesFull_PrintPage(e)

                    Case EnumResource.VersesPartial
                        VersesPartial_PrintPage(e)

                    Case EnumResource.Jump
                        Jump_PrintPage(e)

                    Case EnumResource.Concordance
                        Concordance_PrintPage(e)

                    Case EnumResource.OfficialLists
                        Select Case OfficiallistsConfig

                            Case EnumOfficialListsConfig.ChapterLists

                                'Loop Logic should be in Init in order to implement the StartOverlay function
                                'This function prints a page of it exceeds, and returns Startx of the ChapterLists array from the last section printed
                                'As new pages are return, flag that this is a continuation of a resource (the Lists were too long to fit, continued on the next available section.
                                Dim II As Integer = 0
GetNextSection:
                                Officiallists_Init_ChapterLists(II)
                                ' An OfficialListsMax of 0 means this section has no chapter
                                ' lists, so the next section is tried.
                                If OfficialListsMax = 0 Then
                                    'if the lists were exhausted by the startoverlay we go to the next section
                                    IStart += 1
                                Else
                                    'then print this function call (maybe the 3rd chapter lists for this section)
                                    Officiallists_PrintPage(e, II)
                                    'the ChaptersListsMax is stepping through the chapterlist items in the array for each section
                                    'the ChapterListsEndx is ship to indicate the last of items filled on the next section
                                    If OfficialListsStart >= OfficialListsMax Then
                                        'its out of resources if ChaptersListMax is endx'ed past the array bounds
                                        'by waiting for a call to startoverlay next time it gives all the standard functions that come before info about whats next
                                        IStart += 1
                                        ' Moving past IMax ends the pages of this resource.
                                        If IStart > IMax Then e.HasMorePages = False
                                        Exit Select
                                    End If
                                    II += 1
                                End If

NewSection:
                                PrintY = TopOfPageY
                                e.Graphics.Clear(Color.White)
                                e.HasMorePages = True
                                GoTo GetNextSection

                            Case EnumOfficialListsConfig.Lists
                                Officiallists_PrintPage(e, 0)

                        End Select

                    Case EnumResource.Questions
                        Questions_PrintPage(e)

                    Case EnumResource.FenvavoColorCodedPages
                        FenvavoColorCodedPages_PrintPage(e)

                    Case EnumResource.FenvavoConcordance
                        FenvavoConcordance_PrintPage(e)

                    Case EnumResource.FenvavoStudyScriptures
                        FenvavoStudyScriptures_PrintPage(e)

                    Case EnumResource.FenvavoUniqueVerses
                        FenvavoUniqueVerses_PrintPage(e)

                    Case EnumResource.FenvavoStudyPkg
                        Select Case FenvavoStudyPkgConfig
                            Case EnumFenvavoStudyPkgConfig.QuestionsCompleteVerses, EnumFenvavoStudyPkgConfig.QuestionsOnlyByChapterVerse, EnumFenvavoStudyPkgConfig.QuestionsOnlyByVerseChapter
                                FenvavoStudyPkg_Questions_PrintPage(e)
                            Case EnumFenvavoStudyPkgConfig.OnceUsedByAlpha, EnumFenvavoStudyPkgConfig.OnceUsedByChrono, EnumFenvavoStudyPkgConfig.TwiceUsedByAlpha, EnumFenvavoStudyPkgConfig.TwiceUsedByChrono, EnumFenvavoStudyPkgConfig.TwiceUsedByLast, EnumFenvavoStudyPkgConfig.ThriceUsedByAlpha, EnumFenvavoStudyPkgConfig.ThriceUsedByChrono, EnumFenvavoStudyPkgConfig.ThriceUsedByLast
                                FenvavoStudyPkg_Keywords_PrintPage(e)
                            Case EnumFenvavoStudyPkgConfig.AnimalsByAlpha, EnumFenvavoStudyPkgConfig.AnimalsByChrono, EnumFenvavoStudyPkgConfig.AnimalsByVerseNbr, EnumFenvavoStudyPkgConfig.BodyPartsByAlpha, EnumFenvavoStudyPkgConfig.BodyPartsByChrono, EnumFenvavoStudyPkgConfig.BodyPartsByVerseNbr, EnumFenvavoStudyPkgConfig.GeoByAlpha, EnumFenvavoStudyPkgConfig.GeoByChrono, EnumFenvavoStudyPkgConfig.GeoByVerseNbr, EnumFenvavoStudyPkgConfig.ProperByAlpha, EnumFenvavoStudyPkgConfig.ProperByChrono, EnumFenvavoStudyPkgConfig.ProperByVerseNbr
                                FenvavoStudyPkg_Lists_PrintPage(e)

                        End Select
                    Case EnumResource.FENVAVOWorkbook
                        Select Case FenvavoWorkbookConfig
                            Case EnumFenvavoWorkbookConfig.StudyQuizzes
                                FenvavoWorkbook_StudyQuizzes_PrintPage(e)
                            Case EnumFenvavoWorkbookConfig.LocateThisVerseBeginnings, EnumFenvavoWorkbookConfig.LocateThisVerseEndings
                                FenvavoWorkbook_LocateThisVerse_PrintPage(e)
                            Case EnumFenvavoWorkbookConfig.OnceUsedWordsFitb
                                FenvavoWorkbook_OnceUsedWordsFitb_PrintPage(e)
                            Case EnumFenvavoWorkbookConfig.FirstAndLastWords
                                FenvavoWorkbook_FirstAndLastWords_PrintPage(e)
                            Case EnumFenvavoWorkbookConfig.OnceUsedWords
                                FenvavoWorkbook_OnceUsedWords_PrintPage(e)
                            Case EnumFenvavoWorkbookConfig.TwiceUsedWords
                                FenvavoWorkbook_TwiceUsedWords_PrintPage(e)
                        End Select
                    Case EnumResource.Flashcards
                        Flashcards_PrintPage(e)

                    Case EnumResource.FlashcardsBorder
                        FlashcardsBorder_PrintPage(e)

                    Case EnumResource.FenvavoFlashcards
                        FenvavoFlashcards_PrintPage_10up(e)

                End Select

            End If 'no more lines, but might need to print another page

            'PRINT FROM/TO CONTROLS
            If PdocLocal.PrinterSettings.FromPage = 0 Or PageCount >= PdocLocal.PrinterSettings.FromPage Then
                'going at or after FROM PAGE
                'only if HasMorePages is set False will a BreakPoint be immediately activated after painting on the first page on upon reaching the FROM PAGE
            Else
                'we are below the lowest requested page
                If e.HasMorePages Then
                    'HasMorePages is set "true" and this block is executed only when FROM PAGE has been set greater than 1 in the Printer Setup window.
                    'One of the many different printing alternatives offered by MS is to do caching.  That is rendering the entire print document ahead of time.  Then waiting for the final calls to print:
                    '1) the Printer Setup Dialog appears
                    '2) under Page Range (the 3rd set of buttons) the user selects the FromPage button
                    '3) and provides an integer (beginning page)
                    'If the via caching approach to printing intermediate pages is used all the caching pages would render but none would print except those with pagenumbers greater than the requested beginning page.

                    'This rendering during printing is wasted time, but has the benefit of reserving the caching method for future use
                    If System.Diagnostics.Debugger.IsAttached Then Stop
                    ' This draws the next page onto the same Graphics, so only the page that
                    ' reaches FromPage is actually output.
                    GoTo PrintNextPage
                Else
                    ' The resource ran out before FromPage was reached, so nothing is printed.
                    e.Cancel = True 'jumps to Endprint
                End If
            End If

            'Topical Bible list type: a manual setting of a keyword page limit can cause the page
            'limit to be reached before the keyword section ends and prevents execution in the section started on.
            'basically we are turning off the IStart counter if the print page limit has already been reached
            If PdocLocal.PrinterSettings.ToPage > 0 And PageCount >= PdocLocal.PrinterSettings.ToPage Then
                e.HasMorePages = False
            End If

        End If

        'CATBOARD SHEET
        If InResourceParams.UseBottomFlag Then
            ' The catboard goes only on odd-numbered BASIC pages, which fall at the bottom of a
            ' stapled sheet.
            If InResourceParams.PaperSize = ModPrint.EnumPaperSize.BASIC And ModCommon.IsOdd(PageCount) Then
                'only draw on the bottom half of an odd stapled page, only for a Eastern package of resources
                'the user has to print; pageorientaion port; papersize stapled; duplex horiz,only on pages that are bottoms of stapled sheets
                PringPageDraw_Catboard(e)
            End If
        End If

        ' A False value here is the only signal that the current resource has finished and the
        ' package pointer should move on.
        If e.HasMorePages = False Then

NextResourceInPackage:
            'PACKAGE POINTER: Value is the next resource in the package

            'the Valley of PackageCount () is bounds checking and stores the valid values 0 to count-1 elements
            PackageCount += 1
            ' PackageCount is valid only from 0 to Count-1. Reaching Count means the whole package
            ' has been printed.
            If PackageCount >= PackageResources.Count Then

                'about to transfer to the first resource of the package, is any kind of blank page needed to complete a full stapled sheet?
                Dim PadNbr As Integer = 0

                'If the user made a manual entry for options of blank pages then no page padding is desired
                If BlankPageNotesMax = 0 Then
                    Select Case InResourceParams.PaperSize
                        Case ModPrint.EnumPaperSize.Stapled
                            ' With "/" the division gives a fraction, and CInt only matches it
                            ' when the total is a multiple of 4. For example, PageCount 10 gives
                            ' PadNbr 2 and 12 pages, or three stapled sheets of four faces. PadNbr
                            ' is always 0 to 3.
                            Do Until (PageCount + PadNbr) / 4 = CInt((PageCount + PadNbr) / 4)
                                PadNbr += 1
                            Loop
                        Case Else
                    End Select
                End If

                If PadNbr > 0 Then
                    'Padding with plain text blank pages to make in even # of total pages
                    BlankPageNotesMax = PadNbr
                    BlankPageNotesCount = 0
                    ' PackageCount already equals the old Count here, so after the Add it indexes
                    ' the new BlankPageNotes entry. The padding is added only once, because on the
                    ' next pass BlankPageNotesMax is no longer 0.
                    PackageResources.Add(EnumResource.BlankPageNotes)
                    PackagePrintingResourceThis = PackageResources(PackageCount)
                    e.HasMorePages = True
                Else
                    e.HasMorePages = False
                End If

            Else

                'Move to next resource in the Package, fenvavo workbook and resupply is officiallists generate () lists
                ResourceInit(PackageResources.Count - 1)

                e.HasMorePages = True
            End If

EndPrint:

        End If

    End Sub

    ''' <summary>
    ''' All three adjusts are reset first, so no value carries over from the previous resource.
    ''' </summary>
    Private Sub PrintPage_MarginAdjustments()
        Dim ShiftMarginLeft As Boolean

        PrintMarginLeftAdjust = 0
        PrintMarginTopAdjust = 0
        PrintHeightAdjust = 0
        Select Case InResourceParams.PaperSize
            Case ModPrint.EnumPaperSize.Letter
                Select Case ModInfo.Orgcodex
                    Case EnumOrgcodex.AG, EnumOrgcodex.AUW
                        Select Case InResourceParams.Resource
                            Case EnumResource.FenvavoStudyScriptures
                                Select Case FenvavoStudyScripturesConfig
                                    Case EnumFenvavoStudyScripturesConfig.Portrait, EnumFenvavoStudyScripturesConfig.Landscape
                                        ShiftMarginLeft = True
                                End Select
                            Case EnumResource.FenvavoStudyPkg, EnumResource.FENVAVOWorkbook, EnumResource.PackageFenvavoStudyPkg
                                ShiftMarginLeft = True
                        End Select
                        ' The left shift of 15 applies only to Letter paper for AG and AUW with
                        ' these resources.
                        If ShiftMarginLeft Then PrintMarginLeftAdjust = 15
                End Select
                ' Every Letter page gets 15 more layout height.
                PrintHeightAdjust = 15
            Case ModPrint.EnumPaperSize.HORZ, ModPrint.EnumPaperSize.HORZ_VIRTUAL, ModPrint.EnumPaperSize.DELUXE, ModPrint.EnumPaperSize.DELUXE_VIRTUAL
                Select Case ModInfo.Orgcodex
                    Case EnumOrgcodex.PATH, EnumOrgcodex.BBT
                    Case EnumOrgcodex.AG
                        If InResourceParams.Division = EnumDivision.AG_XP5 Then
                            PrintHeightAdjust = -20
                        End If
                End Select
            Case ModPrint.EnumPaperSize.BASIC, ModPrint.EnumPaperSize.BASIC_VIRTUAL, ModPrint.EnumPaperSize.Stapled
                'printes text sqs at the top of the stapled page, so overwrites the site title
                'while printing text the left to right gradient background is coming out as a rectangle instead
                If StudyTextBasicIndependent Then
                    PrintHeightAdjust = 0
                Else
                    'raise the print image so it overwrites and button numbers orginally sized for stapled page without margining
                    PrintHeightAdjust = 20
                    'the adjust is really 20, but the margin imposed by sys is only half that because the image is already 4 additional points from when PrintImage was
                    'information was printed at the very top of the page, now its raised another 20 to allow space for the title banner
                    PrintMarginTopAdjust = CType((PrintHeightAdjust / 2) * -1, Integer)
                End If
            Case Else

        End Select

    End Sub
    ''' <summary>
    ''' Draws a gray logo, a title and a point-value grid at a fixed height on the page.
    ''' </summary>
    Private Sub PringPageDraw_Catboard(e As System.Drawing.Printing.PrintPageEventArgs)
        'this prints an image on the bottom half of every other sheet.
        'it could be improved by having a global image variable that is updated anytime the program generates a change to the resourceset.nodes.setting(currentnode).configitem array
        'which affects image content of this printing resource

        Dim PenX As New Pen(Color.Black, 1)
        PenX.DashStyle = DashStyle.Solid
        ' This local PrintY hides the shared one, so the page's PrintY is not changed by the
        ' catboard.
        Dim PrintY As Integer = 730
        Dim Fontx As New Font("Arial", 20, FontStyle.Bold)
        Dim BoldFont As New Font("Arial", 20, FontStyle.Bold)
        Dim Rect As New Rectangle
        Rect.X = PrintMarginLeft - 10
        Rect.Y = PrintY
        Rect.Width = 200
        Rect.Height = 50
        ' These are the standard luminance weights. Each of R, G and B becomes 0.3R + 0.59G +
        ' 0.11B, which turns the logo gray while alpha passes through unchanged.
        Dim ColorMatrix As New ColorMatrix({New Single() {0.3, 0.3, 0.3, 0, 0}, New Single() {0.59, 0.59, 0.59, 0, 0}, New Single() {0.11, 0.11, 0.11, 0, 0}, New Single() {0, 0, 0, 1, 0}, New Single() {0, 0, 0, 0, 1}})
        Dim ImgAttributes As New System.Drawing.Imaging.ImageAttributes()
        ImgAttributes.SetColorMatrix(ColorMatrix)
        Dim bmp As New Bitmap(ModSt.LogoGetFile("C:\Users\Public\Documents\Projects\Graphics\Logos\" & ModInfo.Orgcodex.ToString, EnumOrgcodex.BBT, EnumDivision.None, True, False, "Title.jpg", True))
        e.Graphics.InterpolationMode = InterpolationMode.HighQualityBicubic
        e.Graphics.DrawImage(bmp, Rect, 0, 0, bmp.Width, bmp.Height, GraphicsUnit.Pixel, ImgAttributes)
        ModListViewExReport.ReportsCell(e.Graphics, "CATEGORY BOARD", e.MarginBounds.Left, PrintY + 5, e.MarginBounds.Width, Fontx.Height, Fontx, HorizontalAlignment.Center, False, False, False, Color.Black, Color.Black, 0)

        PrintY += Rect.Height

        ' There is one 75-wide column for each entry in QuesJeopardyPoints.
        Dim CatCount As Integer = QuesJeopardyPoints.Length
        Dim CellWidth As Integer = 75
        Dim TableWidth As Integer = CellWidth * CatCount
        Dim X1 As Integer = PrintMarginLeft - 10
        Dim Y1 As Integer
        Dim CellHeight As Integer = 45
        Dim X2 As Integer = e.MarginBounds.Width + 20
        ' Shortfall is the width of the left label column, so the columns end on the right at X1 +
        ' X2. For example, a margin width of 650 gives X2 of 670. With 5 columns the table is 375
        ' wide, leaving a Shortfall of 295. A Shortfall below 0 would push the columns left of X1.
        Dim Shortfall As Single = X2 - TableWidth


        Dim StartX As Integer = CType(X1 + Shortfall, Integer)

        ' The grid has six rows of 45: row 0 holds the point values and rows 1 to 5 are blank
        ' cells. The whole grid is 270 high.
        For R As Integer = 0 To 5
            ' The cell top is offset by half of what is left after the font height. A 45-high cell
            ' with a font 31 high gives an offset of 7.
            Y1 = PrintY + (CellHeight - BoldFont.Height) / 2
            ' The header row has no label cell on the left.
            If R <> 0 Then e.Graphics.DrawRectangle(PenX, X1, Y1, Shortfall, CellHeight)
            For I As Integer = 0 To CatCount - 1
                Dim X As Integer = StartX + (I * CellWidth)
                Y1 = PrintY + (CellHeight - BoldFont.Height) / 2
                If R = 0 Then ModListViewExReport.ReportsCell(e.Graphics, QuesJeopardyPoints(I).ToString, X, Y1, CellWidth, CellHeight, BoldFont, HorizontalAlignment.Center, False, False, False, Color.Black, Color.Black, 0)
                e.Graphics.DrawRectangle(PenX, X, Y1, CellWidth, CellHeight)
            Next
            PrintY += CellHeight
        Next
        PenX.Dispose()
        Fontx.Dispose()
        BoldFont.Dispose()
        ImgAttributes.Dispose()
        bmp.Dispose()


    End Sub
End Module
