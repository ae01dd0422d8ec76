' Builds the list of layout options a user can pick for one kind of resource, shown as a
' single-column checkable ListViewEx. ResourceLsvExConfigPop resets the control, then a large
' Select Case on the resource decides which options to offer. Some cases narrow that choice
' further by the running edition (ProgInfo.Id), the Division argument, the module-wide
' organization code (ModInfo.Orgcodex), the first book's name or the ForceBreakdownMode flag. Each
' option goes to ResourceLsvAdd as a config number, a display label and one or more organization
' codes. Afterward the control is marked initialized again and its first item is checked, so the
' order of calls decides the default choice.
Imports System.Data.SQLite
Imports DevComponents.DotNetBar
Imports DevComponents.DotNetBar.Controls
Imports DevComponents.DotNetBar.Rendering
Imports NetSpell.SpellChecker
Imports NetSpell.SpellChecker.Dictionary

Partial Module Rsc

  ''' <summary> Add resource configurations to ListView. </summary>
  Public Sub ResourceLsvExConfigPop(ByVal LsvEx As ListViewEx, ByVal Iml As ImageList, ByVal Resource As EnumResource, ByVal Division As EnumDivision, ByVal ShowImage As Boolean)

    ' Resets the control before filling it. Initialized is set False for the whole rebuild and set
    ' back to True only after all options are added, so any code that reads the flag while items
    ' are being created sees False. When ShowImage is False, the SmallImageList is left as it was
    ' rather than cleared.
    With LsvEx
      .Initialized = False
      If ShowImage Then .SmallImageList = Iml
      ' Items and columns are both cleared so that a second call for another resource starts from
      ' an empty list instead of appending to the previous options.
      .Items.Clear()
      .Columns.Clear()
      ' One column with an empty header is the only column, and every option goes into it,
      ' matching the one-column style passed to LsvColWidth next.
      .Columns.Add("") : End With
    ' In Visual Basic, CStr on an enum value gives its underlying number as text, not the member
    ' name, so LsvColWidth receives the style as a numeric string.
    LsvColWidth(LsvEx, CStr(CType(EnumLsvStyle.Flat1Col, EnumLsvStyle)), True)

    ' These are named Boolean values for the second argument of Blanks_ConfigDescrip. Crosswords
    ' and WordSearch pass False and BubbleTest passes True, while all three use the same x25Words
    ' and x50Words members for configs 0 and 2.
    Const FalseIsBuild As Boolean = False
    Const TrueIsMcs As Boolean = True

    ' Every call below passes -1 cast to EnumResourceType as the resource type, and options with
    ' no specific organization codes pass -1 cast to EnumOrgcodex. Config numbers are written
    ' either as literals or as CInt of an enum member. Literals do not follow a renumbered enum,
    ' so changing enum values moves only the CInt cases. Labels built with ToString show the enum
    ' member name exactly as spelled, so renaming a member changes the visible text.
    Select Case Resource
      Case EnumResource.Crosswords
        ' Config numbers here are 0, 2 and 3, leaving 1 unused. The third label is a fixed string
        ' rather than a Blanks_ConfigDescrip result.
        ResourceLsvAdd(LsvEx, CType(-1, EnumResourceType), Resource, 0, Blanks_ConfigDescrip(EnumBlanksConfig.x25Words, FalseIsBuild), CType(-1, EnumOrgcodex))
        ResourceLsvAdd(LsvEx, CType(-1, EnumResourceType), Resource, 2, Blanks_ConfigDescrip(EnumBlanksConfig.x50Words, FalseIsBuild), CType(-1, EnumOrgcodex))
        ResourceLsvAdd(LsvEx, CType(-1, EnumResourceType), Resource, 3, "All that Fit/Key", CType(-1, EnumOrgcodex))

      Case EnumResource.WordSearch
        ' This uses the same 25- and 50-word descriptions and the same config numbers 0 and 2 as
        ' Crosswords, but without the third option.
        ResourceLsvAdd(LsvEx, CType(-1, EnumResourceType), Resource, 0, Blanks_ConfigDescrip(EnumBlanksConfig.x25Words, FalseIsBuild), CType(-1, EnumOrgcodex))
        ResourceLsvAdd(LsvEx, CType(-1, EnumResourceType), Resource, 2, Blanks_ConfigDescrip(EnumBlanksConfig.x50Words, FalseIsBuild), CType(-1, EnumOrgcodex))

      Case EnumResource.BubbleTest
        ' Only the second Blanks_ConfigDescrip argument differs from the two cases above, which
        ' changes the descriptions for the same configs 0 and 2.
        ResourceLsvAdd(LsvEx, CType(-1, EnumResourceType), Resource, 0, Blanks_ConfigDescrip(EnumBlanksConfig.x25Words, TrueIsMcs), CType(-1, EnumOrgcodex))
        ResourceLsvAdd(LsvEx, CType(-1, EnumResourceType), Resource, 2, Blanks_ConfigDescrip(EnumBlanksConfig.x50Words, TrueIsMcs), CType(-1, EnumOrgcodex))

      Case EnumResource.KeywordTest
        ' These are two fixed-label options with configs 0 and 1, and neither is tied to an
        ' organization code.
        ResourceLsvAdd(LsvEx, CType(-1, EnumResourceType), Resource, 0, "1 Page Only/Key", CType(-1, EnumOrgcodex))
        ResourceLsvAdd(LsvEx, CType(-1, EnumResourceType), Resource, 1, "All Verses/Key", CType(-1, EnumOrgcodex))

      Case EnumResource.RuleBook
        ResourceLsvAdd(LsvEx, CType(-1, EnumResourceType), Resource, 0, "Normal", CType(-1, EnumOrgcodex))

      ' ScoreBook and ScorePad share one case and therefore one Normal option with config 0.
      Case EnumResource.ScoreBook, EnumResource.ScorePad
        ResourceLsvAdd(LsvEx, CType(-1, EnumResourceType), Resource, 0, "Normal", CType(-1, EnumOrgcodex))

      Case EnumResource.Fitb
        ' The three fixed labels are numbered 0 to 2 in display order, so the two-column layout is
        ' checked by default.
        ResourceLsvAdd(LsvEx, CType(-1, EnumResourceType), Resource, 0, "2 Parallel Columns", CType(-1, EnumOrgcodex))
        ResourceLsvAdd(LsvEx, CType(-1, EnumResourceType), Resource, 1, "1 Column w/ Prompting", CType(-1, EnumOrgcodex))
        ResourceLsvAdd(LsvEx, CType(-1, EnumResourceType), Resource, 2, "1 Column w/o Prompting", CType(-1, EnumOrgcodex))

      Case EnumResource.Prompterizer
        ResourceLsvAdd(LsvEx, CType(-1, EnumResourceType), Resource, 0, "Black/White", CType(-1, EnumOrgcodex))
        ' The Color option (config 1) is added only when the running edition is Georg. Every other
        ' edition sees Black/White alone.
        If ProgInfo.Id = EnumProgId.Georg Then ResourceLsvAdd(LsvEx, CType(-1, EnumResourceType), Resource, 1, "Color", CType(-1, EnumOrgcodex))

      Case EnumResource.Commentary
        ' Select Case True tests the branches in order and runs only the first one that is true.
        ' For a Georg edition whose first book is Genesis, the Genesis branch wins and configs 1
        ' and 3 appear, not the Georg branch's single config 1. Full is upper-cased, so the book
        ' name matches regardless of case. The test needs Books to have an element at index 1
        ' whose Full is not Nothing.
        Select Case True
          Case ModSt.TextData.Books(1).Full.ToUpper = "GENESIS"
            ResourceLsvAdd(LsvEx, CType(-1, EnumResourceType), Resource, 1, "Outline, Comments", CType(-1, EnumOrgcodex))
            ResourceLsvAdd(LsvEx, CType(-1, EnumResourceType), Resource, 3, "Outline", CType(-1, EnumOrgcodex))
          Case ProgInfo.Id = EnumProgId.Georg
            ResourceLsvAdd(LsvEx, CType(-1, EnumResourceType), Resource, 1, "Outline, Comments", CType(-1, EnumOrgcodex))
          Case Else
            ' The default branch offers all four configs, 0 to 3. The two narrower branches each
            ' offer subsets of these numbers with identical labels.
            ResourceLsvAdd(LsvEx, CType(-1, EnumResourceType), Resource, 0, "Outline, Comments, Verse", CType(-1, EnumOrgcodex))
            ResourceLsvAdd(LsvEx, CType(-1, EnumResourceType), Resource, 1, "Outline, Comments", CType(-1, EnumOrgcodex))
            ResourceLsvAdd(LsvEx, CType(-1, EnumResourceType), Resource, 2, "Comments, Verse", CType(-1, EnumOrgcodex))
            ResourceLsvAdd(LsvEx, CType(-1, EnumResourceType), Resource, 3, "Outline", CType(-1, EnumOrgcodex))
        End Select

      Case EnumResource.Discussion
        ' Questions & Answers is config 0 and is added first, so it becomes the default.
        ResourceLsvAdd(LsvEx, CType(-1, EnumResourceType), Resource, 0, "Questions & Answers", CType(-1, EnumOrgcodex))
        ResourceLsvAdd(LsvEx, CType(-1, EnumResourceType), Resource, 1, "Questions Only", CType(-1, EnumOrgcodex))

      Case EnumResource.SqTest
        ' Random (config 0) and Text Order (config 1) are not tied to any organization code.
        ResourceLsvAdd(LsvEx, CType(-1, EnumResourceType), Resource, 0, "Random", CType(-1, EnumOrgcodex))
        ResourceLsvAdd(LsvEx, CType(-1, EnumResourceType), Resource, 1, "Text Order", CType(-1, EnumOrgcodex))

      Case EnumResource.Sq
        ' Only the Georg and NorvoVex editions are handled here, and any other ProgInfo.Id adds no
        ' option, leaving the list empty. Georg gets config 0 tied to BBT and BBB, while NorvoVex
        ' gets configs 1 and 2 with no organization codes.
        Select Case ProgInfo.Id
          Case EnumProgId.Georg
            ' The label comes from the enum name while the config number is the literal 0, so the
            ' two are not linked if EnumSqConfig changes.
            ResourceLsvAdd(LsvEx, CType(-1, EnumResourceType), Resource, 0, EnumSqConfig.Stacked.ToString, EnumOrgcodex.BBT, EnumOrgcodex.BBB)
          Case EnumProgId.NorvoVex
            ResourceLsvAdd(LsvEx, CType(-1, EnumResourceType), Resource, 1, "Columns Q&A", CType(-1, EnumOrgcodex))
            ResourceLsvAdd(LsvEx, CType(-1, EnumResourceType), Resource, 2, "Columns Q", CType(-1, EnumOrgcodex))
        End Select

      Case EnumResource.RapidFire
        ' Labels come from EnumRapidFireConfig names, but the config numbers are the literals 0
        ' and 1.
        ResourceLsvAdd(LsvEx, CType(-1, EnumResourceType), Resource, 0, EnumRapidFireConfig.WithVerses.ToString, CType(-1, EnumOrgcodex))
        ResourceLsvAdd(LsvEx, CType(-1, EnumResourceType), Resource, 1, EnumRapidFireConfig.WithoutVerses.ToString, CType(-1, EnumOrgcodex))

      Case EnumResource.MemoryVerseSheets, EnumResource.MemoryVerseChart
        ' Both memory verse resources share the single Normal option with config 0.
        ResourceLsvAdd(LsvEx, CType(-1, EnumResourceType), Resource, 0, EnumMemoryVerseMasterSheets.Normal.ToString, CType(-1, EnumOrgcodex))

      Case EnumResource.KeywordBook
        ' Chronological is added before Alphabetical, which makes it the default. It uses the
        ' literal config 0 and Alphabetical uses 1.
        ResourceLsvAdd(LsvEx, CType(-1, EnumResourceType), Resource, 0, EnumKeywordBookConfig.Chronological.ToString, CType(-1, EnumOrgcodex))
        ResourceLsvAdd(LsvEx, CType(-1, EnumResourceType), Resource, 1, EnumKeywordBookConfig.Alphabetical.ToString, CType(-1, EnumOrgcodex))

      Case EnumResource.Custom
        ' Both the config number and the label come from the SITS member, and the option carries
        ' only the MACSA code.
        ResourceLsvAdd(LsvEx, CType(-1, EnumResourceType), Resource, CInt(EnumCustomConfig.SITS), EnumCustomConfig.SITS.ToString, EnumOrgcodex.MACSA)

      Case EnumResource.VersesFull
        ' The three options carry different organization code sets: B/W has BBT and FM, COLOR has
        ' BBT alone, and the alphabetical portion has the two UPC codes plus AACS and MACSA.
        ResourceLsvAdd(LsvEx, CType(-1, EnumResourceType), Resource, 0, "Memory Verses B/W", EnumOrgcodex.BBT, EnumOrgcodex.FM)
        ResourceLsvAdd(LsvEx, CType(-1, EnumResourceType), Resource, 1, "Memory Verses COLOR", EnumOrgcodex.BBT)
        ResourceLsvAdd(LsvEx, CType(-1, EnumResourceType), Resource, 2, "Alphabetical Scripture Portion", EnumOrgcodex.UPCSR, EnumOrgcodex.UPCJR, EnumOrgcodex.AACS, EnumOrgcodex.MACSA)

      Case EnumResource.VersesPartial
        ' Both options take their numbers and labels from EnumVersesPartialConfig and carry only
        ' the UPCSR and UPCJR codes.
        ResourceLsvAdd(LsvEx, CType(-1, EnumResourceType), Resource, CInt(EnumVersesPartialConfig.UniqueBeginnings), EnumVersesPartialConfig.UniqueBeginnings.ToString, EnumOrgcodex.UPCSR, EnumOrgcodex.UPCJR)
        ResourceLsvAdd(LsvEx, CType(-1, EnumResourceType), Resource, CInt(EnumVersesPartialConfig.UniqueEndings), EnumVersesPartialConfig.UniqueEndings.ToString, EnumOrgcodex.UPCSR, EnumOrgcodex.UPCJR)

      Case EnumResource.Jump
        ' The two forward orderings pass -1 for organization codes. The two reverse orderings on
        ' the following lines are limited to UPCSR and UPCJR.
        ResourceLsvAdd(LsvEx, CType(-1, EnumResourceType), Resource, CInt(ModSt.EnumJumpConfig.Alphabetical), ModSt.EnumJumpConfig.Alphabetical.ToString, CType(-1, EnumOrgcodex))
        ResourceLsvAdd(LsvEx, CType(-1, EnumResourceType), Resource, CInt(ModSt.EnumJumpConfig.Chronological), ModSt.EnumJumpConfig.Chronological.ToString, CType(-1, EnumOrgcodex))
        ResourceLsvAdd(LsvEx, CType(-1, EnumResourceType), Resource, CInt(ModSt.EnumJumpConfig.ReverseAlphabetical), ModSt.EnumJumpConfig.ReverseAlphabetical.ToString, EnumOrgcodex.UPCSR, EnumOrgcodex.UPCJR)
        ResourceLsvAdd(LsvEx, CType(-1, EnumResourceType), Resource, CInt(ModSt.EnumJumpConfig.ReverseChronological), ModSt.EnumJumpConfig.ReverseChronological.ToString, EnumOrgcodex.UPCSR, EnumOrgcodex.UPCJR)

      Case EnumResource.Concordance
        ' TwoColumns and TwoColumnsLists use the literals 0 and 1, but SingleColumn takes its
        ' number from the enum. Config 0 carries the widest code set, with twelve codes.
        ResourceLsvAdd(LsvEx, CType(-1, EnumResourceType), Resource, 0, EnumConcordanceConfig.TwoColumns.ToString, EnumOrgcodex.BBT, EnumOrgcodex.AG, EnumOrgcodex.UPCSR, EnumOrgcodex.UPCJR, EnumOrgcodex.AACS, EnumOrgcodex.MACSA, EnumOrgcodex.OVBQ, EnumOrgcodex.FM, EnumOrgcodex.CMA, EnumOrgcodex.NAZ, EnumOrgcodex.SA, EnumOrgcodex.WBB)
        ResourceLsvAdd(LsvEx, CType(-1, EnumResourceType), Resource, 1, EnumConcordanceConfig.TwoColumnsLists.ToString, EnumOrgcodex.NAZ, EnumOrgcodex.SA)
        ResourceLsvAdd(LsvEx, CType(-1, EnumResourceType), Resource, CInt(EnumConcordanceConfig.SingleColumn), EnumConcordanceConfig.SingleColumn.ToString, EnumOrgcodex.PH, EnumOrgcodex.AACS, EnumOrgcodex.FM, EnumOrgcodex.CMA, EnumOrgcodex.NAZ, EnumOrgcodex.SA, EnumOrgcodex.WBB) ' A-G

      Case EnumResource.OfficialLists
        ' Chapter Lists (config 1) is added before Lists (config 0). When it is in the list it
        ' comes first and is the option checked by default.
        ResourceLsvAdd(LsvEx, CType(-1, EnumResourceType), Resource, 1, "Chapter Lists", EnumOrgcodex.BBT, EnumOrgcodex.BBB, EnumOrgcodex.AG, EnumOrgcodex.UPCSR, EnumOrgcodex.UPCJR, EnumOrgcodex.NAZ, EnumOrgcodex.SA)
        ResourceLsvAdd(LsvEx, CType(-1, EnumResourceType), Resource, 0, "Lists", EnumOrgcodex.BBT, EnumOrgcodex.BBB, EnumOrgcodex.AG, EnumOrgcodex.PH, EnumOrgcodex.UPCSR, EnumOrgcodex.UPCJR, EnumOrgcodex.AACS, EnumOrgcodex.MACSA, EnumOrgcodex.OVBQ, EnumOrgcodex.FM, EnumOrgcodex.CMA, EnumOrgcodex.NAZ, EnumOrgcodex.SA, EnumOrgcodex.WBB)

      Case EnumResource.LeaderGuide, EnumResource.LeaderGuideSampler
        ' LeaderGuide and LeaderGuideSampler get the same four options. Units is added first with
        ' its number taken from the enum, followed by the literal configs 0, 2 and 3, whose labels
        ' come from EnumLeaderGuideConfig names.
        ResourceLsvAdd(LsvEx, CType(-1, EnumResourceType), Resource, CInt(EnumLeaderGuideConfig.Units), EnumLeaderGuideConfig.Units.ToString, CType(-1, EnumOrgcodex))
        ResourceLsvAdd(LsvEx, CType(-1, EnumResourceType), Resource, 0, EnumLeaderGuideConfig.Intro.ToString, CType(-1, EnumOrgcodex))
        ResourceLsvAdd(LsvEx, CType(-1, EnumResourceType), Resource, 2, EnumLeaderGuideConfig.RelayQuoteGames.ToString, CType(-1, EnumOrgcodex))
        ResourceLsvAdd(LsvEx, CType(-1, EnumResourceType), Resource, 3, EnumLeaderGuideConfig.MemoryVerseSheets.ToString, CType(-1, EnumOrgcodex))
      Case EnumResource.Homework
        ' Homework offers only the Units option, which the leader guide cases add first.
        ResourceLsvAdd(LsvEx, CType(-1, EnumResourceType), Resource, CInt(EnumLeaderGuideConfig.Units), EnumLeaderGuideConfig.Units.ToString, CType(-1, EnumOrgcodex))

      Case EnumResource.StudyText
        ' These seven options are each numbered and labelled from EnumStudyTextConfig and differ
        ' in which organization codes they carry. The Package cases further down reuse six of
        ' these members with the same or narrower code sets. For example, PAR_BW carries BBT, BBB,
        ' FM and CMA here but only BBT and BBB under PackageStudyGuide.
        ResourceLsvAdd(LsvEx, CType(-1, EnumResourceType), Resource, CInt(EnumStudyTextConfig.SEC_COLOR), EnumStudyTextConfig.SEC_COLOR.ToString, EnumOrgcodex.UPCSR, EnumOrgcodex.UPCJR)
        ResourceLsvAdd(LsvEx, CType(-1, EnumResourceType), Resource, CInt(EnumStudyTextConfig.VXV_BW), EnumStudyTextConfig.VXV_BW.ToString, EnumOrgcodex.AG, EnumOrgcodex.PH, EnumOrgcodex.AACS, EnumOrgcodex.MACSA, EnumOrgcodex.OVBQ, EnumOrgcodex.BQF, EnumOrgcodex.CMA, EnumOrgcodex.NAZ, EnumOrgcodex.SA, EnumOrgcodex.WBB, EnumOrgcodex.SIM)  ' 1-99
        ResourceLsvAdd(LsvEx, CType(-1, EnumResourceType), Resource, CInt(EnumStudyTextConfig.VXV_COLOR), EnumStudyTextConfig.VXV_COLOR.ToString, EnumOrgcodex.UPCSR, EnumOrgcodex.UPCJR, EnumOrgcodex.MACSA, EnumOrgcodex.OVBQ, EnumOrgcodex.NAZ, EnumOrgcodex.SA, EnumOrgcodex.WBB)  ' 1-99 COLOR
        ResourceLsvAdd(LsvEx, CType(-1, EnumResourceType), Resource, CInt(EnumStudyTextConfig.PAR_BW), EnumStudyTextConfig.PAR_BW.ToString, EnumOrgcodex.BBT, EnumOrgcodex.BBB, EnumOrgcodex.FM, EnumOrgcodex.CMA)  ' 1-7 A-G
        ResourceLsvAdd(LsvEx, CType(-1, EnumResourceType), Resource, CInt(EnumStudyTextConfig.PAR_COLOR), EnumStudyTextConfig.PAR_COLOR.ToString, EnumOrgcodex.BBT, EnumOrgcodex.NAZ, EnumOrgcodex.SA, EnumOrgcodex.WBB)
        ResourceLsvAdd(LsvEx, CType(-1, EnumResourceType), Resource, CInt(EnumStudyTextConfig.FITB_PAR_BW), EnumStudyTextConfig.FITB_PAR_BW.ToString, EnumOrgcodex.BBT, EnumOrgcodex.BBB)
        ResourceLsvAdd(LsvEx, CType(-1, EnumResourceType), Resource, CInt(EnumStudyTextConfig.FITB_PAR_COLOR), EnumStudyTextConfig.FITB_PAR_COLOR.ToString, EnumOrgcodex.BBT)

      Case EnumResource.Questions
        ResourceLsvAdd(LsvEx, CType(-1, EnumResourceType), Resource, CInt(EnumQuestionsConfig.Normal), EnumQuestionsConfig.Normal.ToString, CType(-1, EnumOrgcodex))

      Case EnumResource.FenvavoColorCodedPages
        ' The options depend on the Division argument. Junior and Experienced always get configs
        ' 0, 1, 3, 4 and 6, plus 2 and 5 when ForceBreakdownMode is True, which makes seven
        ' options instead of five. Beginner gets 0 and 1, plus 2 under ForceBreakdownMode.
        ' Intermediate gets 0, 1, 3, 4 and 6 and never checks the flag. Any other division adds
        ' nothing and leaves the list empty.
        Select Case Division
          Case EnumDivision.UPCJR_Junior
            ' The label is the product number from Fenvavo_ProductNbr followed directly by the enum
            ' name, with no separator added here.
            ResourceLsvAdd(LsvEx, CType(-1, EnumResourceType), Resource, 0, Fenvavo_ProductNbr(EnumDivision.UPCJR_Junior, EnumResource.FenvavoColorCodedPages, EnumFenvavoColorCodedPagesConfig.FullSizeRegular, True) & EnumFenvavoColorCodedPagesConfig.FullSizeRegular.ToString, CType(-1, EnumOrgcodex))
            ResourceLsvAdd(LsvEx, CType(-1, EnumResourceType), Resource, 1, Fenvavo_ProductNbr(EnumDivision.UPCJR_Junior, EnumResource.FenvavoColorCodedPages, EnumFenvavoColorCodedPagesConfig.FullSizeJumbo, True) & EnumFenvavoColorCodedPagesConfig.FullSizeJumbo.ToString, CType(-1, EnumOrgcodex))
            ' Config 2 (FullSizeJumbo_B) exists only while ForceBreakdownMode is True. The literal
            ' numbers stay fixed, so configs 2 and 5 leave gaps in the numbering when the flag is
            ' False.
            If ForceBreakdownMode Then ResourceLsvAdd(LsvEx, CType(-1, EnumResourceType), Resource, 2, Fenvavo_ProductNbr(EnumDivision.UPCJR_Junior, EnumResource.FenvavoColorCodedPages, EnumFenvavoColorCodedPagesConfig.FullSizeJumbo_B, True) & EnumFenvavoColorCodedPagesConfig.FullSizeJumbo_B.ToString, CType(-1, EnumOrgcodex))
            ResourceLsvAdd(LsvEx, CType(-1, EnumResourceType), Resource, 3, Fenvavo_ProductNbr(EnumDivision.UPCJR_Junior, EnumResource.FenvavoColorCodedPages, EnumFenvavoColorCodedPagesConfig.CrossVerses, True) & EnumFenvavoColorCodedPagesConfig.CrossVerses.ToString, CType(-1, EnumOrgcodex))
            ResourceLsvAdd(LsvEx, CType(-1, EnumResourceType), Resource, 4, Fenvavo_ProductNbr(EnumDivision.UPCJR_Junior, EnumResource.FenvavoColorCodedPages, EnumFenvavoColorCodedPagesConfig.Pocket, True) & EnumFenvavoColorCodedPagesConfig.Pocket.ToString, CType(-1, EnumOrgcodex))
            If ForceBreakdownMode Then ResourceLsvAdd(LsvEx, CType(-1, EnumResourceType), Resource, 5, Fenvavo_ProductNbr(EnumDivision.UPCJR_Junior, EnumResource.FenvavoColorCodedPages, EnumFenvavoColorCodedPagesConfig.Pocket_B, True) & EnumFenvavoColorCodedPagesConfig.Pocket_B.ToString, CType(-1, EnumOrgcodex))
            ResourceLsvAdd(LsvEx, CType(-1, EnumResourceType), Resource, 6, Fenvavo_ProductNbr(EnumDivision.UPCJR_Junior, EnumResource.FenvavoColorCodedPages, EnumFenvavoColorCodedPagesConfig.UniqueBeginnings, True) & EnumFenvavoColorCodedPagesConfig.UniqueBeginnings.ToString, CType(-1, EnumOrgcodex))
          Case EnumDivision.UPCJR_Beginner
            ' Beginner offers only the full-size configs: 0 and 1, plus 2 under
            ' ForceBreakdownMode.
            ResourceLsvAdd(LsvEx, CType(-1, EnumResourceType), Resource, 0, Fenvavo_ProductNbr(EnumDivision.UPCJR_Beginner, EnumResource.FenvavoColorCodedPages, EnumFenvavoColorCodedPagesConfig.FullSizeRegular, True) & EnumFenvavoColorCodedPagesConfig.FullSizeRegular.ToString, CType(-1, EnumOrgcodex))
            ResourceLsvAdd(LsvEx, CType(-1, EnumResourceType), Resource, 1, Fenvavo_ProductNbr(EnumDivision.UPCJR_Beginner, EnumResource.FenvavoColorCodedPages, EnumFenvavoColorCodedPagesConfig.FullSizeJumbo, True) & EnumFenvavoColorCodedPagesConfig.FullSizeJumbo.ToString, CType(-1, EnumOrgcodex))
            If ForceBreakdownMode Then ResourceLsvAdd(LsvEx, CType(-1, EnumResourceType), Resource, 2, Fenvavo_ProductNbr(EnumDivision.UPCJR_Beginner, EnumResource.FenvavoColorCodedPages, EnumFenvavoColorCodedPagesConfig.FullSizeJumbo_B, True) & EnumFenvavoColorCodedPagesConfig.FullSizeJumbo_B.ToString, CType(-1, EnumOrgcodex))
          Case EnumDivision.UPCSR_Experienced
            ResourceLsvAdd(LsvEx, CType(-1, EnumResourceType), Resource, 0, Fenvavo_ProductNbr(EnumDivision.UPCSR_Experienced, EnumResource.FenvavoColorCodedPages, EnumFenvavoColorCodedPagesConfig.FullSizeRegular, True) & EnumFenvavoColorCodedPagesConfig.FullSizeRegular.ToString, CType(-1, EnumOrgcodex))
            ResourceLsvAdd(LsvEx, CType(-1, EnumResourceType), Resource, 1, Fenvavo_ProductNbr(EnumDivision.UPCSR_Experienced, EnumResource.FenvavoColorCodedPages, EnumFenvavoColorCodedPagesConfig.FullSizeJumbo, True) & EnumFenvavoColorCodedPagesConfig.FullSizeJumbo.ToString, CType(-1, EnumOrgcodex))
            If ForceBreakdownMode Then ResourceLsvAdd(LsvEx, CType(-1, EnumResourceType), Resource, 2, Fenvavo_ProductNbr(EnumDivision.UPCSR_Experienced, EnumResource.FenvavoColorCodedPages, EnumFenvavoColorCodedPagesConfig.FullSizeJumbo_B, True) & EnumFenvavoColorCodedPagesConfig.FullSizeJumbo_B.ToString, CType(-1, EnumOrgcodex))
            ResourceLsvAdd(LsvEx, CType(-1, EnumResourceType), Resource, 3, Fenvavo_ProductNbr(EnumDivision.UPCSR_Experienced, EnumResource.FenvavoColorCodedPages, EnumFenvavoColorCodedPagesConfig.CrossVerses, True) & EnumFenvavoColorCodedPagesConfig.CrossVerses.ToString, CType(-1, EnumOrgcodex))
            ResourceLsvAdd(LsvEx, CType(-1, EnumResourceType), Resource, 4, Fenvavo_ProductNbr(EnumDivision.UPCSR_Experienced, EnumResource.FenvavoColorCodedPages, EnumFenvavoColorCodedPagesConfig.Pocket, True) & EnumFenvavoColorCodedPagesConfig.Pocket.ToString, CType(-1, EnumOrgcodex))
            If ForceBreakdownMode Then ResourceLsvAdd(LsvEx, CType(-1, EnumResourceType), Resource, 5, Fenvavo_ProductNbr(EnumDivision.UPCSR_Experienced, EnumResource.FenvavoColorCodedPages, EnumFenvavoColorCodedPagesConfig.Pocket_B, True) & EnumFenvavoColorCodedPagesConfig.Pocket_B.ToString, CType(-1, EnumOrgcodex))
            ResourceLsvAdd(LsvEx, CType(-1, EnumResourceType), Resource, 6, Fenvavo_ProductNbr(EnumDivision.UPCSR_Experienced, EnumResource.FenvavoColorCodedPages, EnumFenvavoColorCodedPagesConfig.UniqueBeginnings, True) & EnumFenvavoColorCodedPagesConfig.UniqueBeginnings.ToString, CType(-1, EnumOrgcodex))
          Case EnumDivision.UPCSR_Intermediate
            ' Intermediate uses the same config numbers and members as Experienced, minus the two
            ' _B variants, and passes its own division to Fenvavo_ProductNbr.
            ResourceLsvAdd(LsvEx, CType(-1, EnumResourceType), Resource, 0, Fenvavo_ProductNbr(EnumDivision.UPCSR_Intermediate, EnumResource.FenvavoColorCodedPages, EnumFenvavoColorCodedPagesConfig.FullSizeRegular, True) & EnumFenvavoColorCodedPagesConfig.FullSizeRegular.ToString, CType(-1, EnumOrgcodex))
            ResourceLsvAdd(LsvEx, CType(-1, EnumResourceType), Resource, 1, Fenvavo_ProductNbr(EnumDivision.UPCSR_Intermediate, EnumResource.FenvavoColorCodedPages, EnumFenvavoColorCodedPagesConfig.FullSizeJumbo, True) & EnumFenvavoColorCodedPagesConfig.FullSizeJumbo.ToString, CType(-1, EnumOrgcodex))
            ResourceLsvAdd(LsvEx, CType(-1, EnumResourceType), Resource, 3, Fenvavo_ProductNbr(EnumDivision.UPCSR_Intermediate, EnumResource.FenvavoColorCodedPages, EnumFenvavoColorCodedPagesConfig.CrossVerses, True) & EnumFenvavoColorCodedPagesConfig.CrossVerses.ToString, CType(-1, EnumOrgcodex))
            ResourceLsvAdd(LsvEx, CType(-1, EnumResourceType), Resource, 4, Fenvavo_ProductNbr(EnumDivision.UPCSR_Intermediate, EnumResource.FenvavoColorCodedPages, EnumFenvavoColorCodedPagesConfig.Pocket, True) & EnumFenvavoColorCodedPagesConfig.Pocket.ToString, CType(-1, EnumOrgcodex))
            ResourceLsvAdd(LsvEx, CType(-1, EnumResourceType), Resource, 6, Fenvavo_ProductNbr(EnumDivision.UPCSR_Intermediate, EnumResource.FenvavoColorCodedPages, EnumFenvavoColorCodedPagesConfig.UniqueBeginnings, True) & EnumFenvavoColorCodedPagesConfig.UniqueBeginnings.ToString, CType(-1, EnumOrgcodex))
        End Select

      Case EnumResource.FenvavoConcordance
        ' This single option uses the SingleColumn config number, as in the Concordance case, but
        ' carries only the UPCSR code.
        ResourceLsvAdd(LsvEx, CType(-1, EnumResourceType), Resource, CInt(EnumConcordanceConfig.SingleColumn), EnumConcordanceConfig.SingleColumn.ToString, EnumOrgcodex.UPCSR)

      Case EnumResource.FenvavoStudyScriptures
        ResourceLsvAdd(LsvEx, CType(-1, EnumResourceType), Resource, CInt(EnumFenvavoStudyScripturesConfig.ByChrono), EnumFenvavoStudyScripturesConfig.ByChrono.ToString, CType(-1, EnumOrgcodex))
        ' BySection appears only while ForceBreakdownMode is True. Otherwise ByChrono is the sole
        ' option.
        If ForceBreakdownMode Then ResourceLsvAdd(LsvEx, CType(-1, EnumResourceType), Resource, CInt(EnumFenvavoStudyScripturesConfig.BySection), EnumFenvavoStudyScripturesConfig.BySection.ToString, CType(-1, EnumOrgcodex))

      Case EnumResource.FenvavoUniqueVerses
        ' These four options are all numbered and labelled from EnumFenvavoUniqueVersesConfig, and
        ' none is tied to an organization code.
        ResourceLsvAdd(LsvEx, CType(-1, EnumResourceType), Resource, CInt(EnumFenvavoUniqueVersesConfig.BeginningsByAlpha), EnumFenvavoUniqueVersesConfig.BeginningsByAlpha.ToString, CType(-1, EnumOrgcodex))
        ResourceLsvAdd(LsvEx, CType(-1, EnumResourceType), Resource, CInt(EnumFenvavoUniqueVersesConfig.BeginningsByChrono), EnumFenvavoUniqueVersesConfig.BeginningsByChrono.ToString, CType(-1, EnumOrgcodex))
        ResourceLsvAdd(LsvEx, CType(-1, EnumResourceType), Resource, CInt(EnumFenvavoUniqueVersesConfig.EndingsByEnding), EnumFenvavoUniqueVersesConfig.EndingsByEnding.ToString, CType(-1, EnumOrgcodex))
        ResourceLsvAdd(LsvEx, CType(-1, EnumResourceType), Resource, CInt(EnumFenvavoUniqueVersesConfig.EndingsByChapter), EnumFenvavoUniqueVersesConfig.EndingsByChapter.ToString, CType(-1, EnumOrgcodex))

      Case EnumResource.FenvavoStudyPkg
        ' These twenty-three options appear in a fixed display order. Each takes its number and
        ' label from EnumFenvavoStudyPkgConfig and passes -1 for organization codes.
        ' QuestionsCompleteVerses comes first, so it is checked by default.
        ResourceLsvAdd(LsvEx, CType(-1, EnumResourceType), Resource, CInt(EnumFenvavoStudyPkgConfig.QuestionsCompleteVerses), EnumFenvavoStudyPkgConfig.QuestionsCompleteVerses.ToString, CType(-1, EnumOrgcodex))
        ResourceLsvAdd(LsvEx, CType(-1, EnumResourceType), Resource, CInt(EnumFenvavoStudyPkgConfig.QuestionsOnlyByChapterVerse), EnumFenvavoStudyPkgConfig.QuestionsOnlyByChapterVerse.ToString, CType(-1, EnumOrgcodex))
        ResourceLsvAdd(LsvEx, CType(-1, EnumResourceType), Resource, CInt(EnumFenvavoStudyPkgConfig.QuestionsOnlyByVerseChapter), EnumFenvavoStudyPkgConfig.QuestionsOnlyByVerseChapter.ToString, CType(-1, EnumOrgcodex))
        ResourceLsvAdd(LsvEx, CType(-1, EnumResourceType), Resource, CInt(EnumFenvavoStudyPkgConfig.OnceUsedByAlpha), EnumFenvavoStudyPkgConfig.OnceUsedByAlpha.ToString, CType(-1, EnumOrgcodex))
        ResourceLsvAdd(LsvEx, CType(-1, EnumResourceType), Resource, CInt(EnumFenvavoStudyPkgConfig.OnceUsedByChrono), EnumFenvavoStudyPkgConfig.OnceUsedByChrono.ToString, CType(-1, EnumOrgcodex))
        ResourceLsvAdd(LsvEx, CType(-1, EnumResourceType), Resource, CInt(EnumFenvavoStudyPkgConfig.TwiceUsedByAlpha), EnumFenvavoStudyPkgConfig.TwiceUsedByAlpha.ToString, CType(-1, EnumOrgcodex))
        ResourceLsvAdd(LsvEx, CType(-1, EnumResourceType), Resource, CInt(EnumFenvavoStudyPkgConfig.TwiceUsedByChrono), EnumFenvavoStudyPkgConfig.TwiceUsedByChrono.ToString, CType(-1, EnumOrgcodex))
        ResourceLsvAdd(LsvEx, CType(-1, EnumResourceType), Resource, CInt(EnumFenvavoStudyPkgConfig.TwiceUsedByLast), EnumFenvavoStudyPkgConfig.TwiceUsedByLast.ToString, CType(-1, EnumOrgcodex))
        ResourceLsvAdd(LsvEx, CType(-1, EnumResourceType), Resource, CInt(EnumFenvavoStudyPkgConfig.ThriceUsedByAlpha), EnumFenvavoStudyPkgConfig.ThriceUsedByAlpha.ToString, CType(-1, EnumOrgcodex))
        ResourceLsvAdd(LsvEx, CType(-1, EnumResourceType), Resource, CInt(EnumFenvavoStudyPkgConfig.ThriceUsedByChrono), EnumFenvavoStudyPkgConfig.ThriceUsedByChrono.ToString, CType(-1, EnumOrgcodex))
        ResourceLsvAdd(LsvEx, CType(-1, EnumResourceType), Resource, CInt(EnumFenvavoStudyPkgConfig.ThriceUsedByLast), EnumFenvavoStudyPkgConfig.ThriceUsedByLast.ToString, CType(-1, EnumOrgcodex))
        ResourceLsvAdd(LsvEx, CType(-1, EnumResourceType), Resource, CInt(EnumFenvavoStudyPkgConfig.AnimalsByAlpha), EnumFenvavoStudyPkgConfig.AnimalsByAlpha.ToString, CType(-1, EnumOrgcodex))
        ResourceLsvAdd(LsvEx, CType(-1, EnumResourceType), Resource, CInt(EnumFenvavoStudyPkgConfig.AnimalsByChrono), EnumFenvavoStudyPkgConfig.AnimalsByChrono.ToString, CType(-1, EnumOrgcodex))
        ResourceLsvAdd(LsvEx, CType(-1, EnumResourceType), Resource, CInt(EnumFenvavoStudyPkgConfig.AnimalsByVerseNbr), EnumFenvavoStudyPkgConfig.AnimalsByVerseNbr.ToString, CType(-1, EnumOrgcodex))
        ResourceLsvAdd(LsvEx, CType(-1, EnumResourceType), Resource, CInt(EnumFenvavoStudyPkgConfig.BodyPartsByAlpha), EnumFenvavoStudyPkgConfig.BodyPartsByAlpha.ToString, CType(-1, EnumOrgcodex))
        ResourceLsvAdd(LsvEx, CType(-1, EnumResourceType), Resource, CInt(EnumFenvavoStudyPkgConfig.BodyPartsByChrono), EnumFenvavoStudyPkgConfig.BodyPartsByChrono.ToString, CType(-1, EnumOrgcodex))
        ResourceLsvAdd(LsvEx, CType(-1, EnumResourceType), Resource, CInt(EnumFenvavoStudyPkgConfig.BodyPartsByVerseNbr), EnumFenvavoStudyPkgConfig.BodyPartsByVerseNbr.ToString, CType(-1, EnumOrgcodex))
        ResourceLsvAdd(LsvEx, CType(-1, EnumResourceType), Resource, CInt(EnumFenvavoStudyPkgConfig.GeoByAlpha), EnumFenvavoStudyPkgConfig.GeoByAlpha.ToString, CType(-1, EnumOrgcodex))
        ResourceLsvAdd(LsvEx, CType(-1, EnumResourceType), Resource, CInt(EnumFenvavoStudyPkgConfig.GeoByChrono), EnumFenvavoStudyPkgConfig.GeoByChrono.ToString, CType(-1, EnumOrgcodex))
        ResourceLsvAdd(LsvEx, CType(-1, EnumResourceType), Resource, CInt(EnumFenvavoStudyPkgConfig.GeoByVerseNbr), EnumFenvavoStudyPkgConfig.GeoByVerseNbr.ToString, CType(-1, EnumOrgcodex))
        ResourceLsvAdd(LsvEx, CType(-1, EnumResourceType), Resource, CInt(EnumFenvavoStudyPkgConfig.ProperByAlpha), EnumFenvavoStudyPkgConfig.ProperByAlpha.ToString, CType(-1, EnumOrgcodex))
        ResourceLsvAdd(LsvEx, CType(-1, EnumResourceType), Resource, CInt(EnumFenvavoStudyPkgConfig.ProperByChrono), EnumFenvavoStudyPkgConfig.ProperByChrono.ToString, CType(-1, EnumOrgcodex))
        ResourceLsvAdd(LsvEx, CType(-1, EnumResourceType), Resource, CInt(EnumFenvavoStudyPkgConfig.ProperByVerseNbr), EnumFenvavoStudyPkgConfig.ProperByVerseNbr.ToString, CType(-1, EnumOrgcodex))

      Case EnumResource.FENVAVOWorkbook
        ' These seven workbook options come from EnumFenvavoWorkbookConfig and all pass -1 for
        ' organization codes. StudyQuizzes comes first and becomes the default.
        ResourceLsvAdd(LsvEx, CType(-1, EnumResourceType), Resource, CInt(EnumFenvavoWorkbookConfig.StudyQuizzes), EnumFenvavoWorkbookConfig.StudyQuizzes.ToString, CType(-1, EnumOrgcodex))
        ResourceLsvAdd(LsvEx, CType(-1, EnumResourceType), Resource, CInt(EnumFenvavoWorkbookConfig.LocateThisVerseBeginnings), EnumFenvavoWorkbookConfig.LocateThisVerseBeginnings.ToString, CType(-1, EnumOrgcodex))
        ResourceLsvAdd(LsvEx, CType(-1, EnumResourceType), Resource, CInt(EnumFenvavoWorkbookConfig.LocateThisVerseEndings), EnumFenvavoWorkbookConfig.LocateThisVerseEndings.ToString, CType(-1, EnumOrgcodex))
        ResourceLsvAdd(LsvEx, CType(-1, EnumResourceType), Resource, CInt(EnumFenvavoWorkbookConfig.FirstAndLastWords), EnumFenvavoWorkbookConfig.FirstAndLastWords.ToString, CType(-1, EnumOrgcodex))
        ResourceLsvAdd(LsvEx, CType(-1, EnumResourceType), Resource, CInt(EnumFenvavoWorkbookConfig.OnceUsedWords), EnumFenvavoWorkbookConfig.OnceUsedWords.ToString, CType(-1, EnumOrgcodex))
        ResourceLsvAdd(LsvEx, CType(-1, EnumResourceType), Resource, CInt(EnumFenvavoWorkbookConfig.OnceUsedWordsFitb), EnumFenvavoWorkbookConfig.OnceUsedWordsFitb.ToString, CType(-1, EnumOrgcodex))
        ResourceLsvAdd(LsvEx, CType(-1, EnumResourceType), Resource, CInt(EnumFenvavoWorkbookConfig.TwiceUsedWords), EnumFenvavoWorkbookConfig.TwiceUsedWords.ToString, CType(-1, EnumOrgcodex))

      Case EnumResource.PackageStudyGuide
        ' The Package cases reuse EnumStudyTextConfig and EnumConcordanceConfig numbers and names
        ' from the StudyText and Concordance cases, each with its own organization code set.
        ResourceLsvAdd(LsvEx, CType(-1, EnumResourceType), Resource, CInt(EnumStudyTextConfig.PAR_BW), EnumStudyTextConfig.PAR_BW.ToString, EnumOrgcodex.BBT, EnumOrgcodex.BBB)
        ResourceLsvAdd(LsvEx, CType(-1, EnumResourceType), Resource, CInt(EnumStudyTextConfig.PAR_COLOR), EnumStudyTextConfig.PAR_COLOR.ToString, EnumOrgcodex.BBT)
      Case EnumResource.PackageFitb
        ResourceLsvAdd(LsvEx, CType(-1, EnumResourceType), Resource, CInt(EnumStudyTextConfig.FITB_PAR_BW), EnumStudyTextConfig.FITB_PAR_BW.ToString, EnumOrgcodex.BBT, EnumOrgcodex.BBB)
        ResourceLsvAdd(LsvEx, CType(-1, EnumResourceType), Resource, CInt(EnumStudyTextConfig.FITB_PAR_COLOR), EnumStudyTextConfig.FITB_PAR_COLOR.ToString, EnumOrgcodex.BBT)
      Case EnumResource.PackageQuizBookDeluxe
        ' VXV_BW and VXV_COLOR carry the same code sets as in StudyText, while PAR_BW here carries
        ' only FM and CMA.
        ResourceLsvAdd(LsvEx, CType(-1, EnumResourceType), Resource, CInt(EnumStudyTextConfig.VXV_BW), EnumStudyTextConfig.VXV_BW.ToString, EnumOrgcodex.AG, EnumOrgcodex.PH, EnumOrgcodex.AACS, EnumOrgcodex.MACSA, EnumOrgcodex.OVBQ, EnumOrgcodex.BQF, EnumOrgcodex.CMA, EnumOrgcodex.NAZ, EnumOrgcodex.SA, EnumOrgcodex.WBB, EnumOrgcodex.SIM)  ' 1-99
        ResourceLsvAdd(LsvEx, CType(-1, EnumResourceType), Resource, CInt(EnumStudyTextConfig.VXV_COLOR), EnumStudyTextConfig.VXV_COLOR.ToString, EnumOrgcodex.UPCSR, EnumOrgcodex.UPCJR, EnumOrgcodex.MACSA, EnumOrgcodex.OVBQ, EnumOrgcodex.NAZ, EnumOrgcodex.SA, EnumOrgcodex.WBB)  ' 1-99 COLOR
        ResourceLsvAdd(LsvEx, CType(-1, EnumResourceType), Resource, CInt(EnumStudyTextConfig.PAR_BW), EnumStudyTextConfig.PAR_BW.ToString, EnumOrgcodex.FM, EnumOrgcodex.CMA) ' 1-7 A-G
      Case EnumResource.PackageQuizBookScripture
        ' This single VXV_BW option has the same code set as under PackageQuizBookDeluxe.
        ResourceLsvAdd(LsvEx, CType(-1, EnumResourceType), Resource, CInt(EnumStudyTextConfig.VXV_BW), EnumStudyTextConfig.VXV_BW.ToString, EnumOrgcodex.AG, EnumOrgcodex.PH, EnumOrgcodex.AACS, EnumOrgcodex.MACSA, EnumOrgcodex.OVBQ, EnumOrgcodex.BQF, EnumOrgcodex.CMA, EnumOrgcodex.NAZ, EnumOrgcodex.SA, EnumOrgcodex.WBB, EnumOrgcodex.SIM)
      Case EnumResource.PackageQuizBookBasic
        ' This is a narrower pair: VXV_BW for AG, AACS and CMA, and PAR_BW for FM alone.
        ResourceLsvAdd(LsvEx, CType(-1, EnumResourceType), Resource, CInt(EnumStudyTextConfig.VXV_BW), EnumStudyTextConfig.VXV_BW.ToString, EnumOrgcodex.AG, EnumOrgcodex.AACS, EnumOrgcodex.CMA) ' 1-99
        ResourceLsvAdd(LsvEx, CType(-1, EnumResourceType), Resource, CInt(EnumStudyTextConfig.PAR_BW), EnumStudyTextConfig.PAR_BW.ToString, EnumOrgcodex.FM) ' 1-7 A-G
      Case EnumResource.PackageConcordanceLists
        ' TwoColumns is for BBT and SingleColumn is for the two UPC codes, and both are numbered
        ' from EnumConcordanceConfig.
        ResourceLsvAdd(LsvEx, CType(-1, EnumResourceType), Resource, CInt(EnumConcordanceConfig.TwoColumns), EnumConcordanceConfig.TwoColumns.ToString, EnumOrgcodex.BBT)
        ResourceLsvAdd(LsvEx, CType(-1, EnumResourceType), Resource, CInt(EnumConcordanceConfig.SingleColumn), EnumConcordanceConfig.SingleColumn.ToString, EnumOrgcodex.UPCSR, EnumOrgcodex.UPCJR)

      Case EnumResource.SectionList
        ' Verse_Order is limited to NAZ, while Alphabetical is not tied to any organization code.
        ResourceLsvAdd(LsvEx, CType(-1, EnumResourceType), Resource, CInt(EnumSectionListConfig.Verse_Order), EnumSectionListConfig.Verse_Order.ToString, EnumOrgcodex.NAZ)
        ResourceLsvAdd(LsvEx, CType(-1, EnumResourceType), Resource, CInt(EnumSectionListConfig.Alphabetical), EnumSectionListConfig.Alphabetical.ToString, CType(-1, EnumOrgcodex))

      Case EnumResource.Endnotes
        ResourceLsvAdd(LsvEx, CType(-1, EnumResourceType), Resource, 0, "All Notes", CType(-1, EnumOrgcodex))

      Case EnumResource.Flashcards
        ' This branches on the module-wide organization code in ModInfo.Orgcodex rather than on
        ' Division, and Division matters only inside the AG branch. For example, CMA gets Club150,
        ' Club300 and Verse from this block, then the two options after End Select, which makes
        ' five calls in all.
        Select Case ModInfo.Orgcodex
          Case EnumOrgcodex.AG
            ResourceLsvAdd(LsvEx, CType(-1, EnumResourceType), Resource, CInt(EnumFlashcardsConfig.Verse), EnumFlashcardsConfig.Verse.ToString, EnumOrgcodex.AG)
            Select Case Division
              ' MemoryVerse is added for AG only when the division is AG_TBQ. Other AG divisions
              ' get Verse alone from this block.
              Case EnumDivision.AG_TBQ
                ResourceLsvAdd(LsvEx, CType(-1, EnumResourceType), Resource, CInt(EnumFlashcardsConfig.MemoryVerse), EnumFlashcardsConfig.MemoryVerse.ToString, EnumOrgcodex.AG)
            End Select
          Case EnumOrgcodex.MACSA, EnumOrgcodex.OVBQ
            ' MACSA and OVBQ share a branch that offers Verse and FTV, each carrying both codes.
            ResourceLsvAdd(LsvEx, CType(-1, EnumResourceType), Resource, CInt(EnumFlashcardsConfig.Verse), EnumFlashcardsConfig.Verse.ToString, EnumOrgcodex.MACSA, EnumOrgcodex.OVBQ)
            ResourceLsvAdd(LsvEx, CType(-1, EnumResourceType), Resource, CInt(EnumFlashcardsConfig.FTV), EnumFlashcardsConfig.FTV.ToString, EnumOrgcodex.MACSA, EnumOrgcodex.OVBQ)
          Case EnumOrgcodex.CMA
            ResourceLsvAdd(LsvEx, CType(-1, EnumResourceType), Resource, CInt(EnumFlashcardsConfig.Club150), EnumFlashcardsConfig.Club150.ToString, EnumOrgcodex.CMA)
            ResourceLsvAdd(LsvEx, CType(-1, EnumResourceType), Resource, CInt(EnumFlashcardsConfig.Club300), EnumFlashcardsConfig.Club300.ToString, EnumOrgcodex.CMA)
            ResourceLsvAdd(LsvEx, CType(-1, EnumResourceType), Resource, CInt(EnumFlashcardsConfig.Verse), EnumFlashcardsConfig.Verse.ToString, EnumOrgcodex.CMA)
          Case Else
            ' Any organization code not named above reaches this branch. MemoryVerse is numbered
            ' with the literal 2 here, while the AG branch uses
            ' CInt(EnumFlashcardsConfig.MemoryVerse).
            ResourceLsvAdd(LsvEx, CType(-1, EnumResourceType), Resource, CInt(EnumFlashcardsConfig.Verse), EnumFlashcardsConfig.Verse.ToString, EnumOrgcodex.BBT, EnumOrgcodex.AACS, EnumOrgcodex.MACSA, EnumOrgcodex.OVBQ, EnumOrgcodex.CMA, EnumOrgcodex.NAZ, EnumOrgcodex.SA, EnumOrgcodex.WBB)
            ResourceLsvAdd(LsvEx, CType(-1, EnumResourceType), Resource, 2, EnumFlashcardsConfig.MemoryVerse.ToString, EnumOrgcodex.BBT, EnumOrgcodex.BBB, EnumOrgcodex.FM, EnumOrgcodex.NAZ, EnumOrgcodex.SA, EnumOrgcodex.WBB)
        End Select
        ' These two lines run after the organization branch for every code. LeaderGuide (config 4,
        ' BBB only) and VerseGeneric (not tied to a code) always follow that branch's options.
        ResourceLsvAdd(LsvEx, CType(-1, EnumResourceType), Resource, 4, EnumFlashcardsConfig.LeaderGuide.ToString, EnumOrgcodex.BBB)
        ResourceLsvAdd(LsvEx, CType(-1, EnumResourceType), Resource, CInt(EnumFlashcardsConfig.VerseGeneric), EnumFlashcardsConfig.VerseGeneric.ToString, CType(-1, EnumOrgcodex))

      Case EnumResource.FlashcardsBorder
        ' Configs 9, 10 and 11 are literal numbers. The first two carry only BQF, and Questions
        ' adds PH.
        ResourceLsvAdd(LsvEx, CType(-1, EnumResourceType), Resource, 9, "Verse with Reference", EnumOrgcodex.BQF)
        ResourceLsvAdd(LsvEx, CType(-1, EnumResourceType), Resource, 10, "Verse w/o Reference", EnumOrgcodex.BQF)
        ResourceLsvAdd(LsvEx, CType(-1, EnumResourceType), Resource, 11, "Questions", EnumOrgcodex.PH, EnumOrgcodex.BQF)

      Case EnumResource.FenvavoFlashcards
        ' Division only decides which single option appears. Junior and Experienced get config 1
        ' (Color), Beginner gets config 0 (BW), and any other division gets none. The
        ' product-number prefix is looked up with OrgcodexDefaultDivision and
        ' EnumFenvavoColorCodedPagesConfig values, not with Division or EnumFenvavoFlashcardsConfig.
        Select Case Division
          Case EnumDivision.UPCJR_Junior, EnumDivision.UPCSR_Experienced
            ResourceLsvAdd(LsvEx, CType(-1, EnumResourceType), Resource, 1, Fenvavo_ProductNbr(OrgcodexDefaultDivision, EnumResource.FenvavoFlashcards, EnumFenvavoColorCodedPagesConfig.FullSizeJumbo, True) & EnumFenvavoFlashcardsConfig.Color.ToString, CType(-1, EnumOrgcodex))
          Case EnumDivision.UPCJR_Beginner
            ResourceLsvAdd(LsvEx, CType(-1, EnumResourceType), Resource, 0, Fenvavo_ProductNbr(OrgcodexDefaultDivision, EnumResource.FenvavoFlashcards, EnumFenvavoColorCodedPagesConfig.FullSizeRegular, True) & EnumFenvavoFlashcardsConfig.BW.ToString, CType(-1, EnumOrgcodex))
        End Select

      Case Else
        ' Any EnumResource member without its own case above gets a single Normal option, with its
        ' number and label taken from EnumPackageConfigs.
        ResourceLsvAdd(LsvEx, CType(-1, EnumResourceType), Resource, CInt(EnumPackageConfigs.Normal), EnumPackageConfigs.Normal.ToString, CType(-1, EnumOrgcodex))

    End Select

    With LsvEx
      ' This restores the flag cleared at the start, and only after the list is complete.
      .Initialized = True
      ' Checking the first item selects a default. If no option was added, as with Sq under other
      ' editions or an unlisted division in the Fenvavo cases, the list stays empty and nothing is
      ' checked.
      If .Items.Count > 0 Then .Items(0).Checked = True
    End With

  End Sub

End Module
