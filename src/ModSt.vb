Imports System.IO

''' <summary>Study text: the Bible text data, its lists, memory verses, breakdowns and readers.</summary>
Partial Public Module ModSt

#Region "Types"

    ''' <summary>
    ''' Only KJV and NIV get their own full names in BiblexDescrip; CSB and any other value fall to
    ''' its Else branch. TextStart reads the Bible from Info.txt's "Bible=" case-insensitively, and
    ''' leaves the default KJV when the value does not parse.
    ''' </summary>
    Public Enum EnumBiblex
        KJV
        NIV
        CSB
    End Enum

    ''' <summary>
    ''' JumpToEntry reads these names as text. Last and LastReverse, and the names holding "Reverse"
    ''' but not starting with "First", select unique endings. All others, FirstReverse included,
    ''' select unique beginnings.
    ''' </summary>
    Public Enum EnumJumpConfig
        Chronological
        ReverseChronological
        Alphabetical
        ReverseAlphabetical
        ReverseAlphabeticalByChapter
        First
        FirstReverse
        Last
        LastReverse
    End Enum

    ''' <summary>Keyword level of a word (TextData.Wordxs.Keyword): 1 used once, 2 used twice.</summary>
    Public Enum EnumKeyword
        None
        Wordx
        Link
    End Enum

    ''' <summary>
    ''' Values are numbered implicitly from Keywords = 1 up to MemoryDots = 45, then jump to the
    ''' fixed 51-53 and 60 blocks, so no two members share a value. ListidSellist stores these
    ''' numbers as list view tags and WordMatch compares plain integers against 51-53, so
    ''' renumbering members changes what saved tags and match codes mean.
    ''' </summary>
    Public Enum EnumListid
        None = 0
        Keywords = 1
        Keywords1
        Keywords1Heading
        Keywords2
        Keywords3
        KeywordsAndPhrases
        KeywordsChapter
        Uniques
        Pairs
        WordPhrase2
        WordPhrase3
        Propers
        ProperPeople
        ProperPlaces
        ProperGroups
        Numbers
        NumbersAll
        NumbersCardinal
        NumbersOrdinal
        Cardinals
        Ordinals
        Nbrs1
        Nbrs6
        Alliterations
        Anagrams
        Animals
        BackToBacks
        BodyParts
        Colors
        Comparatives
        Superlatives
        Consecutive
        Details
        EndTime2
        Exclamations
        Foods
        OldTestaments
        OldTestamentsByBook
        Parentheticals
        Possessives
        Questions
        Sections
        WordsOneLetterDifferent
        WordWithinWord
        MemoryDots
        ' Word pattern filters (CntOptions rows 0-2; the blanks match a word's start, end or inside)
        WordsStartWith = 51
        ''' <summary>
        ''' WordsStartWith, WordsEndWith and WordsContain double as the Match codes of WordMatch and
        ''' EntryFilter, which receive them as plain Integers.
        ''' </summary>
        WordsEndWith = 52
        WordsContain = 53
        Verse = 60
        Verse1
        Verse2
        VerseMemorySingle
        VerseMemoryMultiple
        List_CR
        List_SP
        List_VS
    End Enum

    ''' <summary>Memory type of a verse; also the memory filter of a range.</summary>
    Public Enum EnumRangeFilter
        None
        Memory
        Club300
        ''' <summary>
        ''' MemorysLoad splits a Consec passage over its verses. The first verse gets ConsecStart,
        ''' the last ConsecEnd, and the others ConsecContinue. A one-verse Consec passage gets
        ''' ConsecStart, because the first-verse test is made first.
        ''' </summary>
        Consec
        ConsecStart
        ConsecContinue
        ConsecEnd
        Proportional
    End Enum

    ''' <summary>
    ''' In MemoryDbRead, AllVerses adds no filter. Memory keeps only passages of type Memory, and
    ''' MemoryAny keeps any passage whose type is not None.
    ''' </summary>
    Public Enum EnumRangeFilterSelect
        AllVerses
        Memory
        MemoryAny
    End Enum

    ''' <summary>
    ''' RangeFlags treats a Chapters range with no Chapters text and no Refxs as the whole text. The
    ''' default (Nothing) StructRange is exactly that, which is why readers are called with Nothing.
    ''' </summary>
    Public Enum EnumRangeType
        Chapters
        Breakdown
        Custom
        Refxs
    End Enum

    Public Enum EnumRefStyle
        Full
        Maxi
        Mini
        ChapterNbr
        ChapterNbrVerseNbr
        VerseNbr
    End Enum

    Public Enum EnumRuleBookElement
        Section
        SectionTitle
        SubHeading
        Rule
        Bullet
        Comment
    End Enum

    Public Enum EnumScoreBookElement
        Blank
        Board
        Sample
        Score
    End Enum

    Public Enum EnumSearchBy
        WordxKey
        WordxPattern
    End Enum

    Public Enum EnumSqBullet
        None
        Arrow
    End Enum

    Public Enum EnumMemory
        None
        Verse       ' a single memory verse
        Passage     ' part of a multiple-verse memory passage
    End Enum

    Public Enum EnumStyle
        None
        FBM
    End Enum

    ''' <summary>
    ''' Refx is the 1-based verse index and Wpos the 1-based word position in that verse. Wlen is a
    ''' word count. WposTo is the last word covered, and Locator is a copy of the verse's _Locator
    ''' taken when the location is built.
    ''' </summary>
    Public Structure StructLocation
        Public Refx As Integer
        Public Wpos As Integer
        Public Wlen As Integer
        Public RefxTo As Integer
        Public WposTo As Integer
        Public Locator As Integer
    End Structure

    ''' <summary>
    ''' Readers build these as list entries. Key, Text, Occurs and Value mean different things per
    ''' reader: Key is a WordxKey in KeywordDbread, a Refx in JumpToEntry and a section index in
    ''' ListsFindSections. Locations drives sorting and Refxs holds the verses for display.
    ''' </summary>
    Public Structure StructEntry
        Public Key As Integer
        Public Listid As EnumListid
        Public WordxKey As Integer
        Public XWordxKey As Integer
        Public Text As String
        Public TextDisplay As String
        Public TextTag As String
        Public Info As String
        Public Title As String
        Public Occurs As Integer
        Public Value As Integer
        Public Random As Integer
        Public Locations() As StructLocation
        Public Refxs() As Integer
        Public DisplayAlt As String
        Public DisplayLeftTitle As String
        Public DisplayLeftTitleWidth As Integer
        Public DisplayRefs As String
        Public DisplaySubCount As Integer
        Public DisplaySubTitle As String
        Public DisplayTag As String
        Public NewPage As Boolean
        Public NewSub As Boolean
        Public FenvavoContinuation As Boolean
        Public FenvavoSeries As Integer
        Public FenvavoSeriesStart As String
        Public FenvavoXcount As Integer
    End Structure

    ''' <summary>
    ''' ConcordDbread returns one of these per matching word occurrence; the location always covers
    ''' a single word.
    ''' </summary>
    Public Structure StructConcord
        Public WordxKey As Integer
        Public Location As StructLocation
    End Structure

    ''' <summary>
    ''' Index equals the breakdown's position in TextData.Breakdowns, and Index 0 is the whole-text
    ''' row. Blockx 0 marks a unit rather than a block. Refxs is in Refx order, or in locator order
    ''' under ForceBreakdownMode.
    ''' </summary>
    Public Structure StructBreakdown
        Public Index As Integer
        Public Blockx As Integer
        Public Description As String
        Public Refxs As List(Of Integer)
    End Structure

    Public Structure StructDiscussion
        Public Refx As Integer
        Public Question As String
        Public Answer As String
    End Structure

    ''' <summary>
    ''' RefxHigh is raised to RefxLow when it would come first. A blank Level marks a comment row
    ''' rather than an outline row.
    ''' </summary>
    Public Structure Structcommentary
        Public RefxLow As Integer
        Public RefxHigh As Integer
        Public Level As String
        Public Levelx As Integer
        Public Comment As String
        Public Hot As Boolean
    End Structure

    Public Structure StructHilite
        Public Location As StructLocation
        Public Style As ModRtz.EnumHiliteStyle
        Public Bold As Boolean
    End Structure

    Public Structure StructHiliteMode
        Public Mode As EnumHiliteMode
        Public Style As ModRtz.EnumHiliteStyle
        Public Scheme As EnumMarkupScheme
        Public BaseColorx As EnumSettingsColors
        Public Division As EnumDivision
        Public Refxs() As Integer
        Public Offset As Integer
        Public KeywordOccursHiliteLimit As Integer
        Public SubsetDivisionRefs As List(Of String)
        Public InsertFormatting As String
        Public Fitb As Boolean
        Public ItalicEverything As Boolean
        Public BoldEverything As Boolean
        Public BoldAlsoKeywords As Boolean
        Public UnderlineEverything As Boolean
        Public ColorFlag As Boolean
        Public ColorCodedFlag As Boolean
        Public CrossRefFlag As Boolean
        Public JumpFlag As Boolean
        Public JumpEndingFlag As Boolean
        Public OnceUsedWordFitbFlag As Boolean
        Public PeoplePlacesFlag As Boolean
        Public RedUnderlinesFlag As Boolean
        Public RemoveLastSpace As Boolean
    End Structure

    ''' <summary>A markup tag placed in hilited text (HiliteFormat): its word position and text.</summary>
    Public Structure StructHtag
        Public Wpos As Integer
        Public Tag As String
    End Structure

    ''' <summary>
    ''' Refxs, when given, lists verses directly. FilterSelect is read only by MemoryDbRead.
    ''' </summary>
    Public Structure StructRange
        Public Type As EnumRangeType
        Public Chapters As String
        Public Breakdownx As Integer
        Public CustomRefxLow As Integer
        Public CustomRefxHigh As Integer
        Public Refxs() As Integer
        Public FilterSelect As EnumRangeFilterSelect
    End Structure

    Public Structure StructSq
        Public Refx As Integer
        Public Question As String
        Public Answer As String
        Public _Printed As Boolean
    End Structure

    Public Structure StructTextInput
        Public Driver As String
        Public Biblex As EnumBiblex
        Public BookInfo As StructBookInfo
        Public Structure StructBookInfo
            Public Maxis As List(Of String)
        End Structure
    End Structure

    ''' <summary>
    ''' Verses, Chapters, Books, Wordxs and Sections keep an empty slot 0, so a lookup of 0 (an
    ''' unknown reference or word) hits that placeholder instead of throwing.
    ''' </summary>
    Public Structure StructTextData
        Public Bible As StructBible
        Public Books() As StructBook           ' index 0 unused
        Public Chapters() As StructChapter     ' index 0 unused
        Public Verses() As StructVerse         ' index 0 unused; index = Refx
        Public Wordxs() As StructWordx         ' index 0 unused; index = WordxKey
        Public Manlists() As StructEntry       ' list entries, sorted by Refx, Wpos
        ''' <summary>
        ''' Memorys and Breakdowns are 0-based and kept in file order. A verse lookup through them
        ''' scans the arrays, since no index maps Refx to a passage or breakdown.
        ''' </summary>
        Public Memorys() As StructMemory
        Public Sections() As StructSection     ' index 0 unused; index = Sectionx
        Public Breakdowns() As StructBreakdown

        Public Structure StructBible
            Public Biblex As EnumBiblex
        End Structure

        ''' <summary>
        ''' RefxLow and RefxHigh are set while verses load: the first and last Refx read for the
        ''' book.
        ''' </summary>
        Public Structure StructBook
            Public Full As String
            Public Maxi As String
            Public Mini As String
            Public RefxLow As Integer
            Public RefxHigh As Integer
        End Structure

        ''' <summary>
        ''' Full and Maxi join name and number with a space, while Mini has none, so Mini "Jas" with
        ''' chapter 1 becomes "Jas1".
        ''' </summary>
        Public Structure StructChapter
            Public BookKey As Integer
            Public Nbr As Integer
            Public Full As String
            Public Maxi As String
            Public Mini As String
            Public RefxLow As Integer
            Public RefxHigh As Integer
            Public VerseCount As Integer
            Public Words As Integer
        End Structure

        Public Structure StructVerse
            Public Key As Integer
            Public ChapterKey As Integer
            Public Nbr As Integer
            ''' <summary>
            ''' Ref is the trimmed reference from Verses.txt and is the key of RefIndex, so DataRefx
            ''' resolves only references spelled as that file spells them (case ignored).
            ''' </summary>
            Public Ref As String
            ''' <summary>
            ''' Raw starts equal to Text; IComparerSortVerse sorts by Raw, so anything that rewrites
            ''' Raw changes the alpha order of verse lists.
            ''' </summary>
            Public Raw As String
            Public Text As String
            Public Formatted As String
            Public Words As Integer
            ''' <summary>
            ''' JumpBeg is a count of leading words, and JumpEnd is the 1-based position where the
            ''' unique ending starts; both are set by JumpsCompute.
            ''' </summary>
            Public JumpBeg As Integer
            Public JumpEnd As Integer
            Public Memory As EnumMemory
            ''' <summary>
            ''' _Memory holds the memory type of the passage, with Consec refined to its start,
            ''' continue or end form. Memory only tells a single verse from a passage.
            ''' </summary>
            Public _Memory As EnumRangeFilter
            Public _Heading As String
            ''' <summary>
            ''' _Locator starts equal to the Refx. Under ForceBreakdownMode, SectionsLoad renumbers
            ''' it in section order, and that order is what the Locator sort orders follow.
            ''' </summary>
            Public _Locator As Integer
            Public _RepeatedRefx As Boolean
            ''' <summary>
            ''' The stored verse keeps the first section that lists it. The copies in
            ''' ForceBreakdownModeAllVerses carry the section they were listed under.
            ''' </summary>
            Public _SectionId As String
            Public _SectionIds As List(Of String)
            Public _Sectionx As Integer
        End Structure

        Public Structure StructWordx
            ''' <summary>
            ''' Word is upper case. WordxIndex maps the same upper-case text to this entry's index,
            ''' which is the WordxKey.
            ''' </summary>
            Public Word As String
            ''' <summary>
            ''' Occurs counts every use in the whole text, not in a range, so keyword filters in
            ''' KeywordDbread are text-wide.
            ''' </summary>
            Public Occurs As Integer
            Public Keyword As Integer
        End Structure

        Public Structure StructMemory
            Public RefxLow As Integer
            Public RefxHigh As Integer
            ''' <summary>
            ''' Refxs is the full run RefxLow to RefxHigh.
            ''' </summary>
            Public Refxs() As Integer
            Public Type As EnumRangeFilter
            Public Heading As String
            Public HeadingFull As String
            Public Prompt As String
            Public Segs As String
        End Structure

        Public Structure StructSection
            Public _SectionId As String
            Public Heading As String
            ''' <summary>
            ''' RefRange is built in SectionsLoad from the file's references: "Jas 1:5" to "Jas 1:8"
            ''' gives "Jas 1:5-8", and "Jas 1:5" to "Jas 2:3" gives "Jas 1:5-2:3".
            ''' </summary>
            Public RefRange As String
            Public RefxLow As Integer
            Public RefxHigh As Integer
            ''' <summary>
            ''' Offset is a 0-based word offset into the first verse; ListsFindSections turns it
            ''' into Wpos Offset + 1.
            ''' </summary>
            Public Offset As Integer
        End Structure
    End Structure

    ''' <summary>
    ''' The IComparer classes hold a sort order and delegate to the shared compare functions, so
    ''' Array.Sort and List.Sort share one ordering.
    ''' </summary>
    Public Class IComparerSortEntry
        Implements IComparer(Of StructEntry)
        Private ReadOnly SortOrder As EnumSortOrder
        Public Sub New(SortOrder As EnumSortOrder)
            Me.SortOrder = SortOrder
        End Sub
        Public Function Compare(x As StructEntry, y As StructEntry) As Integer Implements IComparer(Of StructEntry).Compare
            Return CompareEntrys(x, y, SortOrder)
        End Function
    End Class

    Public Class IComparerSortLocation
        Implements IComparer(Of StructLocation)
        Private ReadOnly SortOrder As EnumSortOrder
        Public Sub New(SortOrder As EnumSortOrder)
            Me.SortOrder = SortOrder
        End Sub
        Public Function Compare(x As StructLocation, y As StructLocation) As Integer Implements IComparer(Of StructLocation).Compare
            Return CompareLocations(x, y, SortOrder)
        End Function
    End Class

    Public Class IComparerSortConcord
        Implements IComparer(Of StructConcord)
        Private ReadOnly SortOrder As EnumSortOrder
        Public Sub New(SortOrder As EnumSortOrder)
            Me.SortOrder = SortOrder
        End Sub
        Public Function Compare(x As StructConcord, y As StructConcord) As Integer Implements IComparer(Of StructConcord).Compare
            ' A concord is wrapped as an entry with no Text, so EntryWord falls back to the Wordxs
            ' word. Ties then fall to verse and word position through the Chrono fallback of
            ' CompareEntrys.
            Return CompareEntrys(New StructEntry With {.WordxKey = x.WordxKey, .Locations = {x.Location}},
                                 New StructEntry With {.WordxKey = y.WordxKey, .Locations = {y.Location}}, SortOrder)
        End Function
    End Class

    Public Class IComparerSortVerse
        Implements IComparer(Of StructTextData.StructVerse)
        Private ReadOnly SortOrder As EnumSortOrder
        Public Sub New(SortOrder As EnumSortOrder)
            Me.SortOrder = SortOrder
        End Sub
        Public Function Compare(x As StructTextData.StructVerse, y As StructTextData.StructVerse) As Integer Implements IComparer(Of StructTextData.StructVerse).Compare
            ' Sort orders not listed leave C at 0, so those sorts reduce to Key (Refx) order; the
            ' final Key tie-break also makes the order repeatable when headings or text are equal.
            Dim C As Integer = 0
            Select Case SortOrder
                Case EnumSortOrder.FenvavoCrossVerses               ' "Verse N" groups: by verse number
                    C = x.Nbr.CompareTo(y.Nbr)
                Case EnumSortOrder.FenvavoUniqueBeginnings          ' "-- A --" groups: by heading, then text
                    C = String.Compare(x._Heading, y._Heading, StringComparison.OrdinalIgnoreCase)
                    If C = 0 Then C = String.Compare(x.Raw, y.Raw, StringComparison.OrdinalIgnoreCase)
                Case EnumSortOrder.Alpha, EnumSortOrder.AlphaBySection
                    C = String.Compare(x.Raw, y.Raw, StringComparison.OrdinalIgnoreCase)
                Case EnumSortOrder.Locator, EnumSortOrder.LocatorHigh
                    C = x._Locator.CompareTo(y._Locator)
            End Select
            If C = 0 Then C = x.Key.CompareTo(y.Key)
            Return C
        End Function
    End Class

    ''' <summary>Order of two locations: by verse and word, or by locator (breakdown order) first.</summary>
    Private Function CompareLocations(x As StructLocation, y As StructLocation, SortOrder As EnumSortOrder) As Integer
        ' Only the locator-based orders compare Locator first. Every order ends on Refx then Wpos,
        ' so two distinct words never compare equal.
        Dim C As Integer = 0
        Select Case SortOrder
            Case EnumSortOrder.Locator, EnumSortOrder.LocatorHigh, EnumSortOrder.WordxByLocator, EnumSortOrder.AlphaBySection : C = x.Locator.CompareTo(y.Locator)
        End Select
        If C = 0 Then C = x.Refx.CompareTo(y.Refx)
        If C = 0 Then C = x.Wpos.CompareTo(y.Wpos)
        Return C
    End Function

    ''' <summary>Order of two entries for IComparerSortEntry (and concords as one-location entries).</summary>
    Private Function CompareEntrys(x As StructEntry, y As StructEntry, SortOrder As EnumSortOrder) As Integer
        ' An entry without locations sorts as if at Refx 0, word 0, ahead of all real locations in
        ' the Chrono fallback.
        Dim Lx As StructLocation = If(x.Locations Is Nothing OrElse x.Locations.Length = 0, New StructLocation, x.Locations(0))
        Dim Ly As StructLocation = If(y.Locations Is Nothing OrElse y.Locations.Length = 0, New StructLocation, y.Locations(0))
        Dim C As Integer = 0
        Select Case SortOrder
            Case EnumSortOrder.Alpha
                C = String.Compare(EntryWord(x), EntryWord(y), StringComparison.OrdinalIgnoreCase)
            Case EnumSortOrder.AlphaBySection
                ' Both entries are looked up by their first location's verse, so an entry is
                ' sorted under the section of its first location.
                C = String.Compare(TextData.Verses(Lx.Refx)._SectionId, TextData.Verses(Ly.Refx)._SectionId, StringComparison.Ordinal)
                If C = 0 Then C = String.Compare(EntryWord(x), EntryWord(y), StringComparison.OrdinalIgnoreCase)
            Case EnumSortOrder.Alt
                C = String.Compare(x.DisplayAlt, y.DisplayAlt, StringComparison.OrdinalIgnoreCase)
            Case EnumSortOrder.Key
                C = x.Key.CompareTo(y.Key)
            Case EnumSortOrder.Number
                ' Val reads the leading number of Text, so "12 sheep" sorts as 12; text with no
                ' leading digits sorts as 0.
                C = Val(x.Text).CompareTo(Val(y.Text))
            Case EnumSortOrder.Value, EnumSortOrder.SetNbr
                C = x.Value.CompareTo(y.Value)
            Case EnumSortOrder.Random
                C = x.Random.CompareTo(y.Random)
            ' ChronoHigh and LocatorHigh compare the entries' last locations, so an entry that
            ' appears late in the text sorts late even when it first appears early.
            Case EnumSortOrder.ChronoHigh, EnumSortOrder.LocatorHigh       ' by the last location
                Dim Hx As StructLocation = If(x.Locations Is Nothing OrElse x.Locations.Length = 0, Lx, x.Locations(x.Locations.Length - 1))
                Dim Hy As StructLocation = If(y.Locations Is Nothing OrElse y.Locations.Length = 0, Ly, y.Locations(y.Locations.Length - 1))
                C = CompareLocations(Hx, Hy, SortOrder)
            Case EnumSortOrder.Locator
                C = CompareLocations(Lx, Ly, SortOrder)
            Case EnumSortOrder.WordxByLocator
                C = String.Compare(EntryWord(x), EntryWord(y), StringComparison.OrdinalIgnoreCase)
                If C = 0 Then C = CompareLocations(Lx, Ly, SortOrder)
        End Select
        ' Every order falls back to text order of the first locations and then to Text, so entries
        ' tied on the chosen key still come out in a fixed order.
        If C = 0 Then C = CompareLocations(Lx, Ly, EnumSortOrder.Chrono)
        If C = 0 Then C = String.Compare(x.Text, y.Text, StringComparison.OrdinalIgnoreCase)
        Return C
    End Function

    ''' <summary>The word of an entry: its Text, else its Wordxs word.</summary>
    Private Function EntryWord(Entry As StructEntry) As String
        If Not String.IsNullOrEmpty(Entry.Text) Then Return Entry.Text
        ' The range check lets entries without a word (WordxKey 0) or with an out-of-range key
        ' sort as "" instead of throwing.
        If TextData.Wordxs IsNot Nothing AndAlso Entry.WordxKey > 0 AndAlso Entry.WordxKey <= TextData.Wordxs.GetUpperBound(0) Then Return TextData.Wordxs(Entry.WordxKey).Word
        Return ""
    End Function

#End Region


#Region "Text data"

    Public TextData As StructTextData
    ''' <summary>
    ''' Set by TextStart when the current organization's code is listed in Info.txt's
    ''' "ForceBreakdownMode=" value. When on, verse locators follow Sections.txt order rather than
    ''' text order.
    ''' </summary>
    Public ForceBreakdownMode As Boolean
    ''' <summary>Breakdown mode: every verse in section order (repeats flagged _RepeatedRefx).</summary>
    Public ForceBreakdownModeAllVerses As New List(Of StructTextData.StructVerse)
    ''' <summary>Breakdown mode: the section-order verses without repeats.</summary>
    Public ForceBreakdownModeUniqueVerses As New List(Of StructTextData.StructVerse)
    ''' <summary>Breakdown mode: the sections, 0-based (TextData.Sections without slot 0).</summary>
    Public ForceBreakdownModeSections As New List(Of StructTextData.StructSection)
    ''' <summary>
    ''' True when Memory.txt held at least one row.
    ''' </summary>
    Public MemoryVersesFound As Boolean
    ''' <summary>
    ''' Words used this many times or fewer get a Keyword level and are the default ceiling of
    ''' KeywordDbread's Keywords list.
    ''' </summary>
    Public KeywordOccursLimitForLists As Integer = 5
    Public KeywordOccursLimitForStudyTextHiliting As Integer = 3

    ''' <summary>
    ''' Cached by FileDriver and cleared by TextStart, so the kept file is read at most once per
    ''' load.
    ''' </summary>
    Private DriverCurrent As String = ""
    ''' <summary>
    ''' A lazy cache of Info.txt. InfoGet fills it only while it is empty, which is why TextStart
    ''' clears it before anything reads it.
    ''' </summary>
    Private TextInfo As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
    Private VerseWordxs()() As Integer          ' per Refx, the WordxKey of each word (Wpos - 1)
    ''' <summary>
    ''' Keys are upper-case words, and values are WordxKeys assigned in order of first use, starting
    ''' at 1.
    ''' </summary>
    Private WordxIndex As New Dictionary(Of String, Integer)
    ''' <summary>
    ''' Case-insensitive map from a verse's trimmed Ref to its Refx, used by DataRefx for every data
    ''' file.
    ''' </summary>
    Private RefIndex As New Dictionary(Of String, Integer)(StringComparer.OrdinalIgnoreCase)
    ''' <summary>
    ''' Characters dropped one by one by BibleFormattingPurge.
    ''' </summary>
    Private Const FormatMarks As String = "╠║▌♫♪█░≡▬≠☼›»■□"
    ''' <summary>
    ''' Characters dropped by PurgeAll before the layout marks.
    ''' </summary>
    Private Const EmphasisMarks As String = "●◌Ḭ⁞"

    ''' <summary>Loads the text data (Common Install Files\Text\*.txt, see Info.txt) into TextData.</summary>
    Public Sub TextStart()
        TextData = New StructTextData
        ' Clearing TextInfo forces InfoGet to reread Info.txt. Clearing the indexes keeps words
        ' and references from an earlier load out of this one.
        TextInfo.Clear() : WordxIndex.Clear() : RefIndex.Clear() : DriverCurrent = ""
        [Enum].TryParse(InfoGet("Bible"), True, TextData.Bible.Biblex)
        ' The comma-separated entries are compared to the organization code exactly as written,
        ' case included. A missing setting gives "" and so turns the mode off.
        ForceBreakdownMode = Array.IndexOf(InfoGet("ForceBreakdownMode").Split(","c), ModInfo.Orgcodex.ToString) >= 0

        ' Books: "Book=Full|Maxi|Mini", in order
        Dim Books As New List(Of StructTextData.StructBook) From {New StructTextData.StructBook}
        For Each Line In TextLines("Info")
            If Line.StartsWith("Book=", StringComparison.OrdinalIgnoreCase) Then
                Dim F() As String = Line.Substring(5).Split("|"c)
                Books.Add(New StructTextData.StructBook With {.Full = F(0).Trim, .Maxi = F(1).Trim, .Mini = F(2).Trim})
            End If
        Next
        TextData.Books = Books.ToArray

        ' Verses: "Maxi C:V <tab> formatted text"
        Dim Verses As New List(Of StructTextData.StructVerse) From {New StructTextData.StructVerse}
        Dim Chapters As New List(Of StructTextData.StructChapter) From {New StructTextData.StructChapter}
        Dim Words As New List(Of StructTextData.StructWordx) From {New StructTextData.StructWordx With {.Word = ""}}
        Dim VerseWords As New List(Of Integer()) From {New Integer() {}}
        For Each Line In TextLines("Verses")
            Dim F() As String = Line.Split(ControlChars.Tab)
            ' The last space splits the book from "C:V", so a book name may contain spaces: "Jas
            ' 1:5" gives book "Jas" and "1:5". A reference with no space makes Substring throw
            ' before the book check.
            Dim Sp As Integer = F(0).LastIndexOf(" "c)
            ' FindIndex returns -1 when no Maxi matches. An empty book part matches slot 0, whose
            ' Nothing Maxi equals "" in VB. Both cases fail the check below.
            Dim Bookx As Integer = Array.FindIndex(TextData.Books, Function(B) B.Maxi = F(0).Substring(0, Sp))
            Dim CV() As String = F(0).Substring(Sp + 1).Split(":"c)
            If Bookx < 1 Then Throw New InvalidDataException("Unknown book in text line: " & Line)
            Dim C As Integer = CInt(CV(0))
            ' A new chapter starts on the first verse or when book or chapter number changes from
            ' the previous line. Verses must be grouped by chapter, since a chapter that reappears
            ' later becomes a second chapter row.
            If Chapters.Count = 1 OrElse Chapters(Chapters.Count - 1).BookKey <> Bookx OrElse Chapters(Chapters.Count - 1).Nbr <> C Then
                Dim Bk = TextData.Books(Bookx)
                Chapters.Add(New StructTextData.StructChapter With {.BookKey = Bookx, .Nbr = C, .Full = Bk.Full & " " & C, .Maxi = Bk.Maxi & " " & C, .Mini = Bk.Mini & C, .RefxLow = Verses.Count})
                ' Verses.Count is the Refx the coming verse will get, because of the slot 0
                ' placeholder. Bk is a copy of the structure, so the book is updated through the
                ' array itself.
                If Bk.RefxLow = 0 Then TextData.Books(Bookx).RefxLow = Verses.Count
            End If
            ' _Locator defaults to the Refx so locator sorts equal text order unless SectionsLoad
            ' renumbers them.
            Dim V As New StructTextData.StructVerse With {.Key = Verses.Count, .ChapterKey = Chapters.Count - 1, .Nbr = CInt(CV(1)), .Ref = F(0).Trim, .Formatted = F(1).Trim, ._Locator = Verses.Count}
            V.Text = PurgeAll(V.Formatted) : V.Raw = V.Text
            Dim VW As New List(Of Integer)
            For Each W In SplitWords(V.Text)
                ' Words are keyed in upper case, so "Lord" and "LORD" share one WordxKey and one
                ' Occurs count.
                Dim U As String = W.ToUpper
                Dim Wx As Integer
                If Not WordxIndex.TryGetValue(U, Wx) Then
                    Wx = Words.Count : WordxIndex(U) = Wx
                    Words.Add(New StructTextData.StructWordx With {.Word = U})
                End If
                ' List indexers return structure copies, so the word is read, incremented and
                ' stored back; the same read-modify-store pattern is used for chapters below.
                Dim Wd = Words(Wx) : Wd.Occurs += 1 : Words(Wx) = Wd
                VW.Add(Wx)
            Next
            V.Words = VW.Count
            VerseWords.Add(VW.ToArray)
            ' A reference that appears twice in Verses.txt maps to its later verse.
            RefIndex(V.Ref) = V.Key
            Dim Ch = Chapters(Chapters.Count - 1)
            Ch.RefxHigh = V.Key : Ch.VerseCount += 1 : Ch.Words += V.Words
            Chapters(Chapters.Count - 1) = Ch
            TextData.Books(Bookx).RefxHigh = V.Key
            Verses.Add(V)
        Next
        TextData.Verses = Verses.ToArray
        TextData.Chapters = Chapters.ToArray
        VerseWordxs = VerseWords.ToArray
        ' Keyword level of a word: its occurrence count when within the list limit
        For Wx As Integer = 1 To Words.Count - 1
            Dim Wd = Words(Wx)
            If Wd.Occurs <= KeywordOccursLimitForLists Then Wd.Keyword = Wd.Occurs
            Words(Wx) = Wd
        Next
        TextData.Wordxs = Words.ToArray
        ' The order matters. JumpsCompute needs VerseWordxs. SectionsLoad may renumber locators,
        ' which BreakdownsLoad sorts by and ManlistsLoad copies into locations, so it must run
        ' before both.
        JumpsCompute()
        SectionsLoad()
        BreakdownsLoad()
        MemorysLoad()
        ManlistsLoad()
    End Sub

    ''' <summary>The lines of text file Common Install Files\Text\Part.txt, less blanks and "#" comments.</summary>
    Private Function TextLines(Part As String) As List(Of String)
        Dim Lines As New List(Of String)
        Dim Path As String = PathProgFilesCommonInstallFiles & "\Text\" & Part & ".txt"
        ' A missing data file reads as no lines, so each reader returns an empty result instead of
        ' failing.
        If Not File.Exists(Path) Then Return Lines
        For Each Line In File.ReadAllLines(Path)
            ' Lines are kept untrimmed. Only a "#" in the first column marks a comment, and lines
            ' of spaces only are skipped.
            If Line.Trim <> "" AndAlso Not Line.StartsWith("#") Then Lines.Add(Line)
        Next
        Return Lines
    End Function

    ''' <summary>A "Key=Value" setting of Info.txt ("" when absent).</summary>
    Private Function InfoGet(Key As String) As String
        ' The cache is filled on first use. If Info.txt has no "=" lines, it stays empty and is
        ' reread on each call.
        If TextInfo.Count = 0 Then
            For Each Line In TextLines("Info")
                Dim Eq As Integer = Line.IndexOf("="c)
                ' Eq > 0 ignores lines beginning with "="; a repeated key keeps its last value, so
                ' the "Book=" lines leave only the last book here.
                If Eq > 0 Then TextInfo(Line.Substring(0, Eq).Trim) = Line.Substring(Eq + 1).Trim
            Next
        End If
        Dim Value As String = ""
        TextInfo.TryGetValue(Key, Value)
        Return If(Value, "")
    End Function

    ''' <summary>Refx of a data-file reference like "Jas 1:5" (0 if unknown).</summary>
    Private Function DataRefx(Ref As String) As Integer
        Dim Refx As Integer = 0
        ' Ref.Trim requires a non-Nothing reference. An unknown reference leaves Refx 0, which
        ' points at the unused slot 0 of the verse and flag arrays.
        RefIndex.TryGetValue(Ref.Trim, Refx)
        Return Refx
    End Function

    ''' <summary>The text driver (the name of the text studied, e.g. a division's text). A Driver given
    ''' becomes the current one, kept in PathAppData\<Orgcode> Driver.txt when Save. At start it is
    ''' the kept one, else Info.txt's "Driver=".</summary>
    Public Function FileDriver(Driver As String, Save As Boolean) As String
        Dim Kept As String = PathAppData & "\" & ModInfo.Orgcode & " Driver.txt"
        ' VB treats Nothing as equal to "", so Nothing and "" both mean "no new driver". A given
        ' driver becomes current even when Save is False.
        If Driver <> "" Then
            DriverCurrent = Driver
            If Save Then File.WriteAllText(Kept, Driver)
        ElseIf DriverCurrent = "" Then
            ' The kept file wins over Info.txt; its text is trimmed, while Info.txt values are
            ' trimmed by InfoGet.
            DriverCurrent = If(File.Exists(Kept), File.ReadAllText(Kept).Trim, InfoGet("Driver"))
        End If
        Return DriverCurrent
    End Function

    ''' <summary>Takes the layout marks (paragraph, poetry, block, list, box) out of formatted text.</summary>
    Public Function BibleFormattingPurge(Text As String) As String
        Dim Sb As New System.Text.StringBuilder
        For Each Ch As Char In Text
            If FormatMarks.IndexOf(Ch) < 0 Then Sb.Append(Ch)
        Next
        ' Removing marks can leave double spaces, so runs of two or more spaces collapse to one
        ' before the trim.
        Return System.Text.RegularExpressions.Regex.Replace(Sb.ToString, " {2,}", " ").Trim
    End Function

    ''' <summary>Plain text: all marks and footnote markers (╔…╗) removed.</summary>
    Private Function PurgeAll(Text As String) As String
        ' Footnotes go first, so their contents are removed whole. The class [^╗]* stops at the
        ' first closing mark, so "a╔x╗ b╔y╗ c" becomes "a b c" after the space collapse.
        Text = System.Text.RegularExpressions.Regex.Replace(Text, "╔[^╗]*╗", "")
        For Each Ch As Char In EmphasisMarks
            Text = Text.Replace(Ch, "")
        Next
        Return BibleFormattingPurge(Text)
    End Function

    ''' <summary>Words of plain text as ParseText counts them (ParseGeneric's words).</summary>
    Private Function SplitWords(Text As String) As List(Of String)
        ' ParseGeneric's first item is skipped and each later item's Word is kept, so word n here
        ' is Wpos n. VerseWordxs, ManlistsLoad's entry text and JumpToEntry all rely on this same
        ' split.
        Return ParseGeneric(Text).Skip(1).Select(Function(P) P.Word).ToList
    End Function

    ''' <summary>JumpBeg: words needed from the start to tell a verse from all others; JumpEnd: the
    ''' word position where its unique ending starts.</summary>
    Private Sub JumpsCompute()
        ' Each verse is compared with every other verse, so the work grows with the square of the
        ' verse count. Words are compared by WordxKey, so case differences are ignored.
        Dim Max As Integer = TextData.Verses.GetUpperBound(0)
        For A As Integer = 1 To Max
            Dim Wa() As Integer = VerseWordxs(A)
            Dim Pre As Integer = 0, Suf As Integer = 0
            For B As Integer = 1 To Max
                If B = A Then Continue For
                Dim Wb() As Integer = VerseWordxs(B)
                Dim N As Integer = 0
                ' N becomes the length of the shared leading run of words with verse B, and Pre
                ' keeps the longest such run over all other verses.
                Do While N < Wa.Length AndAlso N < Wb.Length AndAlso Wa(N) = Wb(N) : N += 1 : Loop
                Pre = Math.Max(Pre, N)
                N = 0
                ' The same count runs from the last words backward, giving the longest ending
                ' shared with any other verse.
                Do While N < Wa.Length AndAlso N < Wb.Length AndAlso Wa(Wa.Length - 1 - N) = Wb(Wb.Length - 1 - N) : N += 1 : Loop
                Suf = Math.Max(Suf, N)
            Next
            ' One word past the longest shared beginning is needed. If another verse shares the
            ' first 2 of 4 words, JumpBeg is 3; a verse whose whole text begins another verse is
            ' capped at its own length.
            TextData.Verses(A).JumpBeg = Math.Min(Pre + 1, Wa.Length)
            ' With 4 words and a longest shared ending of 1 word, JumpEnd is 3, so words 3-4 are
            ' unique. The floor of 1 covers a verse whose whole text ends another verse.
            TextData.Verses(A).JumpEnd = Math.Max(Wa.Length - Suf, 1)
        Next
    End Sub

    ''' <summary>Sections.txt: "Id <tab> first ref <tab> last ref <tab> word offset <tab> heading", in
    ''' study order. Sets the verses' section fields and the breakdown-mode verse lists.</summary>
    Private Sub SectionsLoad()
        Dim Sections As New List(Of StructTextData.StructSection) From {New StructTextData.StructSection}
        ' The breakdown-mode lists are rebuilt from scratch on each load.
        ForceBreakdownModeAllVerses.Clear() : ForceBreakdownModeUniqueVerses.Clear() : ForceBreakdownModeSections.Clear()
        Dim Locator As Integer = 0
        ' Seen tracks verses already placed, so a verse listed by two sections is counted once in
        ' locator numbering and flagged as repeated the second time.
        Dim Seen As New HashSet(Of Integer)
        For Each Line In TextLines("Sections")
            Dim F() As String = Line.Split(ControlChars.Tab)
            ' Each row needs five tab fields. Val turns a blank or non-numeric offset into 0, and
            ' unknown references resolve to 0.
            Dim S As New StructTextData.StructSection With {._SectionId = F(0).Trim, .RefxLow = DataRefx(F(1)), .RefxHigh = DataRefx(F(2)), .Offset = CInt(Val(F(3))), .Heading = F(4).Trim}
            ' The range end shows only the verse number when both ends share a chapter, and
            ' otherwise the "C:V" after the last space of the end reference.
            S.RefRange = F(1).Trim & If(S.RefxHigh <= S.RefxLow, "", "-" & If(TextData.Verses(S.RefxHigh).ChapterKey = TextData.Verses(S.RefxLow).ChapterKey, TextData.Verses(S.RefxHigh).Nbr.ToString, F(2).Substring(F(2).LastIndexOf(" "c) + 1).Trim))
            Sections.Add(S)
            ForceBreakdownModeSections.Add(S)
            For Refx As Integer = S.RefxLow To S.RefxHigh
                ' With on an array element works on the stored verse. Only its first section sets
                ' _Sectionx and _SectionId, while every section is added to _SectionIds.
                With TextData.Verses(Refx)
                    If ._SectionIds Is Nothing Then ._SectionIds = New List(Of String)
                    ._SectionIds.Add(S._SectionId)
                    If ._Sectionx = 0 Then ._Sectionx = Sections.Count - 1 : ._SectionId = S._SectionId
                End With
                ' V is a copy for the breakdown-mode lists and carries the current section, not
                ' necessarily the verse's first one.
                Dim V = TextData.Verses(Refx)
                V._SectionId = S._SectionId : V._Sectionx = Sections.Count - 1
                V._RepeatedRefx = Not Seen.Add(Refx)
                If Not V._RepeatedRefx Then
                    ' Locator numbers unique verses in section order. Sections holding Refx 5-6
                    ' and then 1-2 give locators 5→1, 6→2, 1→3 and 2→4, but they are stored on the
                    ' verses only under ForceBreakdownMode.
                    Locator += 1
                    If ForceBreakdownMode Then TextData.Verses(Refx)._Locator = Locator
                    V._Locator = TextData.Verses(Refx)._Locator
                    ForceBreakdownModeUniqueVerses.Add(V)
                End If
                ForceBreakdownModeAllVerses.Add(V)
            Next
        Next
        TextData.Sections = Sections.ToArray
    End Sub

    ''' <summary>Breakdowns.txt: "block <tab> first ref <tab> last ref <tab> description"; row 0 is
    ''' the whole text. Block 0 = not a block.</summary>
    Private Sub BreakdownsLoad()
        Dim List As New List(Of StructBreakdown)
        For Each Line In TextLines("Breakdowns")
            Dim F() As String = Line.Split(ControlChars.Tab)
            ' Index is the row's position. A blank or non-numeric block field gives Blockx 0, a
            ' unit rather than a block.
            Dim B As New StructBreakdown With {.Index = List.Count, .Blockx = CInt(Val(F(0))), .Description = F(3).Trim, .Refxs = New List(Of Integer)}
            ' A breakdown covers the contiguous Refx run between its two references. An end
            ' reference that comes before the start gives no verses.
            For Refx As Integer = DataRefx(F(1)) To DataRefx(F(2))
                B.Refxs.Add(Refx)
            Next
            ' Under ForceBreakdownMode, the verses are reordered by the locators SectionsLoad set,
            ' so a breakdown reads in study order.
            If ForceBreakdownMode Then B.Refxs.Sort(Function(X, Y) TextData.Verses(X)._Locator.CompareTo(TextData.Verses(Y)._Locator))
            List.Add(B)
        Next
        ' With no Breakdowns.txt rows, one "All" row with Blockx 0 holds every verse, so index 0
        ' still means the whole text.
        If List.Count = 0 Then List.Add(New StructBreakdown With {.Description = "All", .Refxs = Enumerable.Range(1, TextData.Verses.GetUpperBound(0)).ToList})
        TextData.Breakdowns = List.ToArray
    End Sub

    ''' <summary>Memory.txt: "type <tab> first ref <tab> last ref <tab> heading <tab> prompt <tab> segs"
    ''' (type an EnumRangeFilter name; segs = the text split by "=").</summary>
    Private Sub MemorysLoad()
        Dim List As New List(Of StructTextData.StructMemory)
        For Each Line In TextLines("Memory")
            Dim F() As String = Line.Split(ControlChars.Tab)
            ' Each row needs six tab fields. A passage whose last reference comes before its first
            ' makes Enumerable.Range below throw on a negative count.
            Dim M As New StructTextData.StructMemory With {.RefxLow = DataRefx(F(1)), .RefxHigh = DataRefx(F(2)), .Heading = F(3).Trim, .Prompt = F(4).Trim, .Segs = F(5).Trim}
            ' The type name is parsed case-insensitively; a name that is not an EnumRangeFilter
            ' member throws.
            M.Type = CType([Enum].Parse(GetType(EnumRangeFilter), F(0).Trim, True), EnumRangeFilter)
            M.Refxs = Enumerable.Range(M.RefxLow, M.RefxHigh - M.RefxLow + 1).ToArray
            ' For heading "Wisdom" over "Jas 1:5" to "Jas 1:8", this gives "Wisdom (Jas 1:5-8)".
            ' Only the last verse number is appended, even when the passage crosses a chapter.
            M.HeadingFull = M.Heading & " (" & F(1).Trim & If(M.RefxHigh > M.RefxLow, "-" & TextData.Verses(M.RefxHigh).Nbr, "") & ")"
            For Each Refx In M.Refxs
                With TextData.Verses(Refx)
                    ' When passages overlap, the later row's values overwrite the earlier row's
                    ' for the shared verses.
                    .Memory = If(M.RefxLow = M.RefxHigh, EnumMemory.Verse, EnumMemory.Passage)
                    ._Memory = M.Type
                    If M.Type = EnumRangeFilter.Consec Then ._Memory = If(Refx = M.RefxLow, EnumRangeFilter.ConsecStart, If(Refx = M.RefxHigh, EnumRangeFilter.ConsecEnd, EnumRangeFilter.ConsecContinue))
                End With
            Next
            List.Add(M)
        Next
        TextData.Memorys = List.ToArray
        MemoryVersesFound = List.Count > 0
    End Sub

    ''' <summary>Lists.txt: "listid <tab> ref <tab> word pos <tab> word count <tab> value <tab> info".
    ''' Text is the words at that place; Manlists is sorted by verse and word.</summary>
    Private Sub ManlistsLoad()
        Dim List As New List(Of StructEntry)
        For Each Line In TextLines("Lists")
            Dim F() As String = Line.Split(ControlChars.Tab)
            ' Wpos is 1-based and Wlen counts words; CInt throws on non-numeric fields, while
            ' value and info are optional.
            Dim L As New StructLocation With {.Refx = DataRefx(F(1)), .Wpos = CInt(F(2)), .Wlen = CInt(F(3))}
            ' File entries end in the verse they start in, and their Locator is the verse's
            ' locator after SectionsLoad.
            L.RefxTo = L.Refx : L.WposTo = L.Wpos + L.Wlen - 1 : L.Locator = TextData.Verses(L.Refx)._Locator
            Dim E As New StructEntry With {.Listid = CType([Enum].Parse(GetType(EnumListid), F(0).Trim, True), EnumListid), .Locations = {L}, .Refxs = {L.Refx}}
            E.Value = If(F.Length > 4, CInt(Val(F(4))), 0)
            E.Info = If(F.Length > 5, F(5).Trim, "")
            ' The words come from the verse's plain Text, so Text keeps the verse's own case.
            ' GetRange throws when Wpos + Wlen - 1 runs past the verse's last word.
            Dim Ws As List(Of String) = SplitWords(TextData.Verses(L.Refx).Text)
            E.Text = String.Join(" ", Ws.GetRange(L.Wpos - 1, L.Wlen))
            ' WordxKey is the first word's key, so a phrase entry matches a WordxKey filter by its
            ' first word.
            E.WordxKey = VerseWordxs(L.Refx)(L.Wpos - 1)
            ' Key is the 1-based position in Lists.txt, taken before the sort.
            E.Key = List.Count + 1
            List.Add(E)
        Next
        ' Chrono is not a locator order, so entries sort by Refx then Wpos. List.Sort is not
        ' stable, so entries at the same word may change their relative order.
        List.Sort(Function(X, Y) CompareLocations(X.Locations(0), Y.Locations(0), EnumSortOrder.Chrono))
        TextData.Manlists = List.ToArray
    End Sub

    ''' <summary>WordxKey of a word (case ignored), 0 if the text has no such word.</summary>
    Public Function WordWordx(Word As String) As Integer
        Dim Wordx As Integer = 0
        WordxIndex.TryGetValue(Word.Trim.ToUpper, Wordx)
        Return Wordx
    End Function

#End Region

#Region "Readers"

    ''' <summary>Per Refx, whether the verse is in Range (an empty range = the whole text).</summary>
    Private Function RangeFlags(Range As StructRange) As Boolean()
        ' The array is sized so the index equals the Refx; slot 0 stays False, so items at unknown
        ' references (Refx 0) fall out of every range.
        Dim Flags(TextData.Verses.GetUpperBound(0)) As Boolean
        If Range.Type = EnumRangeType.Chapters AndAlso String.IsNullOrEmpty(Range.Chapters) AndAlso Range.Refxs Is Nothing Then
            For Refx As Integer = 1 To Flags.GetUpperBound(0) : Flags(Refx) = True : Next
        Else
            ' RangeRefxs may return Nothing, which counts as no verses. Refxs outside the text are
            ' ignored.
            For Each Refx As Integer In If(RangeRefxs(Range), New Integer() {})
                If Refx > 0 AndAlso Refx <= Flags.GetUpperBound(0) Then Flags(Refx) = True
            Next
        End If
        Return Flags
    End Function

    ''' <summary>The location of the one word Wpos of verse Refx.</summary>
    Private Function WordLocation(Refx As Integer, Wpos As Integer) As StructLocation
        Return New StructLocation With {.Refx = Refx, .Wpos = Wpos, .Wlen = 1, .RefxTo = Refx, .WposTo = Wpos, .Locator = TextData.Verses(Refx)._Locator}
    End Function

    ''' <summary>Whether Word matches Text: Match 51 begins with, 52 ends with, 53 contains, else equals
    ''' (the word pattern list ids; case ignored).</summary>
    Private Function WordMatch(Word As String, Text As String, Match As Integer) As Boolean
        Select Case Match
            Case EnumListid.WordsStartWith : Return Word.StartsWith(Text, StringComparison.OrdinalIgnoreCase)
            Case EnumListid.WordsEndWith : Return Word.EndsWith(Text, StringComparison.OrdinalIgnoreCase)
            Case EnumListid.WordsContain : Return Word.IndexOf(Text, StringComparison.OrdinalIgnoreCase) >= 0
            Case Else : Return String.Equals(Word, Text, StringComparison.OrdinalIgnoreCase)
        End Select
    End Function

    ''' <summary>Word locations in Range: all words (WordxKey -1), one word (WordxKey), or by Pattern
    ''' (an SQL LIKE pattern, % and _). Sorted by word when Alpha, else in text order.</summary>
    Public Function ConcordDbread(Range As StructRange, SearchBy As EnumSearchBy, WordxKey As Integer, Pattern As String, Alpha As Boolean) As StructConcord()
        Dim Flags() As Boolean = RangeFlags(Range)
        ' Like's own special characters [ * ? # are bracketed first so they match literally, and
        ' only then do % and _ become * and ?. Escaping [ before the others keeps the brackets
        ' added for *, ? and # from being escaped again. "LOV%" becomes "LOV*", matching LOVE and
        ' LOVED. Upper-casing matches the upper-case words.
        Dim LikePattern As String = Pattern.Replace("[", "[[]").Replace("*", "[*]").Replace("?", "[?]").Replace("#", "[#]").Replace("%", "*").Replace("_", "?").ToUpper
        Dim List As New List(Of StructConcord)
        For Refx As Integer = 1 To Flags.GetUpperBound(0)
            If Not Flags(Refx) Then Continue For
            For Wpos As Integer = 1 To VerseWordxs(Refx).Length
                Dim Wx As Integer = VerseWordxs(Refx)(Wpos - 1)
                ' A negative WordxKey takes every word, and a positive one only that word.
                ' WordxKey 0 matches nothing, since no word has key 0.
                Dim Take As Boolean = If(SearchBy = EnumSearchBy.WordxPattern, TextData.Wordxs(Wx).Word Like LikePattern, WordxKey < 0 OrElse Wx = WordxKey)
                If Take Then List.Add(New StructConcord With {.WordxKey = Wx, .Location = WordLocation(Refx, Wpos)})
            Next
        Next
        ' Without Alpha, the list is already in Refx then Wpos order from the loops.
        If Alpha Then List.Sort(New IComparerSortConcord(EnumSortOrder.Alpha))
        Return List.ToArray
    End Function

    ''' <summary>Keyword entries in Range: words used OccursMin to OccursMax times in the whole text
    ''' (0 = the list id's own count: Keywords1 once, Keywords2 twice, Keywords3 three times, Keywords
    ''' up to KeywordOccursLimitForLists). Chrono gives one entry per occurrence, else one per word.</summary>
    Public Function KeywordDbread(Optional Range As StructRange = Nothing, Optional Listid As EnumListid = EnumListid.Keywords, Optional OccursMax As Integer = 0, Optional OccursMin As Integer = 0, Optional Chrono As Boolean = False, Optional SortOrder As EnumSortOrder = EnumSortOrder.Chrono) As StructEntry()
        Dim Level As Integer = 0
        Select Case Listid
            ' Level fixes the occurrence count of the single-count lists; Keywords and other ids
            ' keep Level 0.
            Case EnumListid.Keywords1, EnumListid.Keywords1Heading, EnumListid.Uniques : Level = 1
            Case EnumListid.Keywords2, EnumListid.Pairs : Level = 2
            Case EnumListid.Keywords3 : Level = 3
        End Select
        ' Zero or negative bounds fall back to the list's level. Keywords2 gives exactly 2, while
        ' Keywords gives 1 to KeywordOccursLimitForLists (5 by default). Occurs is counted over
        ' the whole text, so a word used twice still passes when only one use is in Range.
        If OccursMax <= 0 Then OccursMax = If(Level > 0, Level, KeywordOccursLimitForLists)
        If OccursMin <= 0 Then OccursMin = If(Level > 0, Level, 1)
        Dim Flags() As Boolean = RangeFlags(Range)
        Dim Entrys As New List(Of StructEntry)
        Dim ByWord As New Dictionary(Of Integer, Integer)       ' WordxKey -> index in Entrys
        For Refx As Integer = 1 To Flags.GetUpperBound(0)
            If Not Flags(Refx) Then Continue For
            For Wpos As Integer = 1 To VerseWordxs(Refx).Length
                Dim Wx As Integer = VerseWordxs(Refx)(Wpos - 1)
                Dim Occurs As Integer = TextData.Wordxs(Wx).Occurs
                If Occurs < OccursMin OrElse Occurs > OccursMax Then Continue For
                Dim L As StructLocation = WordLocation(Refx, Wpos)
                Dim Ix As Integer
                ' With Chrono the lookup is skipped, so each occurrence becomes its own entry.
                ' Otherwise later occurrences are appended to the word's first entry in text
                ' order.
                If Not Chrono AndAlso ByWord.TryGetValue(Wx, Ix) Then
                    Dim E = Entrys(Ix)
                    E.Locations = E.Locations.Concat({L}).ToArray : E.Refxs = E.Refxs.Concat({Refx}).ToArray
                    Entrys(Ix) = E
                Else
                    ByWord(Wx) = Entrys.Count
                    ' Key is the WordxKey, so the Key sort orders words by first appearance in the
                    ' text.
                    Entrys.Add(New StructEntry With {.Key = Wx, .Listid = Listid, .WordxKey = Wx, .Text = TextData.Wordxs(Wx).Word, .Occurs = Occurs, .Locations = {L}, .Refxs = {Refx}})
                End If
            Next
        Next
        Dim Result() As StructEntry = Entrys.ToArray
        Array.Sort(Result, New IComparerSortEntry(SortOrder))
        Return Result
    End Function

    ''' <summary>The other places (outside verse Refx) where the word occurs; Nothing when none.</summary>
    Public Function KeywordCrossRefs(WordxKey As Integer, Refx As Integer) As StructLocation()
        ' The concordance runs over the whole text; every other use of the word is returned,
        ' including uses in other verses of the same passage.
        Dim Concords() As StructConcord = ConcordDbread(Nothing, EnumSearchBy.WordxKey, WordxKey, "", False)
        Dim List As List(Of StructLocation) = (From C In Concords Where C.Location.Refx <> Refx Select C.Location).ToList
        Return If(List.Count = 0, Nothing, List.ToArray)
    End Function

    ''' <summary>The list ids that make up a list id (Propers and the number lists are unions).</summary>
    Private Function ListidMembers(Listid As EnumListid) As EnumListid()
        Select Case Listid
            Case EnumListid.Propers : Return {EnumListid.ProperPeople, EnumListid.ProperPlaces, EnumListid.ProperGroups}
            ' Numbers and NumbersAll both stand for the union of Cardinals and Ordinals entries.
            Case EnumListid.NumbersAll, EnumListid.Numbers : Return {EnumListid.Cardinals, EnumListid.Ordinals}
            Case EnumListid.NumbersCardinal : Return {EnumListid.Cardinals}
            Case EnumListid.NumbersOrdinal : Return {EnumListid.Ordinals}
            Case Else : Return {Listid}
        End Select
    End Function

    ''' <summary>List entries (TextData.Manlists) of Listids in Range. Occurs counts the entries with
    ''' the same text; OccursMin/OccursMax (0 = any) filter on it; WordxKey (0 = any) and Pattern (an
    ''' SQL LIKE pattern, "" = any) filter the text. Combine merges entries of the same text (per
    ''' chapter when ByChapter) into one with all locations; CrossVerses keeps entries that run past
    ''' their verse; WithRefs fills DisplayRefs; Distinct keeps the first entry of each text.</summary>
    Public Function ManlistDbread(Range As StructRange, Listids() As EnumListid, SortOrder As EnumSortOrder, Optional OccursMin As Integer = 0, Optional OccursMax As Integer = 0, Optional WordxKey As Integer = 0, Optional Pattern As String = "",
                                  Optional Combine As Boolean = False, Optional CrossVerses As Boolean = False, Optional ByChapter As Boolean = False, Optional WithRefs As Boolean = False, Optional Distinct As Boolean = False) As StructEntry()
        Dim Flags() As Boolean = RangeFlags(Range)
        Dim Members As New List(Of EnumListid)
        For Each Listid In Listids
            Members.AddRange(ListidMembers(Listid))
        Next
        ' Unlike ConcordDbread, only % and _ are translated here, so [ * ? # in Pattern keep their
        ' Like meaning. A Nothing Pattern throws.
        Dim LikePattern As String = Pattern.Replace("%", "*").Replace("_", "?").ToUpper
        Dim Found As New List(Of StructEntry)
        For Each E In TextData.Manlists
            ' An entry is in Range by the verse of its first location.
            If Not Members.Contains(E.Listid) OrElse Not Flags(E.Locations(0).Refx) Then Continue For
            ' ManlistsLoad sets RefxTo to the starting verse, so entries loaded from Lists.txt
            ' pass this test.
            If Not CrossVerses AndAlso E.Locations(0).RefxTo > E.Locations(0).Refx Then Continue For
            If WordxKey > 0 AndAlso E.WordxKey <> WordxKey Then Continue For
            If Pattern <> "" AndAlso Not E.Text.ToUpper Like LikePattern Then Continue For
            ' An entry found through a union id is relabelled with the first requested id whose
            ' members include it; asking for Propers returns ProperPeople entries labelled
            ' Propers.
            If Array.IndexOf(Listids, E.Listid) < 0 Then E.Listid = Array.Find(Listids, Function(L) ListidMembers(L).Contains(E.Listid))
            Found.Add(E)
        Next
        Dim Result As New List(Of StructEntry)
        For Each E In Found
            Dim Text As String = E.Text
            ' Same holds the found entries whose text matches, case ignored, so Occurs counts uses
            ' inside the filtered range rather than the whole text. This scan makes the loop grow
            ' with the square of the found count.
            Dim Same As List(Of StructEntry) = Found.FindAll(Function(X) String.Equals(X.Text, Text, StringComparison.OrdinalIgnoreCase))
            E.Occurs = Same.Count
            If (OccursMin > 0 AndAlso E.Occurs < OccursMin) OrElse (OccursMax > 0 AndAlso E.Occurs > OccursMax) Then Continue For
            Dim Chapterx As Integer = TextData.Verses(E.Locations(0).Refx).ChapterKey
            ' With Combine, the first entry of each text takes every location of its matches.
            ' "Abraham" at Refx 3, 9 and 40, in chapters 1, 1 and 2, gives one entry with three
            ' locations, or two entries with ByChapter. Occurs keeps the range-wide count even
            ' then.
            If Combine Then
                If ByChapter Then Same = Same.FindAll(Function(X) TextData.Verses(X.Locations(0).Refx).ChapterKey = Chapterx)
                If Result.Exists(Function(X) String.Equals(X.Text, Text, StringComparison.OrdinalIgnoreCase) AndAlso (Not ByChapter OrElse TextData.Verses(X.Locations(0).Refx).ChapterKey = Chapterx)) Then Continue For
                E.Locations = Same.SelectMany(Function(X) X.Locations).ToArray
                E.Refxs = E.Locations.Select(Function(L) L.Refx).Distinct.ToArray
            ElseIf Distinct AndAlso Result.Exists(Function(X) String.Equals(X.Text, Text, StringComparison.OrdinalIgnoreCase)) Then
                Continue For
            End If
            ' DisplayRefs lists each verse once, in location order, because Combine already made
            ' Refxs distinct.
            If WithRefs Then E.DisplayRefs = String.Join(", ", E.Refxs.Select(Function(R) TextData.Verses(R).Ref))
            Result.Add(E)
        Next
        Dim Entrys() As StructEntry = Result.ToArray
        If ByChapter Then
            ' ByChapter groups entries by the chapter of their first location before the requested
            ' order applies.
            Array.Sort(Entrys, Function(X, Y)
                                   Dim C As Integer = TextData.Verses(X.Locations(0).Refx).ChapterKey.CompareTo(TextData.Verses(Y.Locations(0).Refx).ChapterKey)
                                   Return If(C <> 0, C, CompareEntrys(X, Y, SortOrder))
                               End Function)
        Else
            Array.Sort(Entrys, New IComparerSortEntry(SortOrder))
        End If
        Return Entrys
    End Function

    ''' <summary>Word pairs among the distinct words (LengthMin letters or more) in Range:
    ''' WordWithinWord (one word inside another), WordsOneLetterDifferent (same length, one letter
    ''' changed), Anagrams (same letters). WordxKey and XWordxKey are the two words.</summary>
    Public Function TwowordDbread(Range As StructRange, Listids() As EnumListid, Optional LengthMin As Integer = 3, Optional LengthMax As Integer = 0, Optional SortOrder As EnumSortOrder = EnumSortOrder.Key) As StructEntry()
        Dim Flags() As Boolean = RangeFlags(Range)
        ' A SortedDictionary keeps each distinct word once, at its first place in Range, and hands
        ' keys back in WordxKey order. WordxKey order is text order of first use.
        Dim Firsts As New SortedDictionary(Of Integer, StructLocation)
        For Refx As Integer = 1 To Flags.GetUpperBound(0)
            If Not Flags(Refx) Then Continue For
            For Wpos As Integer = 1 To VerseWordxs(Refx).Length
                Dim Wx As Integer = VerseWordxs(Refx)(Wpos - 1)
                Dim Len As Integer = TextData.Wordxs(Wx).Word.Length
                ' LengthMax 0 means no upper limit; lengths are in characters of the upper-case
                ' word.
                If Len >= LengthMin AndAlso (LengthMax = 0 OrElse Len <= LengthMax) AndAlso Not Firsts.ContainsKey(Wx) Then Firsts(Wx) = WordLocation(Refx, Wpos)
            Next
        Next
        Dim Keys() As Integer = Firsts.Keys.ToArray
        Dim Entrys As New List(Of StructEntry)
        For Each Listid In Listids
            For I As Integer = 0 To Keys.Length - 1
                For J As Integer = 0 To Keys.Length - 1
                    If I = J Then Continue For
                    Dim A As String = TextData.Wordxs(Keys(I)).Word, B As String = TextData.Wordxs(Keys(J)).Word
                    Dim Pair As Boolean = False
                    Select Case Listid
                        ' Both orders of every pair are tried, but only the longer word can
                        ' contain the shorter, so each pair is listed once with the longer word
                        ' first. HEART and EAR give "HEART / EAR".
                        Case EnumListid.WordWithinWord : Pair = A.Length > B.Length AndAlso A.Contains(B)
                        ' I < J lists each pair once. The words must differ in exactly one
                        ' position, as HEAT and HEAP do.
                        Case EnumListid.WordsOneLetterDifferent : Pair = I < J AndAlso A.Length = B.Length AndAlso Enumerable.Range(0, A.Length).Count(Function(K) A(K) <> B(K)) = 1
                        ' Sorting the letters of both words tests for the same letters. STAR and
                        ' RATS give the same sorted string, so they pair.
                        Case EnumListid.Anagrams : Pair = I < J AndAlso A.Length = B.Length AndAlso String.Concat(A.OrderBy(Function(C) C)) = String.Concat(B.OrderBy(Function(C) C))
                    End Select
                    ' Key numbers pairs across all requested list ids together, in the order they
                    ' are found.
                    If Pair Then Entrys.Add(New StructEntry With {.Key = Entrys.Count + 1, .Listid = Listid, .WordxKey = Keys(I), .XWordxKey = Keys(J), .Text = A & " / " & B, .Occurs = 1,
                                                                   .Locations = {Firsts(Keys(I)), Firsts(Keys(J))}, .Refxs = {Firsts(Keys(I)).Refx, Firsts(Keys(J)).Refx}})
                Next
            Next
        Next
        Dim Result() As StructEntry = Entrys.ToArray
        Array.Sort(Result, New IComparerSortEntry(SortOrder))
        Return Result
    End Function

    ''' <summary>The entries at verse Refx (-1 any) that cover word Wpos (-1 any) and whose text matches
    ''' Text ("" any) by Match (51 begins with, 52 ends with, 53 contains, else equals), holding only
    ''' their locations there (all at Refx -1); Nothing when none.</summary>
    Public Function EntryFilter(Entrys() As StructEntry, Refx As Integer, Wpos As Integer, Match As Integer, Text As String) As StructEntry()
        If Entrys Is Nothing Then Return Nothing
        Dim List As New List(Of StructEntry)
        For Each E In Entrys
            If E.Locations Is Nothing Then Continue For
            ' The For Each variable is a copy of the structure, so trimming its Locations leaves
            ' the caller's array intact. A location covers Wpos through the larger of WposTo and
            ' Wpos + Wlen - 1: Wpos 4 with Wlen 3 covers 4 to 6, so word 5 passes. A Refx below 0
            ' ignores Wpos.
            If Refx >= 0 Then E.Locations = Array.FindAll(E.Locations, Function(L) L.Refx = Refx AndAlso (Wpos < 0 OrElse (Wpos >= L.Wpos AndAlso Wpos <= Math.Max(L.WposTo, L.Wpos + L.Wlen - 1))))
            ' Entries with no location left at the verse are dropped before the text test. Match
            ' compares the entry's whole text, so a two-word entry "begins with" its first word.
            If E.Locations.Length > 0 AndAlso (Text = "" OrElse WordMatch(E.Text, Text, Match)) Then List.Add(E)
        Next
        Return If(List.Count = 0, Nothing, List.ToArray)
    End Function

    ''' <summary>The list ids of the lists holding the word, plus its keyword list when WithKeywords.</summary>
    Public Function WordxListids(WordxKey As Integer, WithKeywords As Boolean) As List(Of EnumListid)
        Dim Listids As New List(Of EnumListid)
        For Each E In TextData.Manlists
            ' Each covered word of each location is checked against the word. A Wlen of 0 counts
            ' as one word, and positions past the verse's end are skipped.
            If Not Listids.Contains(E.Listid) AndAlso E.Locations.Any(Function(L) L.Refx > 0 AndAlso Enumerable.Range(L.Wpos, Math.Max(L.Wlen, 1)).Any(Function(W) W <= VerseWordxs(L.Refx).Length AndAlso VerseWordxs(L.Refx)(W - 1) = WordxKey)) Then Listids.Add(E.Listid)
        Next
        If WithKeywords Then
            ' Only levels 1 to 3 map to keyword lists; words at level 4 or 5, or not keywords at
            ' all, add none.
            Select Case TextData.Wordxs(WordxKey).Keyword
                Case 1 : Listids.Add(EnumListid.Keywords1)
                Case 2 : Listids.Add(EnumListid.Keywords2)
                Case 3 : Listids.Add(EnumListid.Keywords3)
            End Select
        End If
        Return Listids
    End Function

    ''' <summary>Jump entries of the verses: the unique beginning (words 1 to JumpBeg) or, for the
    ''' Reverse and Last configs, the unique ending (JumpEnd to the last word). WholeVerse gives the
    ''' whole verse with JumpMark at the jump point. Order: Chronological/ReverseChronological and
    ''' FirstReverse/LastReverse by verse, ReverseAlphabeticalByChapter by chapter then text, the
    ''' rest by text.</summary>
    Public Function JumpToEntry(Refxs() As Integer, Config As EnumJumpConfig, Optional WholeVerse As Boolean = False, Optional JumpMark As String = "") As StructEntry()
        ' AndAlso binds tighter than OrElse, so endings are chosen for ReverseChronological,
        ' ReverseAlphabetical, ReverseAlphabeticalByChapter, Last and LastReverse. FirstReverse
        ' holds "Reverse" but starts with "First", so it reads beginnings.
        Dim Endings As Boolean = Config.ToString.Contains("Reverse") AndAlso Not Config.ToString.StartsWith("First") OrElse Config.ToString.StartsWith("Last")
        Dim Entrys As New List(Of StructEntry)
        If Refxs IsNot Nothing Then
            For Each Refx In Refxs
                Dim V = TextData.Verses(Refx)
                Dim Ws As List(Of String) = SplitWords(V.Text)
                ' Jump is the number of words before the mark. For endings that is JumpEnd - 1:
                ' with JumpEnd 3 the mark falls after word 2. For beginnings it is JumpBeg, after
                ' the last word needed.
                Dim Jump As Integer = If(Endings, V.JumpEnd - 1, V.JumpBeg)
                Dim Jumped As String = String.Join(" ", If(Endings, Ws.Skip(V.JumpEnd - 1), Ws.Take(V.JumpBeg)))
                ' WholeVerse joins the words before the mark, the JumpMark, a space and the rest.
                ' DisplayAlt keeps only the jump words, so alphabetical orders sort by the unique
                ' part and not the whole verse.
                Dim Text As String = If(WholeVerse, String.Join(" ", Ws.Take(Jump)) & JumpMark & " " & String.Join(" ", Ws.Skip(Jump)), Jumped)
                Dim L As New StructLocation With {.Refx = Refx, .Wpos = If(Endings, V.JumpEnd, 1), .Locator = V._Locator}
                ' The location covers exactly the jump words: from word 1 to JumpBeg for
                ' beginnings, or from JumpEnd to the verse's last word for endings.
                L.WposTo = If(Endings, V.Words, V.JumpBeg) : L.Wlen = L.WposTo - L.Wpos + 1
                Entrys.Add(New StructEntry With {.Key = Refx, .Text = Text.Trim, .Locations = {L}, .Refxs = {Refx}, .Value = Jump, .DisplayAlt = Jumped})
            Next
        End If
        Dim Result() As StructEntry = Entrys.ToArray
        Select Case Config
            Case EnumJumpConfig.Chronological, EnumJumpConfig.ReverseChronological, EnumJumpConfig.FirstReverse, EnumJumpConfig.LastReverse
                Array.Sort(Result, New IComparerSortEntry(EnumSortOrder.Chrono))
            Case EnumJumpConfig.ReverseAlphabeticalByChapter
                ' Key holds the Refx, so each entry's chapter is found through its verse.
                Array.Sort(Result, Function(X, Y)
                                       Dim C As Integer = TextData.Verses(X.Key).ChapterKey.CompareTo(TextData.Verses(Y.Key).ChapterKey)
                                       Return If(C <> 0, C, String.Compare(X.DisplayAlt, Y.DisplayAlt, StringComparison.OrdinalIgnoreCase))
                                   End Function)
            Case Else
                Array.Sort(Result, New IComparerSortEntry(EnumSortOrder.Alt))
        End Select
        Return Result
    End Function

#End Region

#Region "Memory, breakdowns, sections"

    ''' <summary>Memory passages in Range of type Filter (None = any), also limited by
    ''' Range.FilterSelect (Memory = Memory type only, MemoryAny = any memory type). Never Nothing.</summary>
    Public Function MemoryDbRead(Range As StructRange, Filter As EnumRangeFilter) As StructTextData.StructMemory()
        Dim Flags() As Boolean = RangeFlags(Range)
        ' A passage is in Range when its first verse is. MemoryAny drops passages typed None, and
        ' Memory keeps only those typed Memory. Filter and FilterSelect apply together.
        Return TextData.Memorys.Where(Function(M) Flags(M.RefxLow) AndAlso (Filter = EnumRangeFilter.None OrElse M.Type = Filter) AndAlso
                                          (Range.FilterSelect <> EnumRangeFilterSelect.Memory OrElse M.Type = EnumRangeFilter.Memory) AndAlso
                                          (Range.FilterSelect <> EnumRangeFilterSelect.MemoryAny OrElse M.Type <> EnumRangeFilter.None)).ToArray
    End Function

    ''' <summary>The memory passage holding verse Refx (an empty one when none).</summary>
    Public Function MemoryGet(Refx As Integer) As StructTextData.StructMemory
        ' With no match, FirstOrDefault gives a default passage whose RefxLow and RefxHigh are 0
        ' and whose Refxs is Nothing. With overlapping passages, the first in Memory.txt wins.
        Return TextData.Memorys.FirstOrDefault(Function(M) Refx >= M.RefxLow AndAlso Refx <= M.RefxHigh)
    End Function

    ''' <summary>The highest block number among the breakdowns.</summary>
    Public Function BreakdownBlockMax() As Integer
        Return If(TextData.Breakdowns.Length = 0, 0, TextData.Breakdowns.Max(Function(B) B.Blockx))
    End Function

    ''' <summary>Breakdown index of block Blockx (0, the whole text, when none).</summary>
    Public Function BreakdownxFromBlockx(Blockx As Integer) As Integer
        ' The Blockx > 0 test keeps block 0 from matching units; a missing block gives -1, which
        ' Math.Max turns into 0, the whole-text row.
        Dim Ix As Integer = Array.FindIndex(TextData.Breakdowns, Function(B) B.Blockx = Blockx AndAlso Blockx > 0)
        Return Math.Max(Ix, 0)
    End Function

    Public Function BreakdownFromBlock(Blockx As Integer) As StructBreakdown
        Return TextData.Breakdowns(BreakdownxFromBlockx(Blockx))
    End Function

    ''' <summary>Block number of the block holding verse Refx (0 when none).</summary>
    Public Function BlockxFromRefx(Refx As Integer) As Integer
        Dim B = TextData.Breakdowns.FirstOrDefault(Function(X) X.Blockx > 0 AndAlso X.Refxs.Contains(Refx))
        ' The default breakdown of FirstOrDefault has Blockx 0, which is what "none" returns.
        Return B.Blockx
    End Function

    ''' <summary>Index of the first breakdown after the whole text (row 0) holding verse Refx (0 when none).</summary>
    Public Function RefxBreakdownx(Refx As Integer) As Integer
        ' Starting at 1 skips the whole-text row, so the first unit or block that lists the verse
        ' is found.
        For Ix As Integer = 1 To TextData.Breakdowns.GetUpperBound(0)
            If TextData.Breakdowns(Ix).Refxs.Contains(Refx) Then Return Ix
        Next
        Return 0
    End Function

    ''' <summary>Breakdowns by kind: Units (not blocks), Blocks, Whole (row 0); Empties also those
    ''' without verses; Regular those not described "XP5..." and Xp5 those that are; Sorted by first verse.</summary>
    Public Function BreakdownsFilter(Units As Boolean, Blocks As Boolean, Whole As Boolean, Empties As Boolean, Regular As Boolean, Sorted As Boolean, Xp5 As Boolean) As List(Of StructBreakdown)
        Dim List As New List(Of StructBreakdown)
        For Each B In TextData.Breakdowns
            ' Row 0 counts as Whole whatever its block. Other rows count as blocks when Blockx > 0
            ' and as units otherwise.
            Dim Kind As Boolean = If(B.Index = 0, Whole, If(B.Blockx > 0, Blocks, Units))
            Dim IsXp5 As Boolean = B.Description.StartsWith("XP5", StringComparison.OrdinalIgnoreCase)
            If Kind AndAlso (Empties OrElse B.Refxs.Count > 0) AndAlso If(IsXp5, Xp5, Regular) Then List.Add(B)
        Next
        ' Empty breakdowns sort as verse 0, ahead of all others; OrderBy is stable, so ties keep
        ' file order.
        If Sorted Then List = List.OrderBy(Function(B) If(B.Refxs.Count = 0, 0, B.Refxs.Min)).ToList
        Return List
    End Function

    ''' <summary>Sections starting in Range, as Sections list entries (Text = heading, DisplayAlt = refs).</summary>
    Public Function ListsFindSections(Range As StructRange) As List(Of StructEntry)
        Dim Flags() As Boolean = RangeFlags(Range)
        Dim List As New List(Of StructEntry)
        For Sx As Integer = 1 To TextData.Sections.GetUpperBound(0)
            Dim S = TextData.Sections(Sx)
            ' A section is taken when its first verse is in Range, and its location spans from
            ' that verse, word Offset + 1, to its last verse.
            If Flags(S.RefxLow) Then List.Add(New StructEntry With {.Key = Sx, .Listid = EnumListid.Sections, .Text = S.Heading, .DisplayAlt = S.RefRange, .Info = S._SectionId,
                                                                    .Locations = {New StructLocation With {.Refx = S.RefxLow, .Wpos = S.Offset + 1, .RefxTo = S.RefxHigh, .Locator = TextData.Verses(S.RefxLow)._Locator}}})
        Next
        Return List
    End Function

    Public Function ForceBreakdownModeSectionFromId(SectionId As String) As StructTextData.StructSection
        ' Find returns a default section when the id is not listed, so its Heading and RefRange
        ' are Nothing and no heading or refs line is added below.
        Return ForceBreakdownModeSections.Find(Function(S) S._SectionId = SectionId)
    End Function

    ''' <summary>Heading lines of a section: "Section id" (WithId), its heading, its refs (WithRefs).</summary>
    Public Function ForceBreakdownModeSectionHeadingsFromId(SectionId As String, WithId As Boolean, WithRefs As Boolean) As List(Of String)
        Dim S = ForceBreakdownModeSectionFromId(SectionId)
        Dim Lines As New List(Of String)
        If WithId Then Lines.Add("Section " & SectionId)
        If Not String.IsNullOrEmpty(S.Heading) Then Lines.Add(S.Heading)
        If WithRefs AndAlso Not String.IsNullOrEmpty(S.RefRange) Then Lines.Add(S.RefRange)
        Return Lines
    End Function

    ''' <summary>The verse's locator (its place in study order) as " (n)", or "(n)" when not Spaced.</summary>
    Public Function FenvavoLocatorGet(Refx As Integer, Spaced As Boolean) As String
        ' A verse with locator 12 gives " (12)" when Spaced and "(12)" otherwise.
        Return If(Spaced, " ", "") & "(" & TextData.Verses(Refx)._Locator.ToString & ")"
    End Function

#End Region

#Region "List ids"

    ''' <summary>Description of a list id, e.g. "Proper people"; with Count, the number of its entries.</summary>
    Public Function ListidDescrip(Listid As EnumListid, Optional Count As Boolean = False) As String
        Dim Descrip As String
        Select Case Listid
            Case EnumListid.WordsStartWith : Descrip = "words that start with"
            Case EnumListid.WordsEndWith : Descrip = "words that end with"
            Case EnumListid.WordsContain : Descrip = "words that contain"
            Case EnumListid.Keywords1, EnumListid.Uniques : Descrip = "Words used once"
            Case EnumListid.Keywords2, EnumListid.Pairs : Descrip = "Words used twice"
            Case EnumListid.Keywords3 : Descrip = "Words used three times"
            Case EnumListid.WordPhrase2 : Descrip = "Two-word phrases"
            Case EnumListid.WordPhrase3 : Descrip = "Three-word phrases"
            Case EnumListid.OldTestaments : Descrip = "Old Testament references"
            ' Substring(4) keeps what follows "Nbrs", so Nbrs6 reads "Numbers 6".
            Case EnumListid.Nbrs1, EnumListid.Nbrs6 : Descrip = "Numbers " & Listid.ToString.Substring(4)
            Case Else
                ' A space goes before each capital that follows a lowercase letter or digit, and
                ' underscores become spaces. Everything after the first letter is then lowered:
                ' ProperPeople becomes "Proper people", and List_CR becomes "List cr".
                Descrip = System.Text.RegularExpressions.Regex.Replace(Listid.ToString.Replace("_", " "), "(?<=[a-z0-9])(?=[A-Z])", " ")
                Descrip = Descrip.Substring(0, 1) & Descrip.Substring(1).ToLower
        End Select
        ' The count reads whole-text Manlists entries of the id, so ids computed by other readers
        ' count only what Lists.txt holds for them.
        If Count Then Descrip &= " (" & ManlistDbread(Nothing, {Listid}, EnumSortOrder.Chrono).Length.ToString & ")"
        Return Descrip
    End Function

    ''' <summary>Title of a list id: its description in title case (upper case when Upper).</summary>
    Public Function ListidTitle(Listid As EnumListid, Optional Upper As Boolean = False) As String
        ' ToTitleCase capitalizes each word of the description, so "Proper people" becomes "Proper
        ' People".
        Dim Title As String = Globalization.CultureInfo.InvariantCulture.TextInfo.ToTitleCase(ListidDescrip(Listid))
        Return If(Upper, Title.ToUpper, Title)
    End Function

    Public Function ListidToDescrip(Listids As List(Of EnumListid)) As String
        If Listids Is Nothing Then Return ""
        Return String.Join(", ", Listids.Select(Function(L) ListidDescrip(L)))
    End Function

    ''' <summary>The keyword list ids (computed from word use) among Listids.</summary>
    Public Function ListidFilterKeywords(Listids As List(Of EnumListid)) As List(Of EnumListid)
        Dim Keywords() As EnumListid = {EnumListid.Keywords, EnumListid.Keywords1, EnumListid.Keywords2, EnumListid.Keywords3, EnumListid.Keywords1Heading}
        If Listids Is Nothing Then Return New List(Of EnumListid)
        Return Listids.Where(Function(L) Keywords.Contains(L)).ToList
    End Function

    ''' <summary>List ids an organization uses, by group: Verses, Propers, Keywords, Numbers, Words
    ''' (things: animals, body parts...), Grammar (questions, exclamations...), WordGames (two-word
    ''' lists, phrases), Sections. JBQ and TBQ use the combined Propers and NumbersAll lists. Lists held
    ''' in TextData.Manlists are offered only when the text has entries for them.</summary>
    Public Function ListidsForOrgcodex(Orgcodex As EnumOrgcodex, Verses As Boolean, Propers As Boolean, Keywords As Boolean, Numbers As Boolean, Words As Boolean, Grammar As Boolean, WordGames As Boolean, Sections As Boolean) As List(Of EnumListid)
        Dim Combined As Boolean = Orgcodex = EnumOrgcodex.JBQ OrElse Orgcodex = EnumOrgcodex.TBQ
        Dim Groups As New List(Of EnumListid())
        If Verses Then Groups.Add({EnumListid.Verse, EnumListid.VerseMemorySingle, EnumListid.VerseMemoryMultiple})
        If Propers Then Groups.Add(If(Combined, {EnumListid.Propers}, {EnumListid.ProperPeople, EnumListid.ProperPlaces, EnumListid.ProperGroups}))
        If Keywords Then Groups.Add({EnumListid.Keywords1, EnumListid.Keywords2, EnumListid.Keywords3})
        If Numbers Then Groups.Add(If(Combined, {EnumListid.NumbersAll}, {EnumListid.Cardinals, EnumListid.Ordinals}))
        If Words Then Groups.Add({EnumListid.Animals, EnumListid.BodyParts, EnumListid.Colors, EnumListid.Foods})
        If Grammar Then Groups.Add({EnumListid.Questions, EnumListid.Exclamations, EnumListid.Comparatives, EnumListid.Superlatives, EnumListid.Possessives, EnumListid.Parentheticals, EnumListid.OldTestaments})
        If WordGames Then Groups.Add({EnumListid.Alliterations, EnumListid.BackToBacks, EnumListid.WordPhrase2, EnumListid.WordPhrase3, EnumListid.Anagrams, EnumListid.WordWithinWord, EnumListid.WordsOneLetterDifferent})
        If Sections Then Groups.Add({EnumListid.Sections})
        ' These ids are computed from the text itself and are offered without checking Manlists.
        ' The rest need at least one Manlists entry of one of their member ids.
        Dim Computed() As EnumListid = {EnumListid.Verse, EnumListid.VerseMemorySingle, EnumListid.VerseMemoryMultiple, EnumListid.Keywords1, EnumListid.Keywords2, EnumListid.Keywords3, EnumListid.Anagrams, EnumListid.WordWithinWord, EnumListid.WordsOneLetterDifferent, EnumListid.Sections}
        Dim Result As New List(Of EnumListid)
        For Each Group In Groups
            For Each Listid In Group
                ' Result keeps group order, then the order within each group.
                If Computed.Contains(Listid) OrElse TextData.Manlists.Any(Function(E) ListidMembers(Listid).Contains(E.Listid)) Then Result.Add(Listid)
            Next
        Next
        Return Result
    End Function

    ''' <summary>Fills the list view with one item per list id (text = description, tag = list id
    ''' number) in one column, checking the one of CheckedListid (-1 none). ToggleRow puts first an "All" row tagged "-1".</summary>
    Public Sub ListidSellist(Lsv As ListViewEx, Listids As List(Of EnumListid), CheckedListid As Integer, ToggleRow As Boolean)
        Lsv.Items.Clear() : Lsv.Columns.Clear() : Lsv.Columns.Add("")
        LsvColWidth(Lsv, 0, True)
        ' The "All" row's tag "-1" is negative, so ListidFromLsv skips it even when checked.
        If ToggleRow Then Lsv.Items.Add(New ListViewItem("All") With {.Tag = "-1"})
        For Each Listid In Listids
            ' The tag is the list id's number as text; CheckedListid -1 matches no item, because
            ' every id here is 0 or above.
            Dim Item As New ListViewItem(ListidDescrip(Listid)) With {.Tag = CInt(Listid).ToString, .Checked = CInt(Listid) = CheckedListid}
            Lsv.Items.Add(Item)
        Next
    End Sub

    ''' <summary>The list ids of the checked items (items tagged with a list id number).</summary>
    Public Function ListidFromLsv(Lsv As ListViewEx) As List(Of EnumListid)
        Dim Listids As New List(Of EnumListid)
        For Each Item As ListViewItem In Lsv.CheckedItems
            Dim Nbr As Integer
            ' Items without a tag or with a non-numeric tag are ignored. A number is cast to
            ' EnumListid without checking that it names a member.
            If Item.Tag IsNot Nothing AndAlso Integer.TryParse(Item.Tag.ToString, Nbr) AndAlso Nbr >= 0 Then Listids.Add(CType(Nbr, EnumListid))
        Next
        Return Listids
    End Function

#End Region

#Region "Other readers and descriptions"

    ''' <summary>Commentary.txt rows in Range: "first ref <tab> last ref <tab> level nbr <tab> level
    ''' <tab> hot (1/0) <tab> comment". Outline rows have a level, comment rows none; Overlap also takes
    ''' rows starting before the range that reach into it. Nothing when none.</summary>
    Public Function CommentaryDbread(Range As StructRange, Outline As Boolean, Comments As Boolean, Overlap As Boolean) As Structcommentary()
        Dim Flags() As Boolean = RangeFlags(Range)
        Dim List As New List(Of Structcommentary)
        ' Commentary.txt is reread on every call. Each row needs six tab fields, and Level keeps
        ' its untrimmed text.
        For Each Line In TextLines("Commentary")
            Dim F() As String = Line.Split(ControlChars.Tab)
            Dim C As New Structcommentary With {.RefxLow = DataRefx(F(0)), .RefxHigh = DataRefx(F(1)), .Levelx = CInt(Val(F(2))), .Level = F(3), .Hot = F(4).Trim = "1", .Comment = F(5).Trim}
            ' An unknown last reference resolves to 0, and raising it to RefxLow turns the row
            ' into a single-verse row.
            If C.RefxHigh < C.RefxLow Then C.RefxHigh = C.RefxLow
            ' Without Overlap, a row counts only when its first verse is in Range. With Overlap,
            ' any verse of the row will do.
            Dim InRange As Boolean = Flags(C.RefxLow) OrElse (Overlap AndAlso Enumerable.Range(C.RefxLow, C.RefxHigh - C.RefxLow + 1).Any(Function(R) Flags(R)))
            ' A blank Level marks a comment row, kept when Comments; a row with a level is an
            ' outline row, kept when Outline.
            If InRange AndAlso If(C.Level.Trim = "", Comments, Outline) Then List.Add(C)
        Next
        Return If(List.Count = 0, Nothing, List.ToArray)
    End Function

    ''' <summary>Discussion.txt questions in Range: "ref <tab> question <tab> answer". Nothing when none.</summary>
    Public Function DiscussionDbread(Range As StructRange) As StructDiscussion()
        Dim Flags() As Boolean = RangeFlags(Range)
        Dim List As New List(Of StructDiscussion)
        For Each Line In TextLines("Discussion")
            Dim F() As String = Line.Split(ControlChars.Tab)
            ' The answer field is optional and becomes "" when absent.
            Dim D As New StructDiscussion With {.Refx = DataRefx(F(0)), .Question = F(1).Trim, .Answer = If(F.Length > 2, F(2).Trim, "")}
            If Flags(D.Refx) Then List.Add(D)
        Next
        Return If(List.Count = 0, Nothing, List.ToArray)
    End Function

    ''' <summary>The study questions (SQ database of the organization, table Sq) of the verses in Range
    ''' (Nothing = all), in verse order; none when the database is missing.</summary>
    Public Function SqDbread(Range As StructRange) As StructSq()
        Dim Sqs As New List(Of StructSq)
        Dim File As String = PathProgFiles & "\" & FileWithOrgcode("Sq") & ExtWithDot(EnumExt.datadb)
        ' Returns an empty array, not Nothing, when the database file is absent; this differs from
        ' the commentary and discussion readers.
        If Not IO.File.Exists(File) Then Return Sqs.ToArray
        Dim Flags() As Boolean = RangeFlags(Range)
        Using Cn As System.Data.SQLite.SQLiteConnection = ModSql.SQLiteConn(File)
            If Cn Is Nothing Then Return Sqs.ToArray
            Dim Count As Integer
            Using Rdr As System.Data.SQLite.SQLiteDataReader = ModSql.SQLiteDr(Cn, "SELECT Refx, Question, Answer FROM Sq ORDER BY Refx, SqKey", Count)
                While Rdr.Read
                    Dim Sq As New StructSq With {.Refx = SqlGetValueInt(Rdr, "Refx"), .Question = SqlGetValueStr(Rdr, "Question"), .Answer = SqlGetValueStr(Rdr, "Answer")}
                    ' The bounds test drops questions whose Refx lies outside the loaded text as
                    ' well as those outside Range.
                    If Sq.Refx > 0 AndAlso Sq.Refx < Flags.Length AndAlso Flags(Sq.Refx) Then Sqs.Add(Sq)
                End While
            End Using
        End Using
        Return Sqs.ToArray
    End Function

    Public Function BiblexDescrip(Biblex As EnumBiblex, Full As Boolean) As String
        If Not Full Then Return Biblex.ToString
        Select Case Biblex
            Case EnumBiblex.KJV : Return "King James Version"
            Case EnumBiblex.NIV : Return "New International Version"
            Case Else : Return "Christian Standard Bible"
        End Select
    End Function

    ''' <summary>Division name, e.g. "Experienced" for UPCSR_Experienced; Abbrev gives its first three
    ''' letters in capitals; Full puts the organization's level before it ("Senior Experienced").</summary>
    Public Function DivisionDescrip(Division As EnumDivision, Optional Abbrev As Boolean = False, Optional Full As Boolean = False) As String
        If Division = EnumDivision.None Then Return ""
        Dim Name As String = Division.ToString
        ' The enum name must hold an underscore; a name without one makes Substring throw.
        ' UPCSR_Experienced gives Org "UPCSR" and Name "Experienced".
        Dim Org As String = Name.Substring(0, Name.IndexOf("_"c))
        Name = Name.Substring(Org.Length + 1).Replace("_", " ")
        ' Abbrev takes at most three letters, so "Experienced" gives "EXP".
        If Abbrev Then Return Name.Substring(0, Math.Min(3, Name.Length)).ToUpper
        ' UPCJR and UPCSR become "Junior " and "Senior ". Any other organization prefix is put in
        ' front as written.
        If Full Then Name = If(Org = "UPCJR", "Junior ", If(Org = "UPCSR", "Senior ", Org & " ")) & Name
        Return Name
    End Function

    ''' <summary>The division named in Text (its enum name or its name part, case ignored), else None.</summary>
    Public Function DivisionFromString(Text As String) As EnumDivision
        Dim Division As EnumDivision = EnumDivision.None
        If String.IsNullOrEmpty(Text) Then Return Division
        For Each D As EnumDivision In [Enum].GetValues(GetType(EnumDivision))
            If D <> EnumDivision.None AndAlso (Text.IndexOf(D.ToString, StringComparison.OrdinalIgnoreCase) >= 0 OrElse Text.IndexOf(DivisionDescrip(D), StringComparison.OrdinalIgnoreCase) >= 0) Then
                ' Among matching divisions, the one with the longest name part wins; on equal
                ' lengths the earlier enum member stays. None's "" has length 0, so any match
                ' replaces it.
                If DivisionDescrip(D).Length > DivisionDescrip(Division).Length Then Division = D
            End If
        Next
        Return Division
    End Function

    ''' <summary>Path of a logo image: Folder\[Orgcode ][Division ]FileName, else FileName in the
    ''' organization's data folder; when none exists and Blank, a blank placeholder image.</summary>
    Public Function LogoGetFile(Folder As String, Orgcodex As EnumOrgcodex, Division As EnumDivision, WithOrgcode As Boolean, WithDivision As Boolean, FileName As String, Blank As Boolean) As String
        ' The organization code and division are prefixed only when asked for, and the division
        ' only when not None.
        Dim Name As String = If(WithOrgcode, Orgcodex.ToString & " ", "") & If(WithDivision AndAlso Division <> EnumDivision.None, Division.ToString & " ", "") & FileName
        ' The search tries the folder with the full name, then the plain file name, then the
        ' organization's data folder in the same two forms; the first that exists wins.
        For Each Path In {Folder & "\" & Name, Folder & "\" & FileName, PathProgFiles & "\" & Name, PathProgFiles & "\" & FileName}
            If File.Exists(Path) Then Return Path
        Next
        ' Without Blank, the unfound full-name path in Folder is returned, and the file may not
        ' exist.
        If Not Blank Then Return Folder & "\" & Name
        Dim BlankPath As String = PathAppData & "\Logo blank.png"
        ' The 200 by 50 white placeholder is written once to the app data folder and reused on
        ' later calls.
        If Not File.Exists(BlankPath) Then
            Using Bmp As New Bitmap(200, 50)
                Using G As Graphics = Graphics.FromImage(Bmp)
                    G.Clear(Color.White)
                End Using
                Bmp.Save(BlankPath, Imaging.ImageFormat.Png)
            End Using
        End If
        Return BlankPath
    End Function

#End Region

End Module
