Option Strict On
Option Explicit On
Option Infer On

Imports System.Data.SQLite
Imports System.Drawing.Printing
Imports System.IO

Partial Friend Module Rsc

#Region "Paths"

    ''' <summary>
    ''' These folders are compile-time constants, so pointing at a different location takes a
    ''' rebuild. A machine without these exact folders will not find the files.
    ''' </summary>
    Public Const PathRuleBooks As String = "C:\Users\Owner\Documents\Documents\Quiz Office\Rule Books"
    Public Const PathLogos As String = "C:\Users\Owner\Documents\Quiz Projects\Graphics\Logos"

    ''' <summary>
    ''' Module fields live for the whole run of the program. Counters such as this one keep their
    ''' value from one build or print job to the next unless code resets them.
    ''' </summary>
    Public PagesPrinted As Integer
    ''' <summary>
    ''' Declared without a value, these paths start as Nothing rather than an empty string, so they
    ''' must be assigned before they are combined or opened.
    ''' </summary>
    Public PathProgFilesInput As String
    Public PathProgFilesOutput As String
    Public PathProgFilesLogs As String

#End Region

#Region "Declarations"

    ''' <summary>
    ''' This is the single ellipsis character, not three periods, so it counts as one character in
    ''' any length or index arithmetic.
    ''' </summary>
    Private Const ReplaceJumpWordsOmittedSymbol As String = "…"
    Private Const ReplaceJumpUniqueEndSymbol As String = ">"
    Public Const ReplaceJumpNotValidSymbol As String = "**" 'when replacing the jump symbol with next 2-3 words, this is non-valid symbol
    Private Const ProxyForRefx As String = "<++>"
    Private Const ProxyForDownArrow As String = "<^>"
    ''' <summary>
    ''' Created when the module loads and never replaced here, so it is never Nothing. Messages pile
    ''' up across builds unless the list is cleared.
    ''' </summary>
    Public ResourceMessages As New List(Of String)
    'to print a divider page, this is the text code for the divider, e.g. "Divprintx"
    'when the text codes was defined, they included "div"...e.g. "<divstudytext>"
    'to print a divider page before the resource...
    '...Rsc.DivTag is the Subresources divider code...e.g. "Divprintx"
    Private DivTag As String = String.Empty
    ''' <summary>
    ''' Created once at load and reused, so each subset build sees whatever refs remain from the
    ''' last one unless the list is cleared.
    ''' </summary>
    Private SubsetDivisionRefs As New List(Of String)
    Private JumpDelim As String = String.Empty
    Private ResourceInvalidMessage As String = String.Empty
    Private PdfName As String = String.Empty
    Private PdfItem As String = String.Empty
    ''' <summary>
    ''' Like ResourceMessages, these lists exist from load and keep their contents between builds
    ''' until cleared.
    ''' </summary>
    Private Messages As New List(Of String)
    Private PrivateMessages As New List(Of String)

    ''' <summary>
    ''' Arrays declared without a size are Nothing until assigned. UBound or For Each on them throws
    ''' before that, so check for Nothing first.
    ''' </summary>
    Private RuleBookElements() As StructRuleBookElement
    ''' <summary>
    ''' Unlike the lists created with New, this list starts as Nothing and must be created before
    ''' anything is added to it.
    ''' </summary>
    Private ScoreBookElements As List(Of ModSt.EnumScoreBookElement)
    Private RuleBookVersion As String = String.Empty

    Private PackageResources As New List(Of EnumResource) 'set in BuildPackage
    Private PackageConfigs As New List(Of Integer) 'set in BuildPackage
    Private PackageCount As Integer
    Friend CurrentConfig As Integer 'used by Blanks, SqTest, and KeywordTest to pass current config to FrmParams
    Private PackageColor As Boolean
    Private PrintMarginLeftAdjust As Integer
    Private PrintMarginTopAdjust As Integer

    ''' <summary>
    ''' Integer fields start at zero and Boolean flags at False, so a first build starts from those
    ''' values and later builds inherit the previous ones.
    ''' </summary>
    Private IStart As Integer
    Private IMax As Integer
    Private ICommitted As Integer
    Private PageCount As Integer
    Private ResourcePageCount As Integer
    Private PrintedPageCount As Integer
    Private Selstart As Integer
    Private IStartSub As Integer
    Private IMaxSub As Integer
    Private FillerPageFlag As Boolean
    Private Landscape As Boolean
    Private ForceTopOfPage As Boolean
    Private InResourceParams As StructResourceParams
    Private InTheme As String
    Private PackagePrintingResourceThis As EnumResource
    Private PackagePrintingResourceLast As EnumResource
    Private PackageFlag As Boolean
    Private EnumerationCounter As Integer
    Private HoldRefxs() As Integer
    Private HoldEntrys() As ModSt.StructEntry
    Private HoldVerses As New List(Of ModSt.StructTextData.StructVerse)
    Private HoldMemorys() As ModSt.StructTextData.StructMemory
    Private HoldQi As ModQues.StructQuesQi
    Private ShrinkTargetPageCount As Integer
    Private ShrinkFontx As ModSettings.EnumSettingsFonts
    Private ShrinkFontsize As Single
    Private ShrinkFactor As Single
    Private FenvavoProductNbr As String
    Private FenvavoPrice As Single
    ''' <summary>
    ''' A bound of 2 holds three colors, indexes 0 to 2.
    ''' </summary>
    Private ColorHold(2) As Color
    ''' <summary>
    ''' Each array holds two list slots, indexes 0 and 1, and both slots are Nothing until a list is
    ''' assigned to them.
    ''' </summary>
    Private PrintedSectionxs(1) As List(Of Integer)
    Private PrintedRefxs(1) As List(Of Integer)

#End Region

#Region "Print"

    ''' <summary>
    ''' Print documents start as Nothing until assigned. VirtualPdoc is public, so code outside this
    ''' module can read or replace it.
    ''' </summary>
    Private InPdocSave As PrintDocument
    Private BlanksConfig As EnumBlanksConfig 'tc<fitb>,tc<key>
    Private BlanksMax As Integer
    Private BlanksAssigned As Integer
    Private BlanksRange() As ModSt.Structrange
    Private Blanks() As ModTest.StructBlanks
    Private PdocLocal As PrintDocument
    Public VirtualPdoc As PrintDocument

    'Layout Virtual Page
    Private LayoutVirtualPapersize As ModPrint.EnumPaperSize
    Private LayoutMarginBounds As Rectangle
    Private LayoutRowMax As Integer
    Private LayoutColMax As Integer
    Private LayoutOffsetY As Integer
    Private PrintAdjustForMassiveSize As Boolean

    'Resource
    Private ResourceFontsize As Single
    Private ResourceRowMax As Integer
    Private ResourceColWidth As Integer
    Private ResourceColSub1Width As Integer

    Private BlankPageNotesMax As Integer
    Private BlankPageNotesCount As Integer
    Private TitlesNextResource As EnumResource
    Private TitlesNextConfig As Integer
    Private TitlesPageCount As Integer

#End Region

#Region "PrintPrep"

    Private Const StudyTextLayoutTagLinex As String = "Linex"
    Private Const StudyTextLayoutTagPage As String = "Page"
    Private Const StudyTextLayoutTagFormatType As String = "FormatType"
    Private Const StudyTextLayoutTagRefxLow As String = "RefxLow"
    Private Const StudyTextLayoutTagRefxHigh As String = "RefxHigh"
    Private Const StudyTextLayoutTagBookx As String = "Bookx"
    Private Const StudyTextLayoutTagChapterx As String = "Chapterx"
    Private Const StudyTextLayoutTagSectionx As String = "Sectionx"
    Private Const StudyTextLayoutTagSectionId As String = "SectionId"
    Private Const StudyTextLayoutTagSectionHeading As String = "SectionHeading"
    Private Const StudyTextLayoutTagFlags As String = "Flags"
    Private Const StudyTextLayoutTagFlagVerseNbrStartsLine As String = "VerseNbrStartsLine"
    Private Const StudyTextLayoutTagFlagParagraphIndented As String = "ParagraphIndented"
    Private Const StudyTextLayoutTagFlagParagraphNotIndented As String = "ParagraphNotIndented"
    Private Const StudyTextLayoutTagFlagSkipHalfline As String = "SkipHalfline"
    Private Const StudyTextLayoutTagIndentxVerseNbr As String = "IndentxVerseNbr"
    Private Const StudyTextLayoutTagIndentxText As String = "IndentxText"
    Private Const StudyTextLayoutTagText As String = "Text"
    Private Const StudyTextLayoutTagWords As String = "Words"
    Private Const StudyTextLayoutTagMessageBefore As String = "MessageBefore"
    Private Const StudyTextLayoutTagMessageAfter As String = "MessageAfter"
    ''' <summary>
    ''' Being a constant, this value is fixed at compile time. Code that tests it always takes the
    ''' False path until the value is changed and rebuilt.
    ''' </summary>
    Private Const StudyTextParagraphUseProportionalMemoryVerse As Boolean = False

    Private GridUsedWords As String
    Private Const GridXMax As Integer = 34
    Private Const GridYMax As Integer = 24
    Private CrosswordsGrid(,) As StructCrosswordsGrid
    Private CrosswordsPt() As Point
    Private CrosswordsPtMax As Integer
    Private WordSearchGrid(,) As StructWordGameGrid
    Private WordSearchPt() As Point
    Private BubbleTestTqs() As ModTest.StructTestTq
    Private BubbleTestTas() As ModTest.StructTestTa
    Private KeywordTestConfig As EnumKeywordTestConfig
    Private KeywordTestAnswerkeyStart As Integer 'test is followed by key, this is the row the key starts on (and when it was printed)
    Private FitbConfig As EnumFitbConfig
    Private FitbUnits As New List(Of StructUnit)
    Private PrompterizerConfig As EnumPrompterizerConfig
    Private CommentaryConfig As EnumCommentaryConfig
    Private CommentaryOutline As Boolean
    Private CommentaryComments As Boolean
    Private CommentaryVerse As Boolean
    Private CommentaryCarryover As String
    Private Commentary() As ModSt.Structcommentary
    Private DiscussionConfig As EnumDiscussionConfig
    Private Discussion() As ModSt.StructDiscussion
    Private SqTestConfig As EnumSqTestConfig
    Private SqTestAnswerKeyStart As Integer
    Private StudyQuestionsConfig As EnumSqConfig
    Private StudyQuestionsSqs() As ModSt.StructSq
    Private RapidFireConfig As EnumRapidFireConfig
    Private RapidFireParts As New List(Of StructUnitPart)
    Private MemoryVerseSheetsConfig As EnumMemoryVerseMasterSheets
    Private KeywordBookConfig As EnumKeywordBookConfig
    Private LeaderGuideConfig As EnumLeaderGuideConfig
    Private LeaderGuideIntros As New List(Of StructLeaderGuideIntro)
    Private LeaderGuideUnits As New List(Of StructUnit) 'for jumpword/word
    Private LeaderGuideRelays As New List(Of StructLeaderGuideRelayGame)
    Private LeaderGuideWorksheet As New List(Of StructLeaderGuideWorksheet) 'can hold wall or board
    Private StudyTextConfig As EnumStudyTextConfig
    Private StudyTextLayoutFi As FileInfo
    Private StudyTextLayoutCheckFi As FileInfo
    Private StudyTextLayoutShrunkFi As FileInfo
    Private StudyTextLayoutRequired As Boolean
    Private StudyTextLayoutModeOut As Boolean = False
    Private StudyTextLayoutModeIn As Boolean = False
    Private StudyTextNotesListid As ModSt.EnumListid
    Private StudyTextNotesMode As Boolean
    'when reading in the Study Text Notes, track what has been merged/inserted into the text
    'used to get correct # of words for each verse when reading in text's verse count
    Private StudyTextNotesKeysPopped As New List(Of Integer)
    Private StudyTextNotesPrinted As Integer
    Private StudyTextNotesWordsPrinted As Integer
    Private StudyTextNotesMerged As Integer
    Private StudyTextFontMessage As Font
    Private StudyTextFontSection As Font
    Private StudyTextFontVerseNbr As Font
    ''' <summary>
    ''' The upper bound is the count of EnumStudyTextIndentx names minus one, so there is exactly
    ''' one slot per member. With four members, for example, the indexes run 0 to 3. Adding a member
    ''' to the enum grows this array with no change here.
    ''' </summary>
    Private StudyTextIndent(System.Enum.GetNames(GetType(EnumStudyTextIndentx)).Length - 1) As Single
    Private StudyTextBasicIndependent As Boolean = False 'override of VersesPartial and Concordance for <SB>Ref<Sb> when printing the Basic original package
    Private StudyTextUniques() As ModSt.StructEntry
    Private StudyTextPairs() As ModSt.StructEntry 'convert 1-line Uniques into pairs (used in Prompterizer)
    Private StudyTextLines() As StructStudyTextLine
    Private StudyTextTextWidth As Single
    Private StudyTextVerseNbrWidth As Single
    Private StudyTextIndentTextList As Single
    Private StudyTextIndentTextListOverflow As Single 'overflow from 1st line that exceeded the list text indent and moved to block indent
    Private StudyTextDotSize As Single
    Private StudyTextVerseNbrAftGap As Single
    Private StudyTextFontsizeBook As Single
    Private StudyTextFontsizeChapter As Single
    Private StudyTextFontsizeText As Single
    Private StudyTextFontsizeFootnote As Single
    Private StudyTextIndentChapter As Single
    Private StudyTextBlackUnderlineEntrys() As ModSt.StructEntry
    ''' <summary>
    ''' A (1, 2) bound gives two rows by three columns, indexes 0 to 1 and 0 to 2, six values in
    ''' all. The location and code arrays declared beside it, black and red, use the same shape.
    ''' </summary>
    Private StudyTextBlackUnderlineEntryx(1, 2) As Integer 'replace the underline code with this (checks for underlines adjacent to each other and joins them)
    Private StudyTextBlackUnderlineLocationStop(1, 2) As ModSt.StructLocation 'end/last ModSt.StructLocation as determined in DefineBlackUnderline and then used printing
    Private StudyTextRedUnderlineEntrys() As ModSt.StructEntry
    Private StudyTextRedUnderlineEntryx(1, 2) As Integer 'replace the underline code with this (checks for underlines adjacent to each other and joins them)
    Private StudyTextRedUnderlineLocationStop(1, 2) As ModSt.StructLocation 'end/last ModSt.StructLocation as determined in DefineRedUnderline and then used printing
    Private StudyTextRedUnderlineCodes(1, 2) As String ' underline is <t><xx><f12(n)>\.Codes joined by tilde, e.g. "<u>Col 2 Item 1~<u>Col 2 Item 2'
    Private StudyTextBlackUnderlineCodes(1, 2) As String
    Private StudyTextUnderlines() As List(Of Integer)
    ''' <summary>
    ''' Unlike most lists in this module, these two start as Nothing and must be created before use.
    ''' </summary>
    Private StudyTextEndnotes As List(Of StructStudyTextEndNote) 'endnotes populated in SpellCheckStudyText
    Private StudyTextInserts As List(Of Integer)
    Private StudyTextInsertsIndex As Integer
    Private StudyTextInsertEndedOnOdd As Boolean
    Private StudyTextInserting As Boolean

    Private EndnotesConfig As EnumEndnotesConfig
    Private EndnotesMaxLength As Integer
    Private SectionListConfig As EnumSectionListConfig
    Private CustomConfig As EnumCustomConfig
    Private VersesFullConfig As EnumVersesFullConfig
    Private VersesPartialConfig As EnumVersesPartialConfig
    Private JumpConfig As ModSt.EnumJumpConfig
    Private ConcordanceConfig As EnumConcordanceConfig
    Private ConcordanceFontsizeVerse As Single
    Private ConcordanceFontsizeRef As Single
    Private ConcordanceFontsizeRefList As Single
    'holds all refs for a unique entry (including pair entrys)
    'created at beginning of discussion
    'used and updated as concordances are refined to to cull out used entrys
    Private Concordances As New List(Of StructConcordance)
    Private OfficiallistsConfig As EnumOfficialListsConfig
    Private OfficialListsChapterLists As List(Of StructChapterList)
    Private OfficialListsMax As Integer
    Private OfficialListsStart As Integer
    Private QuestionsConfig As EnumQuestionsConfig
    Private QuestionsQi As ModQues.StructQuesQi
    Private QuestionsQds() As ModQues.StructQuesQd
    Private AuxPageChartParams As StructAuxPageChartParams
    Private AuxPageChartItemsPrinted As Integer
    Private AuxPageChartPagesPrinted As Integer

    Private FenvavoColorCodedPagesConfig As EnumFenvavoColorCodedPagesConfig
    Private FenvavoColorCodedVerticalPageRangeStart As String
    Private FenvavoColorCodedVerticalPageRangeEnd As String
    Private FenvavoColorCodedPagesBibleOrder As Boolean
    Private FenvavoColorCodedItems As New List(Of ModSt.StructTextData.StructVerse)

    Private FenvavoFlashcardsConfig As EnumFenvavoFlashcardsConfig
    Private FenvavoFlashcards_HasBottom As Boolean
    Private FenvavoFlashcards_BottomRepeated() As String = Nothing
    Private FenvavoFlashcards_BottomSimilar() As String = Nothing
    Private FenvavoFlashcards_BottomUnique() As String = Nothing
    Private FenvavoFlashcards_Bottom3Times() As String = Nothing

    Private FenvavoStudyScripturesConfig As EnumFenvavoStudyScripturesConfig

    Private FenvavoUniqueVersesConfig As EnumFenvavoUniqueVersesConfig

    Private FenvavoStudyPkgConfig As EnumFenvavoStudyPkgConfig

    Private Const FenvavoWorkbook_HeaderHeight As Single = 40
    Private FenvavoWorkbookConfig As EnumFenvavoWorkbookConfig
    Private FenvavoWorkbook_StudyQuizzes_Qi As ModQues.StructQuesQi
    Private FenvavoWorkbook_StudyQuizzes_Qds() As ModQues.StructQuesQd = Nothing
    Private FenvavoWorkbook_StudyQuizzes_FormatSettings As ModQues.StructQuesFormatSettings = Nothing
    Private FenvavoWorkbook_StudyQuizzes_SetMax As Integer

    Private FlashcardsConfig As EnumFlashcardsConfig
    Private FlashcardsPrinted As Integer

    Private FlashcardsLogo As StructVerbiage

#End Region

End Module
