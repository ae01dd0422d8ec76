''' <summary>
''' Official question sets. A question file is a plain UTF-8 text file:
'''   header lines "#Name=Value": #Title=…, #Version=n (the newest version is used), #QuizSize=n
'''     (questions of a quiz; those numbered past it are substitutes), #Coverage=Set,RefxLow,RefxHigh
'''     (the verses a quiz covers);
'''   one line a question, nine tab-separated fields: Key, Set, Nbr, Points (0 = 10 points, 1 = 20,
'''     2 = 30), Kind (EnumQuesKind), RefxLow, RefxHigh (0 = RefxLow), Question, Answer. In the answer
'''     "\n" is a line break and "¶" separates the parts of a several-part answer.
''' The official file of BBB/BBT/BQF/PH is FileWithOrgcode("Ques")*.txt (e.g. "QuesBQF v2.txt") in
''' PathProgFiles or, once downloaded, in PathAppDataDownloads. Filters are SQL conditions on the
''' columns QuesKey, QuesSet, QuesNbr, QuesPoints, QuesKind, QuesRefxLow, QuesRefxHigh.
''' </summary>
Public Module ModQues

#Region "Types"
    Public Enum EnumQuesCategoryBBX
        BeginWith
        Contain
        EndWith
    End Enum

    Public Enum EnumQuesKind
        General = 0
        Statistical = 6
    End Enum

    ''' <summary>Point values of a question: 0-based, 10, 20 and 30 points.</summary>
    Public Enum EnumQuesPointsAG
        Points10
        Points20
        Points30
    End Enum

    Public Structure StructQuesQd
        Public Key As Integer
        Public Setx As Integer
        Public Nbr As Integer
        Public Points As Integer
        Public Kind As EnumQuesKind
        Public RefxLow As Integer
        Public RefxHigh As Integer
        Public Question As String
        Public Answer As String
    End Structure

    ''' <summary>What a question file is: its header and its number of questions.</summary>
    Public Structure StructQuesQi
        Public Title As String
        Public Version As Integer
        Public QuizSize As Integer
        Public Count As Integer
    End Structure

    Public Structure StructQuesCoverage
        Public Setx As Integer
        Public RefxLow As Integer
        Public RefxHigh As Integer
    End Structure

    Public Structure StructQuesFormatSettings
        Public Fontx As EnumSettingsFonts
        Public FontSize As Single
        Public Width As Integer
        ''' <summary>From QuesFormatTabs: (0) left, (1) question, (2) indent of its further lines, (3) answer on the same line.</summary>
        Public Tabs() As Integer
        Public ColorFlag As Boolean
        Public ShowVerse As Boolean
        Public SameLineAns As Boolean
        Public Coverages() As StructQuesCoverage
        ''' <summary>Indexed by set: the verses the quiz covers.</summary>
        Public CoverageHeadingByQuiz() As String
        Public CoverageHeadingTotal As String
    End Structure

    Public Structure StructQuesMapAnswerJBQ
        Public AnswerEdited As String
    End Structure
#End Region

#Region "Settings and start"
    ''' <summary>(0,0) FTP host, (0,1) FTP port, (0,2) FTP user, (0,3) FTP password, (0,4) and (0,5) the last numbers of the 10- and 20-point questions of a quiz (others, junior).</summary>
    Public SettingsQues(,) As StructSetting
    Public SettingsQuesFile As String

    ''' <summary>The official question file loaded by QuesStart ("" when none), what it is and its questions.</summary>
    Public QuesFileOfficial As String = ""
    Public QuesQi As StructQuesQi
    Private QuesQds As List(Of StructQuesQd)

    ''' <summary>The label the background version check (BQF) writes to.</summary>
    Public QuesVersionCheckLab As Label

    ''' <summary>The columns of a jeopardy category board.</summary>
    Public ReadOnly QuesJeopardyPoints As Integer() = {10, 20, 30, 40, 50}

    ''' <summary>AG's contender study questions.</summary>
    Public ReadOnly Property QuesFileAgXP5 As String
        Get
            Return PathProgFiles & "\" & FileWithOrgcode("QuesXP5") & ExtWithDot(EnumExt.txt)
        End Get
    End Property

    Public Sub SettingsQuesInit()
        ReDim SettingsQues(0, 5)
        SettingsQues(0, 0).Name = "FtpHost" : SettingsQues(0, 0).Value = "127.0.0.1"
        SettingsQues(0, 1).Name = "FtpPort" : SettingsQues(0, 1).Int = 2121
        SettingsQues(0, 2).Name = "FtpUser" : SettingsQues(0, 2).Value = "anonymous"
        SettingsQues(0, 3).Name = "FtpPassword" : SettingsQues(0, 3).Value = ""
        SettingsQues(0, 4).Name = "PointsLastNbrs" : SettingsQues(0, 4).Value = "10,16"
        SettingsQues(0, 5).Name = "PointsLastNbrsJunior" : SettingsQues(0, 5).Value = "8,13"
        SettingsQuesFile = PathAppData & "\" & ModInfo.Orgcode & " Ques.txt"
    End Sub

    ''' <summary>Loads the newest official question file, the shipped one or a downloaded one.</summary>
    Public Sub QuesStart()
        QuesFileOfficial = ""
        QuesQi = Nothing
        For Each Folder As String In {PathProgFiles, PathAppDataDownloads}
            If Not IO.Directory.Exists(Folder) Then Continue For
            For Each File As String In IO.Directory.GetFiles(Folder, QuesFilePattern())
                Dim Qi As StructQuesQi = QuesFileToQi(File, True)
                If QuesFileOfficial = "" OrElse Qi.Version > QuesQi.Version Then
                    QuesFileOfficial = File
                    QuesQi = Qi
                End If
            Next
        Next
        QuesQds = If(QuesFileOfficial = "", Nothing, QuesRead({QuesFileOfficial}, False))
    End Sub

    ''' <summary>Shows on the database label which questions are loaded.</summary>
    Public Sub QuesUpdateDatabase(Lab As Label)
        QuesLabSet(Lab, QuesDescrip())
    End Sub

    ''' <summary>
    ''' Sets the text of the label (autosized, anchored right), keeping its right edge as Windows
    ''' does. Mono's TextRenderer sizes the bordered label too low for its own text, so GDI+ text is used.
    ''' </summary>
    Private Sub QuesLabSet(Lab As Label, Text As String)
        Dim Right As Integer = Lab.Right
        Lab.UseCompatibleTextRendering = True
        Lab.Text = Text
        Lab.Left = Right - Lab.Width
    End Sub

    Public Sub QuesVersionCheckDoWork(sender As Object, e As ComponentModel.DoWorkEventArgs)
        e.Result = QuesServerVersion()
    End Sub

    Public Sub QuesVersionCheckRunWorkerCompleted(sender As Object, e As ComponentModel.RunWorkerCompletedEventArgs)
        If e.Error IsNot Nothing OrElse QuesVersionCheckLab Is Nothing Then Return
        Dim Version As Integer = CInt(e.Result)
        If Version > QuesQi.Version Then QuesLabSet(QuesVersionCheckLab, QuesDescrip() & " (version " & Version & " on the server)")
    End Sub

    ''' <summary>The newest version of the organization's question files on the server; -1 when there is none or no server.</summary>
    Public Function QuesServerVersion() As Integer
        Dim Route As String = "/Question-Pro/" & ModInfo.SeasonAndSub
        Dim Newest As Integer = -1
        For Each Name As String In FtpList(EnumFtpConnectTo.BrideRexCom, Route)
            If Name Like QuesFilePattern() Then
                Newest = Math.Max(Newest, QuesQiFromLines(FtpRead(EnumFtpConnectTo.BrideRexCom, Route & "/" & Name, False).Split(ControlChars.Lf), False).Version)
            End If
        Next
        Return Newest
    End Function

    Private Function QuesFilePattern() As String
        Return FileWithOrgcode("Ques") & "*" & ExtWithDot(EnumExt.txt)
    End Function

    Private Function QuesDescrip() As String
        If QuesFileOfficial = "" Then Return "No questions loaded"
        Return QuesQi.Title & " version " & QuesQi.Version & ": " & QuesQi.Count & " questions"
    End Function
#End Region

#Region "Files"
    ''' <summary>Mends a question file before it is read: blank lines out, fields quoted by a spreadsheet unquoted, missing fields added.</summary>
    Public Sub QuesFileOpenFixes(File As String)
        Dim Lines() As String = IO.File.ReadAllLines(File)
        Dim Fixed As New List(Of String)
        For Each Line As String In Lines
            If Line.Trim = "" Then Continue For
            If Line.StartsWith("#") Then Fixed.Add(Line.TrimEnd) : Continue For
            Dim Fields As New List(Of String)
            For Each Field As String In Line.Split(ControlChars.Tab)
                If Field.Length > 1 AndAlso Field.StartsWith("""") AndAlso Field.EndsWith("""") Then Field = Field.Substring(1, Field.Length - 2).Replace("""""", """")
                Fields.Add(Field)
            Next
            Do While Fields.Count < 9 : Fields.Add("") : Loop
            Fixed.Add(String.Join(ControlChars.Tab, Fields))
        Next
        If Not Fixed.SequenceEqual(Lines) Then IO.File.WriteAllLines(File, Fixed)
    End Sub

    ''' <summary>The file's header; Count also counts its questions. Empty for a missing file.</summary>
    Public Function QuesFileToQi(File As String, Count As Boolean) As StructQuesQi
        If Not IO.File.Exists(File) Then Return Nothing
        Dim Qi As StructQuesQi = QuesQiFromLines(IO.File.ReadAllLines(File), Count)
        If Qi.Title = "" Then Qi.Title = IO.Path.GetFileNameWithoutExtension(File.Replace("\", "/"))
        Return Qi
    End Function

    Private Function QuesQiFromLines(Lines() As String, Count As Boolean) As StructQuesQi
        Dim Qi As New StructQuesQi With {.Title = QuesHeader(Lines, "Title"), .Version = CInt(Val(QuesHeader(Lines, "Version"))), .QuizSize = CInt(Val(QuesHeader(Lines, "QuizSize")))}
        If Count Then Qi.Count = Lines.Count(Function(Line) Line.Trim <> "" AndAlso Not Line.StartsWith("#"))
        Return Qi
    End Function

    Private Function QuesHeader(Lines() As String, Name As String) As String
        Dim Line As String = Lines.FirstOrDefault(Function(L) L.StartsWith("#" & Name & "="))
        Return If(Line Is Nothing, "", Line.Substring(Name.Length + 2).Trim)
    End Function

    ''' <summary>The questions of the files, in file order.</summary>
    Private Function QuesRead(Files() As String, Fixes As Boolean) As List(Of StructQuesQd)
        Dim Qds As New List(Of StructQuesQd)
        For Each File As String In Files
            If Not IO.File.Exists(File) Then Continue For
            If Fixes Then QuesFileOpenFixes(File)
            For Each Line As String In IO.File.ReadAllLines(File)
                Dim F() As String = Line.Split(ControlChars.Tab)
                If Line.StartsWith("#") OrElse F.Length < 9 Then Continue For
                Dim Qd As New StructQuesQd With {.Key = CInt(Val(F(0))), .Setx = CInt(Val(F(1))), .Nbr = CInt(Val(F(2))), .Points = CInt(Val(F(3))), .Kind = CType(Val(F(4)), EnumQuesKind),
                    .RefxLow = CInt(Val(F(5))), .RefxHigh = CInt(Val(F(6))), .Question = F(7), .Answer = F(8)}
                If Qd.RefxHigh = 0 Then Qd.RefxHigh = Qd.RefxLow
                Qds.Add(Qd)
            Next
        Next
        Return Qds
    End Function

    ''' <summary>The file's questions that meet the SQL condition Sql ("" for all), sorted; Renumber numbers them from 1. Nothing when none.</summary>
    Public Function QuesFileToQd(File As String, Sql As String, SortOrder As EnumSortOrder, Renumber As Boolean) As StructQuesQd()
        Return QuesRangeToQd({File}, Sql, Renumber, SortOrder)
    End Function

    ''' <summary>The questions of several files that meet Sql, sorted (Fixes mends the files first). Nothing when none.</summary>
    Public Function QuesRangeToQd(Files() As String, Sql As String, Renumber As Boolean, SortOrder As EnumSortOrder, Optional Fixes As Boolean = False) As StructQuesQd()
        Return QuesSelect(QuesRead(Files, Fixes), Sql, SortOrder, Renumber)
    End Function

    ''' <summary>The loaded official questions of the Range that meet Sql (see QuesSql for ByRefxLow). Nothing when none.</summary>
    Public Function QuesOfficialQd(Range As ModSt.StructRange, Sql As String, SortOrder As EnumSortOrder, ByRefxLow As Boolean) As StructQuesQd()
        If QuesQds Is Nothing Then Return Nothing
        Return QuesSelect(QuesQds, QuesSql(Range, , , , Sql, ByRefxLow), SortOrder, False)
    End Function

    Private Function QuesSelect(Qds As List(Of StructQuesQd), Sql As String, SortOrder As EnumSortOrder, Renumber As Boolean) As StructQuesQd()
        Dim Found As IEnumerable(Of StructQuesQd) = Qds
        If Sql <> "" Then
            Dim Table As New DataTable
            For Each Column As String In {"QuesKey", "QuesSet", "QuesNbr", "QuesPoints", "QuesKind", "QuesRefxLow", "QuesRefxHigh", "Index"}
                Table.Columns.Add(Column, GetType(Integer))
            Next
            For I As Integer = 0 To Qds.Count - 1
                Table.Rows.Add(Qds(I).Key, Qds(I).Setx, Qds(I).Nbr, Qds(I).Points, Qds(I).Kind, Qds(I).RefxLow, Qds(I).RefxHigh, I)
            Next
            Found = Table.Select(Sql, "Index").Select(Function(Row) Qds(CInt(Row("Index"))))
        End If
        Select Case SortOrder
            Case EnumSortOrder.Chrono : Found = Found.OrderBy(Function(Q) Q.RefxLow).ThenBy(Function(Q) Q.RefxHigh)
            Case EnumSortOrder.ChronoHigh : Found = Found.OrderBy(Function(Q) Q.RefxHigh).ThenBy(Function(Q) Q.RefxLow)
            Case EnumSortOrder.Key : Found = Found.OrderBy(Function(Q) Q.Key)
            Case EnumSortOrder.Number : Found = Found.OrderBy(Function(Q) Q.Nbr)
            Case EnumSortOrder.SetNbr : Found = Found.OrderBy(Function(Q) Q.Setx).ThenBy(Function(Q) Q.Nbr)
            Case EnumSortOrder.Random : Found = Found.OrderBy(Function(Q) RandomGet(0, -1))
        End Select
        Dim Out() As StructQuesQd = Found.ToArray
        If Out.Length = 0 Then Return Nothing
        If Renumber Then
            For I As Integer = 0 To Out.Length - 1
                Out(I).Nbr = I + 1
            Next
        End If
        Return Out
    End Function

    ''' <summary>
    ''' The SQL condition for questions of the Range: by their first verse (ByRefxLow) or by all
    ''' their verses; of the given points, kinds and set; and meeting SqlAnd.
    ''' </summary>
    Public Function QuesSql(Range As ModSt.StructRange, Optional Points() As EnumQuesPointsAG = Nothing, Optional Kinds() As EnumQuesKind = Nothing, Optional Setx As Integer = 0,
                            Optional SqlAnd As String = "", Optional ByRefxLow As Boolean = False) As String
        Dim Refxs() As Integer = ModSt.RangeRefxs(Range, False)
        Dim InRange As String = " IN (" & If(Refxs Is Nothing OrElse Refxs.Length = 0, "0", String.Join(",", Refxs)) & ")"
        Dim Parts As New List(Of String) From {"QuesRefxLow" & InRange}
        If Not ByRefxLow Then Parts.Add("QuesRefxHigh" & InRange)
        If Points IsNot Nothing AndAlso Points.Length > 0 Then Parts.Add("QuesPoints IN (" & String.Join(",", Points.Select(Function(P) CInt(P))) & ")")
        If Kinds IsNot Nothing AndAlso Kinds.Length > 0 Then Parts.Add("QuesKind IN (" & String.Join(",", Kinds.Select(Function(K) CInt(K))) & ")")
        If Setx > 0 Then Parts.Add("QuesSet=" & Setx)
        If SqlAnd <> "" Then Parts.Add("(" & SqlAnd & ")")
        Return String.Join(" AND ", Parts)
    End Function
#End Region

#Region "Sets and numbers"
    Public Function QuesSetxsFromQds(Qds() As StructQuesQd) As List(Of Integer)
        Return Qds.Select(Function(Q) Q.Setx).Distinct.OrderBy(Function(S) S).ToList
    End Function

    Public Function QuesQdsToSet(Qds() As StructQuesQd, Setx As Integer) As List(Of StructQuesQd)
        Return Qds.Where(Function(Q) Q.Setx = Setx).ToList
    End Function

    ''' <summary>
    ''' Numbers each set's questions from 1, ordered by points when ByPoints; substitutes (past the
    ''' file's quiz size) stay last.
    ''' </summary>
    Public Sub QuesRenumber(ByRef Qds() As StructQuesQd, Qi As StructQuesQi, ByPoints As Boolean)
        Qds = Qds.OrderBy(Function(Q) Q.Setx).ThenBy(Function(Q) Qi.QuizSize > 0 AndAlso Q.Nbr > Qi.QuizSize).ThenBy(Function(Q) If(ByPoints, Q.Points, 0)).ThenBy(Function(Q) Q.Nbr).ToArray
        For I As Integer = 0 To Qds.Length - 1
            Qds(I).Nbr = If(I > 0 AndAlso Qds(I - 1).Setx = Qds(I).Setx, Qds(I - 1).Nbr + 1, 1)
        Next
    End Sub

    ''' <summary>The number shown before a question: its own (UseQdNbr) or Index + 1; a substitute as "S1", "S2", …</summary>
    Public Function QuesNbrDisplay(Qi As StructQuesQi, Qd As StructQuesQd, Index As Integer, UseQdNbr As Boolean, Dot As Boolean) As String
        Dim Nbr As Integer = If(UseQdNbr, Qd.Nbr, Index + 1)
        Return If(Qi.QuizSize > 0 AndAlso Nbr > Qi.QuizSize, "S" & (Nbr - Qi.QuizSize), Nbr.ToString) & If(Dot, ".", "")
    End Function

    ''' <summary>The points (0 = 10 points, 1 = 20, 2 = 30) of question Nbr of a quiz: the numbers are in SettingsQues, junior divisions' (of the text Driver) apart.</summary>
    Public Function QuesPointsFromNbr(Driver As String, Nbr As Integer) As Integer
        Dim Junior As Boolean = DivisionFromString(Driver).ToString.StartsWith("UPCJR")
        Dim LastNbrs() As String = SettingsQues(0, If(Junior, 5, 4)).Value.Split(","c)
        Dim Points As Integer = 0
        Do While Points < LastNbrs.Length AndAlso Nbr > Val(LastNbrs(Points))
            Points += 1
        Loop
        Return Points
    End Function

    ''' <summary>The verses each set covers (#Coverage lines, else its questions' verses; Qds Nothing reads them from File) and their headings.</summary>
    Public Function QuesCoveragesPop(File As String, Qds() As StructQuesQd, Setxs() As Integer) As StructQuesFormatSettings
        If Qds Is Nothing Then Qds = QuesFileToQd(File, "", EnumSortOrder.SetNbr, False)
        Dim Lines() As String = IO.File.ReadAllLines(File)
        Dim Settings As New StructQuesFormatSettings With {.Coverages = New StructQuesCoverage(Setxs.Length - 1) {}, .CoverageHeadingTotal = " of " & Setxs.Length}
        ReDim Settings.CoverageHeadingByQuiz(If(Setxs.Length = 0, 0, Setxs.Max))
        For I As Integer = 0 To Setxs.Length - 1
            Dim Setx As Integer = Setxs(I)
            Dim Coverage As New StructQuesCoverage With {.Setx = Setx}
            Dim Line As String = Lines.FirstOrDefault(Function(L) L.Replace(" ", "").StartsWith("#Coverage=" & Setx & ","))
            If Line IsNot Nothing Then
                Dim F() As String = Line.Substring(Line.IndexOf("="c) + 1).Split(","c)
                Coverage.RefxLow = CInt(Val(F(1)))
                Coverage.RefxHigh = CInt(Val(F(2)))
            ElseIf Qds IsNot Nothing AndAlso Qds.Any(Function(Q) Q.Setx = Setx) Then
                Coverage.RefxLow = Qds.Where(Function(Q) Q.Setx = Setx).Min(Function(Q) Q.RefxLow)
                Coverage.RefxHigh = Qds.Where(Function(Q) Q.Setx = Setx).Max(Function(Q) Q.RefxHigh)
            End If
            Settings.Coverages(I) = Coverage
            Settings.CoverageHeadingByQuiz(Setx) = ModSt.RefxFormat(Coverage.RefxLow, Coverage.RefxHigh, EnumRefStyle.Mini)
        Next
        Return Settings
    End Function

    Public Function QuesCoverageFromSetx(Coverages() As StructQuesCoverage, Setx As Integer) As StructQuesCoverage
        Return Coverages.FirstOrDefault(Function(C) C.Setx = Setx)
    End Function
#End Region

#Region "Format"
    ''' <summary>Tab positions for QuesFormat: the number column from Indent, then the question; with a Width, an answer column at its middle.</summary>
    Public Function QuesFormatTabs(g As Graphics, Font As Font, Optional Indent As Integer = 0, Optional Width As Integer = 0) As Integer()
        Dim Tab As Integer = Indent + CInt(MeasureTextWidth(g, "999. ", Font))
        Return {Indent, Tab, Tab, If(Width > 0, Indent + Width \ 2, Tab)}
    End Function

    ''' <summary>
    ''' A question as text of the Scheme: its number (Parent, or its own), the question (with its
    ''' verses when ShowVerse) and the answer, in bold, below it or on the same line.
    ''' </summary>
    Public Function QuesFormat(Scheme As EnumMarkupScheme, g As Graphics, Qi As StructQuesQi, Qd As StructQuesQd, Parent As String, Settings As StructQuesFormatSettings) As String
        Dim Label As String = If(Parent <> "", Parent, QuesNbrDisplay(Qi, Qd, 0, True, True))
        Dim Question As String = Qd.Question
        If Settings.ShowVerse Then Question &= " (" & ModSt.RefxFormat(Qd.RefxLow, If(Qd.RefxHigh = Qd.RefxLow, 0, Qd.RefxHigh), EnumRefStyle.Mini) & ")"
        Dim Answer As String = QuesMapAnswerJb(Qd, Settings.SameLineAns, False).AnswerEdited
        If Scheme <> EnumMarkupScheme.Rtz Then Return Label & vbTab & Question & vbTab & Answer
        ' A number wider than its column keeps a space before the question.
        If MeasureTextWidth(g, Label, New Font(SettingsFonts(0, Settings.Fontx).Font.Name, Settings.FontSize)) >= Settings.Tabs(1) - Settings.Tabs(0) Then Label &= " "
        Answer = RtzColorx(EnumSettingsColors.Red, Settings.ColorFlag) & "├\b1┤" & Answer & "├\b0┤" & RtzColorx(EnumSettingsColors.Used0, Settings.ColorFlag)
        Dim AnswerTab As Integer = If(Settings.SameLineAns, Settings.Tabs(3), Settings.Tabs(1))
        Return Label & "├ZTab" & Settings.Tabs(1) & "┤├Li" & Settings.Tabs(2) & "┤" & Question & If(Settings.SameLineAns AndAlso AnswerTab = Settings.Tabs(1), " ", vbLf & "├ZTab" & AnswerTab & "┤") & Answer
    End Function

    ''' <summary>
    ''' The answer as shown: "\n" as line breaks; OneLine joins its parts and lines with "; ";
    ''' Plain drops its markup and {notes}.
    ''' </summary>
    Public Function QuesMapAnswerJb(Qd As StructQuesQd, OneLine As Boolean, Plain As Boolean) As StructQuesMapAnswerJBQ
        Dim Answer As String = If(Qd.Answer, "").Replace("\n", vbLf)
        If Plain Then Answer = BracketsDelete("{}", ModRtz.RtzFormatStrip(Answer), "", 0, -1, False)
        If OneLine Then Answer = String.Join("; ", Answer.Split({"¶", vbLf}, StringSplitOptions.RemoveEmptyEntries).Select(Function(Part) Part.Trim))
        Return New StructQuesMapAnswerJBQ With {.AnswerEdited = Answer}
    End Function
#End Region

#Region "Word games and filters"
    ''' <summary>Whether Word begins with, contains or ends with Text (case ignored).</summary>
    Public Function QuesWordBeginContainEnd(Category As EnumQuesCategoryBBX, Word As String, Text As String) As Boolean
        Select Case Category
            Case EnumQuesCategoryBBX.BeginWith : Return Word.StartsWith(Text, StringComparison.OrdinalIgnoreCase)
            Case EnumQuesCategoryBBX.EndWith : Return Word.EndsWith(Text, StringComparison.OrdinalIgnoreCase)
            Case Else : Return Word.IndexOf(Text, StringComparison.OrdinalIgnoreCase) >= 0
        End Select
    End Function

    ''' <summary>The SQL LIKE pattern of words that begin with, contain or end with Text.</summary>
    Public Function QuesSqlWordgamePattern(Category As EnumQuesCategoryBBX, Text As String) As String
        Select Case Category
            Case EnumQuesCategoryBBX.BeginWith : Return Text & "%"
            Case EnumQuesCategoryBBX.EndWith : Return "%" & Text
            Case Else : Return "%" & Text & "%"
        End Select
    End Function

    ''' <summary>The point values checked in a filter list.</summary>
    Public Function QuesLsvToPoints(Lsv As ListView) As EnumQuesPointsAG()
        Return QuesLsvToCategory(Lsv).Select(Function(Value) CType(Value, EnumQuesPointsAG)).ToArray
    End Function

    ''' <summary>The values (Tags) checked in a filter list, its "Toggle All" row (Tag "-1") left out.</summary>
    Public Function QuesLsvToCategory(Lsv As ListView) As Integer()
        Return Lsv.CheckedItems.Cast(Of ListViewItem).Where(Function(Item) CStr(Item.Tag) <> "-1").Select(Function(Item) CInt(Val(Item.Tag))).ToArray
    End Function

    ''' <summary>"10, 20" for the point values; "All" for none.</summary>
    Public Function QuesListToDescripPoints(Points() As EnumQuesPointsAG) As String
        If Points.Length = 0 Then Return "All"
        Return String.Join(", ", Points.Select(Function(P) ((CInt(P) + 1) * 10).ToString))
    End Function

    ''' <summary>
    ''' The names of the categories (BBB/BBT word-game categories, else question kinds) or their
    ''' numbers; at most MaxNames (-1 for all); "All" for none.
    ''' </summary>
    Public Function QuesListToDescripCategory(Categories() As Integer, Orgcodex As EnumOrgcodex, MaxNames As Integer, Numbers As Boolean) As String
        If Categories.Length = 0 Then Return "All"
        Dim BBX As Boolean = Orgcodex = EnumOrgcodex.BBB OrElse Orgcodex = EnumOrgcodex.BBT
        Dim Names As List(Of String) = Categories.Select(Function(C) If(Numbers, C.ToString, If(BBX, CType(C, EnumQuesCategoryBBX).ToString, CType(C, EnumQuesKind).ToString))).ToList
        If MaxNames >= 0 AndAlso Names.Count > MaxNames Then Names = Names.Take(MaxNames).Concat({"…"}).ToList
        Return String.Join(", ", Names)
    End Function
#End Region

End Module
