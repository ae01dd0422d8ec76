' Builds the official word lists for a printed resource, either as one flat run of list groups or
' as bundles of lists per chapter. Officiallists_Init resets the shared counters and HoldEntrys,
' then, depending on the configuration, either fills OfficialListsChapterLists through
' OfficiallistsChapterListsGet or passes fixed groups of list ids to Officiallists_Init_Add,
' chosen by paper size and organisation code. In the chapter configuration, Officiallists_Init
' must run before Officiallists_Init_ChapterLists, which builds entries for the one bundle at
' index IStart. IMax, HoldEntrys, OfficialListsStart and OfficialListsMax are module state shared
' by these methods.
Imports DevComponents.DotNetBar

Imports CP = NorvoVex

Partial Module Rsc

#Region "Uninitialized Variables"

#Region "Outline"

#End Region

#Region "Checklists"

#End Region

#End Region

#Region "Officiallists"

    ''' <summary>
    ''' Decides how entries are gathered for the configuration passed in. It resets the counters and
    ''' HoldEntrys before branching, so values from an earlier run are dropped before the new
    ''' configuration is applied.
    ''' </summary>
    Private Sub Officiallists_Init(ByVal TempConfig As EnumOfficialListsConfig)
        OfficiallistsConfig = TempConfig

        ' These are reset before the branch, so a path that adds nothing, or an unrecognised
        ' configuration, leaves IMax at 0 and HoldEntrys at Nothing rather than an earlier run's
        ' values.
        IMax = 0
        HoldEntrys = Nothing

        ' OfficialListsStart is also zeroed here, and Officiallists_Init_ChapterLists sets both
        ' values again for each chapter bundle.
        OfficialListsMax = 0
        OfficialListsStart = 0

        Select Case OfficiallistsConfig
            Case EnumOfficialListsConfig.ChapterLists
                ' The chapter path only fills OfficialListsChapterLists. Entries are built later,
                ' one bundle at a time, by Officiallists_Init_ChapterLists.
                OfficialListsChapterLists = OfficiallistsChapterListsGet(InResourceParams.Range)
                ' Here IMax is the last valid index into OfficialListsChapterLists, not a count.
                ' For BBT with chapters 3 and 4 the list holds 4 bundles and IMax is 3, and an
                ' empty range gives -1.
                IMax = OfficialListsChapterLists.Count - 1
                ' Returning here skips the HoldEntrys check at the end, so OfficialListsMax stays
                ' 0 until Officiallists_Init_ChapterLists runs.
                Exit Sub

            Case EnumOfficialListsConfig.Lists
                If InResourceParams.Listid <> -1 Then
                    ' Every call in this path passes 0 as the second and seventh arguments, where
                    ' Officiallists_Init_ChapterLists passes a chapter number and a shrinkage
                    ' count.
                    Officiallists_Init_Add({InResourceParams.Listid}, 0, EnumSortOrder.Alpha, True, False, True, 0, HoldEntrys)
                Else
                    ' When no single list is requested, the paper size picks one of three tables.
                    ' A paper size not named below adds nothing and leaves HoldEntrys as Nothing.
                    Select Case (InResourceParams.PaperSize)
                        Case ModPrint.EnumPaperSize.DELUXE_VIRTUAL, ModPrint.EnumPaperSize.DELUXE
                            ' Within the deluxe sizes, the organisation code picks the list
                            ' groups. Each call passes one group of list ids with its own sort
                            ' order and flags, and the calls run in the order written.
                            Select Case ModCommon.ModInfo.Orgcodex
                                Case EnumOrgcodex.BBT
                                    ' All fifteen BBT lists go in as one alphabetical group.
                                    Officiallists_Init_Add({ModSt.EnumListid.Keywords, ModSt.EnumListid.BackToBacks, ModSt.EnumListid.Alliterations, ModSt.EnumListid.Possessives, ModSt.EnumListid.Numbers, ModSt.EnumListid.ProperPeople, ModSt.EnumListid.ProperPlaces, ModSt.EnumListid.ProperGroups, ModSt.EnumListid.BodyParts, ModSt.EnumListid.Animals, ModSt.EnumListid.Foods, ModSt.EnumListid.Colors, ModSt.EnumListid.WordWithinWord, ModSt.EnumListid.WordsOneLetterDifferent, ModSt.EnumListid.Anagrams}, 0, ModCommon.EnumSortOrder.Alpha, True, False, True, 0, HoldEntrys)
                                Case EnumOrgcodex.BBB
                                    Officiallists_Init_Add({ModSt.EnumListid.Keywords1, ModSt.EnumListid.ProperPeople, ModSt.EnumListid.ProperPlaces}, 0, ModCommon.EnumSortOrder.Alpha, True, False, True, 0, HoldEntrys)

                                Case EnumOrgcodex.AG
                                    ' For AG on deluxe paper, this first group passes False, True
                                    ' as its fourth and fifth arguments. The basic and Letter
                                    ' tables pass True, True for the same group.
                                    Officiallists_Init_Add({ModSt.EnumListid.ProperPeople, ModSt.EnumListid.ProperPlaces}, 0, ModCommon.EnumSortOrder.Alpha, False, True, True, 0, HoldEntrys)
                                    Officiallists_Init_Add({ModSt.EnumListid.Questions, ModSt.EnumListid.Exclamations, ModSt.EnumListid.OldTestaments, ModSt.EnumListid.Parentheticals}, 0, ModCommon.EnumSortOrder.Chrono, True, False, True, 0, HoldEntrys)
                                    ' AG gets Keywords1 only when the division is AG_TBQ, and only
                                    ' in this deluxe table.
                                    If InResourceParams.Division = ModCommon.EnumDivision.AG_TBQ Then
                                        Officiallists_Init_Add({ModSt.EnumListid.Keywords1}, 0, ModCommon.EnumSortOrder.Chrono, True, True, True, 0, HoldEntrys)
                                    End If
                                Case EnumOrgcodex.PH
                                    Officiallists_Init_Add({ModSt.EnumListid.Keywords1}, 0, ModCommon.EnumSortOrder.Chrono, True, False, True, 0, HoldEntrys)

                                Case EnumOrgcodex.UPCJR
                                    Officiallists_Init_Add({ModSt.EnumListid.Verse}, 0, ModCommon.EnumSortOrder.Alpha, True, False, True, 0, HoldEntrys)
                                    ' UPCJR adds Keywords twice, once in ChronoHigh order and once
                                    ' alphabetically, so the same list id can appear in more than
                                    ' one call when the sort order differs.
                                    Officiallists_Init_Add({ModSt.EnumListid.Keywords}, 0, ModCommon.EnumSortOrder.ChronoHigh, True, False, True, 0, HoldEntrys)
                                    Officiallists_Init_Add({ModSt.EnumListid.Keywords}, 0, ModCommon.EnumSortOrder.Alpha, True, False, True, 0, HoldEntrys)
                                Case EnumOrgcodex.UPCSR
                                    Officiallists_Init_Add({ModSt.EnumListid.Verse}, 0, ModCommon.EnumSortOrder.Alpha, True, False, True, 0, HoldEntrys)
                                    Officiallists_Init_Add({ModSt.EnumListid.Keywords}, 0, ModCommon.EnumSortOrder.ChronoHigh, True, False, True, 0, HoldEntrys)
                                    Officiallists_Init_Add({ModSt.EnumListid.Keywords, ModSt.EnumListid.ProperPeople, ModSt.EnumListid.ProperPlaces, ModSt.EnumListid.Animals, ModSt.EnumListid.BodyParts, ModSt.EnumListid.Foods, ModSt.EnumListid.Colors}, 0, ModCommon.EnumSortOrder.Alpha, True, False, True, 0, HoldEntrys)
                                    Officiallists_Init_Add({ModSt.EnumListid.Questions}, 0, ModCommon.EnumSortOrder.ChronoHigh, True, False, True, 0, HoldEntrys)
                                    Officiallists_Init_Add({ModSt.EnumListid.Exclamations}, 0, ModCommon.EnumSortOrder.ChronoHigh, True, False, True, 0, HoldEntrys)
                                Case EnumOrgcodex.AACS
                                    Officiallists_Init_Add({ModSt.EnumListid.Verse}, 0, ModCommon.EnumSortOrder.Alpha, True, False, True, 0, HoldEntrys)
                                    Officiallists_Init_Add({ModSt.EnumListid.Keywords}, 0, ModCommon.EnumSortOrder.Alpha, True, False, True, 0, HoldEntrys)

                                Case EnumOrgcodex.MACSA
                                    ' With fewer than two text breakdowns, the Verse1 and Verse2
                                    ' lists are not added.
                                    If ModSt.TextData.Breakdowns.Length >= 2 Then
                                        Officiallists_Init_Add({ModSt.EnumListid.Verse1}, 0, ModCommon.EnumSortOrder.Alpha, True, False, True, 0, HoldEntrys)
                                        Officiallists_Init_Add({ModSt.EnumListid.Verse2}, 0, ModCommon.EnumSortOrder.Alpha, True, True, True, 0, HoldEntrys)
                                    End If
                                    Officiallists_Init_Add({ModSt.EnumListid.Verse}, 0, ModCommon.EnumSortOrder.Alpha, True, True, True, 0, HoldEntrys)
                                    Officiallists_Init_Add({ModSt.EnumListid.Keywords}, 0, ModCommon.EnumSortOrder.Alpha, True, True, True, 0, HoldEntrys)

                                Case EnumOrgcodex.OVBQ
                                    Officiallists_Init_Add({ModSt.EnumListid.Verse}, 0, ModCommon.EnumSortOrder.Alpha, True, True, True, 0, HoldEntrys)
                                    Officiallists_Init_Add({ModSt.EnumListid.Keywords}, 0, ModCommon.EnumSortOrder.Alpha, True, True, True, 0, HoldEntrys)

                                Case EnumOrgcodex.CMA
                                    Officiallists_Init_Add({ModSt.EnumListid.MemoryDots}, 0, ModCommon.EnumSortOrder.Chrono, True, False, True, 0, HoldEntrys)
                                    Officiallists_Init_Add({ModSt.EnumListid.Verse}, 0, ModCommon.EnumSortOrder.Alpha, True, False, True, 0, HoldEntrys)

                                    ' CMA gets its Keywords1 and word-phrase lists only for the
                                    ' OfficialLists and PackageQuizBookDeluxe resources. Any other
                                    ' resource gets just the memory-dot and verse lists.
                                    Select Case InResourceParams.Resource
                                        Case EnumResource.OfficialLists, EnumResource.PackageQuizBookDeluxe
                                            Officiallists_Init_Add({ModSt.EnumListid.Keywords1}, 0, ModCommon.EnumSortOrder.Alpha, True, False, True, 0, HoldEntrys)
                                            Officiallists_Init_Add({ModSt.EnumListid.WordPhrase2}, 0, ModCommon.EnumSortOrder.Chrono, True, False, True, 0, HoldEntrys)
                                            Officiallists_Init_Add({ModSt.EnumListid.WordPhrase3}, 0, ModCommon.EnumSortOrder.Chrono, True, False, True, 0, HoldEntrys)
                                    End Select

                                ' NAZ and SA get each verse list twice, first in Chrono order and
                                ' then alphabetically, and end with the three numbered keyword
                                ' lists as one group. The OldTestaments and MemoryDots groups
                                ' appear only in this deluxe table.
                                Case EnumOrgcodex.NAZ, EnumOrgcodex.SA
                                    Officiallists_Init_Add({ModSt.EnumListid.OldTestaments}, 0, ModCommon.EnumSortOrder.Chrono, True, True, True, 0, HoldEntrys)
                                    Officiallists_Init_Add({ModSt.EnumListid.MemoryDots}, 0, ModCommon.EnumSortOrder.Chrono, True, True, True, 0, HoldEntrys)
                                    Officiallists_Init_Add({ModSt.EnumListid.VerseMemorySingle}, 0, ModCommon.EnumSortOrder.Chrono, True, True, True, 0, HoldEntrys)
                                    Officiallists_Init_Add({ModSt.EnumListid.VerseMemoryMultiple}, 0, ModCommon.EnumSortOrder.Chrono, True, False, True, 0, HoldEntrys)
                                    Officiallists_Init_Add({ModSt.EnumListid.Verse}, 0, ModCommon.EnumSortOrder.Chrono, True, True, True, 0, HoldEntrys)

                                    Officiallists_Init_Add({ModSt.EnumListid.VerseMemorySingle}, 0, ModCommon.EnumSortOrder.Alpha, True, True, True, 0, HoldEntrys)
                                    Officiallists_Init_Add({ModSt.EnumListid.VerseMemoryMultiple}, 0, ModCommon.EnumSortOrder.Alpha, True, False, True, 0, HoldEntrys)
                                    Officiallists_Init_Add({ModSt.EnumListid.Verse}, 0, ModCommon.EnumSortOrder.Alpha, True, True, True, 0, HoldEntrys)
                                    Officiallists_Init_Add({ModSt.EnumListid.Keywords1, ModSt.EnumListid.Keywords2, ModSt.EnumListid.Keywords3}, 0, ModCommon.EnumSortOrder.Alpha, True, True, True, 0, HoldEntrys)

                                ' WBB follows the NAZ and SA pattern without the OldTestaments and
                                ' MemoryDots groups. Its final keyword group also includes
                                ' Keywords.
                                Case EnumOrgcodex.WBB
                                    Officiallists_Init_Add({ModSt.EnumListid.VerseMemorySingle}, 0, ModCommon.EnumSortOrder.Chrono, True, False, True, 0, HoldEntrys)
                                    Officiallists_Init_Add({ModSt.EnumListid.VerseMemoryMultiple}, 0, ModCommon.EnumSortOrder.Chrono, True, False, True, 0, HoldEntrys)
                                    Officiallists_Init_Add({ModSt.EnumListid.Verse}, 0, ModCommon.EnumSortOrder.Chrono, True, False, True, 0, HoldEntrys)

                                    Officiallists_Init_Add({ModSt.EnumListid.VerseMemorySingle}, 0, ModCommon.EnumSortOrder.Alpha, True, False, True, 0, HoldEntrys)
                                    Officiallists_Init_Add({ModSt.EnumListid.VerseMemoryMultiple}, 0, ModCommon.EnumSortOrder.Alpha, True, False, True, 0, HoldEntrys)
                                    Officiallists_Init_Add({ModSt.EnumListid.Verse}, 0, ModCommon.EnumSortOrder.Alpha, True, False, True, 0, HoldEntrys)
                                    Officiallists_Init_Add({ModSt.EnumListid.Keywords, ModSt.EnumListid.Keywords1, ModSt.EnumListid.Keywords2, ModSt.EnumListid.Keywords3}, 0, ModCommon.EnumSortOrder.Alpha, True, True, True, 0, HoldEntrys)

                                ' An organisation code not named in this table falls back to
                                ' Keywords1 in Chrono order.
                                Case Else
                                    Officiallists_Init_Add({ModSt.EnumListid.Keywords1}, 0, ModCommon.EnumSortOrder.Chrono, True, False, True, 0, HoldEntrys)

                            End Select

                        ' The basic and stapled sizes use a shorter table with fewer groups per
                        ' organisation, and organisations not listed fall back to Keywords1.
                        Case ModPrint.EnumPaperSize.BASIC_VIRTUAL, ModPrint.EnumPaperSize.BASIC, ModPrint.EnumPaperSize.Stapled
                            Select Case ModCommon.ModInfo.Orgcodex
                                Case EnumOrgcodex.AG
                                    Officiallists_Init_Add({ModSt.EnumListid.ProperPeople, ModSt.EnumListid.ProperPlaces}, 0, ModCommon.EnumSortOrder.Alpha, True, True, True, 0, HoldEntrys)
                                    Officiallists_Init_Add({ModSt.EnumListid.Questions, ModSt.EnumListid.Exclamations, ModSt.EnumListid.OldTestaments, ModSt.EnumListid.Parentheticals}, 0, ModCommon.EnumSortOrder.Chrono, True, False, True, 0, HoldEntrys)

                                Case EnumOrgcodex.CMA
                                    Officiallists_Init_Add({ModSt.EnumListid.MemoryDots}, 0, ModCommon.EnumSortOrder.Chrono, True, False, True, 0, HoldEntrys)
                                    Officiallists_Init_Add({ModSt.EnumListid.Verse}, 0, ModCommon.EnumSortOrder.Alpha, True, False, True, 0, HoldEntrys)

                                Case EnumOrgcodex.UPCJR, EnumOrgcodex.UPCSR
                                    Officiallists_Init_Add({ModSt.EnumListid.Verse}, 0, ModCommon.EnumSortOrder.Alpha, True, False, True, 0, HoldEntrys)

                                Case Else
                                    Officiallists_Init_Add({ModSt.EnumListid.Keywords1}, 0, ModCommon.EnumSortOrder.Chrono, True, False, True, 0, HoldEntrys)

                            End Select

                        ' The Letter table is close to the deluxe one but differs for several
                        ' codes. For example, AACS gets Keywords in Chrono and then Alpha order
                        ' with no verse list, and NAZ and SA omit the OldTestaments and MemoryDots
                        ' groups.
                        Case ModPrint.EnumPaperSize.Letter
                            Select Case ModCommon.ModInfo.Orgcodex
                                Case EnumOrgcodex.BBT
                                    ' BBT and BBB take their lists from ListidsForOrgcodex; the
                                    ' two calls differ only in the seventh flag (the eighth
                                    ' argument, WordGames).
                                    Officiallists_Init_Add(ListidsForOrgcodex(ModCommon.ModInfo.Orgcodex, False, True, False, True, True, True, True, False).ToArray, 0, ModCommon.EnumSortOrder.Alpha, True, False, True, 0, HoldEntrys)
                                Case EnumOrgcodex.BBB
                                    Officiallists_Init_Add(ListidsForOrgcodex(ModCommon.ModInfo.Orgcodex, False, True, False, True, True, True, False, False).ToArray, 0, ModCommon.EnumSortOrder.Alpha, True, False, True, 0, HoldEntrys)

                                Case EnumOrgcodex.AG
                                    Officiallists_Init_Add({ModSt.EnumListid.ProperPeople, ModSt.EnumListid.ProperPlaces}, 0, ModCommon.EnumSortOrder.Alpha, True, True, True, 0, HoldEntrys)
                                    Officiallists_Init_Add({ModSt.EnumListid.Questions, ModSt.EnumListid.Exclamations, ModSt.EnumListid.OldTestaments, ModSt.EnumListid.Parentheticals}, 0, ModCommon.EnumSortOrder.Chrono, True, False, True, 0, HoldEntrys)

                                Case EnumOrgcodex.UPCJR
                                    Officiallists_Init_Add({ModSt.EnumListid.Verse}, 0, ModCommon.EnumSortOrder.Alpha, True, False, True, 0, HoldEntrys)
                                    Officiallists_Init_Add({ModSt.EnumListid.Keywords}, 0, ModCommon.EnumSortOrder.ChronoHigh, True, False, True, 0, HoldEntrys)
                                    ' On Letter paper, UPCJR's wide alphabetical group leaves out
                                    ' Foods and Colors, which UPCSR's group includes.
                                    Officiallists_Init_Add({ModSt.EnumListid.Keywords, ModSt.EnumListid.ProperPeople, ModSt.EnumListid.ProperPlaces, ModSt.EnumListid.Animals, ModSt.EnumListid.BodyParts}, 0, ModCommon.EnumSortOrder.Alpha, True, False, True, 0, HoldEntrys)
                                    Officiallists_Init_Add({ModSt.EnumListid.Questions}, 0, ModCommon.EnumSortOrder.Chrono, True, False, True, 0, HoldEntrys)
                                    Officiallists_Init_Add({ModSt.EnumListid.Exclamations}, 0, ModCommon.EnumSortOrder.Chrono, True, False, True, 0, HoldEntrys)

                                Case EnumOrgcodex.UPCSR
                                    Officiallists_Init_Add({ModSt.EnumListid.Verse}, 0, ModCommon.EnumSortOrder.Alpha, True, False, True, 0, HoldEntrys)
                                    Officiallists_Init_Add({ModSt.EnumListid.Keywords}, 0, ModCommon.EnumSortOrder.ChronoHigh, True, False, True, 0, HoldEntrys)
                                    Officiallists_Init_Add({ModSt.EnumListid.Keywords, ModSt.EnumListid.ProperPeople, ModSt.EnumListid.ProperPlaces, ModSt.EnumListid.Animals, ModSt.EnumListid.BodyParts, ModSt.EnumListid.Foods, ModSt.EnumListid.Colors}, 0, ModCommon.EnumSortOrder.Alpha, True, False, True, 0, HoldEntrys)
                                    Officiallists_Init_Add({ModSt.EnumListid.Questions}, 0, ModCommon.EnumSortOrder.Chrono, True, False, True, 0, HoldEntrys)
                                    Officiallists_Init_Add({ModSt.EnumListid.Exclamations}, 0, ModCommon.EnumSortOrder.Chrono, True, False, True, 0, HoldEntrys)
                                Case EnumOrgcodex.AACS
                                    Officiallists_Init_Add({ModSt.EnumListid.Keywords}, 0, ModCommon.EnumSortOrder.Chrono, True, False, True, 0, HoldEntrys)
                                    Officiallists_Init_Add({ModSt.EnumListid.Keywords}, 0, ModCommon.EnumSortOrder.Alpha, True, False, True, 0, HoldEntrys)

                                Case EnumOrgcodex.CMA
                                    Officiallists_Init_Add({ModSt.EnumListid.Verse}, 0, ModCommon.EnumSortOrder.Alpha, True, False, True, 0, HoldEntrys)
                                    Officiallists_Init_Add({ModSt.EnumListid.Keywords1}, 0, ModCommon.EnumSortOrder.Alpha, True, False, True, 0, HoldEntrys)
                                    Officiallists_Init_Add({ModSt.EnumListid.WordPhrase2}, 0, ModCommon.EnumSortOrder.Chrono, True, False, True, 0, HoldEntrys)
                                    Officiallists_Init_Add({ModSt.EnumListid.WordPhrase3}, 0, ModCommon.EnumSortOrder.Chrono, True, False, True, 0, HoldEntrys)
                                Case EnumOrgcodex.NAZ, EnumOrgcodex.SA
                                    Officiallists_Init_Add({ModSt.EnumListid.VerseMemorySingle}, 0, ModCommon.EnumSortOrder.Chrono, True, False, True, 0, HoldEntrys)
                                    Officiallists_Init_Add({ModSt.EnumListid.VerseMemoryMultiple}, 0, ModCommon.EnumSortOrder.Chrono, True, False, True, 0, HoldEntrys)
                                    Officiallists_Init_Add({ModSt.EnumListid.Verse}, 0, ModCommon.EnumSortOrder.Chrono, True, False, True, 0, HoldEntrys)

                                    Officiallists_Init_Add({ModSt.EnumListid.VerseMemorySingle}, 0, ModCommon.EnumSortOrder.Alpha, True, False, True, 0, HoldEntrys)
                                    Officiallists_Init_Add({ModSt.EnumListid.VerseMemoryMultiple}, 0, ModCommon.EnumSortOrder.Alpha, True, False, True, 0, HoldEntrys)
                                    Officiallists_Init_Add({ModSt.EnumListid.Verse}, 0, ModCommon.EnumSortOrder.Alpha, True, False, True, 0, HoldEntrys)
                                    Officiallists_Init_Add({ModSt.EnumListid.Keywords, ModSt.EnumListid.Keywords1, ModSt.EnumListid.Keywords2, ModSt.EnumListid.Keywords3}, 0, ModCommon.EnumSortOrder.Alpha, True, True, True, 0, HoldEntrys)

                                Case EnumOrgcodex.WBB
                                    Officiallists_Init_Add({ModSt.EnumListid.VerseMemorySingle}, 0, ModCommon.EnumSortOrder.Chrono, True, False, True, 0, HoldEntrys)
                                    Officiallists_Init_Add({ModSt.EnumListid.VerseMemoryMultiple}, 0, ModCommon.EnumSortOrder.Chrono, True, False, True, 0, HoldEntrys)
                                    Officiallists_Init_Add({ModSt.EnumListid.Verse}, 0, ModCommon.EnumSortOrder.Chrono, True, False, True, 0, HoldEntrys)

                                    Officiallists_Init_Add({ModSt.EnumListid.VerseMemorySingle}, 0, ModCommon.EnumSortOrder.Alpha, True, False, True, 0, HoldEntrys)
                                    Officiallists_Init_Add({ModSt.EnumListid.VerseMemoryMultiple}, 0, ModCommon.EnumSortOrder.Alpha, True, False, True, 0, HoldEntrys)
                                    Officiallists_Init_Add({ModSt.EnumListid.Verse}, 0, ModCommon.EnumSortOrder.Alpha, True, False, True, 0, HoldEntrys)
                                    Officiallists_Init_Add({ModSt.EnumListid.Keywords, ModSt.EnumListid.Keywords1, ModSt.EnumListid.Keywords2, ModSt.EnumListid.Keywords3}, 0, ModCommon.EnumSortOrder.Alpha, True, True, True, 0, HoldEntrys)

                                Case Else
                                    Officiallists_Init_Add({ModSt.EnumListid.Keywords1}, 0, ModCommon.EnumSortOrder.Chrono, True, False, True, 0, HoldEntrys)

                            End Select

                    End Select

                End If

            ' Any other configuration returns with only the reset state from above and nothing
            ' built.
            Case Else
                Exit Sub

        End Select

        ' When the calls above add nothing, HoldEntrys stays Nothing and IMax and OfficialListsMax
        ' stay 0.
        If HoldEntrys IsNot Nothing Then
            ' In this path OfficialListsMax and IMax both equal the entry count, whereas the
            ' chapter path sets IMax to the last index of OfficialListsChapterLists.
            OfficialListsMax = HoldEntrys.Length
            IMax = HoldEntrys.Length
        End If

    End Sub

    ''' <summary>
    ''' Returns one bundle per chapter in Range, or two per chapter for BBT and BBB. Each bundle
    ''' pairs a chapter number with the list ids to print for it. When Range yields no chapters, the
    ''' result is an empty list rather than Nothing.
    ''' </summary>
    Public Function OfficiallistsChapterListsGet(ByVal Range As ModSt.StructRange) As List(Of StructChapterList)

        OfficiallistsChapterListsGet = New List(Of StructChapterList)

        ' Chapters are visited in the order RangeChapterxs returns them, and that becomes the
        ' bundle order that IStart later indexes into.
        Dim ChapterxsTemp() As Integer = ModSt.RangeChapterxs(Range)
        For Each Chapterx In ChapterxsTemp

            Dim ChapterListTemp As New StructChapterList
            ChapterListTemp.Chapterx = Chapterx
            ChapterListTemp.Listids = New List(Of ModSt.EnumListid)

            ' An organisation code with no case here still gets a bundle for the chapter, but with
            ' an empty Listids.
            Select Case ModCommon.ModInfo.Orgcodex
                Case EnumOrgcodex.BBT, EnumOrgcodex.BBB
                    ' BBT and BBB split each chapter into two bundles. This first one holds the
                    ' two numbered keyword lists, and the second holds the eleven word-category
                    ' lists.
                    ChapterListTemp.Listids.AddRange({ModSt.EnumListid.Keywords1, ModSt.EnumListid.Keywords2})
                    OfficiallistsChapterListsGet.Add(ChapterListTemp)

                    ' A new list is assigned instead of clearing the old one, because clearing
                    ' would also empty the list that the bundle just added still refers to.
                    ChapterListTemp.Listids = New List(Of ModSt.EnumListid)
                    ChapterListTemp.Listids.AddRange({ModSt.EnumListid.BackToBacks, ModSt.EnumListid.Alliterations, ModSt.EnumListid.Possessives, ModSt.EnumListid.Numbers, ModSt.EnumListid.ProperPeople, ModSt.EnumListid.ProperPlaces, ModSt.EnumListid.ProperGroups, ModSt.EnumListid.BodyParts, ModSt.EnumListid.Animals, ModSt.EnumListid.Foods, ModSt.EnumListid.Colors})

                Case EnumOrgcodex.AG
                    ChapterListTemp.Listids.AddRange({ModSt.EnumListid.Details, ModSt.EnumListid.Sections, ModSt.EnumListid.ProperPeople, ModSt.EnumListid.ProperPlaces, ModSt.EnumListid.Questions, ModSt.EnumListid.Exclamations, ModSt.EnumListid.OldTestaments, ModSt.EnumListid.Parentheticals})

                Case EnumOrgcodex.UPCSR, EnumOrgcodex.UPCJR
                    ChapterListTemp.Listids.AddRange({ModSt.EnumListid.Keywords1, ModSt.EnumListid.Keywords2, ModSt.EnumListid.Keywords3, ModSt.EnumListid.ProperPeople, ModSt.EnumListid.ProperPlaces, ModSt.EnumListid.BodyParts, ModSt.EnumListid.Animals, ModSt.EnumListid.Questions, ModSt.EnumListid.Exclamations})

                Case EnumOrgcodex.NAZ, EnumOrgcodex.SA
                    ChapterListTemp.Listids.AddRange({ModSt.EnumListid.Keywords1, ModSt.EnumListid.Keywords2, ModSt.EnumListid.Keywords3, ModSt.EnumListid.Propers, ModSt.EnumListid.NumbersAll})

            End Select

            ' Adds the chapter's only bundle, or the second bundle for BBT and BBB.
            OfficiallistsChapterListsGet.Add(ChapterListTemp)
        Next Chapterx

    End Function

#End Region

#Region "Officiallists and Joborders"

    ''' <summary>
    ''' Builds the entries for the single chapter bundle at index IStart. OfficialListsChapterLists
    ''' must already be filled by Officiallists_Init in the chapter configuration, and IStart must
    ''' lie between 0 and IMax.
    ''' </summary>
    Private Sub Officiallists_Init_ChapterLists(ByVal ShrinkageCount As Integer)

        ' Cleared first so that HoldEntrys ends up with only this bundle's entries, not those of
        ' the previous one.
        HoldEntrys = Nothing

        ' Unlike the flat path, this call passes the bundle's chapter number, sorts in Chrono
        ' order, passes False for the fourth and fifth arguments, and forwards the caller's
        ' shrinkage count.
        Officiallists_Init_Add(OfficialListsChapterLists(IStart).Listids.ToArray, OfficialListsChapterLists(IStart).Chapterx, ModCommon.EnumSortOrder.Chrono, False, False, True, ShrinkageCount, HoldEntrys)

        ' OfficialListsMax becomes this bundle's entry count, or stays 0 if nothing was added.
        ' IMax is left untouched, so it still indexes the bundles.
        OfficialListsStart = 0
        OfficialListsMax = 0
        If HoldEntrys IsNot Nothing Then OfficialListsMax = HoldEntrys.Length

    End Sub

#End Region

End Module
