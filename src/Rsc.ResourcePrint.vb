' Runs one print job for a chosen resource or package. First it resets shared module state from
' the caller's parameters. It then resolves the verse range and builds an ordered list of resource
' parts with ResourceAdd, where the order and variant numbers depend on the resource, the Orgcodex
' and flags such as ForceBreakdownMode and MissionFlag. Next it composes the output file name in
' PdfName. State moves through shared module fields rather than parameters, so the values set here
' stay in place for ResourceInit and for the PrintDocument handlers wired up at the end. Printing
' runs only when IMax is nonzero after the list is initialised, and it repeats with a fresh
' PrintDocument while the page counts call for another pass.
Imports NorvoVex.ModCommon
Imports NorvoVex.ModPrint
Imports NorvoVex.ModRtz
Imports NorvoVex.ModSt

Partial Friend Module Rsc

    ''' <summary>
    ''' OutMessages is written only when the range resolves to verses; when RangeRefxs returns
    ''' Nothing the caller's list is left as it was. TempPdocSave is only stored in InPdocSave here
    ''' and is not used again in this method.
    ''' </summary>
    Public Sub ResourcePrint(TempPdocSave As Printing.PrintDocument, TempResourceParams As StructResourceParams, ByRef OutMessages As List(Of String))
        ' A local Boolean starts as False, so the theme lookup below gets False unless the
        ' resource and config select one of the flagged cases.
        Dim FenvavoFlipFlag As Boolean

        ' These shared fields are filled before anything else because every later step in this
        ' method reads InResourceParams and CurrentConfig rather than the parameter.
        InPdocSave = TempPdocSave
        InResourceParams = TempResourceParams
        CurrentConfig = InResourceParams.Config

        ' Both package trackers start at None so nothing from an earlier job counts as the
        ' resource now printing or the one printed before it.
        PackagePrintingResourceThis = EnumResource.None
        PackagePrintingResourceLast = EnumResource.None

        ' Font size, row limit and column width are zeroed here and are not set anywhere in this
        ' method, so they hold zero until code that runs later assigns them.
        ResourceFontsize = 0
        ResourceRowMax = 0
        ResourceColWidth = 0

        ' Cleared for every job; nothing in this method sets it back to True.
        StudyTextBasicIndependent = False

        ' The flag is True only for the Orgcodex values listed below, and only when the first
        ' book's Maxi matches one of the listed names. For example, CMA starting at "Luk" sets it,
        ' while AACS starting at "Luk" leaves it False.
        PrintAdjustForMassiveSize = False
        Select Case ModInfo.Orgcodex
            Case EnumOrgcodex.AACS
                Select Case TextData.Books(1).Maxi '' 1 = Book Start
                    Case "Mat", "Act"
                        PrintAdjustForMassiveSize = True
                End Select
            ' CMA and the WBB and OVBQ group below test the same three names, and AACS tests only
            ' two of them.
            Case EnumOrgcodex.CMA
                Select Case TextData.Books(1).Maxi '' 1 = Book Start
                    Case "Mat", "Luk", "Act"
                        PrintAdjustForMassiveSize = True
                End Select
            Case EnumOrgcodex.WBB, EnumOrgcodex.OVBQ
                Select Case TextData.Books(1).Maxi '' 1 = Book Start
                    Case "Mat", "Luk", "Act"
                        PrintAdjustForMassiveSize = True
                End Select
        End Select

        ' The list is emptied on every call but refilled only for UPCJR or UPCSR under the Georg
        ' program id, so for every other combination it stays empty.
        SubsetDivisionRefs.Clear()
        Select Case ModInfo.Orgcodex
            Case EnumOrgcodex.UPCJR, EnumOrgcodex.UPCSR
                ' The division used in the file name comes from the Orgcodex alone and not from
                ' InResourceParams.Division. UPCJR always reads the Beginner list and UPCSR always
                ' reads the Intermediate list.
                Dim TempDivision As EnumDivision
                Select Case ModInfo.Orgcodex
                    Case EnumOrgcodex.UPCJR
                        TempDivision = EnumDivision.UPCJR_Beginner
                    Case EnumOrgcodex.UPCSR
                        TempDivision = EnumDivision.UPCSR_Intermediate
                End Select
                If ProgInfo.Id = EnumProgId.Georg Then
                    Dim FilePath As String
                    ' The two modes differ only in the file prefix. With a division of
                    ' UPCSR_Intermediate the path ends in "\RefsBySection UPCSR_Intermediate" or
                    ' "\Refs UPCSR_Intermediate", followed by the extension from ExtWithDot.
                    If ModSt.ForceBreakdownMode Then
                        FilePath = ModCommon.PathProgFiles + "\RefsBySection " + TempDivision.ToString + ExtWithDot(EnumExt.txt)
                    Else '' When false will be For Coach, or when true, will be for testing
                        FilePath = ModCommon.PathProgFiles + "\Refs " + TempDivision.ToString + ExtWithDot(EnumExt.txt)
                    End If

                    Dim FileBody As String
                    ' ReadAllText throws when the file does not exist, and nothing here catches
                    ' that, so the whole print call fails in that case.
                    FileBody = My.Computer.FileSystem.ReadAllText(FilePath)
                    Dim CSVs() As String
                    ' The text is split only at CR LF pairs, and blank lines are dropped: "A" CR
                    ' LF "B" CR LF CR LF gives two entries, "A" and "B". Each entry is a whole
                    ' line, since commas inside it are not split. A file that uses bare LF endings
                    ' comes through as one entry.
                    CSVs = FileBody.Split(New String() {vbCrLf}, StringSplitOptions.RemoveEmptyEntries)
                    SubsetDivisionRefs.AddRange(CSVs)
                End If

                ' The flip flag is raised only for FENVAVO flashcards and for color-coded pages in
                ' the ICubed CSV, IPod or URLs configs. It only changes which theme FenvavoGetTheme
                ' returns.
                Select Case InResourceParams.Resource
                    Case EnumResource.FenvavoFlashcards
                        FenvavoFlipFlag = True
                    Case EnumResource.FenvavoColorCodedPages
                        Select Case CurrentConfig
                            Case EnumFenvavoColorCodedPagesConfig.ICubedCsv, EnumFenvavoColorCodedPagesConfig.IPod,
                                EnumFenvavoColorCodedPagesConfig.URLs
                                FenvavoFlipFlag = True
                        End Select
                End Select
                ' Only UPCJR and UPCSR reach this assignment, so for any other Orgcodex InTheme
                ' keeps whatever value it held before the call.
                InTheme = FenvavoGetTheme(InResourceParams.Division, FenvavoFlipFlag)
                ' This leaves the outer Select, which the end of the case would do anyway.
                Exit Select
        End Select

        ' Only the two folded paper sizes print in landscape. Every other size, including
        ' LargePrint and Legal, sets Landscape to False.
        Select Case InResourceParams.PaperSize
            Case EnumPaperSize.Folded, EnumPaperSize.FoldedSingle
                Landscape = True
            Case Else
                Landscape = False
        End Select

        ' DivTag is set only for the four FENVAVO divisions. Any other division leaves it unchanged.
        Select Case InResourceParams.Division
            Case EnumDivision.UPCSR_Experienced
                DivTag = "Exp"
            Case EnumDivision.UPCSR_Intermediate
                DivTag = "Int"
            Case EnumDivision.UPCJR_Junior
                DivTag = "Jr"
            Case EnumDivision.UPCJR_Beginner
                DivTag = "Beg"
        End Select

        ' IMax is zeroed here and tested before printing. Printing therefore happens only if some
        ' call made after this reset sets it to a nonzero value.
        IMax = 0
        Messages.Clear()
        PrivateMessages.Clear()
        ' True is passed as the second argument for every call. A Nothing result means no verse
        ' matched the range and filter, and that ends the job at the check below.
        HoldRefxs = RangeRefxs(InResourceParams.Range, True) '' Some other modules might use Holdrefxs to avoid being passed as a Param

        ' On this path the method only shows the warning. The cursor is not changed, nothing is
        ' printed and OutMessages is not assigned.
        If HoldRefxs Is Nothing Then
            MessageBox.Show("No valid verses found. Check your range and/or verse filter and try again.", ProgTitle(), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        Else
            ' The wait cursor set here is restored at the end of the Else block, after the print
            ' loop and the message hand-off.
            UpdateCursor(True, Cursors.WaitCursor)

            ' Reset along with the other shared state, so each call starts without entries left
            ' from an earlier run.
            HoldEntrys = Nothing

            ' The default text is set before the resource list is built, so it is in place for any
            ' code that runs during the build or the print passes.
            ResourceInvalidMessage = "Not enough found."

            ' Passed to PrintStart as its page-count argument and not changed anywhere else in
            ' this method.
            Dim TotalPagesPrinted As Integer = 1
            PackageCount = 0
            PackageResources.Clear()
            PackageConfigs.Clear()
            ' The test is on the enum member name in upper case. PackageFitb becomes "PACKAGEFITB"
            ' and sets the flag; Flashcards and StudyText leave it False.
            PackageFlag = InResourceParams.Resource.ToString.ToUpper.IndexOf("PACKAGE") >= 0   '' Used only by ResourceInitForEachGroup
            ' Branches that never assign PdfItem keep this empty value. PackageAuxPages and
            ' PackageCharting are among them, so their file name carries an empty item segment
            ' between dashes.
            PdfItem = ""

            ''==== Build Resources list, one item at a time
            Select Case InResourceParams.Resource
                Case EnumResource.Flashcards
                    ' Flashcards is the only single resource whose item name comes from a helper
                    ' rather than from the resource name. The config decides the item name.
                    PdfItem = FlashcardsPdf(CurrentConfig)
                    ResourceAdd(EnumResource.Flashcards, CurrentConfig)

                Case EnumResource.PackageStudyGuide '' These will only be Books program
                    PdfItem = "STUDYGUIDE"
                    ' Mission jobs skip the ad and blank lead pages, and they also get " MISSION"
                    ' appended to the file name further down.
                    If Not InResourceParams.MissionFlag Then
                        ResourceAdd(EnumResource.AuxPageAd, 0)
                        ResourceAdd(EnumResource.AuxPageBlank, 0)
                    End If
                    ' Only BBT and BBB add study-guide parts. Any other Orgcodex leaves the list
                    ' with at most the two lead pages added above.
                    Select Case ModInfo.Orgcodex
                        Case EnumOrgcodex.BBT
                            ResourceAdd(EnumResource.AuxPageForward, 0)
                            ResourceAdd(EnumResource.AuxPageChartVerses, 0)
                            ResourceAdd(EnumResource.PreTitle, 0)
                            ResourceAdd(EnumResource.StudyText, CurrentConfig)
                            ResourceAdd(EnumResource.PreTitle, 0)
                            ResourceAdd(EnumResource.RapidFire, 1)
                            ResourceAdd(EnumResource.PreTitle, 0)
                            ResourceAdd(EnumResource.MemoryVerseSheets, 0)
                            ResourceAdd(EnumResource.AuxPageMemories, 0)
                        Case EnumOrgcodex.BBB
                            ResourceAdd(EnumResource.AuxPageForward, 0)
                            ResourceAdd(EnumResource.AuxPageChartVerses, 0)
                            ResourceAdd(EnumResource.PreTitle, 0)
                            ResourceAdd(EnumResource.StudyText, CurrentConfig)
                            ResourceAdd(EnumResource.PreTitle, 0)
                            ResourceAdd(EnumResource.Homework, 1)
                            ResourceAdd(EnumResource.PreTitle, 0)
                            ResourceAdd(EnumResource.MemoryVerseSheets, 0)
                    End Select

                Case EnumResource.PackageFitb
                    PdfItem = "FITB"
                    ResourceAdd(EnumResource.PreTitle, 0)
                    ResourceAdd(EnumResource.StudyText, CurrentConfig)
                    Select Case CurrentConfig
                        ' The two response-style FITB configs get Prompterizer variant 1; every
                        ' other config gets variant 0.
                        Case EnumStudyTextConfig.FitbResponse, EnumStudyTextConfig.FitbDeluxe
                            ResourceAdd(EnumResource.Prompterizer, 1)
                        Case Else
                            ResourceAdd(EnumResource.Prompterizer, 0)
                    End Select

                Case EnumResource.PackageRapidFire
                    PdfItem = "RAPIDFIRE"
                    ResourceAdd(EnumResource.PreTitle, 0)
                    ResourceAdd(EnumResource.RapidFire, 0)

                Case EnumResource.PackageKeywordBook
                    PdfItem = "KEYWORDBOOK"
                    ' The package lists the KeywordBook resource twice, with variants 0 and then
                    ' 1, after one title page.
                    ResourceAdd(EnumResource.PreTitle, 0)
                    ResourceAdd(EnumResource.KeywordBook, 0)
                    ResourceAdd(EnumResource.KeywordBook, 1)

                ' FENVAVO organizations get only the FENVAVO concordance here, and the file is named
                ' CONCORD rather than CONCORDLISTS.
                Case EnumResource.PackageConcordanceLists
                    Select Case ModInfo.Orgcodex
                        Case EnumOrgcodex.BBT
                            PdfItem = "CONCORDLISTS"
                            ResourceAdd(EnumResource.PreTitle, 0)
                            ResourceAdd(EnumResource.OfficialLists, 1)
                            ResourceAdd(EnumResource.OfficialLists, 0)
                            ResourceAdd(EnumResource.PreTitle, 0)
                            ResourceAdd(EnumResource.Concordance, CurrentConfig)
                        Case EnumOrgcodex.UPCJR, EnumOrgcodex.UPCSR
                            PdfItem = "CONCORD"
                            ResourceAdd(EnumResource.FenvavoConcordance, CurrentConfig)
                        Case Else
                            PdfItem = "CONCORDLISTS"
                            ResourceAdd(EnumResource.Concordance, CurrentConfig)
                            ResourceAdd(EnumResource.OfficialLists, 0)
                    End Select

                Case EnumResource.PackageLeaderGuide '' These will only be Books program
                    PdfItem = "LEADERGUIDE"
                    ' The leader guide is four consecutive parts of the same resource, variants 0
                    ' through 3, in that order.
                    ResourceAdd(EnumResource.PreTitle, 0)
                    ResourceAdd(EnumResource.LeaderGuide, 0)
                    ResourceAdd(EnumResource.LeaderGuide, 1)
                    ResourceAdd(EnumResource.LeaderGuide, 2)
                    ResourceAdd(EnumResource.LeaderGuide, 3)

                Case EnumResource.PackageLeaderGuideSampler '' These will only be Books program
                    PdfItem = "LEADERGUIDESAMPLER"
                    ' The sampler passes the caller's config straight through instead of a fixed
                    ' variant number.
                    ResourceAdd(EnumResource.LeaderGuideSampler, CurrentConfig)

                Case EnumResource.PackageAuxPages
                    Select Case ModInfo.Orgcodex
                        ' AG gets a fixed page set in which the blank page appears twice.
                        Case EnumOrgcodex.AG
                            ResourceAdd(EnumResource.AuxPageAd, 0)
                            ResourceAdd(EnumResource.AuxPageBlank, 0)
                            ResourceAdd(EnumResource.AuxPageBreakdown, 0)
                            ResourceAdd(EnumResource.AuxPageBlank, 0)
                            ResourceAdd(EnumResource.AuxPageChartVerses, 0)
                            ResourceAdd(EnumResource.AuxPageMemories, 0)
                        Case Else
                            ' Every other Orgcodex scans all enum members whose names start with
                            ' "AuxPage", in the order GetValues returns them, which is the numeric
                            ' order of the values. A page is added with variant 0 only when
                            ' VerbiageGetFromCsv finds at least one entry for it in the current
                            ' division, paper size and color setting.
                            For Each TempResource As EnumResource In [Enum].GetValues(GetType(EnumResource))
                                If TempResource.ToString.StartsWith("AuxPage") Then
                                    Dim VerbiageExists = VerbiageGetFromCsv(InResourceParams.Division, "", TempResource.ToString, "", 0,
                                                                            InResourceParams.PaperSize, 0, InResourceParams.ColorFlag)
                                    If VerbiageExists.Count > 0 Then ResourceAdd(TempResource, 0)
                                End If
                            Next
                    End Select

                Case EnumResource.PackageQuizBookDeluxe
                    PdfItem = "DELUXE"
                    ' StudyTextConfig is set here and for the Scripture package. It is read again
                    ' by the FITB rename check near the end of the method.
                    StudyTextConfig = CurrentConfig

                    Select Case ModInfo.Orgcodex
                        Case EnumOrgcodex.AG
                            ' For AG, large print replaces the "DELUXE" item name with
                            ' "LARGEPRINT". Other paper sizes keep "DELUXE".
                            Select Case InResourceParams.PaperSize
                                Case EnumPaperSize.LargePrint '' Checks (also) settings param
                                    PdfItem = "LARGEPRINT"
                            End Select

                            ' AG_XP5 drops the section list, the endnotes and the concordance that
                            ' the other AG divisions get. It keeps the official lists in both
                            ' variants.
                            If InResourceParams.Division = EnumDivision.AG_XP5 Then
                                ResourceAdd(EnumResource.AuxPageAd, 0)
                                ResourceAdd(EnumResource.AuxPageBlank, 0)
                                ResourceAdd(EnumResource.AuxPageBreakdown, 0)
                                ResourceAdd(EnumResource.AuxPageChartVerses, 0)
                                ResourceAdd(EnumResource.PreTitle, 0)
                                ResourceAdd(EnumResource.StudyText, CurrentConfig)
                                ResourceAdd(EnumResource.PreTitle, 0)
                                ResourceAdd(EnumResource.OfficialLists, 1)
                                ResourceAdd(EnumResource.OfficialLists, 0)
                                ResourceAdd(EnumResource.AuxPageMemories, 0)
                            Else
                                ResourceAdd(EnumResource.AuxPageAd, 0)
                                ResourceAdd(EnumResource.AuxPageBlank, 0)
                                ResourceAdd(EnumResource.AuxPageBreakdown, 0)
                                ResourceAdd(EnumResource.AuxPageChartVerses, 0)
                                ResourceAdd(EnumResource.PreTitle, 0)
                                ResourceAdd(EnumResource.StudyText, CurrentConfig)
                                ResourceAdd(EnumResource.SectionList, 1)
                                ResourceAdd(EnumResource.Endnotes, -1)
                                ResourceAdd(EnumResource.PreTitle, 0)
                                ResourceAdd(EnumResource.OfficialLists, 1)
                                ResourceAdd(EnumResource.OfficialLists, 0)
                                ResourceAdd(EnumResource.PreTitle, 0)
                                ResourceAdd(EnumResource.Concordance, 0)
                                ResourceAdd(EnumResource.AuxPageMemories, 0)
                            End If
                        ' PH builds the shortest deluxe book: an ad, one title page, the study
                        ' text and the memory page.
                        Case EnumOrgcodex.PH   '' Skipping some, to line up with old design
                            ResourceAdd(EnumResource.AuxPageAd, 0)
                            ResourceAdd(EnumResource.PreTitle, 0)
                            ResourceAdd(EnumResource.StudyText, CurrentConfig)
                            ResourceAdd(EnumResource.AuxPageMemories, 0)
                        Case EnumOrgcodex.UPCJR
                            ' Breakdown mode wraps the lists with two study-text parts, variant 4
                            ' first and variant 1 last. Without it, UPCJR prints variant 1 once
                            ' and then the lists, whatever the caller's config was.
                            If ModSt.ForceBreakdownMode Then
                                ResourceAdd(EnumResource.StudyText, 4)
                                ResourceAdd(EnumResource.OfficialLists, 0)
                                ResourceAdd(EnumResource.Concordance, 0)
                                ResourceAdd(EnumResource.StudyText, 1)
                            Else '' When false will be For Coach, or when true, will be for testing
                                ResourceAdd(EnumResource.StudyText, 1)
                                ResourceAdd(EnumResource.OfficialLists, 0)
                                ResourceAdd(EnumResource.Concordance, 0)
                            End If
                        Case EnumOrgcodex.UPCSR
                            If ModSt.ForceBreakdownMode Then
                                ResourceAdd(EnumResource.StudyText, 4)
                                ResourceAdd(EnumResource.OfficialLists, 0)
                                ResourceAdd(EnumResource.Concordance, 0)
                                ResourceAdd(EnumResource.StudyText, 1)
                            Else '' When false will be For Coach, or when true, will be for testing
                                ' UPCSR differs from UPCJR only outside breakdown mode, where it
                                ' uses the caller's config instead of the fixed variant 1.
                                ResourceAdd(EnumResource.StudyText, CurrentConfig)
                                ResourceAdd(EnumResource.OfficialLists, 0)
                                ResourceAdd(EnumResource.Concordance, 0)
                            End If

                        Case EnumOrgcodex.AACS
                            ResourceAdd(EnumResource.AuxPageAd, 0)
                            ResourceAdd(EnumResource.AuxPageBlank, 0)
                            ResourceAdd(EnumResource.PreTitle, 0)
                            ResourceAdd(EnumResource.StudyText, CurrentConfig)
                            ResourceAdd(EnumResource.PreTitle, 0)
                            ResourceAdd(EnumResource.OfficialLists, 0)
                            ResourceAdd(EnumResource.PreTitle, 0)
                            ResourceAdd(EnumResource.Concordance, 0)
                            ResourceAdd(EnumResource.AuxPageMemories, 0)
                        Case EnumOrgcodex.MACSA, EnumOrgcodex.OVBQ
                            ResourceAdd(EnumResource.AuxPageAd, 0)
                            ResourceAdd(EnumResource.AuxPageBlank, 0)
                            ResourceAdd(EnumResource.AuxPageChartVerses, 0)
                            ResourceAdd(EnumResource.PreTitle, 0)
                            ResourceAdd(EnumResource.StudyText, CurrentConfig)
                            ResourceAdd(EnumResource.PreTitle, 0)
                            ResourceAdd(EnumResource.OfficialLists, 0)
                            ResourceAdd(EnumResource.PreTitle, 0)
                            ResourceAdd(EnumResource.Concordance, 0)
                            ResourceAdd(EnumResource.AuxPageMemories, 0)
                        Case EnumOrgcodex.FM
                            ResourceAdd(EnumResource.AuxPageAd, 0)
                            ResourceAdd(EnumResource.AuxPageBreakdown, 0)
                            ResourceAdd(EnumResource.AuxPageChartVerses, 0)
                            ResourceAdd(EnumResource.PreTitle, 0)
                            ResourceAdd(EnumResource.StudyText, CurrentConfig)
                            ResourceAdd(EnumResource.PreTitle, 0)
                            ResourceAdd(EnumResource.VersesFull, 0)
                            ResourceAdd(EnumResource.PreTitle, 0)
                            ResourceAdd(EnumResource.Concordance, 0)
                            ResourceAdd(EnumResource.AuxPageMemories, 0)
                        Case EnumOrgcodex.CMA
                            ResourceAdd(EnumResource.AuxPageAd, 0)
                            ResourceAdd(EnumResource.AuxPageBlank, 0)
                            ResourceAdd(EnumResource.AuxPageChartVerses, 0)
                            ResourceAdd(EnumResource.PreTitle, 0)
                            ResourceAdd(EnumResource.StudyText, CurrentConfig)
                            ResourceAdd(EnumResource.PreTitle, 0)
                            ResourceAdd(EnumResource.OfficialLists, 0)
                            ResourceAdd(EnumResource.PreTitle, 0)
                            ResourceAdd(EnumResource.Concordance, 0)
                            ResourceAdd(EnumResource.AuxPageMemories, 0)
                        ' NAZ and SA add both section-list variants and both concordance variants.
                        ' The other orgs here add at most one concordance.
                        Case EnumOrgcodex.NAZ
                            ResourceAdd(EnumResource.AuxPageAd, 0)
                            ResourceAdd(EnumResource.AuxPageBlank, 0)
                            ResourceAdd(EnumResource.AuxPageChartVerses, 0)
                            ResourceAdd(EnumResource.PreTitle, 0)
                            ResourceAdd(EnumResource.StudyText, CurrentConfig)
                            ResourceAdd(EnumResource.SectionList, 0)
                            ResourceAdd(EnumResource.SectionList, 1)
                            ResourceAdd(EnumResource.PreTitle, 0)
                            ResourceAdd(EnumResource.OfficialLists, 1)
                            ResourceAdd(EnumResource.OfficialLists, 0)
                            ResourceAdd(EnumResource.PreTitle, 0)
                            ResourceAdd(EnumResource.Concordance, 0)
                            ResourceAdd(EnumResource.Concordance, 1)
                            ResourceAdd(EnumResource.AuxPageMemories, 0)

                        Case EnumOrgcodex.SA
                            ResourceAdd(EnumResource.AuxPageAd, 0)
                            ResourceAdd(EnumResource.AuxPageChartVerses, 0)
                            ResourceAdd(EnumResource.PreTitle, 0)
                            ResourceAdd(EnumResource.StudyText, CurrentConfig)
                            ResourceAdd(EnumResource.SectionList, 0)
                            ResourceAdd(EnumResource.SectionList, 1)
                            ResourceAdd(EnumResource.PreTitle, 0)
                            ResourceAdd(EnumResource.OfficialLists, 1)
                            ResourceAdd(EnumResource.OfficialLists, 0)
                            ResourceAdd(EnumResource.PreTitle, 0)
                            ResourceAdd(EnumResource.Concordance, 0)
                            ResourceAdd(EnumResource.Concordance, 1)
                            ResourceAdd(EnumResource.AuxPageMemories, 0)
                        Case EnumOrgcodex.WBB
                            ResourceAdd(EnumResource.AuxPageAd, 0)
                            ResourceAdd(EnumResource.AuxPageChartVerses, 0)
                            ResourceAdd(EnumResource.PreTitle, 0)
                            ResourceAdd(EnumResource.StudyText, CurrentConfig)
                            ResourceAdd(EnumResource.PreTitle, 0)
                            ResourceAdd(EnumResource.OfficialLists, 0)
                            ResourceAdd(EnumResource.PreTitle, 0)
                            ' An Orgcodex with no case in this Select, such as BBT, adds nothing,
                            ' so the deluxe list can end up empty.
                            ResourceAdd(EnumResource.Concordance, 0)

                    End Select

                Case EnumResource.PackageQuizBookScripture
                    PdfItem = "SCRIPTURE"
                    StudyTextConfig = CurrentConfig

                    Select Case ModInfo.Orgcodex
                        Case EnumOrgcodex.AG
                            ' AG on Letter paper gets only a title page and the study text. Every
                            ' other paper size gets the full set with front pages and endnotes.
                            If InResourceParams.PaperSize = EnumPaperSize.Letter Then
                                ResourceAdd(EnumResource.PreTitle, 0)
                                ResourceAdd(EnumResource.StudyText, CurrentConfig)
                            Else
                                ResourceAdd(EnumResource.AuxPageAd, 0)
                                ResourceAdd(EnumResource.AuxPageBlank, 0)
                                ResourceAdd(EnumResource.AuxPageBreakdown, 0)
                                ResourceAdd(EnumResource.AuxPageChartVerses, 0)
                                ResourceAdd(EnumResource.PreTitle, 0)
                                ResourceAdd(EnumResource.StudyText, CurrentConfig)
                                ResourceAdd(EnumResource.SectionList, 1)
                                ResourceAdd(EnumResource.Endnotes, -1)
                                ResourceAdd(EnumResource.AuxPageMemories, 0)
                            End If
                        Case EnumOrgcodex.AACS
                            ResourceAdd(EnumResource.AuxPageAd, 0)
                            ResourceAdd(EnumResource.AuxPageBlank, 0)
                            ResourceAdd(EnumResource.PreTitle, 0)
                            ResourceAdd(EnumResource.StudyText, CurrentConfig)
                            ResourceAdd(EnumResource.AuxPageMemories, 0)
                        ' BQF is the only org here that adds the chapter chart, and it comes last,
                        ' after the memory page.
                        Case EnumOrgcodex.BQF   '' Keep in sync with Deluxe
                            ResourceAdd(EnumResource.AuxPageAd, 0)
                            ResourceAdd(EnumResource.AuxPageBlank, 0)
                            ResourceAdd(EnumResource.PreTitle, 0)
                            ResourceAdd(EnumResource.StudyText, CurrentConfig)
                            ResourceAdd(EnumResource.AuxPageMemories, 0)
                            ResourceAdd(EnumResource.AuxPageChartChapters, 0)
                        Case EnumOrgcodex.SIM
                            ResourceAdd(EnumResource.PreTitle, 0)
                            ResourceAdd(EnumResource.StudyText, CurrentConfig)
                        Case EnumOrgcodex.CMA
                            ResourceAdd(EnumResource.AuxPageAd, 0)
                            ResourceAdd(EnumResource.AuxPageBlank, 0)
                            ResourceAdd(EnumResource.AuxPageChartVerses, 0)
                            ResourceAdd(EnumResource.PreTitle, 0)
                            ResourceAdd(EnumResource.StudyText, CurrentConfig)
                            ResourceAdd(EnumResource.PreTitle, 0)
                            ResourceAdd(EnumResource.OfficialLists, 0)
                            ResourceAdd(EnumResource.AuxPageMemories, 0)

                        Case EnumOrgcodex.NAZ
                            ResourceAdd(EnumResource.AuxPageAd, 0)
                            ResourceAdd(EnumResource.AuxPageChartVerses, 0)
                            ResourceAdd(EnumResource.PreTitle, 0)
                            ResourceAdd(EnumResource.StudyText, CurrentConfig)
                            ResourceAdd(EnumResource.SectionList, 0)
                            ResourceAdd(EnumResource.SectionList, 1)
                            ResourceAdd(EnumResource.Endnotes, 0)
                            ResourceAdd(EnumResource.PreTitle, 0)
                            ResourceAdd(EnumResource.OfficialLists, 1)
                            ResourceAdd(EnumResource.AuxPageMemories, 0)
                        Case EnumOrgcodex.SA
                            ResourceAdd(EnumResource.AuxPageAd, 0)
                            ResourceAdd(EnumResource.AuxPageChartVerses, 0)
                            ResourceAdd(EnumResource.PreTitle, 0)
                            ResourceAdd(EnumResource.StudyText, CurrentConfig)
                            ResourceAdd(EnumResource.SectionList, 0)
                            ResourceAdd(EnumResource.SectionList, 1)
                            ResourceAdd(EnumResource.Endnotes, 0)
                            ResourceAdd(EnumResource.PreTitle, 0)
                            ResourceAdd(EnumResource.OfficialLists, 1)
                            ResourceAdd(EnumResource.AuxPageMemories, 0)

                    End Select

                Case EnumResource.PackageQuizBookBasic
                    ' Stapled paper changes only the item name in the file name; the parts added
                    ' below do not depend on it.
                    If InResourceParams.PaperSize = EnumPaperSize.Stapled Then
                        PdfItem = "STAPLED"
                    Else
                        PdfItem = "BASIC"
                    End If

                    Select Case ModInfo.Orgcodex
                        Case EnumOrgcodex.AG
                            ResourceAdd(EnumResource.AuxPageAd, 0)
                            ResourceAdd(EnumResource.AuxPageBlank, 0)
                            ResourceAdd(EnumResource.AuxPageBreakdown, 0)
                            ResourceAdd(EnumResource.AuxPageChartVerses, 0)
                            ResourceAdd(EnumResource.PreTitle, 0)
                            ResourceAdd(EnumResource.StudyText, CurrentConfig)
                            ResourceAdd(EnumResource.Endnotes, -1)
                            ResourceAdd(EnumResource.PreTitle, 0)
                            ResourceAdd(EnumResource.OfficialLists, 1)
                            ResourceAdd(EnumResource.OfficialLists, 0)
                        Case EnumOrgcodex.AACS
                            ResourceAdd(EnumResource.AuxPageAd, 0)
                            ResourceAdd(EnumResource.PreTitle, 0)
                            ResourceAdd(EnumResource.StudyText, CurrentConfig)
                        Case EnumOrgcodex.FM
                            ResourceAdd(EnumResource.AuxPageAd, 0)
                            ResourceAdd(EnumResource.AuxPageBreakdown, 0)
                            ResourceAdd(EnumResource.AuxPageChartVerses, 0)
                            ResourceAdd(EnumResource.PreTitle, 0)
                            ResourceAdd(EnumResource.StudyText, CurrentConfig)
                        Case EnumOrgcodex.CMA
                            ResourceAdd(EnumResource.AuxPageAd, 0)
                            ResourceAdd(EnumResource.PreTitle, 0)
                            ResourceAdd(EnumResource.StudyText, CurrentConfig)
                            ResourceAdd(EnumResource.PreTitle, 0)
                            ResourceAdd(EnumResource.OfficialLists, 0)
                        ' Any other Orgcodex adds no parts for the basic quiz book.
                        Case Else
                    End Select

                ' PdfItem is not set for charting, so the file name keeps an empty item segment.
                Case EnumResource.PackageCharting '' These will only be Books program
                    ResourceAdd(EnumResource.OfficialLists, 1)
                    ResourceAdd(EnumResource.FenvavoUniqueVerses, 2)
                Case EnumResource.PackageFenvavoStudyPkg
                    PdfItem = "STUDYPKG"
                    Select Case ModInfo.Orgcodex
                        Case EnumOrgcodex.UPCJR
                            ' In breakdown mode the study scriptures appear twice, variant 1 first
                            ' and variant 0 as the last part. Without breakdown mode only variant
                            ' 0 is added, at the start.
                            If ModSt.ForceBreakdownMode Then '' In ForceBreakdownMode, will be the opposite of ForceBreakdownMode
                                ResourceAdd(EnumResource.FenvavoStudyScriptures, 1)
                            Else '' Read the Bible Toda
                                ResourceAdd(EnumResource.FenvavoStudyScriptures, 0)
                            End If
                            ' UPCJR adds unique verses 0 and 1 and study-package parts 3 through
                            ' 10. UPCSR below adds unique verses 0 through 3 and all study-package
                            ' parts 0 through 22.
                            ResourceAdd(EnumResource.FenvavoUniqueVerses, 0)
                            ResourceAdd(EnumResource.FenvavoUniqueVerses, 1)

                            ResourceAdd(EnumResource.FenvavoStudyPkg, 3)
                            ResourceAdd(EnumResource.FenvavoStudyPkg, 4)
                            ResourceAdd(EnumResource.FenvavoStudyPkg, 5)
                            ResourceAdd(EnumResource.FenvavoStudyPkg, 6)
                            ResourceAdd(EnumResource.FenvavoStudyPkg, 7)
                            ResourceAdd(EnumResource.FenvavoStudyPkg, 8)
                            ResourceAdd(EnumResource.FenvavoStudyPkg, 9)
                            ResourceAdd(EnumResource.FenvavoStudyPkg, 10)

                            If ModSt.ForceBreakdownMode Then '' In ForceBreakdownMode, will be the opposite of ForceBreakdownMode
                                ResourceAdd(EnumResource.FenvavoStudyScriptures, 0)
                            Else '' Read the Bible Toda
                            End If
                        Case EnumOrgcodex.UPCSR
                            If ModSt.ForceBreakdownMode Then '' In ForceBreakdownMode, will be the opposite of ForceBreakdownMode
                                ResourceAdd(EnumResource.FenvavoStudyScriptures, 1)
                            Else '' Read the Bible Toda
                                ResourceAdd(EnumResource.FenvavoStudyScriptures, 0)
                            End If
                            ResourceAdd(EnumResource.FenvavoUniqueVerses, 0)
                            ResourceAdd(EnumResource.FenvavoUniqueVerses, 1)
                            ResourceAdd(EnumResource.FenvavoUniqueVerses, 2)
                            ResourceAdd(EnumResource.FenvavoUniqueVerses, 3)

                            ResourceAdd(EnumResource.FenvavoStudyPkg, 0)
                            ResourceAdd(EnumResource.FenvavoStudyPkg, 1)
                            ResourceAdd(EnumResource.FenvavoStudyPkg, 2)
                            ResourceAdd(EnumResource.FenvavoStudyPkg, 3)
                            ResourceAdd(EnumResource.FenvavoStudyPkg, 4)
                            ResourceAdd(EnumResource.FenvavoStudyPkg, 5)
                            ResourceAdd(EnumResource.FenvavoStudyPkg, 6)
                            ResourceAdd(EnumResource.FenvavoStudyPkg, 7)
                            ResourceAdd(EnumResource.FenvavoStudyPkg, 8)
                            ResourceAdd(EnumResource.FenvavoStudyPkg, 9)
                            ResourceAdd(EnumResource.FenvavoStudyPkg, 10)
                            ResourceAdd(EnumResource.FenvavoStudyPkg, 11)
                            ResourceAdd(EnumResource.FenvavoStudyPkg, 12)
                            ResourceAdd(EnumResource.FenvavoStudyPkg, 13)
                            ResourceAdd(EnumResource.FenvavoStudyPkg, 14)
                            ResourceAdd(EnumResource.FenvavoStudyPkg, 15)
                            ResourceAdd(EnumResource.FenvavoStudyPkg, 16)
                            ResourceAdd(EnumResource.FenvavoStudyPkg, 17)
                            ResourceAdd(EnumResource.FenvavoStudyPkg, 18)
                            ResourceAdd(EnumResource.FenvavoStudyPkg, 19)
                            ResourceAdd(EnumResource.FenvavoStudyPkg, 20)
                            ResourceAdd(EnumResource.FenvavoStudyPkg, 21)
                            ResourceAdd(EnumResource.FenvavoStudyPkg, 22)

                            If ModSt.ForceBreakdownMode Then '' In ForceBreakdownMode, will be the opposite of ForceBreakdownMode
                                ResourceAdd(EnumResource.FenvavoStudyScriptures, 0)
                            Else '' Read the Bible Toda
                            End If

                    End Select
                Case EnumResource.PackageFenvavoWorkBook
                    PdfItem = "WORKBOOK"
                    Select Case ModInfo.Orgcodex
                        Case EnumOrgcodex.UPCJR
                            If ModSt.ForceBreakdownMode Then '' In ForceBreakdownMode, will be the opposite of ForceBreakdownMode
                                ResourceAdd(EnumResource.FenvavoStudyScriptures, 1)
                            Else '' Read the Bible Toda
                                ResourceAdd(EnumResource.FenvavoStudyScriptures, 0)
                            End If
                            ' The UPCJR workbook skips variant 2, and UPCSR below skips variant 5.
                            ' The numbers are passed as is, so the trailing notes are the only
                            ' labels for them.
                            ResourceAdd(EnumResource.FENVAVOWorkbook, 0) ' Note Page
                            ResourceAdd(EnumResource.FENVAVOWorkbook, 1) ' Unique Verses
                            ResourceAdd(EnumResource.FENVAVOWorkbook, 3) ' Workbook
                            ResourceAdd(EnumResource.FENVAVOWorkbook, 4) ' WB Answers
                            ResourceAdd(EnumResource.FENVAVOWorkbook, 5) ' WB Sentence Equivs
                            ResourceAdd(EnumResource.FENVAVOWorkbook, 6) ' WB Endnotes

                        Case EnumOrgcodex.UPCSR
                            If ModSt.ForceBreakdownMode Then '' In ForceBreakdownMode, will be the opposite of ForceBreakdownMode
                                ResourceAdd(EnumResource.FenvavoStudyScriptures, 1)
                            Else '' Read the Bible Toda
                                ResourceAdd(EnumResource.FenvavoStudyScriptures, 0)
                            End If
                            ResourceAdd(EnumResource.FENVAVOWorkbook, 0) ' Note Page
                            ResourceAdd(EnumResource.FENVAVOWorkbook, 1) ' Unique Verses
                            ResourceAdd(EnumResource.FENVAVOWorkbook, 2) ' Unique Words Sections
                            ResourceAdd(EnumResource.FENVAVOWorkbook, 3) ' Workbook
                            ResourceAdd(EnumResource.FENVAVOWorkbook, 4) ' WB Answers
                            ResourceAdd(EnumResource.FENVAVOWorkbook, 6) ' WB Endnotes

                    End Select

                ' Any resource not handled as a package adds exactly one part: the resource itself
                ' with the caller's config.
                Case Else
                    '============================================================
                    Select Case InResourceParams.Resource
                        Case EnumResource.RuleBook
                            PdfItem = "RULE"
                        Case EnumResource.ScoreSheet, EnumResource.ScoreSheetBlank
                            PdfItem = "SCORE"
                        ' The config name becomes the item name, and the two range fields are
                        ' reset to "??" before the part is added.
                        Case EnumResource.FenvavoColorCodedPages
                            FenvavoColorCodedPagesConfig = CurrentConfig
                            FenvavoColorCodedVerticalPageRangeStart = "??"
                            FenvavoColorCodedVerticalPageRangeEnd = "??"
                            PdfItem = FenvavoColorCodedPagesConfig.ToString
                        Case Else
                            PdfItem = InResourceParams.Resource.ToString
                            ' A config that StudyTextTypeFitb accepts overrides the resource name,
                            ' so any such resource files under "FITB".
                            If StudyTextTypeFitb(CurrentConfig) Then PdfItem = "FITB"
                    End Select

                    ResourceAdd(InResourceParams.Resource, CurrentConfig)
                    '============================================================
            End Select

            ' PackageColor becomes True only when the configs collected by the ResourceAdd calls
            ' above include at least one listed black-and-white config and at least one config for
            ' which StudyTextTypeColor is True. For example, ParBW together with a color config
            ' gives True, while ParBW alone gives False.
            PackageColor = False
            If PackageConfigs.Count > 0 Then
                Dim foundBW As Boolean
                Dim foundColor As Boolean
                For Each TempPackageConfig In PackageConfigs
                    Select Case TempPackageConfig
                        Case EnumStudyTextConfig.VxVEcleshamMC,
                            EnumStudyTextConfig.ParBW, EnumStudyTextConfig.ParBuie,
                            EnumStudyTextConfig.ParEcleshamMC, EnumStudyTextConfig.ParWms,
                            EnumStudyTextConfig.PointText, EnumStudyTextConfig.RecogText,
                            EnumStudyTextConfig.PpBW, EnumStudyTextConfig.PpHcsb
                            foundBW = True
                    End Select
                    ' A config can count as both black-and-white and color if StudyTextTypeColor
                    ' accepts a listed config; that single config would then set PackageColor by
                    ' itself.
                    If StudyTextTypeColor(TempPackageConfig) Then foundColor = True
                Next
                If foundBW And foundColor Then PackageColor = True
            End If

            ' ResourceInit runs after the full part list is built, so it sees every ResourceAdd
            ' result along with PackageFlag and PackageColor.
            If HoldRefxs IsNot Nothing Then
                ResourceInit(False)
            End If

            ' Every name starts from the season string, and the pieces below are appended to it.
            ' This line is the only place PdfName is reset, so the name never carries text from a
            ' previous job.
            PdfName = ModInfo.SeasonAndSub

            Dim LocalBook As String = String.Empty
            Dim LocalFlipShortOrLong As String = String.Empty
            ' UPCJR and UPCSR leave both pieces empty, so FENVAVO names never get a book word or a
            ' flip suffix.
            Select Case ModInfo.Orgcodex
                Case EnumOrgcodex.UPCJR, EnumOrgcodex.UPCSR
                Case Else
                    ' The tests run on the upper-cased resource name, so "Flashcards" and any name
                    ' containing it give FLASHCARDS, and a name containing "PAD" gives PAD.
                    ' Anything else is BOOK.
                    If InResourceParams.Resource.ToString.ToUpper.Contains("FLASHCARDS") Then
                        LocalBook = "FLASHCARDS"
                        ' Flashcard names carry FLIPSHORT or FLIPLONG, plus " BULK" when
                        ' SingleFlag is off. FENVAVO names skip all of this.
                        LocalFlipShortOrLong = "FLIP"
                        If InResourceParams.FlipShortFlag Then
                            LocalFlipShortOrLong += "SHORT"
                        Else
                            LocalFlipShortOrLong += "LONG"
                        End If
                        If Not InResourceParams.SingleFlag Then LocalFlipShortOrLong += " BULK"
                    ElseIf InResourceParams.Resource.ToString.ToUpper.Contains("PAD") Then
                        LocalBook = "PAD"
                    Else
                        LocalBook = "BOOK"
                    End If
            End Select

            '================================================================================================================
            '================================================================================================================
            Select Case ModInfo.Orgcodex
                ' FENVAVO names follow the pattern season, product number, division code, item,
                ' optional version.
                Case EnumOrgcodex.UPCJR, EnumOrgcodex.UPCSR
                    Dim ProductNbr As String = String.Empty

                    ' The number is wrapped in dashes. If Fenvavo_ProductNbr returns N, the name
                    ' so far is season + "-N-".
                    ProductNbr = "-" + Fenvavo_ProductNbr(InResourceParams.Division, InResourceParams.Resource, InResourceParams.Config, False)
                    ProductNbr += "-"

                    ' The division code is the first three letters of DivisionDescrip in upper
                    ' case, so Substring throws if the description is shorter than three
                    ' characters. The third argument is True only for UPCSR_Experienced. TrimEnd
                    ' removes the space when the version is empty: with item DELUXE, a description
                    ' starting "Exp" and no version, the name becomes S-N-EXP-DELUXE, where S is
                    ' the season string.
                    PdfName += ProductNbr + DivisionDescrip(InResourceParams.Division, False, (InResourceParams.Division = EnumDivision.UPCSR_Experienced)).Substring(0, 3).ToUpper + "-" + PdfItem + (" " + InResourceParams.FenvavoMastersVersionNbr).TrimEnd
                    PdfName = PdfName.Replace("-DELUXE", "-QUIZBOOK") '' Special case for Masters, which otherwise will have two confusingly different names

                Case Else
                    ' A style tag is added only for the study-text and quiz-book resources listed
                    ' below. Every other resource leaves it empty.
                    Dim LocalParagraphY As String = String.Empty

                    Select Case InResourceParams.Resource
                        Case EnumResource.StudyText, EnumResource.PackageQuizBookBasic, EnumResource.PackageQuizBookDeluxe,
                        EnumResource.PackageQuizBookScripture, EnumResource.FenvavoStudyScriptures
                            Select Case ModInfo.Orgcodex
                                Case EnumOrgcodex.AG, EnumOrgcodex.AACS, EnumOrgcodex.WBB,
                                EnumOrgcodex.OVBQ
                                    ' The first block applies only to AG, AACS, WBB and OVBQ, and
                                    ' only to paper sizes outside LargePrint, Letter, Legal and
                                    ' ToSpec. A VXV config gives "-VXV" except for StudyText and
                                    ' the Scripture package, which get no tag, and any other
                                    ' config gives "-PAR".
                                    Select Case InResourceParams.PaperSize
                                        Case EnumPaperSize.LargePrint, EnumPaperSize.Letter, EnumPaperSize.Legal, EnumPaperSize.ToSpec
                                        Case Else
                                            If StudyTextTypeVXV(InResourceParams.Config) Then
                                                Select Case InResourceParams.Resource
                                                    Case EnumResource.StudyText, EnumResource.PackageQuizBookScripture
                                                    Case Else
                                                        LocalParagraphY = "-VXV"
                                                End Select
                                            Else
                                                LocalParagraphY = "-PAR"
                                            End If
                                    End Select
                            End Select

                            ' This block runs after the first and overwrites its result for the
                            ' orgs they share. AACS on folded paper with a VXV config first gets
                            ' "-VXV", then ends with "-COLOR" or "-BW" depending on
                            ' StudyTextTypeColor.
                            Select Case ModInfo.Orgcodex
                                Case EnumOrgcodex.BBT, EnumOrgcodex.AACS, EnumOrgcodex.WBB,
                                EnumOrgcodex.OVBQ, EnumOrgcodex.BQF, EnumOrgcodex.FM
                                    If StudyTextTypeColor(InResourceParams.Config) Then
                                        LocalParagraphY = "-COLOR"
                                    Else
                                        LocalParagraphY = "-BW"
                                    End If
                            End Select
                    End Select

                    Dim LocalDivisionAbbrev As String = String.Empty
                    ' The abbreviation is skipped when no division is chosen, when the division's
                    ' enum name equals the Orgcodex name, and for FM in every case.
                    If InResourceParams.Division <> EnumDivision.None And InResourceParams.Division.ToString <> ModInfo.Orgcodex.ToString Then
                        Select Case ModInfo.Orgcodex
                            Case EnumOrgcodex.FM
                            Case Else
                                LocalDivisionAbbrev = "-" + DivisionDescrip(InResourceParams.Division, True, False)
                        End Select
                    End If
                    ' With season S, Orgcodex CMA, PackageQuizBookBasic on stapled paper and no
                    ' division, the name is S-CMA-BOOK-STAPLED, because CMA gets no style tag in
                    ' either block above.
                    PdfName += "-" + ModInfo.Orgcodex.ToString
                    PdfName += "-" + LocalBook
                    PdfName += "-" + PdfItem
                    PdfName += LocalParagraphY ''' Must be upper case!
                    PdfName += LocalDivisionAbbrev ''' Must be upper case!
            End Select
            '================================================================================================================
            '================================================================================================================

            If InResourceParams.Resource = EnumResource.StudyText And StudyTextConfig.ToString.ToUpper.Contains("FITB") Then
                PdfName = PdfName.Replace("STUDYTEXT", "FITB")
            End If
            ' Each suffix is added with a leading space, and the space is trimmed when the suffix
            ' is empty. Short single flashcards add " FLIPSHORT", and long bulk ones add "
            ' FLIPLONG BULK". The PdfSuffix and " MISSION" follow in that order.
            PdfName += (" " + LocalFlipShortOrLong).TrimEnd
            PdfName += (" " + InResourceParams.PdfSuffix).TrimEnd
            If InResourceParams.MissionFlag Then PdfName += " MISSION"

            ' With IMax at zero, nothing prints, and the method goes straight to handing back the
            ' messages and restoring the cursor.
            If IMax <> 0 Then
                ' The caller's footer choice is copied into a local, so forcing it on here leaves
                ' InResourceParams unchanged. CMA study text, the Scripture package and FENVAVO
                ' study scriptures on folded paper always get a footer.
                Dim TempFooterFlag As Boolean = InResourceParams.FooterFlag
                Select Case ModInfo.Orgcodex
                    Case EnumOrgcodex.CMA
                        Select Case InResourceParams.Resource
                            Case EnumResource.StudyText, EnumResource.PackageQuizBookScripture, EnumResource.FenvavoStudyScriptures
                                Select Case InResourceParams.PaperSize
                                    Case EnumPaperSize.Folded, EnumPaperSize.FoldedSingle
                                        TempFooterFlag = True
                                End Select
                        End Select
                End Select
                ' PrintStart receives the paper size, the font stored at SettingsFonts(0, 5), the
                ' initial page count of 1 and the footer setting before any PrintDocument is
                ' created.
                PrintStart(True, InResourceParams.PaperSize, SettingsFonts(0, 5).Font, TotalPagesPrinted, 0, 0, TempFooterFlag)
                ' Each pass builds and runs a new PrintDocument. A second pass happens only when
                ' PdocStart leaves both PageCount and ShrinkTargetPageCount nonzero.
                Do
                    ' A new document is created on each pass, so each handler is attached exactly
                    ' once per document and handlers never pile up across passes.
                    PdocLocal = New Printing.PrintDocument
                    Select Case ProgInfo.Id
                        Case EnumProgId.Georg
                            ' Only the Georg program id sets a fixed printer name; other ids keep
                            ' the default printer from the new PrinterSettings.
                            PdocLocal.PrinterSettings.PrinterName = "PrimoPDF"
                        Case Else
                    End Select
                    ' BeginPrint is referenced without the module name, unlike the other two
                    ' handlers, so it binds to whichever BeginPrint is in scope here.
                    AddHandler PdocLocal.BeginPrint, AddressOf BeginPrint
                    AddHandler PdocLocal.EndPrint, AddressOf Rsc.EndPrint
                    AddHandler PdocLocal.PrintPage, AddressOf Rsc.PrintPage

                    ' PdocStart gets the new document together with the paper size and the
                    ' caller's print action, so each pass prints under the same settings.
                    PdocStart(PdocLocal, InResourceParams.PaperSize, InResourceParams.PrintAction, True)
                    ' The loop ends as soon as either count is zero. Or evaluates both sides, and
                    ' the exit needs only one of them to be zero.
                    If PageCount = 0 Or ShrinkTargetPageCount = 0 Then Exit Do
                    ' Before another pass, the page count, the start index and the filler-page
                    ' flag are cleared so the next pass starts from the first page.
                    PageCount = 0
                    IStart = 0
                    FillerPageFlag = False
                Loop

                ' The message line and progress display are cleared only when a print actually
                ' ran.
                UpdateMessage(True, 0, False)
                UpdateProgress(True, 0, 0, "")
                ' PagesPrinted takes the page count left by the final pass, which is zero whenever
                ' that pass ended the loop because PageCount was zero.
                PagesPrinted = PageCount

            End If

            ' OutMessages receives the same list object that Messages refers to, so a later call,
            ' which clears Messages at its start, also empties the list the caller is holding.
            OutMessages = Messages
            ' The default cursor comes back here on both the printed and the not-printed paths of
            ' this Else block.
            UpdateCursor(True, Cursors.Default)

        End If '' If HoldRefxs Is Nothing
    End Sub
End Module
