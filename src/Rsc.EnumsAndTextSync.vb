' Loads Bible text, section-heading and footnote lines into lists the caller supplies. It reads
' either pattern-matched files in the program's input folder or per-book files under a Bibles data
' folder, and in the second case turns each footnote into a lettered endnote line. It also looks
' up a division's theme in Theme.txt, and writes a word concordance into a RichTextBox before
' saving it as RTF. The remaining declarations are structures and enums shared by the resource
' printers: configuration choices, paging parameters, and the line, word and note records used to
' lay out study text. The loaders only append, so repeated calls accumulate lines and a caller
' wanting fresh content must pass empty lists.
Imports System.Drawing.Printing
Imports System.IO

Partial Module Rsc
    '=====================================================================================================================================
    '   MODULE-LEVEL DECLARATIONS RE: INPUT FILES
    '=====================================================================================================================================

#Region "Common"
    ''' <summary>
    ''' One rule-book element on a page. CarryoverLines is declared without bounds, so it is Nothing
    ''' until the code using it sizes the array (slots 0 and 1 per the notes below) and creates each
    ''' list.
    ''' </summary>
    Public Structure StructRuleBookElement
        Dim NewPage As Boolean            'Indicates that element is to be moved to next page
        Dim Type As ModSt.EnumRuleBookElement         'Element type
        Dim Indent As Integer             'Indentation level
        Dim Tag As String                 'Element tag
        Dim Rtf As String                 'Element content
        Dim CarryoverLines() As List(Of String)      'Array list of dims (TType) storing any content moved to next page
        '       0 = Carryover lines for element being split
        '       1 = Carryover lines for next page
    End Structure

    ''' <summary>
    ''' Only TextLines is ByRef, but all three are reference-type lists, so AddRange on SectionLines
    ''' and FootnoteLines still reaches the caller's lists. Section and footnote files are read only
    ''' when the text file exists and the Biblex name does not contain "KJV". A missing section or
    ''' footnote file is skipped without notice.
    ''' </summary>
    Public Sub TextSyncGetFromLocal(TextInput As ModSt.StructTextInput, ByRef TextLines As List(Of String), SectionLines As List(Of String), FootnoteLines As List(Of String))
        ' The pattern keeps a wildcard before the kind suffix. For a Driver of "ABC" the text
        ' lookup becomes "TextInput=ABC=*=TEXT", and TextSyncGetFile then adds ".txt".
        Dim Prefix As String = "TextInput=" & TextInput.Driver & "=*"
        Dim TextFileName As String = CStr(TextSyncGetFile(Prefix & "=TEXT"))
        Dim TextFile As New FileInfo(PathProgFilesInput & "\" & TextFileName)
        If TextFile.Exists Then
            ' Splitting with StringSplitOptions.None keeps empty entries, so blank lines and a
            ' trailing CRLF each add an empty string. TextSyncGetFromBible drops them for sections
            ' and footnotes, but not for text.
            TextLines.AddRange(My.Computer.FileSystem.ReadAllText(TextFile.FullName).Split({vbCrLf}, StringSplitOptions.None))
            If Not TextInput.Biblex.ToString.Contains("KJV") Then
                Dim SectionFileName As String = CStr(TextSyncGetFile(Prefix & "=SECTIONS"))
                Dim SectionFile As New FileInfo(PathProgFilesInput & "\" & SectionFileName)
                If SectionFile.Exists Then SectionLines.AddRange(My.Computer.FileSystem.ReadAllText(SectionFile.FullName).Split({vbCrLf}, StringSplitOptions.None))
                Dim FootnoteFileName As String = CStr(TextSyncGetFile(Prefix & "=FOOTNOTES"))
                Dim FootnoteFile As New FileInfo(PathProgFilesInput & "\" & FootnoteFileName)
                If FootnoteFile.Exists Then FootnoteLines.AddRange(My.Computer.FileSystem.ReadAllText(FootnoteFile.FullName).Split({vbCrLf}, StringSplitOptions.None))
            End If
        End If
    End Sub

    ''' <summary>
    ''' Loads all three kinds through TextSyncGetFromLocal and returns only the footnote list; the
    ''' other lists are discarded. The result is empty when the text file is missing, when the
    ''' Biblex name contains "KJV", or when no footnote file matches.
    ''' </summary>
    Public Function TextSyncGetFromLocal_Footnotes(TextInput As ModSt.StructTextInput, KjvFlag As Boolean) As List(Of String)
        Dim TextLines As New List(Of String)
        Dim SectionLines As New List(Of String)
        Dim FootnoteLines As New List(Of String)
        TextSyncGetFromLocal(TextInput, TextLines, SectionLines, FootnoteLines)
        Return FootnoteLines
    End Function

    ''' <summary>
    ''' Returns the bare name, not the full path, of the first file in the input folder matching
    ''' Pattern plus ".txt", or an empty string when nothing matches. With several matches, the
    ''' first one is whichever GetFiles yields first, and that order is not guaranteed to be sorted.
    ''' The value is a String boxed in Object, so callers convert it with CStr.
    ''' </summary>
    Public Function TextSyncGetFile(Pattern As String) As Object
        Dim FileName As String = String.Empty
        Dim InputDir As New DirectoryInfo(PathProgFilesInput)
        Dim Files() As FileInfo = InputDir.GetFiles(Pattern & ".txt")
        For Each InputFile As FileInfo In Files
            FileName = InputFile.Name
            Exit For
        Next
        Return FileName
    End Function

    ''' <summary>
    ''' Lists subfolders of the Bibles data folder named Arg followed by a space, and keeps the last
    ''' one in enumeration order whose name continues with "2" after that space. For Arg "XYZ" and
    ''' folders "XYZ 2015", "XYZ 2021" and "XYZ old", the folder "XYZ old" is ignored, and the
    ''' result is whichever of the other two is enumerated last. With no match the result is an
    ''' empty string.
    ''' </summary>
    Public Function TextSyncGetLatestBibleFolder(Arg As String) As Object
        Dim FolderName As String = String.Empty
        Dim BiblesDir As New DirectoryInfo("C:\Users\Belvabex\Documents\GARVIRIO Projects\Data\Bibles")
        Dim Folders() As DirectoryInfo = BiblesDir.GetDirectories(Arg & " *")
        For Each Folder As DirectoryInfo In Folders
            If Folder.Name.StartsWith(Arg & " 2") Then FolderName = Folder.Name
        Next
        Return FolderName
    End Function

    ''' <summary>
    ''' Walks the book's Maxis in order, reading Text\&lt;TargetBible&gt; &lt;Maxi&gt; with the
    ''' extension from ExtWithDot. Unless TargetBible contains "KJV", it also reads the same-named
    ''' file from Sections and, if present, from Footnotes. A missing text or section file shows a
    ''' message and returns at once, leaving in the lists whatever earlier iterations already
    ''' appended.
    ''' </summary>
    Public Sub TextSyncGetFromBible(TextInput As ModSt.StructTextInput, TargetFolder As String, TargetBible As String, ByRef TextLines As List(Of String), SectionLines As List(Of String), EndnoteLines As List(Of String))
        ' Both counters are declared outside the book loop, but they are reset at the first
        ' footnote line of each file that has a non-empty chapter, because PrevChapter restarts as
        ' an empty string for every file.
        Dim LetterCount As Integer
        Dim LetterPrefix As Integer
        For Each Maxi As String In TextInput.BookInfo.Maxis
            Dim TextFile As New FileInfo("C:\Users\Belvabex\Documents\GARVIRIO Projects\Data\Bibles\" & TargetFolder & "\Text\" & TargetBible & " " & Maxi & ModCommon.ExtWithDot(ModCommon.EnumExt.txt))
            If Not TextFile.Exists Then
                MessageBox.Show("Input file not found:" & vbLf & TextFile.FullName)
                Return
            End If
            Dim TextFileLines() As String = My.Computer.FileSystem.ReadAllText(TextFile.FullName).Split({vbCrLf}, StringSplitOptions.None)
            TextLines.AddRange(TextFileLines)
            If Not TargetBible.Contains("KJV") Then
                Dim SectionFile As New FileInfo("C:\Users\Belvabex\Documents\GARVIRIO Projects\Data\Bibles\" & TargetFolder & "\Sections\" & TextFile.Name)
                If Not SectionFile.Exists Then
                    MessageBox.Show("Section file not found:" & vbLf & SectionFile.Name)
                    Return
                End If
                ' Sections and footnotes drop empty lines through RemoveEmptyEntries, unlike the
                ' text file read above, so blank lines never reach SectionLines or EndnoteLines.
                Dim SectionFileLines() As String = My.Computer.FileSystem.ReadAllText(SectionFile.FullName).Split({vbCrLf}, StringSplitOptions.RemoveEmptyEntries)
                SectionLines.AddRange(SectionFileLines)
                Dim FootnoteFile As New FileInfo("C:\Users\Belvabex\Documents\GARVIRIO Projects\Data\Bibles\" & TargetFolder & "\Footnotes\" & TextFile.Name)
                If FootnoteFile.Exists Then
                    Dim FootnoteFileLines() As String = My.Computer.FileSystem.ReadAllText(FootnoteFile.FullName).Split({vbCrLf}, StringSplitOptions.RemoveEmptyEntries)
                    Dim PrevChapter As String = String.Empty
                    For Each Line As String In FootnoteFileLines
                        ' Each footnote line is a reference followed by one or more notes, all
                        ' separated by "~". A line holding only the reference yields no endnotes.
                        Dim Fields() As String = Line.Split("~"c)
                        ' The chapter is everything before the first colon of the reference, e.g.
                        ' "12" from "12:5". A reference without a colon makes IndexOf return -1,
                        ' and Substring then throws.
                        Dim Chapter As String = Fields(0).Substring(0, Fields(0).IndexOf(":"))
                        ' Lettering restarts for every new chapter, so each chapter's endnotes
                        ' begin again at "a".
                        If Chapter <> PrevChapter Then
                            PrevChapter = Chapter
                            LetterCount = 0
                            LetterPrefix = 0
                        End If
                        For NoteIdx As Integer = 1 To Fields.Length - 1
                            ' After the 26th note of a chapter the single letters are used up, so
                            ' counting restarts and a prefix letter is added. The 27th note gets
                            ' prefix 97 ("a") and letter "a", giving "aa"; the 53rd moves the
                            ' prefix to 98, giving "ba".
                            If LetterCount = 26 Then
                                LetterCount = 0
                                If LetterPrefix = 0 Then
                                    LetterPrefix = 97
                                Else
                                    LetterPrefix += 1
                                End If
                            End If
                            LetterCount += 1
                            ' Chr(96 + n) maps counts 1 to 26 onto "a" to "z".
                            Dim Letter As String = CStr(Chr(96 + LetterCount))
                            If LetterPrefix > 0 Then Letter = CStr(Chr(LetterPrefix)) & Letter
                            ' Each note becomes its own line "<reference>~<letter>~<note>", e.g.
                            ' "3:16~b~<note text>", in the order the notes appear on the input
                            ' line.
                            Line = Fields(0) & "~" & Letter & "~" & Fields(NoteIdx)
                            EndnoteLines.Add(Line)
                        Next
                    Next
                End If
            End If
        Next
    End Sub
#End Region
#Region "Resort to Method of Locating Section Heading Lines"
    Private Structure StructLeaderGuideWorksheet
        Dim Blockx As Integer          'Overall lesson/block nbr
        Dim Sessionx As Integer        'Session within lesson/block
    End Structure
    Private Structure StructLessonGrid
        Dim Title As String       'Center title for block
        Dim Block As Integer      'Centered block nbr for all lessons
        Dim LessonNbr As Integer  'Centered lesson nbr for all blocks
        Dim Text As String        'Text beneath lesson nbr
    End Structure
    ''' <summary>
    ''' One leader-guide intro entry. Verbiages is Nothing until created, because structure fields
    ''' get no initialisers.
    ''' </summary>
    Private Structure StructLeaderGuideIntro
        Dim Pagex As Integer
        Dim Colx As Integer
        Dim Skipy As Integer
        Dim Heading As String
        Dim SubHeading As String
        Dim Indent As Integer
        Dim Verbiages As List(Of String)      'Dim for every entry
        Dim GraphicFile As String
        Dim GraphicWidth As Single
        Dim GraphicHeight As Single
    End Structure
    Private Structure StructLeaderGuideRelayGame
        Dim GameNbr As Integer
        Dim Materials As String
        Dim Setup As String
        Dim Relay As String
        Dim Goal As String
    End Structure
    Private Enum EnumLeaderGuideConfig
        Intro
        Units
        RelayQuoteGames
        MemoryVerseSheets
    End Enum
#End Region
#Region "Commentary Parameters"
    Private Enum EnumCommentaryConfig
        OutlineCommentsVerse
        OutlineComments
        CommentsVerse
        Outline
    End Enum
    Private Enum EnumDiscussionConfig
        QA
        QOnly
    End Enum
#End Region

#Region "Matching Verses"
    ''' <summary>
    ''' Clues is unsized, so each cell's array must be created with two slots before the across (0)
    ''' and down (1) numbers are stored.
    ''' </summary>
    Private Structure StructCrosswordsGrid
        Dim Letter As String  'Letter at that coordinate (may be blank if black square).
        Dim Start As Boolean  'Indicates that this is the start of a clue.
        Dim Clues() As String   '0/1 Across and Down clue numbers (blank if not applicable)
    End Structure
    ''' <summary>
    ''' None is the first member and therefore the zero value, which is what an unassigned
    ''' EnumCompass variable holds.
    ''' </summary>
    Private Enum EnumCompass
        None
        East
        South
        West
        North
        NorthEast
        SouthEast
        SouthWest
        NorthWest
    End Enum
    Private Enum EnumVersesFullConfig
        MemoryBw
        MemoryColor
        AlphabeticalBw
    End Enum
    Private Enum EnumVersesPartialConfig
        UniqueBeginnings
        UniqueEndings
    End Enum
#End Region
#Region "Paging"
    ''' <summary>
    ''' Members take sequential integer values from 0 in declaration order, and the note on Homework
    ''' says Resource IDs are stored in a table. Inserting, removing or reordering a member would
    ''' therefore shift the value of every member after it, while appending at the end leaves
    ''' existing values unchanged.
    ''' </summary>
    Public Enum EnumResource
        None
        ColorTest
        BlankPageNotes
        AuxPageBlank
        AuxPageAd
        AuxPageForward
        AuxPageBreakdown
        AuxPageChartChapters
        AuxPageChartVerses
        AuxPageMemories
        PreTitle
        RuleBook
        ScoreBook
        ScorePad
        Crosswords
        WordSearch
        BubbleTest
        KeywordTest
        Fitb
        Prompterizer
        Commentary
        Discussion
        SqTest
        Sq
        RapidFire
        MemoryVerseSheets
        MemoryVerseChart
        KeywordBook
        LeaderGuide
        LeaderGuideSampler
        StudyText
        Homework      'No longer used but leaving because Resource IDs are hard coded in table
        SectionList
        Endnotes
        Custom
        VersesFull
        VersesPartial
        Jump
        Concordance
        OfficialLists
        Questions
        FenvavoColorCodedPages
        FenvavoConcordance
        FenvavoStudyScriptures
        FenvavoUniqueVerses
        FenvavoStudyPkg
        FENVAVOWorkbook
        Flashcards
        FlashcardsBorder
        FenvavoFlashcards
        PackageAuxPages
        PackageStudyGuide
        PackageFitb
        PackageQuizBookDeluxe
        PackageQuizBookScripture
        PackageQuizBookBasic
        PackageCharting
        PackageConcordanceLists
        PackageRapidFire
        PackageKeywordBook
        PackageLeaderGuide
        PackageLeaderGuideSampler
        PackageFenvavoWorkBook
        PackageFenvavoStudyPkg
        Breakdowns
        ChapterPrint
        ScoreSheet
        ScoreSheetBlank
        SpellCheck
        Study
        StudyDifficult
    End Enum
    Private Enum EnumResourceType
        Samples
        Dynamics
        Statics
        Books
        Accessories
        FlashCards
        Packages
    End Enum
    Private Enum EnumPackageConfigs
        Normal
    End Enum
    Private Enum EnumCustomConfig
        SITS
        AlphabeticalQuotesForSituations
    End Enum
    ''' <summary>
    ''' Default is written in brackets because it is a Visual Basic keyword.
    ''' </summary>
    Public Enum EnumFenvavoColorCodedPagesConfig
        FullSizeRegular
        FullSizeJumbo
        FullSizeJumbo_B
        CrossVerses
        Pocket
        Pocket_B
        UniqueBeginnings
        AlphaFullSizeRegular
        AlphaFullSizeJumbo
        AlphaPocket
        [Default]
        ICubedCsv
        IPod
        URLs
    End Enum
    ''' <summary>
    ''' Parameter block for any resource. The array and list fields (TextInputs, FilterListids,
    ''' FilterEntrys) are Nothing until assigned, and several fields matter only to the resources
    ''' named in their comments.
    ''' </summary>
    Public Structure StructResourceParams  'For any resource.
        Dim PrintAction As PrintAction    'Indicates if Printing or Previewing
        Dim TextInputs() As ModSt.StructTextInput      'Array list of dims (Text and Bibles, etc)
        Dim Division As ModCommon.EnumDivision  'Division (bible)
        Dim Range As ModSt.StructRange       'Range of verses
        Dim Resource As EnumResource   'Resource being printed
        Dim PaperSize As ModPrint.EnumPaperSize     'Paper size being printed
        Dim Config As Integer         'Configuration id
        Dim Listid As ModSt.EnumListid        'Current resulting listid (set after filters specific to each resource, then used later)
        Dim UniqueAnswers As Boolean      'Used only by SQ/SQ Test
        Dim LargeBlanks As Boolean        'Used only by Fitb
        Dim NewPage As Boolean
        Dim Sql As String
        Dim FilterListids As List(Of ModSt.EnumListid)   'Used only by Crosswords and WordSearch
        Dim FilterEntrys As List(Of ModSt.StructEntry)   'Used only by Crosswords and WordSearch
        Dim Subtitle As String        'Subtitle
        Dim Fontsize As Single        'Fontsize
        Dim PageOffset As Integer     'For Keyword Book Alphabetical/Chronological
        Dim FooterFlag As Boolean     'For Keyword Book Alphabetical/Chronological
        Dim SampleFlag As Boolean    'Print one word as a sample (Keyword Book)
        Dim MissionFlag As Boolean     'Mission orders (rule book)
        Dim SingleFlag As Boolean      'Arg (rule book)
        Dim FlipShortFlag As Boolean          'Flip short pages (rule book)
        Dim UseBottomFlag As Boolean          'Use bottom (rule book)
        Dim FenvavoMastersVersionNbr As String
        Dim PdfSuffix As String

        Dim LayoutCreateFlag As Boolean
        Dim LayoutNotesFlag As Boolean
        Dim LayoutBookDividers As Boolean
        Dim MakePageCountEvenFlag As Boolean
        Dim ColorFlag As Boolean
    End Structure
#End Region
#Region "Aux Pages"
    ''' <summary>
    ''' Describes a chart page. ColNames and ColWidths are parallel lists for one column group, with
    ''' widths given as percentages, and RowMax counts rows per column group rather than per page.
    ''' </summary>
    Public Structure StructAuxPageChartParams
        Dim Verbiage As StructVerbiage
        Dim Font As Font                    'Could differ from report level font size (ie: bubble tests)
        Dim PageLimit As Integer
        Dim ColGroupMax As Integer   'How many col groups (max 3?) to print for that page type.
        Dim ColNames As List(Of String)   'Names of columns within a col group (also in db).
        Dim ColWidths As List(Of Integer) 'Widths of cols within a col group by %.
        Dim RowMax As Integer        'Max rows per col group (not per page).
        Dim RowHeightFactor As Single        'Facetor multiplied by font size
        Dim RowHeight As Single       'Height of each row in col groups.
        Dim RepeatOnPage As Integer  'Nbr of pages to repeat those verses for that page type.
    End Structure
#End Region
#Region "Bible Study"
    Public Enum EnumBibleStudyConfig
        Leader
        Student
    End Enum
#End Region
#Region "Study Text"
    ''' <summary>
    ''' Seven members (ColGroupMax, ColNames, ColWidths, PageLimit, RepeatOnPage, RowHeightFactor,
    ''' RowMax) share their names with fields of StructAuxPageChartParams.
    ''' </summary>
    Public Enum EnumSubTag             '7-6-17
        Season
        Image
        Org
        Insert
        About
        App
        Chart
        ColGroupMax
        ColNames
        ColWidths
        Divider
        Instructions
        PageLimit
        RepeatOnPage
        RowHeightFactor
        RowMax
    End Enum
    Private Enum EnumStudyTextConfig
        VXV_BW
        VXV_COLOR
        PAR_BW
        PAR_COLOR
        SEC_COLOR
        FITB_VXV_BW
        FITB_VXV_COLOR
        FITB_PAR_BW
        FITB_PAR_COLOR
        FITB_PAR
        FITB_VXV
        FitbDeluxe
        FitbResponse
        PAR
        ParBW
        ParBuie
        ParEcleshamMC
        ParWms
        PointText
        PpBW
        PpHcsb
        RecogText
        Study
        VERSE_NBR
        VXV
        VxVEcleshamMC
    End Enum
    Private Enum EnumStudyTextFormatType
        Fill
        FillEnd
        Poetry
        Block
        OutBlock
        List
        Box
        None
    End Enum
    Private Enum EnumStudyTextIndentx
        None
        Chapter
        VerseNbrParagraph
        Poetry1
        Poetry1Overflow
        Poetry2
        Poetry2Overflow
        Poetry3
        Poetry3Overflow
        Block
        List
        ListOverflow
        ListNoOverflow
        Box
    End Enum
    Private Enum EnumEndnotesConfig
        AllNotes
    End Enum
    Private Enum EnumSectionListConfig
        Verse_Order
        Alphabetical
    End Enum
    Public Structure StructStudyTextEndNote
        Dim Refx As Integer
        Dim Index As Integer
        Dim Letter As String
        Dim Text As String
    End Structure
    ''' <summary>
    ''' Layout record for one printed study-text line. Its List fields (SectionHeadingLines, Words,
    ''' MessageBeforeLines, MessageAfterLines) are Nothing until created.
    ''' </summary>
    Private Structure StructStudyTextLine
        Dim Page As Integer
        Dim FormatType As EnumStudyTextFormatType
        Dim RefxLow As Integer
        Dim RefxHigh As Integer
        Dim Bookx As Integer
        Dim Chapterx As Integer
        Dim Sectionx As Integer
        Dim SectionId As String
        Dim SectionHeadingLines As List(Of String)
        Dim VerseNbrStartsLine As Boolean
        Dim ParagraphIndented As Boolean
        Dim ParagraphNotIndented As Boolean
        Dim SkipHalfLine As Boolean
        Dim IndentxVerseNbrStart As EnumStudyTextIndentx
        Dim IndentxTextStart As EnumStudyTextIndentx
        Dim Text As String
        Dim Words As List(Of StructStudyTextWord)
        Dim MessageBeforeLines As List(Of String)
        Dim MessageAfterLines As List(Of String)
    End Structure
    Public Structure StructStudyTextMessage
        Dim Refx As Integer
        Dim Text As String
    End Structure
    Private Structure StructStudyTextWord
        Dim Refx As Integer
        Dim Wpos As Integer
        Dim MemoryType As ModSt.EnumRangeFilter
        Dim OffsetToText As Single
        Dim Prefix As String
        Dim Text As String
        Dim Suffix As String
        Dim Italic As Boolean
        Dim Bold As Boolean
        Dim Endnotes As List(Of StructWordNote)
    End Structure
    ''' <summary>
    ''' Per-note layout record. Wposs, Lines and Hilites are Nothing until created, like every list
    ''' field in these structures.
    ''' </summary>
    Private Structure StructNotesGrid
        Dim Endnote As String
        Dim Heading As String
        Dim Body As String
        Dim Wordx As Integer
        Dim Refx As Integer
        Dim RefxOther As Integer
        Dim Arrow As String
        Dim Wposs As List(Of Integer)
        Dim Qd As ModQues.StructQuesQd
        Dim TargetY As Single
        Dim ActualY As Single
        Dim LineHeight As Single
        Dim Lines As List(Of String)
        Dim Height As Single
        Dim WordsPrinted As Integer
        Dim Merged As Integer
        Dim Hilites As List(Of ModSt.StructHilite)
        Dim Key As String
    End Structure
#End Region
#Region "Fenvavo Text"
    Private Enum EnumFenvavoStudyScripturesConfig
        ByChrono
        BySection
        Landscape
        Portrait
    End Enum
    Public Enum EnumFenvavoWorkbookConfig
        StudyQuizzes
        LocateThisVerseBeginnings
        LocateThisVerseEndings
        FirstAndLastWords
        OnceUsedWords
        OnceUsedWordsFitb
        TwiceUsedWords
    End Enum
    Private Enum EnumFenvavoStudyPkgConfig
        QuestionsCompleteVerses
        QuestionsOnlyByChapterVerse
        QuestionsOnlyByVerseChapter
        OnceUsedByAlpha
        OnceUsedByChrono
        TwiceUsedByAlpha
        TwiceUsedByChrono
        TwiceUsedByLast
        ThriceUsedByAlpha
        ThriceUsedByChrono
        ThriceUsedByLast
        AnimalsByAlpha
        AnimalsByChrono
        AnimalsByVerseNbr
        BodyPartsByAlpha
        BodyPartsByChrono
        BodyPartsByVerseNbr
        GeoByAlpha
        GeoByChrono
        GeoByVerseNbr
        ProperByAlpha
        ProperByChrono
        ProperByVerseNbr
    End Enum
    Private Enum EnumFenvavoUniqueVersesConfig
        BeginningsByAlpha
        BeginningsByChrono
        EndingsByEnding
        EndingsByChapter
    End Enum

    ''' <summary>
    ''' Reads Theme.txt from the input folder, where each line is "&lt;division&gt;~&lt;theme&gt;"
    ''' with an optional third field for reduced size. It returns the theme from the first line
    ''' whose first field equals the enum member name of Division. For
    ''' "&lt;division&gt;~Full~Short", ReducedSize True gives "Short"; for "&lt;division&gt;~Full"
    ''' it gives "Full", because the third field is used only when the upper bound exceeds 1. With
    ''' no file or no matching line, the initial string of Z's is returned unchanged.
    ''' </summary>
    Public Function FenvavoGetTheme(Division As ModCommon.EnumDivision, ReducedSize As Boolean) As String
        Dim Theme As String = "ZZZZZZZZZZZZZZZZZZZ"
        Dim ThemeFile As New FileInfo(PathProgFilesInput & "\Theme.txt")
        If ThemeFile.Exists Then
            Dim Lines() As String = My.Computer.FileSystem.ReadAllText(ThemeFile.FullName).Split({vbCrLf}, StringSplitOptions.None)
            For Each Line As String In Lines
                Dim Fields() As String = Line.Split("~"c)
                ' The comparison is ordinal and case-sensitive. A matching line with no "~" leaves
                ' Fields with one element, and Fields(1) then throws.
                If Fields(0) = Division.ToString Then
                    Theme = Fields(1)
                    If ReducedSize And Fields.GetUpperBound(0) > 1 Then Theme = Fields(2)
                    Exit For
                End If
            Next
        End If
        Return Theme
    End Function
#End Region

#Region "Dot Matrix"
#End Region
#Region "Skywriting"
#End Region
#Region "Rapid Fire"
    Private Enum EnumMemoryVerseMasterSheets
        Normal
    End Enum
    Private Enum EnumPrompterizerConfig
        BW
        Color
    End Enum
    Private Enum EnumRapidFireConfig
        WithVerses
        WithoutVerses
        RelayOrderScoreLog
        UpToAndThru
    End Enum
    ''' <summary>
    ''' QuestionLines and AnswerLines are Nothing until the code filling the structure creates them.
    ''' </summary>
    Public Structure StructMemoryVerseLines
        Dim QuestionLines As List(Of String)
        Dim AnswerLines As List(Of String)
    End Structure
#End Region
#Region "Fenvavo Flashcards"
    Public Enum EnumFenvavoFlashcardsConfig
        BW
        Color
    End Enum
    Private Enum EnumFlashcardsConfig
        Verse
        VerseGeneric
        MemoryVerse
        FTV
        LeaderGuide
        Club150
        Club300
        OnceUsed
        TwiceUsed
        QuotesWithRef
        QuotesWithoutRef
        Questions
        Club150b
        Club300b
        Verses
    End Enum
#End Region
#Region "Xrefs"
    ''' <summary>
    ''' Column measurements for official lists, with widths in points. ColMax and EntryMax follow
    ''' from the font size, and EntryWidth is capped at ColWidth.
    ''' </summary>
    Private Structure StructOfficiallistsParams     '11/6/2020
        Dim Fontsize As Single        'Current fontsize (adjustable)
        Dim FontsizeRef As Single
        Dim ColWidth As Single        'Width in points.
        Dim ColMax As Integer         'Max col nbr allowed by font size.
        Dim EntryMax As Integer       'Cannot overlap down to ref (impacts entrys and list by ref)
        Dim EntryWidth As Single      'Longest entry but not exceeding colwidth.
        Dim RefWidth As Single        'Longest ref width at that fontsize.
        Dim RefGap As Single          'Width of gap between last chars of entry and first chars of refs.
        Dim NbrWidth As Single        'Width of longest row number.
        Dim NbrGap As Single          'Width of gap between last number and first chars of entry.
    End Structure
    Private Enum EnumOfficialListsConfig
        Lists
        ChapterLists
    End Enum
    ''' <summary>
    ''' Listids is Nothing until created for each chapter entry.
    ''' </summary>
    Public Structure StructChapterList
        Dim Chapterx As Integer
        Dim Listids As List(Of ModSt.EnumListid)
    End Structure
#End Region
#Region "Edit"
    Public Enum EnumOutlineConfig
        Normal
    End Enum
    Private Enum EnumQuestionsConfig
        Normal
    End Enum
    Private Enum EnumSqConfig
        Stacked
        ColumnsQuestionAndAnswer
        ColumnsQuestionOnly
        DiscussionStacked
        QuestionTextSeparateAnswers
        QuestionTextStackedAnswers
    End Enum
    Private Enum EnumSqTestConfig
        Random
        TextOrder
    End Enum
    Private Enum EnumKeywordTestConfig
        OnePage
        AllVerses
    End Enum
#End Region

#Region "Concordance"
    Private Structure StructConcordance
        Dim Text As String
        Dim WordxKey As Object
        Dim Occurs As Integer
        Dim Listid As ModSt.EnumListid
        Dim Concord As ModSt.StructConcord
        Dim Refs As String
        Dim RefsLineCount As Integer
        Dim OccursLineCount As Integer
        Dim Parentx As Integer
        Dim HasListExceptions As Boolean
        Dim FenvavoConsecutiveVerses As Boolean
        Dim FenvavoRepeatedInVerse As Boolean
        Dim FenvavoBeginsVerse As Boolean
        Dim FenvavoEndsVerse As Boolean
        Dim FenvavoListid As ModSt.EnumListid
    End Structure
    Private Enum EnumConcordanceConfig
        TwoColumns
        TwoColumnsLists
        SingleColumn
        DoubleColumnList
        SingleColumnList
    End Enum

    ''' <summary>
    ''' Fetches include and exclude words and an occurrence limit, then reads every concordance
    ''' entry keyed by word. It writes one header per word and, for words that qualify, one context
    ''' line per occurrence with that word in bold. The box is cleared first, and the finished text
    ''' is saved as Concordance with the rtf extension in Path.
    ''' </summary>
    Public Sub RtfConcordance(RtxRtf As RichTextBox, Path As String)
        Dim OccursLimit As Integer
        Dim Count As Integer
        Dim PrevWordxKey As Integer
        Dim IncludeWords() As String = Nothing
        Dim ExcludeWords() As String = Nothing
        ' Both arrays must come back non-null, because Array.IndexOf below throws
        ' ArgumentNullException on a Nothing array.
        ConcordanceGetExceptions(IncludeWords, ExcludeWords, OccursLimit)
        Dim FontName As String = ModSettings.SettingsFonts(0, 0).Font.Name
        ModCommon.UpdateCursor(True, Cursors.WaitCursor)
        RtxRtf.Clear()
        ' The header holds the font, colour and tab tables. It is kept so each context line can be
        ' inserted through SelectedRtf as a complete RTF document that uses the same tables.
        Dim RtfHeader As String = "{\rtf1\ansi\ansicpg1252\deff0\deflang1033" & ModRtz.RtfFontTable(False) & ModRtz.RtfColorTable()
        RtfHeader = RtfHeader & ModRtz.RtfTabTable(ModRtz.EnumTabTable.Concordance, 9, 0, 0)
        RtxRtf.Rtf = RtfHeader
        RtxRtf.SelectionColor = ModSettings.SettingsColors(0, 0).Color
        ModCommon.UpdateMessage(True, CStr(1), False)
        Dim Concords() As ModSt.StructConcord = ModSt.ConcordDbread(New ModSt.StructRange, ModSt.EnumSearchBy.WordxKey, -1, "", True)
        ' In breakdown mode the entries are reordered by locator, and each context line gains a
        ' section id column before the reference.
        If ModSt.ForceBreakdownMode Then Array.Sort(Concords, New ModSt.IComparerSortConcord(ModCommon.EnumSortOrder.WordxByLocator))
        If Concords IsNot Nothing Then
            For Each Concord As ModSt.StructConcord In Concords
                Count += 1
                ModCommon.UpdateProgress(True, Count, Concords.Length, ModSt.TextData.Wordxs(Concord.WordxKey).Word.Trim)
                Dim ShowContext As Boolean = False
                ' A word gets context lines when it occurs no more than OccursLimit times or is on
                ' the include list, and is then still dropped if it is on the exclude list. With a
                ' limit of 5, a word occurring 3 times gets context lines, while a word occurring
                ' 40 times gets only its header "word (40)" unless it is included.
                If ModSt.TextData.Wordxs(Concord.WordxKey).Occurs <= OccursLimit Or Array.IndexOf(IncludeWords, ModSt.TextData.Wordxs(Concord.WordxKey).Word) >= 0 Then
                    If Array.IndexOf(ExcludeWords, ModSt.TextData.Wordxs(Concord.WordxKey).Word) = -1 Then ShowContext = True
                End If
                ' Entries with a WordxKey of 0 or less print nothing, though PrevWordxKey is still
                ' updated below.
                If Concord.WordxKey > 0 Then
                    If ShowContext Then
                        ' A header is written whenever the key differs from the previous entry's,
                        ' so occurrences share one header only when they arrive next to each
                        ' other. The first entry with a positive key always gets a header. This
                        ' header ends without a line break, so the first context line continues on
                        ' it after the tab.
                        If Concord.WordxKey <> PrevWordxKey Then
                            RtxRtf.SelectionFont = ModCommon.FontSet(FontName, 9, True, False, False)
                            RtxRtf.SelectedText = ModSt.TextData.Wordxs(Concord.WordxKey).Word.Trim
                            Dim OccursText As String = " (" & ModSt.TextData.Wordxs(Concord.WordxKey).Occurs.ToString & ")"
                            RtxRtf.SelectionFont = ModCommon.FontSet(FontName, 8.1, False, False, False)
                            RtxRtf.SelectedText = OccursText
                        Else
                            ' For Fenvavo organisations the word is repeated on every context line.
                            ' Other organisations get an extra tab so the reference still lines up
                            ' under the same tab stop.
                            Select Case ModCommon.ModInfo.Orgcodex
                                Case ModCommon.EnumOrgcodex.Fenvavo, ModCommon.EnumOrgcodex.FenvavoTeen
                                    RtxRtf.SelectionFont = ModCommon.FontSet(FontName, 9, True, False, False)
                                    RtxRtf.SelectedText = ModSt.TextData.Wordxs(Concord.WordxKey).Word.Trim
                                Case Else
                                    RtxRtf.SelectedText = vbTab
                            End Select
                        End If
                        RtxRtf.SelectedText = vbTab
                        RtxRtf.SelectionFont = ModCommon.FontSet(FontName, 8, False, False, False)
                        If ModSt.ForceBreakdownMode Then
                            RtxRtf.SelectedText = ModSt.TextData.Verses(Concord.Location.Refx)._SectionId
                            RtxRtf.SelectedText = vbTab
                        End If
                        RtxRtf.SelectedText = ModSt.TextData.Verses(Concord.Location.Refx).Ref
                        RtxRtf.SelectedText = vbTab
                        Dim Offset As Integer = 0
                        Dim Context As String = ModSt.ContextOfWord(Concord.Location, 300, True, False, Offset, FontName, 9)
                        Dim HiliteMode As New ModSt.StructHiliteMode
                        HiliteMode.Scheme = ModRtz.EnumMarkupScheme.Rtf
                        HiliteMode.Mode = ModRtz.EnumHiliteMode.TargetWord
                        HiliteMode.Refxs = ModSt.RefxsInit(Concord.Location.Refx, 0)
                        HiliteMode.Offset = Offset
                        Dim Hilites(0) As ModSt.StructHilite
                        With Hilites(0)
                            .Style = ModRtz.EnumHiliteStyle.ConcordanceBold
                            ' Wpos is re-based into the excerpt by subtracting the Offset that
                            ' ContextOfWord set. For a word at position 12 and an offset of 9,
                            ' position 3 of the excerpt is highlighted, one word long.
                            .Location.Wpos = Concord.Location.Wpos - Offset
                            .Location.Wlen = 1
                        End With
                        Dim Formatted As String = ModSt.HiliteFormat(Context, HiliteMode, Hilites, False, Nothing, 0, 0, 9, "")
                        Formatted = ModRtz.RtzToRtf(Formatted)
                        ' The converted context is wrapped in the saved header and a closing
                        ' brace, so it forms a whole RTF document at the insertion point; the line
                        ' feed after it ends the context line.
                        RtxRtf.SelectedRtf = RtfHeader & Formatted & "}"
                        RtxRtf.SelectedText = vbLf
                    Else
                        ' Words that fail the context test still get their header, here ended by a
                        ' line feed because no reference follows on that line.
                        If Concord.WordxKey <> PrevWordxKey Then
                            RtxRtf.SelectionFont = ModCommon.FontSet(FontName, 9, True, False, False)
                            RtxRtf.SelectedText = ModSt.TextData.Wordxs(Concord.WordxKey).Word.Trim
                            Dim OccursText As String = " (" & ModSt.TextData.Wordxs(Concord.WordxKey).Occurs.ToString & ")"
                            RtxRtf.SelectionFont = ModCommon.FontSet(FontName, 8.1, False, False, False)
                            RtxRtf.SelectedText = OccursText & vbLf
                        End If
                    End If
                End If
                PrevWordxKey = Concord.WordxKey
            Next
            ' Clears the progress display once all entries are written. The message and cursor are
            ' reset after this block whether or not any entries were read.
            ModCommon.UpdateProgress(True, 0, 0, "")
        End If
        ModCommon.UpdateMessage(True, CStr(0), False)
        ' Moves the caret to the start so the box shows the top of the concordance before it is
        ' saved.
        RtxRtf.SelectionStart = 0
        RtxRtf.ScrollToCaret()
        RtxRtf.SaveFile(Path & "\Concordance" & ModCommon.ExtWithDot(ModCommon.EnumExt.rtf), RichTextBoxStreamType.RichText)
        ModCommon.UpdateCursor(True, Cursors.Default)
    End Sub
#End Region
#Region "Fitb"
    Private Enum EnumFitbConfig
        Columns
        Prompting
        NoPrompting
    End Enum
    Private Enum EnumBlanksConfig
        x25Words
        x40Words
        x50Words
        AllThatFit
    End Enum

    ''' <summary>
    ''' Orders ModTest.StructBlanks values by their Sort field, ascending, for sorting untyped
    ''' arrays or lists. An argument that is not a StructBlanks makes CType throw
    ''' InvalidCastException.
    ''' </summary>
    Private Class IComparerBlanks
        Implements IComparer
        Private Function Compare(InX As Object, InY As Object) As Integer Implements IComparer.Compare
            Dim BlanksX As ModTest.StructBlanks = CType(InX, ModTest.StructBlanks)
            Dim BlanksY As ModTest.StructBlanks = CType(InY, ModTest.StructBlanks)
            Return BlanksX.Sort.CompareTo(BlanksY.Sort)
        End Function
    End Class
#End Region

#Region "Graph Keyword Book"
    ''' <summary>
    ''' These two orders match the Keyword Book Alphabetical/Chronological notes on the PageOffset
    ''' and FooterFlag fields of StructResourceParams.
    ''' </summary>
    Private Enum EnumKeywordBookConfig
        Chronological
        Alphabetical
    End Enum
#End Region
End Module
