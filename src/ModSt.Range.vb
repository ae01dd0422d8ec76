Imports System.Drawing.Imaging

''' <summary>Study text: references, ranges, parsing and hilited (Rtz) verse text.</summary>
Partial Public Module ModSt

#Region "References"

    ''' <summary>Book of a verse; with ClampFlag a refx out of the text is taken as its first or last verse.</summary>
    Public Function RefxBookx(Refx As Integer, ClampFlag As Boolean) As Integer
        If ClampFlag Then Refx = Math.Max(1, Math.Min(Refx, TextData.Verses.GetUpperBound(0)))
        If Refx < 1 Or Refx > TextData.Verses.GetUpperBound(0) Then Return 0
        Return TextData.Chapters(TextData.Verses(Refx).ChapterKey).BookKey
    End Function

    ''' <summary>Book name in the style (Full, Maxi or Mini).</summary>
    Private Function BookName(Bookx As Integer, RefStyle As EnumRefStyle) As String
        With TextData.Books(Bookx)
            Select Case RefStyle
                Case EnumRefStyle.Maxi : Return .Maxi
                Case EnumRefStyle.Mini : Return .Mini
                Case Else : Return .Full
            End Select
        End With
    End Function

    ''' <summary>
    ''' A verse or verse span as text: Full "James 1:3-5", Maxi/Mini with the short book names,
    ''' ChapterNbr "1", ChapterNbrVerseNbr "1:3-5", VerseNbr "3-5". RefxTo 0 is the single verse.
    ''' </summary>
    Public Function RefxFormat(Refx As Integer, Optional RefxTo As Integer = 0, Optional pRefStyle As EnumRefStyle = EnumRefStyle.Full) As String
        Dim Max As Integer = TextData.Verses.GetUpperBound(0)
        If Refx < 1 Or Refx > Max Then Return ""
        If RefxTo < Refx Or RefxTo > Max Then RefxTo = Refx
        Dim V1 As StructTextData.StructVerse = TextData.Verses(Refx), V2 As StructTextData.StructVerse = TextData.Verses(RefxTo)
        Dim C1 As Integer = TextData.Chapters(V1.ChapterKey).Nbr, C2 As Integer = TextData.Chapters(V2.ChapterKey).Nbr
        Dim B1 As Integer = RefxBookx(Refx, False), B2 As Integer = RefxBookx(RefxTo, False)
        Dim Low As String
        Select Case pRefStyle
            Case EnumRefStyle.ChapterNbr
                Return C1.ToString & If(C2 <> C1 Or B2 <> B1, "-" & C2.ToString, "")
            Case EnumRefStyle.VerseNbr
                Low = V1.Nbr.ToString
            Case EnumRefStyle.ChapterNbrVerseNbr
                Low = C1 & ":" & V1.Nbr
            Case Else
                Low = BookName(B1, pRefStyle) & " " & C1 & ":" & V1.Nbr
        End Select
        If RefxTo = Refx Then Return Low
        If B2 <> B1 And pRefStyle <= EnumRefStyle.Mini Then Return Low & "-" & BookName(B2, pRefStyle) & " " & C2 & ":" & V2.Nbr
        If V2.ChapterKey <> V1.ChapterKey Then Return Low & "-" & C2 & ":" & V2.Nbr
        Return Low & "-" & V2.Nbr
    End Function

    ''' <summary>A chapter or chapter span as text: "James 1-2" (Full/Maxi/Mini), or the chapter numbers "1-2".</summary>
    Public Function ChapterxFormat(Chapterx As Integer, ChapterxTo As Integer, RefStyle As EnumRefStyle) As String
        Dim Max As Integer = TextData.Chapters.GetUpperBound(0)
        If Chapterx < 1 Or Chapterx > Max Then Return ""
        If ChapterxTo < Chapterx Or ChapterxTo > Max Then ChapterxTo = Chapterx
        Dim Ch1 As StructTextData.StructChapter = TextData.Chapters(Chapterx), Ch2 As StructTextData.StructChapter = TextData.Chapters(ChapterxTo)
        Dim Names As Boolean = RefStyle <= EnumRefStyle.Mini
        Dim Text As String = If(Names, BookName(Ch1.BookKey, RefStyle) & " ", "") & Ch1.Nbr
        If ChapterxTo = Chapterx Then Return Text
        If Ch2.BookKey <> Ch1.BookKey And Names Then Return Text & "-" & BookName(Ch2.BookKey, RefStyle) & " " & Ch2.Nbr
        Return Text & "-" & Ch2.Nbr
    End Function

    ''' <summary>Splits "Book 1:3" (or "Book 1") into its book and the numbers after the last space; Bookx 0 when no book matches.</summary>
    Private Function RefSplit(Ref As String, ByRef Numbers As String) As Integer
        Ref = Ref.Trim.Trim("["c, "]"c).Trim
        Dim Space As Integer = Ref.LastIndexOf(" "c)
        If Space < 1 Then Return 0
        Numbers = Ref.Substring(Space + 1)
        Dim Book As String = Ref.Substring(0, Space).Replace(".", "").Trim
        For Bookx As Integer = 1 To TextData.Books.GetUpperBound(0)
            With TextData.Books(Bookx)
                For Each Name As String In {.Full, .Maxi, .Mini}
                    If Name IsNot Nothing AndAlso String.Equals(Name.Replace(".", ""), Book, StringComparison.OrdinalIgnoreCase) Then Return Bookx
                Next
            End With
        Next
        Return 0
    End Function

    ''' <summary>Chapter of a book and chapter number; 0 when there is none.</summary>
    Private Function ChapterFind(Bookx As Integer, Nbr As Integer) As Integer
        For Chapterx As Integer = 1 To TextData.Chapters.GetUpperBound(0)
            If TextData.Chapters(Chapterx).BookKey = Bookx And TextData.Chapters(Chapterx).Nbr = Nbr Then Return Chapterx
        Next
        Return 0
    End Function

    ''' <summary>Verse of a chapter and verse number; 0 when there is none.</summary>
    Private Function VerseFind(Chapterx As Integer, Nbr As Integer) As Integer
        If Chapterx = 0 Then Return 0
        For Refx As Integer = TextData.Chapters(Chapterx).RefxLow To TextData.Chapters(Chapterx).RefxHigh
            If TextData.Verses(Refx).Nbr = Nbr Then Return Refx
        Next
        Return 0
    End Function

    ''' <summary>Refx of a reference such as "James 1:3" (full, maxi or mini book name); 0 when not found.</summary>
    Public Function RefRefx(Ref As String) As Integer
        If String.IsNullOrWhiteSpace(Ref) Then Return 0
        Dim Numbers As String = ""
        Dim Bookx As Integer = RefSplit(Ref, Numbers)
        Dim Parts() As String = Numbers.Split(":"c)
        If Bookx = 0 Or Parts.Length <> 2 Then Return 0
        Return VerseFind(ChapterFind(Bookx, CInt(Val(Parts(0)))), CInt(Val(Parts(1))))
    End Function

    ''' <summary>Chapter of a reference such as "James 1"; 0 when not found.</summary>
    Public Function ChapterChapterx(Ref As String) As Integer
        If String.IsNullOrWhiteSpace(Ref) Then Return 0
        Dim Numbers As String = ""
        Dim Bookx As Integer = RefSplit(Ref, Numbers)
        If Bookx = 0 Or Numbers.Contains(":") Then Return 0
        Return ChapterFind(Bookx, CInt(Val(Numbers)))
    End Function

    ''' <summary>
    ''' Lowest and highest refx of a reference span such as "[James 1:3-5]" or "James 1:3-2:4"; 0 and
    ''' 0 when it is not valid. Refxs gets every refx of the span.
    ''' </summary>
    Public Sub RefHighLow(ByRef Refxs() As Integer, RefRange As String, ByRef RefxLow As Integer, ByRef RefxHigh As Integer)
        RefxLow = 0 : RefxHigh = 0 : Refxs = Nothing
        Dim Parts() As String = RefRange.Trim.Trim("["c, "]"c).Split("-"c, "–"c)
        RefxLow = RefRefx(Parts(0))
        If RefxLow = 0 Then Return
        RefxHigh = RefxLow
        If Parts.Length > 1 Then
            Dim High As String = Parts(1).Trim
            Dim Head As String = Parts(0).Substring(0, Parts(0).Trim.LastIndexOf(" "c) + 1)
            If Not High.Contains(" ") Then
                ' "5" is a verse of the same chapter, "2:4" a verse of the same book.
                If High.Contains(":") Then High = Head & High Else High = Head & TextData.Chapters(TextData.Verses(RefxLow).ChapterKey).Nbr & ":" & High
            End If
            RefxHigh = RefRefx(High)
            If RefxHigh < RefxLow Then RefxLow = 0 : RefxHigh = 0 : Return
        End If
        Refxs = RefxsInit(RefxLow, RefxHigh)
    End Sub

    ''' <summary>The refxs from RefxLow through RefxHigh (RefxHigh 0: RefxLow alone).</summary>
    Public Function RefxsInit(RefxLow As Integer, Optional RefxHigh As Integer = 0) As Integer()
        If RefxHigh < RefxLow Then RefxHigh = RefxLow
        Return Enumerable.Range(RefxLow, RefxHigh - RefxLow + 1).ToArray
    End Function

    ''' <summary>A reference for a list: the book name is dropped when the text has one book.</summary>
    Public Function RefEdit(Ref As String) As String
        Dim Numbers As String = ""
        If TextData.Books.GetUpperBound(0) = 1 AndAlso RefSplit(Ref, Numbers) > 0 Then Return Numbers
        Return Ref
    End Function

    ''' <summary>Number (1-based) of the memory verse that holds the refx; 0 when none does.</summary>
    Public Function RefxPrimaryx(Refx As Integer) As Integer
        If TextData.Memorys Is Nothing Then Return 0
        For Index As Integer = 0 To TextData.Memorys.GetUpperBound(0)
            If Refx >= TextData.Memorys(Index).RefxLow And Refx <= TextData.Memorys(Index).RefxHigh Then Return Index + 1
        Next
        Return 0
    End Function

    ''' <summary>
    ''' Refxs as text, e.g. "James 1:1-5, 8, 2:3". CompressFlag joins consecutive refxs into spans;
    ''' CountFlag adds the verse count.
    ''' </summary>
    Public Function RefxsDescrip(Refxs As IEnumerable(Of Integer), RefStyle As EnumRefStyle, CountFlag As Boolean, CompressFlag As Boolean) As String
        If Refxs Is Nothing Then Return ""
        Dim List As List(Of Integer) = Refxs.ToList
        Dim Text As String = "", Prev As Integer = 0, I As Integer = 0
        While I < List.Count
            Dim J As Integer = I
            While CompressFlag AndAlso J + 1 < List.Count AndAlso List(J + 1) = List(J) + 1
                J += 1
            End While
            Dim Style As EnumRefStyle = RefStyle
            If Prev > 0 And RefStyle <= EnumRefStyle.Mini Then
                If TextData.Verses(Prev).ChapterKey = TextData.Verses(List(I)).ChapterKey Then
                    Style = EnumRefStyle.VerseNbr
                ElseIf RefxBookx(Prev, False) = RefxBookx(List(I), False) Then
                    Style = EnumRefStyle.ChapterNbrVerseNbr
                End If
            End If
            Text &= If(Text = "", "", ", ") & RefxFormat(List(I), List(J), Style)
            Prev = List(J)
            I = J + 1
        End While
        If CountFlag Then Text &= " (" & List.Count & If(List.Count = 1, " verse)", " verses)")
        Return Text
    End Function

    ''' <summary>True when a section begins at the word (Wpos 0 or 1: the verse start); AnyWposFlag: anywhere in the verse.</summary>
    Public Function RefxStartsSection(Refx As Integer, Wpos As Integer, AnyWposFlag As Boolean) As Boolean
        If TextData.Sections Is Nothing Then Return False
        For Sectionx As Integer = 1 To TextData.Sections.GetUpperBound(0)
            With TextData.Sections(Sectionx)
                If .RefxLow = Refx AndAlso (AnyWposFlag OrElse .Offset = Math.Max(Wpos - 1, 0)) Then Return True
            End With
        Next
        Return False
    End Function

    ''' <summary>"(beg)" or "(end)" when a location of the verse starts at its first or ends at its last word; "" otherwise.</summary>
    Public Function WposBeginOrEndRefx(Refx As Integer, Locations() As StructLocation) As String
        If Locations Is Nothing Then Return ""
        For Each Location As StructLocation In Locations
            If Location.Refx = Refx Then
                If Location.Wpos <= 1 Then Return "(beg)"
                If Location.Wpos + Math.Max(Location.Wlen, 1) - 1 >= TextData.Verses(Refx).Words Then Return "(end)"
            End If
        Next
        Return ""
    End Function

#End Region

#Region "Ranges"

    ''' <summary>Chapters of a range in order (Chapters type: its "3,4" list of chapterxs).</summary>
    Public Function RangeChapterxs(Range As StructRange) As Integer()
        If Range.Type = EnumRangeType.Chapters Then
            Return (From Part In If(Range.Chapters, "").Split(","c) Let C = CInt(Val(Part))
                    Where C >= 1 And C <= TextData.Chapters.GetUpperBound(0) Select C).Distinct.ToArray
        End If
        Dim Refxs() As Integer = RangeRefxs(Range)
        If Refxs Is Nothing Then Return New Integer() {}
        Return (From R In Refxs Select TextData.Verses(R).ChapterKey).Distinct.ToArray
    End Function

    ''' <summary>Highest chapter of a range; 0 when it has none.</summary>
    Public Function RangeChaptersMax(Range As StructRange) As Integer
        Dim Chapterxs() As Integer = RangeChapterxs(Range)
        Return If(Chapterxs.Length = 0, 0, Chapterxs.Max)
    End Function

    ''' <summary>
    ''' The refxs of a range by its type (chapters, breakdown, custom span, listed refxs), with
    ''' FilterFlag only those its FilterSelect lets through. Nothing when there are none.
    ''' </summary>
    Public Function RangeRefxs(Range As StructRange, Optional FilterFlag As Boolean = False) As Integer()
        Dim Max As Integer = TextData.Verses.GetUpperBound(0)
        Dim Refxs As IEnumerable(Of Integer) = {}
        Select Case Range.Type
            Case EnumRangeType.Chapters
                Refxs = RangeChapterxs(Range).SelectMany(Function(C) RefxsInit(TextData.Chapters(C).RefxLow, TextData.Chapters(C).RefxHigh))
            Case EnumRangeType.Breakdown
                If Range.Breakdownx >= 0 And Range.Breakdownx <= TextData.Breakdowns.GetUpperBound(0) Then
                    If TextData.Breakdowns(Range.Breakdownx).Refxs IsNot Nothing Then Refxs = TextData.Breakdowns(Range.Breakdownx).Refxs
                End If
            Case EnumRangeType.Custom
                Dim Low As Integer = Math.Max(1, Math.Min(Range.CustomRefxLow, Range.CustomRefxHigh))
                Dim High As Integer = Math.Min(Max, Math.Max(Range.CustomRefxLow, Range.CustomRefxHigh))
                If Low <= High Then Refxs = RefxsInit(Low, High)
            Case EnumRangeType.Refxs
                If Range.Refxs IsNot Nothing Then Refxs = Range.Refxs
        End Select
        Dim Result() As Integer = Refxs.Where(Function(R) R >= 1 And R <= Max AndAlso (Not FilterFlag OrElse RangeFilterSelectValid(Range.FilterSelect, R, False))).ToArray
        Return If(Result.Length = 0, Nothing, Result)
    End Function

    ''' <summary>Lowest and highest refx of a range (0 and 0 when empty).</summary>
    Public Sub RangeRefxLowHigh(Range As StructRange, ByRef RefxLow As Integer, ByRef RefxHigh As Integer)
        Dim Refxs() As Integer = RangeRefxs(Range)
        RefxLow = If(Refxs Is Nothing, 0, Refxs.Min)
        RefxHigh = If(Refxs Is Nothing, 0, Refxs.Max)
    End Sub

    ''' <summary>True when the verse is in the range (ChapterFlag: its chapter is); FilterFlag also applies the range's filter.</summary>
    Public Function RangeRefxIn(Range As StructRange, Refx As Integer, FilterFlag As Boolean, ChapterFlag As Boolean) As Boolean
        If Refx < 1 Or Refx > TextData.Verses.GetUpperBound(0) Then Return False
        If FilterFlag AndAlso Not RangeFilterSelectValid(Range.FilterSelect, Refx, False) Then Return False
        If ChapterFlag Then Return RangeChapterxs(Range).Contains(TextData.Verses(Refx).ChapterKey)
        Select Case Range.Type
            Case EnumRangeType.Chapters
                Return RangeChapterxs(Range).Contains(TextData.Verses(Refx).ChapterKey)
            Case EnumRangeType.Custom
                Return Refx >= Math.Min(Range.CustomRefxLow, Range.CustomRefxHigh) And Refx <= Math.Max(Range.CustomRefxLow, Range.CustomRefxHigh)
            Case Else
                Dim Refxs() As Integer = RangeRefxs(Range)
                Return Refxs IsNot Nothing AndAlso Refxs.Contains(Refx)
        End Select
    End Function

    ''' <summary>True when the verse passes the filter (AllVerses: any; Memory: memory verses; MemoryAny: any memory type). InvertFlag turns the answer round.</summary>
    Public Function RangeFilterSelectValid(FilterSelect As EnumRangeFilterSelect, Refx As Integer, InvertFlag As Boolean) As Boolean
        Dim Memory As EnumRangeFilter = TextData.Verses(Refx)._Memory
        Dim Valid As Boolean
        Select Case FilterSelect
            Case EnumRangeFilterSelect.Memory : Valid = Memory = EnumRangeFilter.Memory Or Memory = EnumRangeFilter.ConsecStart
            Case EnumRangeFilterSelect.MemoryAny : Valid = Memory <> EnumRangeFilter.None
            Case Else : Valid = True
        End Select
        Return Valid Xor InvertFlag
    End Function

    ''' <summary>Name of a range filter as the organization calls its memory verses.</summary>
    Public Function RangeFilterSelectDescrip(Orgcodex As EnumOrgcodex, FilterSelect As EnumRangeFilterSelect) As String
        Dim Name As String
        Select Case Orgcodex
            Case EnumOrgcodex.AG : Name = "Primary Verses"
            Case EnumOrgcodex.AACS : Name = "PQA Memory Verses"
            Case EnumOrgcodex.MACSA, EnumOrgcodex.OVBQ : Name = "FTVs"
            Case EnumOrgcodex.CMA : Name = "Club 150 Verses"
            Case Else : Name = "Memory Verses"
        End Select
        Select Case FilterSelect
            Case EnumRangeFilterSelect.Memory : Return Name
            Case EnumRangeFilterSelect.MemoryAny : Return If(Orgcodex = EnumOrgcodex.CMA, "Club 150 & Club 300 Verses", "All " & Name)
            Case Else : Return "All Verses"
        End Select
    End Function

    ''' <summary>
    ''' A range as text: its chapters, breakdown, custom span or verses; CountFlag adds the verse
    ''' count and FilterFlag the filter ("James 1-2 / Memory Verses").
    ''' </summary>
    Public Function RangeDescrip(Range As StructRange, RefStyle As EnumRefStyle, CountFlag As Boolean, FilterFlag As Boolean) As String
        Dim Text As String = ""
        Select Case Range.Type
            Case EnumRangeType.Chapters
                Dim Chapterxs() As Integer = RangeChapterxs(Range)
                Dim I As Integer = 0
                While I < Chapterxs.Length
                    Dim J As Integer = I
                    While J + 1 < Chapterxs.Length AndAlso Chapterxs(J + 1) = Chapterxs(J) + 1
                        J += 1
                    End While
                    Text &= If(Text = "", "", ", ") & ChapterxFormat(Chapterxs(I), Chapterxs(J), RefStyle)
                    I = J + 1
                End While
            Case EnumRangeType.Breakdown
                If Range.Breakdownx >= 0 And Range.Breakdownx <= TextData.Breakdowns.GetUpperBound(0) Then Text = TextData.Breakdowns(Range.Breakdownx).Description
            Case EnumRangeType.Custom
                Text = RefxFormat(Math.Min(Range.CustomRefxLow, Range.CustomRefxHigh), Math.Max(Range.CustomRefxLow, Range.CustomRefxHigh), RefStyle)
            Case EnumRangeType.Refxs
                Text = RefxsDescrip(Range.Refxs, RefStyle, False, True)
        End Select
        If CountFlag Then
            Dim Refxs() As Integer = RangeRefxs(Range, True)
            Dim Count As Integer = If(Refxs Is Nothing, 0, Refxs.Length)
            Text &= " (" & Count & If(Count = 1, " verse)", " verses)")
        End If
        If FilterFlag And Range.FilterSelect <> EnumRangeFilterSelect.AllVerses Then Text &= " / " & RangeFilterSelectDescrip(ModInfo.Orgcodex, Range.FilterSelect)
        Return Text
    End Function

    ''' <summary>The range file of a type: PathAppData\&lt;Orgcode&gt; Range &lt;Type&gt;.txt.</summary>
    Private Function RangeFile(FileType As EnumSettingsRangeFileType) As String
        Return PathAppData & "\" & ModInfo.Orgcode & " Range " & FileType.ToString & ".txt"
    End Function

    ''' <summary>The range as a settings group (Type, Chapters, Breakdownx, CustomRefxLow/High, Refxs, FilterSelect).</summary>
    Private Function RangeSettings(Range As StructRange) As StructSetting(,)
        Dim Values() As String = {CInt(Range.Type).ToString, Range.Chapters, Range.Breakdownx.ToString, Range.CustomRefxLow.ToString,
            Range.CustomRefxHigh.ToString, If(Range.Refxs Is Nothing, "", String.Join(",", Range.Refxs)), CInt(Range.FilterSelect).ToString}
        Dim Names() As String = {"Type", "Chapters", "Breakdownx", "CustomRefxLow", "CustomRefxHigh", "Refxs", "FilterSelect"}
        Dim Settings(0, Names.Length - 1) As StructSetting
        For Index As Integer = 0 To Names.Length - 1
            Settings(0, Index).Name = Names(Index)
            Settings(0, Index).Value = Values(Index)
        Next
        Return Settings
    End Function

    ''' <summary>The saved range of the type; the first chapter when none is saved or it no longer fits the text.</summary>
    Public Function RangeFromSettings(FileType As EnumSettingsRangeFileType) As StructRange
        Dim Settings(,) As StructSetting = RangeSettings(New StructRange With {.Chapters = "1"})
        SettingsRead(0, RangeFile(FileType), Settings)
        Dim Range As New StructRange With {
            .Type = CType(Settings(0, 0).Int, EnumRangeType), .Chapters = Settings(0, 1).Value, .Breakdownx = Settings(0, 2).Int,
            .CustomRefxLow = Settings(0, 3).Int, .CustomRefxHigh = Settings(0, 4).Int, .FilterSelect = CType(Settings(0, 6).Int, EnumRangeFilterSelect),
            .Refxs = (From Part In Settings(0, 5).Value.Split(","c) Where Part <> "" Select CInt(Val(Part))).ToArray}
        If RangeRefxs(Range) Is Nothing Then Range = New StructRange With {.Type = EnumRangeType.Chapters, .Chapters = "1"}
        Return Range
    End Function

    ''' <summary>Saves the range so RangeFromSettings gives it back.</summary>
    Friend Sub RangeToSettings(FileType As EnumSettingsRangeFileType, Range As StructRange)
        SettingsSave(0, RangeFile(FileType), RangeSettings(Range))
    End Sub

#End Region

#Region "Parsing"

    Private Const BarHighOff As String = "├BarHighOFF┤", BoxOff As String = "├BoxOFF┤"

    ''' <summary>
    ''' Words of a text (ParseGeneric: element 0 unused, words from 1). LookupFlag sets WordxKey and
    ''' Common; without StrictFlag "*" and "_" (the blank and joiner marks) count as word characters.
    ''' JumpBeg above 0 returns the words through JumpBeg in FrontVerbiage.
    ''' </summary>
    Public Function ParseText(Text As String, LookupFlag As Boolean, JumpBeg As Integer, StrictFlag As Boolean, ByRef FrontVerbiage As String) As ModCommon.StructParse()
        Dim Parses() As ModCommon.StructParse = ParseGeneric(Text, 0, LookupFlag, If(StrictFlag, "", "*_"))
        If LookupFlag Then
            For Wpos As Integer = 1 To Parses.GetUpperBound(0)
                Parses(Wpos).WordxKey = WordWordx(Parses(Wpos).Word.ToUpper)
            Next
        End If
        If JumpBeg > 0 Then FrontVerbiage = ParsesJoin(Parses, 1, JumpBeg, True, False)
        Return Parses
    End Function

    ''' <summary>Words WposLow..WposHigh of a text (0: from the first, through the last), joined as ParsesJoin does.</summary>
    Public Function ParseWords(Text As String, WposLow As Integer, WposHigh As Integer, InnerOnly As Boolean, WordsOnly As Boolean) As String
        Return ParsesJoin(ParseGeneric(Text), WposLow, If(WposHigh <= 0, -1, WposHigh), InnerOnly, WordsOnly)
    End Function

    ''' <summary>Length of the punctuation before the first letter of a word ("“Behold" gives 1).</summary>
    Public Function FitbGetPrefixLength(Word As String) As Integer
        Dim Length As Integer = 0
        While Length < Word.Length AndAlso Not Char.IsLetterOrDigit(Word(Length))
            Length += 1
        End While
        Return If(Length = Word.Length, 0, Length)
    End Function

    ''' <summary>
    ''' The words around a verse word that fit in Width pixels of the font; Offset returns how many
    ''' words were cut from the start. DiamondFlag puts "◆" before the word; EllipsisFlag marks cut ends.
    ''' </summary>
    Public Function ContextOfWord(Location As StructLocation, Width As Integer, DiamondFlag As Boolean, EllipsisFlag As Boolean, ByRef Offset As Integer, FontName As String, FontSize As Single) As String
        Dim Parses() As ModCommon.StructParse = ParseGeneric(TextData.Verses(Location.Refx).Text)
        Dim Max As Integer = Parses.GetUpperBound(0)
        Offset = 0
        If Max = 0 Then Return ""
        Dim Wpos As Integer = Math.Max(1, Math.Min(Location.Wpos, Max))
        If DiamondFlag Then Parses(Wpos).Bef &= "◆"
        Dim Low As Integer = Wpos, High As Integer = Wpos, Left As Boolean = True, Grown As Boolean = True
        Using ContextFont As New Font(FontName, FontSize)
            ' Grows a word at a time on alternate sides while the text fits.
            While Grown
                Grown = False
                For Side As Integer = 0 To 1
                    Dim NewLow As Integer = If(Left, Low - 1, Low), NewHigh As Integer = If(Left, High, High + 1)
                    Left = Not Left
                    If NewLow < 1 Or NewHigh > Max OrElse MeasureWidth(ParsesJoin(Parses, NewLow, NewHigh, False, False).Trim, ContextFont) > Width Then Continue For
                    Low = NewLow : High = NewHigh : Grown = True
                Next
            End While
        End Using
        Offset = Low - 1
        Dim Text As String = ParsesJoin(Parses, Low, High, False, False).Trim
        If EllipsisFlag Then Text = If(Low > 1, "… ", "") & Text & If(High < Max, " …", "")
        Return Text
    End Function

#End Region

#Region "Hilite"

    ''' <summary>Bar style of a keyword level (1 once, 2 twice, 3 thrice used, more: thick).</summary>
    Private Function HiliteBarStyle(Level As Integer) As EnumBarStyle
        Select Case Level
            Case 1 : Return EnumBarStyle.Once
            Case 2 : Return EnumBarStyle.Twice
            Case 3 : Return EnumBarStyle.Thrice
            Case Else : Return EnumBarStyle.Thick
        End Select
    End Function

    ''' <summary>
    ''' The Rtz that turns a hilite style on for a word of the keyword level (1 or 2). Font styles
    ''' use the font and size given (size -1: the current size).
    ''' </summary>
    Public Function HiliteStyleOn(HiliteMode As StructHiliteMode, Style As EnumHiliteStyle, Level As Integer, Optional Fontx As Integer = 0, Optional FontSize As Single = -1) As String
        Select Case Style
            Case EnumHiliteStyle.KeywordsBar
                Return RtzBarHighONx(HiliteBarStyle(Level), RtzKeywordColorx(Level, HiliteMode.ColorFlag), False)
            Case EnumHiliteStyle.KeywordsColors
                Return RtzColorx(RtzKeywordColorx(Level, True), True)
            Case EnumHiliteStyle.KeywordsRoundBW
                Return RtzBoxONx(EnumBoxStyle.Round, EnumSettingsColors.Black, If(Level >= 2, EnumSettingsColors.LightGray, EnumSettingsColors.White), EnumSettingsColors.Black, False)
            Case EnumHiliteStyle.KeywordsRoundInverse
                Return RtzBoxONx(EnumBoxStyle.Round, EnumSettingsColors.None, If(Level >= 2, EnumSettingsColors.Used2, EnumSettingsColors.Black), EnumSettingsColors.White, False)
            Case EnumHiliteStyle.ShadeBlackWithWhiteRound
                Return RtzBoxONx(EnumBoxStyle.Round, EnumSettingsColors.None, EnumSettingsColors.Black, EnumSettingsColors.White, False)
            Case EnumHiliteStyle.ConcordanceDotBlack
                Return RtzBarHighONx(EnumBarStyle.Dots, EnumSettingsColors.Black, False)
            Case EnumHiliteStyle.Bold, EnumHiliteStyle.ConcordanceBold
                Return RtzFontx(CType(Fontx, EnumSettingsFonts), FontSize, -1, 0, 0)
            Case EnumHiliteStyle.Italic
                Return RtzFontx(CType(Fontx, EnumSettingsFonts), FontSize, 0, -1, 0)
            Case EnumHiliteStyle.BoldItalic, EnumHiliteStyle.ConcordanceBoldItalic
                Return RtzFontx(CType(Fontx, EnumSettingsFonts), FontSize, -1, -1, 0)
            Case EnumHiliteStyle.BoldItalicUnderline
                Return RtzFontx(CType(Fontx, EnumSettingsFonts), FontSize, -1, -1, -1)
        End Select
        Return ""
    End Function

    ''' <summary>The Rtz that ends a hilite style; font styles go back to the base font.</summary>
    Private Function HiliteStyleOff(HiliteMode As StructHiliteMode, Style As EnumHiliteStyle, BaseFont As String, BaseColor As String) As String
        Select Case Style
            Case EnumHiliteStyle.KeywordsBar, EnumHiliteStyle.ConcordanceDotBlack : Return BarHighOff
            Case EnumHiliteStyle.KeywordsRoundBW, EnumHiliteStyle.KeywordsRoundInverse, EnumHiliteStyle.ShadeBlackWithWhiteRound : Return BoxOff
            Case EnumHiliteStyle.KeywordsColors : Return BaseColor
            Case EnumHiliteStyle.None : Return ""
            Case Else : Return BaseFont
        End Select
    End Function

    ''' <summary>
    ''' A text as Rtz with the hilite mode: keywords of the mode's verses (levels up to
    ''' KeywordOccursHiliteLimit, 0: 2) in its style, the Hilites (word positions of the text)
    ''' in theirs, the words before the jump in bold with "/" (JumpFlag) or from the jump ending
    ''' (JumpEndingFlag), people and places in their colours, fill-in-the-blank words as blanks
    ''' (Fitb: the hilited keywords; OnceUsedWordFitbFlag: once used words), and the whole text
    ''' bold/italic/underlined. HilitesOnlyFlag skips keywords. Htags are put before their words;
    ''' Hlvl returns the keyword levels hilited (bit per level). InsertFormatting goes before and
    ''' InsertAfter after the text.
    ''' </summary>
    Public Function HiliteFormat(Text As String, HiliteMode As StructHiliteMode, Optional ByRef Hilites() As StructHilite = Nothing,
                                 Optional HilitesOnlyFlag As Boolean = False, Optional ByRef Htags() As StructHtag = Nothing, Optional ByRef Hlvl As Long = 0,
                                 Optional Fontx As Integer = 0, Optional HoldFontSize As Single = -1, Optional InsertAfter As String = "") As String
        Dim Mode As StructHiliteMode = HiliteMode
        Dim Parses() As ModCommon.StructParse = ParseGeneric(Text)
        Dim Refx As Integer = If(Mode.Refxs IsNot Nothing AndAlso Mode.Refxs.Length > 0, Mode.Refxs(0), 0)
        If Refx > TextData.Verses.GetUpperBound(0) Then Refx = 0
        Dim FontE As EnumSettingsFonts = CType(Fontx, EnumSettingsFonts)
        Dim BoldFont As String = RtzFontx(FontE, HoldFontSize, -1, If(Mode.ItalicEverything, -1, 0), If(Mode.UnderlineEverything, -1, 0))
        Dim BaseFont As String = RtzFontx(FontE, HoldFontSize, If(Mode.BoldEverything, -1, 0), If(Mode.ItalicEverything, -1, 0), If(Mode.UnderlineEverything, -1, 0))
        Dim BaseColor As String = RtzColorx(If(Mode.BaseColorx = EnumSettingsColors.None, EnumSettingsColors.Used0, Mode.BaseColorx), Mode.ColorFlag)
        Dim JumpBeg As Integer = If(Refx > 0 And Mode.JumpFlag, TextData.Verses(Refx).JumpBeg, 0)
        Dim JumpEnd As Integer = If(Refx > 0 And Mode.JumpEndingFlag, TextData.Verses(Refx).JumpEnd, 0)
        ' Without a limit, once and twice used words (the legends' single and double underlines).
        Dim Limit As Integer = If(Mode.KeywordOccursHiliteLimit > 0, Mode.KeywordOccursHiliteLimit, 2)
        Dim Result As New System.Text.StringBuilder(BaseFont & BaseColor & Mode.InsertFormatting)
        Hlvl = 0
        For I As Integer = 1 To Parses.GetUpperBound(0)
            Dim Wpos As Integer = I + Mode.Offset
            Dim Word As String = Parses(I).Word, Aft As String = Parses(I).Aft
            Dim Wordx As Integer = WordWordx(Word.ToUpper)
            Dim Keyword As Integer = If(Wordx > 0, TextData.Wordxs(Wordx).Keyword, 0)
            Dim Style As EnumHiliteStyle = EnumHiliteStyle.None, Level As Integer = 0, Bold As Boolean = False
            If Mode.Mode = EnumHiliteMode.Keywords And Not HilitesOnlyFlag And Keyword > 0 And Keyword <= Limit Then
                Style = Mode.Style : Level = Keyword : Bold = Mode.BoldAlsoKeywords
            End If
            If Hilites IsNot Nothing Then
                For Each Hilite As StructHilite In Hilites
                    If I >= Hilite.Location.Wpos And I < Hilite.Location.Wpos + Math.Max(Hilite.Location.Wlen, 1) Then Style = Hilite.Style : Level = Math.Max(Level, 1) : Bold = Bold Or Hilite.Bold
                Next
            End If
            If Htags IsNot Nothing Then
                For Each Htag As StructHtag In Htags
                    If Htag.Wpos = I Then Result.Append(Htag.Tag)
                Next
            End If
            Result.Append(Parses(I).Bef)
            If JumpEnd > 0 And Wpos = JumpEnd Then Result.Append("/")
            Bold = Bold Or (Wpos <= JumpBeg) Or (JumpEnd > 0 And Wpos >= JumpEnd)
            If Level > 0 Then Hlvl = Hlvl Or (1L << Math.Min(Level, 62))
            Dim Blank As Boolean = (Mode.Fitb And Level > 0) Or (Mode.OnceUsedWordFitbFlag And Keyword = 1)
            Dim Color As EnumSettingsColors = EnumSettingsColors.None
            If Mode.PeoplePlacesFlag And Refx > 0 And TextData.Manlists IsNot Nothing Then
                For Each Entry As StructEntry In TextData.Manlists
                    If Entry.Locations Is Nothing OrElse Entry.Locations.Length = 0 Then Continue For
                    With Entry.Locations(0)
                        If .Refx = Refx And Wpos >= .Wpos And Wpos < .Wpos + Math.Max(.Wlen, 1) Then
                            If Entry.Listid = EnumListid.ProperPeople Then Color = EnumSettingsColors.FENVAVO_People
                            If Entry.Listid = EnumListid.ProperPlaces Then Color = EnumSettingsColors.FENVAVO_Places
                        End If
                    End With
                Next
            End If
            If Bold Then Result.Append(BoldFont)
            If Color <> EnumSettingsColors.None Then Result.Append(RtzColorx(Color, Mode.ColorFlag))
            If Blank Then
                ' A blank: the word in white over a bar, so it keeps its width.
                Result.Append(RtzBarHighONx(HiliteBarStyle(Math.Max(Level, 1)), EnumSettingsColors.Black, False) & RtzColorx(EnumSettingsColors.White, True) & Word & BaseColor & BarHighOff)
            ElseIf Style <> EnumHiliteStyle.None Then
                Result.Append(HiliteStyleOn(Mode, Style, Level, Fontx, HoldFontSize) & Word & HiliteStyleOff(Mode, Style, If(Bold, BoldFont, BaseFont), BaseColor))
            Else
                Result.Append(Word)
            End If
            If Color <> EnumSettingsColors.None Then Result.Append(BaseColor)
            If Bold Then Result.Append(BaseFont)
            If Wpos = JumpBeg And I < Parses.GetUpperBound(0) Then Aft = Aft.TrimEnd & "/ "
            If I = Parses.GetUpperBound(0) Then
                Result.Append(InsertAfter & If(Mode.RemoveLastSpace, Aft.TrimEnd, Aft))
            Else
                Result.Append(Aft)
            End If
        Next
        If Parses.GetUpperBound(0) = 0 Then Result.Append(Parses(0).Aft & InsertAfter)
        ' RtzFontx makes its font the PrintFont: the text ends in the base font, so PrintFont is that.
        RtzFontx(FontE, HoldFontSize, If(Mode.BoldEverything, -1, 0), If(Mode.ItalicEverything, -1, 0), If(Mode.UnderlineEverything, -1, 0))
        Return Result.ToString
    End Function

#End Region

#Region "Memory verses and study questions"

    ''' <summary>Memory segments ("seg=seg") for RtzParse: each segment on its own line, starting with the delimiter.</summary>
    Public Function MemorySegsFormatForParsing(Segs As String, Delim As String) As String
        Return String.Join(vbLf, From Seg In If(Segs, "").Split({Delim}, StringSplitOptions.RemoveEmptyEntries) Where Seg.Trim <> "" Select Delim & Seg.Trim)
    End Function

    ''' <summary>The prompt line of a memory verse: its heading (or reference) and prompt.</summary>
    Public Function MemoryVersePromptFormat(Memory As StructTextData.StructMemory) As String
        Dim Head As String = If(String.IsNullOrEmpty(Memory.Heading), RefxFormat(Memory.RefxLow, Memory.RefxHigh, EnumRefStyle.Full), Memory.Heading)
        Return If(String.IsNullOrEmpty(Memory.Prompt), Head, Head & " — " & Memory.Prompt)
    End Function

    ''' <summary>
    ''' Study question answer lines as Rtz: each "=" segment (or with BulletAllFlag each line) gets
    ''' the bullet at XBullet and its text at XText; other lines go to XText + Indent. CondenseFlag
    ''' puts the segments on one line joined with ", "; SkipEmptyFlag drops empty segments; BoldFlag
    ''' prints the text bold. The text is hilited with the mode in the font and size given.
    ''' </summary>
    Public Function SqFormat(Text As String, HiliteMode As StructHiliteMode, Bullet As EnumSqBullet, X As Integer, XBullet As Integer, XText As Integer,
                             Indent As Integer, Fontx As Integer, FontSize As Single, BulletAllFlag As Boolean, BoldFlag As Boolean,
                             Optional SkipEmptyFlag As Boolean = False, Optional CondenseFlag As Boolean = False) As String
        ' Segments as (bulleted, text); markup before a line's first "=" stays with that segment.
        Dim Segs As New List(Of KeyValuePair(Of Boolean, String))
        For Each Line As String In If(Text, "").Split(CChar(vbLf))
            Dim Parts() As String = Line.Split("="c)
            Dim Lead As Boolean = Parts.Length > 1 AndAlso RtzVisible(Parts(0)) = ""
            If Not Lead Then Segs.Add(New KeyValuePair(Of Boolean, String)(BulletAllFlag, Parts(0)))
            For Index As Integer = 1 To Parts.Length - 1
                Segs.Add(New KeyValuePair(Of Boolean, String)(True, If(Index = 1 And Lead, Parts(0), "") & Parts(Index)))
            Next
        Next
        If SkipEmptyFlag Then Segs.RemoveAll(Function(Seg) RtzVisible(Seg.Value) = "")
        If CondenseFlag Then Segs = New List(Of KeyValuePair(Of Boolean, String)) From {New KeyValuePair(Of Boolean, String)(True, String.Join(", ", From Seg In Segs Select Seg.Value.Trim))}
        HiliteMode.BoldEverything = HiliteMode.BoldEverything Or BoldFlag
        Dim Lines As New List(Of String)
        For Each Seg As KeyValuePair(Of Boolean, String) In Segs
            Dim Place As String = If(Seg.Key, "├X" & XBullet & "┤" & If(Bullet = EnumSqBullet.Arrow, "→", "") & "├X" & XText & "┤", "├X" & (XText + Indent) & "┤")
            Lines.Add("├X" & X & "┤" & Place & HiliteFormat(Seg.Value.Trim, HiliteMode, Nothing, False, Nothing, 0, Fontx, FontSize, ""))
        Next
        Return String.Join(vbLf, Lines)
    End Function

    ''' <summary>The visible text of Rtz (its codes left out), trimmed.</summary>
    Private Function RtzVisible(Rtz As String) As String
        Return System.Text.RegularExpressions.Regex.Replace(Rtz, "├[^┤]*┤", "").Trim
    End Function

#End Region

#Region "Images"

    ''' <summary>
    ''' The memory marker of a verse as Rtz (a memory dot of its memory type in the font size, in
    ''' the heading colour with ColorFlag); in RTF, where no dot can be drawn, a symbol. "" for other verses.
    ''' </summary>
    Public Function RangeFilterImageRtzFromRefx(Orgcodex As EnumOrgcodex, Refx As Integer, ColorFlag As Boolean, FontSize As Integer, RtfFlag As Boolean) As String
        If Refx < 1 Or Refx > TextData.Verses.GetUpperBound(0) Then Return ""
        Dim Memory As EnumRangeFilter = TextData.Verses(Refx)._Memory
        If Memory = EnumRangeFilter.None Then Return ""
        Dim Color As EnumSettingsColors = If(ColorFlag, EnumSettingsColors.TextHeadings, EnumSettingsColors.Black)
        If RtfFlag Then Return RtzColorx(Color, ColorFlag) & If(Memory = EnumRangeFilter.Club300, "■", "●") & RtzColorx(EnumSettingsColors.Used0, False) & " "
        Return "├ZMemoryDot§" & CInt(Memory) & "~" & FontSize & "~" & CInt(Color) & "~~┤"
    End Function

    ''' <summary>
    ''' Draws a memory dot at Location, Width wide (Height 0: round): filled for memory verses, a
    ''' square for Club 300, a ring for consecutive ones, with Text (a verse number) inside.
    ''' </summary>
    Public Sub MemoryDotDrawImage(g As Graphics, Location As Point, Width As Integer, Height As Integer, MemoryType As EnumRangeFilter, Text As String, Color As Color)
        If MemoryType = EnumRangeFilter.None Or Width <= 0 Then Return
        Dim Rect As New Rectangle(Location, New Size(Width, If(Height > 0, Height, Width)))
        Dim Filled As Boolean = MemoryType = EnumRangeFilter.Memory Or MemoryType = EnumRangeFilter.Club300 Or MemoryType = EnumRangeFilter.ConsecStart Or MemoryType = EnumRangeFilter.Proportional
        Using Brush As New SolidBrush(Color), Pen As New Pen(Color, Math.Max(1.0F, Width / 10.0F))
            Select Case True
                Case MemoryType = EnumRangeFilter.Club300 : g.FillRectangle(Brush, Rect)
                Case Filled : g.FillEllipse(Brush, Rect)
                Case Else : g.DrawEllipse(Pen, Rect)
            End Select
            If MemoryType = EnumRangeFilter.ConsecEnd Then g.DrawLine(Pen, Rect.Left, Rect.Bottom, Rect.Right, Rect.Top)
            If Not String.IsNullOrEmpty(Text) And Text <> "0" Then
                Using DotFont As New Font(SettingsFonts(0, 0).Font.FontFamily, Math.Max(1.0F, Rect.Height * 0.5F), FontStyle.Bold, GraphicsUnit.Pixel),
                      TextBrush As New SolidBrush(If(Filled, System.Drawing.Color.White, Color)),
                      Format As New StringFormat With {.Alignment = StringAlignment.Center, .LineAlignment = StringAlignment.Center}
                    g.DrawString(Text, DotFont, TextBrush, Rect, Format)
                End Using
            End If
        End Using
    End Sub

    ''' <summary>
    ''' Draws an image scaled by Scale into Rect, aligned left, centred or right in Rect's width
    ''' (or in DocWidth when Rect has none), X moved by Offset, shrunk to fit Rect's width;
    ''' Color (when not empty) recolours it; BorderFlag draws its border. Returns the drawn size.
    ''' </summary>
    Public Function ImageDraw(g As Graphics, Img As Image, Align As EnumAlign, Scale As Single, Offset As Integer, DocWidth As Integer, BorderFlag As Boolean, Color As Color, Rect As Rectangle) As Size
        If Img Is Nothing Then Return Size.Empty
        If Scale <= 0 Then Scale = 1
        Dim Drawn As New Size(CInt(Img.Width * Scale), CInt(Img.Height * Scale))
        If Rect.Width > 0 And Drawn.Width > Rect.Width Then Drawn = New Size(Rect.Width, CInt(Drawn.Height * Rect.Width / Drawn.Width))
        Dim AreaWidth As Integer = If(Rect.Width > 0, Rect.Width, DocWidth)
        Dim X As Integer = Rect.X + Offset
        If Align = EnumAlign.Center Then X += (AreaWidth - Drawn.Width) \ 2
        If Align = EnumAlign.Right Then X += AreaWidth - Drawn.Width
        Dim Target As New Rectangle(X, Rect.Y, Drawn.Width, Drawn.Height)
        If Color.IsEmpty Then
            g.DrawImage(Img, Target)
        Else
            ' Every pixel takes the colour and keeps its transparency.
            Dim Matrix As New ColorMatrix(New Single()() {
                New Single() {0, 0, 0, 0, 0}, New Single() {0, 0, 0, 0, 0}, New Single() {0, 0, 0, 0, 0},
                New Single() {0, 0, 0, 1, 0}, New Single() {Color.R / 255.0F, Color.G / 255.0F, Color.B / 255.0F, 0, 1}})
            Using Attributes As New ImageAttributes
                Attributes.SetColorMatrix(Matrix)
                g.DrawImage(Img, Target, 0, 0, Img.Width, Img.Height, GraphicsUnit.Pixel, Attributes)
            End Using
        End If
        If BorderFlag Then g.DrawRectangle(Pens.Black, Target)
        Return Drawn
    End Function

#End Region

End Module
