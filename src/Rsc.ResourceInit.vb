' Keeps a package's resources and configs in two parallel lists, resets the shared print state
' before each resource is rendered, and fills a list view with the resources offered to the
' running program. ResourceAdd appends to PackageResources and PackageConfigs together, and
' ResourceInit reads both at index PackageCount, so the lists must stay the same length and
' PackageCount must point at an entry already added. ResourceInit clears counters, picks the
' multi-up grid and virtual paper size from InResourceParams.PaperSize, builds VirtualPdoc, then
' calls the Init routine for that resource and warns when IMax is still 0. ResourceLsvPop rebuilds
' the list view's groups in EnumResourceType order and adds items through ResourceLsvAdd, which
' filters each item by ModInfo.Orgcodex.
Partial Module Rsc

    ''' <summary>
    ''' Both lists are appended in the same call, so index i of PackageResources and index i of
    ''' PackageConfigs always describe the same entry; ResourceInit depends on that pairing. An
    ''' omitted Config is stored as 0.
    ''' </summary>
    Private Sub ResourceAdd(Resource As EnumResource, Optional Config As Integer = 0)
        PackageResources.Add(Resource)
        PackageConfigs.Add(Config)
    End Sub

    ''' <summary>
    ''' Must run once before each resource of a package is rendered, after PackageCount has been
    ''' moved to that resource, because everything below reads or resets module-level state shared
    ''' with the rendering code.
    ''' </summary>
    Private Sub ResourceInit(LastResourceInPackage As Boolean)
        ShrinkTargetPageCount = 0
        ResourcePageCount = 0
        ' PackageCount has to lie between 0 and Count - 1 of both lists, or the List indexer
        ' throws ArgumentOutOfRangeException.
        PackagePrintingResourceThis = PackageResources(PackageCount)
        CurrentConfig = PackageConfigs(PackageCount)
        ' The underline lists from the previous resource are dropped here and stay Nothing until
        ' something later assigns them.
        StudyTextBlackUnderlineEntrys = Nothing
        StudyTextRedUnderlineEntrys = Nothing
        IStart = 0
        ICommitted = 0
        FillerPageFlag = False
        BlankPageNotesMax = 0
        BlankPageNotesCount = 0
        EnumerationCounter = 0
        ' This is computed before the Select. It uses the package-level InResourceParams.Resource
        ' and the FenvavoColorCodedPagesConfig value in effect on entry, not the resource being
        ' initialised.
        FenvavoProductNbr = Fenvavo_ProductNbr(InResourceParams.Division, InResourceParams.Resource, FenvavoColorCodedPagesConfig, False)
        ' Only the price is cleared; the product number above is recomputed on every call instead.
        FenvavoPrice = 0

        ' Defaults are a 1 by 1 grid with no offset, printed on the real paper size. The Select
        ' below changes this for three sizes: HORZ gives 2 rows by 1 column on HORZ_VIRTUAL,
        ' DELUXE gives 1 row by 2 columns on DELUXE_VIRTUAL, and BASIC gives 1 row by 2 columns on
        ' BASIC_VIRTUAL. Any other size, such as JOURNAL, keeps 1 by 1 and the real size.
        LayoutOffsetX = 0
        LayoutOffsetY = 0
        LayoutRowMax = 1
        LayoutColMax = 1
        LayoutVirtualPapersize = InResourceParams.PaperSize
        Select Case InResourceParams.PaperSize
            Case EnumPaperSize.HORZ
                LayoutRowMax = 2
                LayoutVirtualPapersize = EnumPaperSize.HORZ_VIRTUAL
            Case EnumPaperSize.DELUXE
                LayoutColMax = 2
                LayoutVirtualPapersize = EnumPaperSize.DELUXE_VIRTUAL
            Case EnumPaperSize.BASIC
                LayoutRowMax = 1
                LayoutColMax = 2
                LayoutVirtualPapersize = EnumPaperSize.BASIC_VIRTUAL
        End Select

        ' PdocPaperSize turns the chosen enum into a Printing.PaperSize, so for HORZ, DELUXE and
        ' BASIC the document's default page is the virtual size rather than the physical sheet.
        Dim PaperSizeVirtual As Printing.PaperSize = PdocPaperSize(LayoutVirtualPapersize)
        ' Landscape is only ever switched on here. For every other resource it keeps the value it
        ' had on entry. For example, after a Flashcards resource the next resource is built with
        ' Landscape still True, and after FenvavoFlashcards it is built with False.
        If PackagePrintingResourceThis = EnumResource.Flashcards OrElse PackagePrintingResourceThis = EnumResource.FlashcardsBorder Then Landscape = True
        ' A new PrintDocument on each call means page settings from the previous resource are not
        ' carried into VirtualPdoc.
        VirtualPdoc = New Printing.PrintDocument()
        ' Landscape is set above for the resource being initialised, before VirtualPdoc reads it.
        ' The flashcard cases below set the same value again.
        VirtualPdoc.DefaultPageSettings.Landscape = Landscape
        VirtualPdoc.DefaultPageSettings.PaperSize = PaperSizeVirtual

        ' This writes into InResourceParams itself, so with JOURNAL paper the footer stays off for
        ' every later resource that reads the same params.
        Select Case InResourceParams.PaperSize
            Case EnumPaperSize.JOURNAL
                InResourceParams.FooterFlag = False
        End Select

        ' IMax is not reset in this method, so a resource with no case here, such as a package
        ' entry, keeps whatever IMax the previous resource left.
        Select Case PackagePrintingResourceThis 'this conditional code reruns prior to each resource in package
            Case EnumResource.ColorTest
                ' ColorTest needs no Init routine; setting IMax to 1 also keeps the IMax = 0
                ' warning below from showing.
                IMax = 1

            Case EnumResource.LeaderGuide, EnumResource.LeaderGuideSampler
                ' The sampler shares the full guide's Init; only the config passed in can differ
                ' between them.
                LeaderGuide_Init(CurrentConfig)

            Case EnumResource.Homework
                Homework_Init(CurrentConfig)

            Case EnumResource.AuxPageAd, EnumResource.AuxPageForward, EnumResource.AuxPageBreakdown
                IMax = 1

            Case EnumResource.AuxPageChartChapters, EnumResource.AuxPageChartVerses
                ' One Init serves both chart kinds, so the resource itself is passed for it to
                ' tell chapters from verses.
                AuxPageChart_Init(PackagePrintingResourceThis)

            Case EnumResource.AuxPageMemories
                AuxPageMemories_Init()

            Case EnumResource.PreTitle
                PreTitle_Init()

            Case EnumResource.RuleBook
                RuleBook_Init()

            Case EnumResource.ScoreBook, EnumResource.ScorePad
                ScoreBook_Init()

            Case EnumResource.Crosswords
                ' Crosswords, WordSearch and BubbleTest share Blanks_Init and pass their own
                ' resource and the requested range so that one routine can build all three.
                Blanks_Init(PackagePrintingResourceThis, InResourceParams.Range, CurrentConfig)

            Case EnumResource.WordSearch
                Blanks_Init(PackagePrintingResourceThis, InResourceParams.Range, CurrentConfig)

            Case EnumResource.BubbleTest
                Blanks_Init(PackagePrintingResourceThis, InResourceParams.Range, CurrentConfig)

            Case EnumResource.KeywordTest
                KeywordTest_Init(CurrentConfig)

            Case EnumResource.Fitb
                Fitb_Init(CurrentConfig)

            Case EnumResource.Prompterizer
                Prompterizer_Init(CurrentConfig)

            Case EnumResource.Commentary
                Commentary_Init(CurrentConfig)

            Case EnumResource.Discussion
                Discussion_Init(CurrentConfig)

            Case EnumResource.SqTest
                SqTest_Init(CurrentConfig)

            Case EnumResource.Sq
                Sq_Init(CurrentConfig)

            Case EnumResource.RapidFire
                RapidFire_Init(CurrentConfig)

            Case EnumResource.MemoryVerseSheets, EnumResource.MemoryVerseChart
                MemoryVerseSheets_Init(CurrentConfig)

            Case EnumResource.KeywordBook
                KeywordBook_Init(CurrentConfig)

            Case EnumResource.StudyText
                StudyText_Init(CurrentConfig)

            Case EnumResource.SectionList
                SectionList_Init(CurrentConfig)

            Case EnumResource.Endnotes
                Endnotes_Init(CurrentConfig)

            Case EnumResource.Custom
                Custom_Init(CurrentConfig)

            Case EnumResource.VersesFull
                VersesFull_Init(CurrentConfig)

            Case EnumResource.VersesPartial
                VersesPartial_Init(CurrentConfig)

            Case EnumResource.Jump
                Jump_Init(CurrentConfig)

            Case EnumResource.Concordance
                Concordance_Init(CurrentConfig)

            Case EnumResource.OfficialLists
                Officiallists_Init(CurrentConfig)

            Case EnumResource.Questions
                Questions_Init(CurrentConfig)

            Case EnumResource.FenvavoColorCodedPages
                FenvavoColorCodedPages_Init(CurrentConfig)

            Case EnumResource.FenvavoConcordance
                FenvavoConcordance_Init(CurrentConfig)

            Case EnumResource.FenvavoStudyScriptures
                FenvavoStudyScriptures_Init(CurrentConfig)

            Case EnumResource.FenvavoUniqueVerses
                FenvavoUniqueVerses_Init(CurrentConfig)

            Case EnumResource.FenvavoStudyPkg
                FenvavoStudyPkg_Init(CurrentConfig)

            Case EnumResource.FENVAVOWorkbook
                FenvavoWorkbook_Init(CurrentConfig)

            Case EnumResource.Flashcards
                ' The config is copied into FlashcardsConfig and Fontsize is set to 11 before
                ' Flashcards_Init runs, so the Init sees both values.
                FlashcardsConfig = CurrentConfig
                Landscape = True
                InResourceParams.Fontsize = 11
                ' The logo comes from the verbiage CSV, looked up by division, the resource name,
                ' the Image subtag, paper size and colour flag. Only the first row returned is
                ' used, and an empty result leaves FlashcardsLogo as it was.
                Dim Verbs As List(Of StructVerbiage) = VerbiageGetFromCsv(InResourceParams.Division, "", EnumResource.Flashcards.ToString, EnumSubTag.Image.ToString, 0, InResourceParams.PaperSize, 1, InResourceParams.ColorFlag)
                If Verbs.Count > 0 Then FlashcardsLogo = Verbs(0)
                Flashcards_Init()

            Case EnumResource.FlashcardsBorder
                ' Here the Init runs before Fontsize is set, so it sees the value left from
                ' earlier. The Flashcards case sets Fontsize before its own Init.
                FlashcardsBorder_Init(CurrentConfig)
                Landscape = True
                InResourceParams.Fontsize = 11

            Case EnumResource.FenvavoFlashcards
                ' Landscape is set False only after VirtualPdoc was built, so this resource's
                ' VirtualPdoc keeps the orientation held on entry, and the False takes effect for
                ' the next resource instead.
                FenvavoFlashcards_Init(CurrentConfig)
                Landscape = False
                InResourceParams.Fontsize = 11
                ' This is built after the Init call, so it uses FenvavoFlashcardsConfig as that
                ' call leaves it.
                PdfItem = "FLASH-" & FenvavoFlashcardsConfig.ToString
        End Select
        ' IMax still 0 after the Init means no items were found. The warning appears only when
        ' ResourceInvalidMessage is not empty, and it puts the resource name on a line above the
        ' message text. This method never sets ResourceInvalidMessage; it only reads it.
        If IMax = 0 Then
            If ResourceInvalidMessage <> "" Then
                MessageBox.Show(PackagePrintingResourceThis.ToString & vbCrLf & ResourceInvalidMessage, ProgTitle, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            End If
        End If
        ' IStart and ICommitted are cleared a second time after the Init call, so any value an
        ' Init routine left in them is discarded and rendering starts from 0.
        IStart = 0
        ICommitted = 0
    End Sub

    ''' <summary>
    ''' Rebuilds the list from nothing on every call: items, columns and groups are cleared or
    ''' re-created, and Iml supplies the small icons. Only the Pririlor program id adds any items.
    ''' </summary>
    Public Sub ResourceLsvPop(LsvEx As ListViewEx, Iml As ImageList)
        LsvEx.Items.Clear()
        LsvEx.Columns.Clear()
        LsvEx.Initialized = False
        LsvEx.SmallImageList = Iml
        ' A single untitled column holds the resource text, and its width is then set by
        ' LsvColWidth.
        LsvEx.Columns.Add("")
        LsvColWidth(LsvEx, 0, True)
        ' Groups are added in the order GetValues returns, which is ascending enum value.
        ' ResourceLsvAdd later picks Groups(Group) by the enum's integer value, so this lines up
        ' only while EnumResourceType values run 0, 1, 2 and so on with no gaps.
        For Each rt As EnumResourceType In System.Enum.GetValues(GetType(EnumResourceType))
            ' A value with no case below still gets a group, with an empty header, so that group
            ' positions stay aligned with the enum values.
            Dim Group As String = String.Empty
            Select Case rt
                Case EnumResourceType.Samples
                    Group = "Samples"
                Case EnumResourceType.Dynamics
                    Group = "Dynamic"
                Case EnumResourceType.Statics
                    Group = "Static"
                Case EnumResourceType.Books
                    Group = "Books"
                Case EnumResourceType.Accessories
                    Group = "Accessories"
                Case EnumResourceType.FlashCards
                    Group = "Flash Cards"
                Case EnumResourceType.Packages
                    Group = "Packages"
            End Select
            LsvEx.Groups.Add(New ListViewGroup(Group, HorizontalAlignment.Left))
        Next

        Select Case ProgInfo.Id

            Case EnumProgId.Pririlor
                ' Each call gives the group, the resource, a config of -1 that is unused by the
                ' resource list, the label text, and the org codes for which the item is shown.
                ResourceLsvAdd(LsvEx, EnumResourceType.Books, EnumResource.StudyText, -1, EnumResource.StudyText.ToString,
                               New EnumOrgcodex() {EnumOrgcodex.BBT, EnumOrgcodex.BBB, EnumOrgcodex.AG, EnumOrgcodex.PH, EnumOrgcodex.UPCSR, EnumOrgcodex.UPCJR, EnumOrgcodex.AACS,
                                                   EnumOrgcodex.MACSA, EnumOrgcodex.OVBQ, EnumOrgcodex.FM, EnumOrgcodex.BQF, EnumOrgcodex.CMA, EnumOrgcodex.NAZ, EnumOrgcodex.SA, EnumOrgcodex.WBB, EnumOrgcodex.SIM})
                ResourceLsvAdd(LsvEx, EnumResourceType.Books, EnumResource.Homework, -1, EnumResource.Homework.ToString,
                               New EnumOrgcodex() {EnumOrgcodex.BBB})
                ResourceLsvAdd(LsvEx, EnumResourceType.Books, EnumResource.MemoryVerseSheets, -1, EnumResource.MemoryVerseSheets.ToString,
                               New EnumOrgcodex() {EnumOrgcodex.BBT, EnumOrgcodex.BBB})
                ResourceLsvAdd(LsvEx, EnumResourceType.Books, EnumResource.MemoryVerseChart, -1, EnumResource.MemoryVerseChart.ToString,
                               New EnumOrgcodex() {EnumOrgcodex.BBT, EnumOrgcodex.BBB})
                ResourceLsvAdd(LsvEx, EnumResourceType.Books, EnumResource.SectionList, -1, EnumResource.SectionList.ToString,
                               New EnumOrgcodex() {EnumOrgcodex.AG, EnumOrgcodex.NAZ})
                ResourceLsvAdd(LsvEx, EnumResourceType.Books, EnumResource.Endnotes, -1, EnumResource.Endnotes.ToString,
                               New EnumOrgcodex() {EnumOrgcodex.AG, EnumOrgcodex.NAZ, EnumOrgcodex.SA, EnumOrgcodex.WBB})
                ResourceLsvAdd(LsvEx, EnumResourceType.Books, EnumResource.Custom, -1, EnumResource.Custom.ToString,
                               New EnumOrgcodex() {EnumOrgcodex.MACSA})
                ResourceLsvAdd(LsvEx, EnumResourceType.Books, EnumResource.VersesFull, -1, EnumResource.VersesFull.ToString,
                               New EnumOrgcodex() {EnumOrgcodex.MACSA, EnumOrgcodex.FM})
                ResourceLsvAdd(LsvEx, EnumResourceType.Books, EnumResource.VersesPartial, -1, EnumResource.VersesPartial.ToString,
                               New EnumOrgcodex() {EnumOrgcodex.UPCSR, EnumOrgcodex.UPCJR})
                ResourceLsvAdd(LsvEx, EnumResourceType.Books, EnumResource.Jump, -1, EnumResource.Jump.ToString,
                               New EnumOrgcodex() {EnumOrgcodex.UPCSR, EnumOrgcodex.UPCJR})
                ResourceLsvAdd(LsvEx, EnumResourceType.Books, EnumResource.Concordance, -1, EnumResource.Concordance.ToString,
                               New EnumOrgcodex() {EnumOrgcodex.BBT, EnumOrgcodex.AG, EnumOrgcodex.UPCSR, EnumOrgcodex.UPCJR, EnumOrgcodex.AACS,
                                                   EnumOrgcodex.MACSA, EnumOrgcodex.OVBQ, EnumOrgcodex.FM, EnumOrgcodex.CMA, EnumOrgcodex.NAZ, EnumOrgcodex.SA, EnumOrgcodex.WBB})
                ResourceLsvAdd(LsvEx, EnumResourceType.Books, EnumResource.OfficialLists, -1, EnumResource.OfficialLists.ToString,
                               New EnumOrgcodex() {EnumOrgcodex.BBT, EnumOrgcodex.AG, EnumOrgcodex.UPCSR, EnumOrgcodex.UPCJR,
                                                  EnumOrgcodex.AACS, EnumOrgcodex.MACSA, EnumOrgcodex.OVBQ, EnumOrgcodex.PH, EnumOrgcodex.FM, EnumOrgcodex.CMA, EnumOrgcodex.NAZ, EnumOrgcodex.SA, EnumOrgcodex.WBB})
                ResourceLsvAdd(LsvEx, EnumResourceType.Books, EnumResource.Questions, -1, EnumResource.Questions.ToString,
                               New EnumOrgcodex() {EnumOrgcodex.AG})
                ResourceLsvAdd(LsvEx, EnumResourceType.Books, EnumResource.RapidFire, -1, EnumResource.RapidFire.ToString,
                               New EnumOrgcodex() {EnumOrgcodex.BBT, EnumOrgcodex.BBB})
                ResourceLsvAdd(LsvEx, EnumResourceType.Books, EnumResource.Prompterizer, -1, EnumResource.Prompterizer.ToString,
                               New EnumOrgcodex() {EnumOrgcodex.BBT, EnumOrgcodex.BBB})
                ResourceLsvAdd(LsvEx, EnumResourceType.Books, EnumResource.LeaderGuide, -1, EnumResource.LeaderGuide.ToString,
                               New EnumOrgcodex() {EnumOrgcodex.BBB})
                ResourceLsvAdd(LsvEx, EnumResourceType.Books, EnumResource.FenvavoColorCodedPages, -1, EnumResource.FenvavoColorCodedPages.ToString,
                               New EnumOrgcodex() {EnumOrgcodex.UPCSR, EnumOrgcodex.UPCJR})
                ResourceLsvAdd(LsvEx, EnumResourceType.Books, EnumResource.FenvavoConcordance, -1, EnumResource.FenvavoConcordance.ToString,
                               New EnumOrgcodex() {EnumOrgcodex.UPCSR})
                ResourceLsvAdd(LsvEx, EnumResourceType.Books, EnumResource.FenvavoStudyScriptures, -1, EnumResource.FenvavoStudyScriptures.ToString,
                               New EnumOrgcodex() {EnumOrgcodex.UPCSR, EnumOrgcodex.UPCJR})
                ResourceLsvAdd(LsvEx, EnumResourceType.Books, EnumResource.FenvavoUniqueVerses, -1, EnumResource.FenvavoUniqueVerses.ToString,
                               New EnumOrgcodex() {EnumOrgcodex.UPCSR, EnumOrgcodex.UPCJR})
                ResourceLsvAdd(LsvEx, EnumResourceType.Books, EnumResource.FenvavoStudyPkg, -1, EnumResource.FenvavoStudyPkg.ToString,
                               New EnumOrgcodex() {EnumOrgcodex.UPCSR, EnumOrgcodex.UPCJR})
                ResourceLsvAdd(LsvEx, EnumResourceType.Books, EnumResource.FENVAVOWorkbook, -1, EnumResource.FENVAVOWorkbook.ToString,
                               New EnumOrgcodex() {EnumOrgcodex.UPCSR, EnumOrgcodex.UPCJR})

                ResourceLsvAdd(LsvEx, EnumResourceType.Accessories, EnumResource.RuleBook, -1, EnumResource.RuleBook.ToString,
                               New EnumOrgcodex() {EnumOrgcodex.BBT})
                ResourceLsvAdd(LsvEx, EnumResourceType.Accessories, EnumResource.ScoreBook, -1, EnumResource.ScoreBook.ToString,
                               New EnumOrgcodex() {EnumOrgcodex.BBT})
                ResourceLsvAdd(LsvEx, EnumResourceType.Accessories, EnumResource.ScorePad, -1, EnumResource.ScorePad.ToString,
                               New EnumOrgcodex() {EnumOrgcodex.BBT})

                ResourceLsvAdd(LsvEx, EnumResourceType.FlashCards, EnumResource.Flashcards, -1, EnumResource.Flashcards.ToString,
                               New EnumOrgcodex() {EnumOrgcodex.BBT, EnumOrgcodex.BBB, EnumOrgcodex.AG, EnumOrgcodex.AACS, EnumOrgcodex.MACSA,
                                                   EnumOrgcodex.OVBQ, EnumOrgcodex.FM, EnumOrgcodex.CMA, EnumOrgcodex.NAZ, EnumOrgcodex.SA, EnumOrgcodex.WBB})
                ResourceLsvAdd(LsvEx, EnumResourceType.FlashCards, EnumResource.FenvavoFlashcards, -1, EnumResource.FenvavoFlashcards.ToString,
                               New EnumOrgcodex() {EnumOrgcodex.UPCSR, EnumOrgcodex.UPCJR})

                ' A first element of -1 makes ResourceLsvAdd skip the org-code lookup entirely.
                ResourceLsvAdd(LsvEx, EnumResourceType.Packages, EnumResource.PackageAuxPages, -1, EnumResource.PackageAuxPages.ToString,
                               New EnumOrgcodex() {-1})
                ResourceLsvAdd(LsvEx, EnumResourceType.Packages, EnumResource.PackageStudyGuide, -1, EnumResource.PackageStudyGuide.ToString,
                               New EnumOrgcodex() {EnumOrgcodex.BBT, EnumOrgcodex.BBB})
                ResourceLsvAdd(LsvEx, EnumResourceType.Packages, EnumResource.PackageFitb, -1, EnumResource.PackageFitb.ToString,
                               New EnumOrgcodex() {EnumOrgcodex.BBT, EnumOrgcodex.BBB})
                ResourceLsvAdd(LsvEx, EnumResourceType.Packages, EnumResource.PackageLeaderGuide, -1, EnumResource.PackageLeaderGuide.ToString,
                               New EnumOrgcodex() {EnumOrgcodex.BBB})
                ResourceLsvAdd(LsvEx, EnumResourceType.Packages, EnumResource.PackageQuizBookDeluxe, -1, EnumResource.PackageQuizBookDeluxe.ToString,
                               New EnumOrgcodex() {EnumOrgcodex.AG, EnumOrgcodex.PH, EnumOrgcodex.AACS, EnumOrgcodex.MACSA, EnumOrgcodex.OVBQ, EnumOrgcodex.FM, EnumOrgcodex.CMA, EnumOrgcodex.NAZ, EnumOrgcodex.SA, EnumOrgcodex.WBB})
                ' The same resource appears twice with disjoint org-code sets, so at most one of
                ' the two is shown for a given Orgcodex. The UPCSR/UPCJR label starts with a
                ' product number, so when that number is not empty the StartsWith test in
                ' ResourceLsvAdd fails and the word Package stays in the label.
                ResourceLsvAdd(LsvEx, EnumResourceType.Packages, EnumResource.PackageQuizBookDeluxe, -1, Fenvavo_ProductNbr(OrgcodexDefaultDivision, EnumResource.PackageQuizBookDeluxe, EnumFenvavoColorCodedPagesConfig.FullSizeRegular, True) & EnumResource.PackageQuizBookDeluxe.ToString,
                               New EnumOrgcodex() {EnumOrgcodex.UPCSR, EnumOrgcodex.UPCJR})
                ResourceLsvAdd(LsvEx, EnumResourceType.Packages, EnumResource.PackageQuizBookScripture, -1, EnumResource.PackageQuizBookScripture.ToString,
                               New EnumOrgcodex() {EnumOrgcodex.AG, EnumOrgcodex.AACS, EnumOrgcodex.BQF, EnumOrgcodex.CMA, EnumOrgcodex.NAZ, EnumOrgcodex.SA, EnumOrgcodex.SIM})
                ResourceLsvAdd(LsvEx, EnumResourceType.Packages, EnumResource.PackageQuizBookBasic, -1, EnumResource.PackageQuizBookBasic.ToString,
                               New EnumOrgcodex() {EnumOrgcodex.AG, EnumOrgcodex.AACS, EnumOrgcodex.FM, EnumOrgcodex.CMA})
                ResourceLsvAdd(LsvEx, EnumResourceType.Packages, EnumResource.PackageCharting, -1, EnumResource.PackageCharting.ToString,
                               New EnumOrgcodex() {EnumOrgcodex.UPCSR, EnumOrgcodex.UPCJR})
                ResourceLsvAdd(LsvEx, EnumResourceType.Packages, EnumResource.PackageRapidFire, -1, EnumResource.PackageRapidFire.ToString,
                               New EnumOrgcodex() {EnumOrgcodex.BBT})
                ResourceLsvAdd(LsvEx, EnumResourceType.Packages, EnumResource.PackageConcordanceLists, -1, EnumResource.PackageConcordanceLists.ToString,
                               New EnumOrgcodex() {EnumOrgcodex.BBT})
                ResourceLsvAdd(LsvEx, EnumResourceType.Packages, EnumResource.PackageFenvavoWorkBook, -1, Fenvavo_ProductNbr(OrgcodexDefaultDivision, EnumResource.PackageFenvavoWorkBook, EnumFenvavoColorCodedPagesConfig.FullSizeRegular, True) & EnumResource.PackageFenvavoWorkBook.ToString,
                               New EnumOrgcodex() {EnumOrgcodex.UPCSR, EnumOrgcodex.UPCJR})
                ' As with the deluxe quiz book, BBT and the UPC codes get separate entries for the
                ' same package, so a single Orgcodex shows at most one of the two.
                ResourceLsvAdd(LsvEx, EnumResourceType.Packages, EnumResource.PackageConcordanceLists, -1, Fenvavo_ProductNbr(OrgcodexDefaultDivision, EnumResource.PackageConcordanceLists, EnumFenvavoColorCodedPagesConfig.FullSizeRegular, True) & EnumResource.PackageConcordanceLists.ToString,
                               New EnumOrgcodex() {EnumOrgcodex.UPCSR, EnumOrgcodex.UPCJR})
                ResourceLsvAdd(LsvEx, EnumResourceType.Packages, EnumResource.PackageFenvavoStudyPkg, -1, Fenvavo_ProductNbr(OrgcodexDefaultDivision, EnumResource.PackageFenvavoStudyPkg, EnumFenvavoColorCodedPagesConfig.FullSizeRegular, True) & EnumResource.PackageFenvavoStudyPkg.ToString,
                               New EnumOrgcodex() {EnumOrgcodex.UPCSR, EnumOrgcodex.UPCJR})
        End Select
        ' Initialized stays False while items are added and becomes True just before the first
        ' item is checked.
        LsvEx.Initialized = True
        ' Items(0) needs at least one item. For Pririlor the AuxPages package is always added
        ' because its list is -1. Any other program id leaves the list empty, and this line then
        ' throws ArgumentOutOfRangeException.
        LsvEx.Items(0).Checked = True
    End Sub

    ''' <summary>
    ''' OrgCodexValid must contain at least one element, because element 0 is read before any other
    ''' test. The Or operator evaluates both sides, so the IndexOf search also runs when the list is
    ''' the -1 form.
    ''' </summary>
    Private Sub ResourceLsvAdd(Lsv As ListView, Group As EnumResourceType, Resource As EnumResource, Config As Integer, Descrip As String, ParamArray OrgCodexValid() As EnumOrgcodex)
        ' Replace removes every occurrence, not just the leading one. For example, PackageFitb
        ' becomes Fitb and PackageStudyGuide becomes StudyGuide.
        If Descrip.StartsWith("Package") Then Descrip = Descrip.Replace("Package", "")
        If OrgCodexValid(0) = -1 Or Array.IndexOf(OrgCodexValid, ModInfo.Orgcodex) >= 0 Then
            With LsvItemAdd(Lsv, False, "")
                ' What the item holds depends on the control's Name. LsvExResource stores the
                ' resource enum in Tag and places the item in its group. LsvExConfig stores the
                ' config as a string, for example "-1", and sets no group. Any other name leaves
                ' the item with empty text and no tag.
                Select Case Lsv.Name
                    Case "LsvExResource"
                        .Text = Descrip
                        .Tag = Resource
                        .Group = Lsv.Groups(Group)
                    Case "LsvExConfig"
                        .Text = Descrip
                        .Tag = Config.ToString
                End Select
                ' An icon is set only when the item's list has an image list. Apart from the
                ' Flashcards case, the image key is the enum name, so RuleBook looks up "RuleBook"
                ' through ImageListGetIndex.
                If .ImageList IsNot Nothing Then
                    Select Case Resource
                        Case EnumResource.Flashcards
                            .ImageIndex = ImageListGetIndex(.ImageList, "Flashcards")
                        Case Else
                            .ImageIndex = ImageListGetIndex(.ImageList, Resource.ToString)
                    End Select
                End If
            End With
        End If
    End Sub

End Module
