' Builds fill-in-the-blank items (StructBlanks holding question/answer pairs) from verse text or
' from official questions, for the resource and org code in effect. Blanks_Pop picks the source by
' ModCommon.ModInfo.Orgcodex: PH and JBQ go through Blanks_FromQues, which hands long answers to
' Blanks_FromQuesDoQuote; other org codes use the text path. The per-verse builders mark chosen
' words with a leading "*". They then grow a random window of plain words around a starred word
' until six are collected, and pass that phrase to ModTest.BlanksQaFind. Words in a used window
' are flagged so later windows in the same text cannot overlap them. All parse arrays are read
' from index 1 up to their upper bound.
Imports DevComponents.DotNetBar
Imports System.Data.SQLite
Imports System.Reflection

Partial Module Rsc


#Region "Text/Ques -> Blanks"
    ''' <summary>
    ''' Returns one StructBlanks per six-word phrase found in verse Refx, or Nothing when no phrase
    ''' reaches six plain words. Entry word spans become single starred words, up to QuesMax of them
    ''' seed windows, and each finished window is turned into question/answer pairs by BlanksQaFind.
    ''' </summary>
    Private Function Blanks_FromTextDoVerse(Arg As String, Refx As Integer, Entrys() As ModSt.StructEntry, ByRef InBlanks() As ModTest.StructBlanks) As ModTest.StructBlanks()

        ' Caps how many starred words in the verse may seed a phrase: 2 for BBT, 1 for BBB, 3 for
        ' any other org code.
        Dim QuesMax As Integer
        Select Case ModCommon.ModInfo.Orgcodex
            Case ModCommon.EnumOrgcodex.BBT
                QuesMax = 2
            Case ModCommon.EnumOrgcodex.BBB
                QuesMax = 1
            Case Else
                QuesMax = 3
        End Select

        'Make Entry_Words into "*" - one blank for each Verse.

        Dim VerseText As String = ModSt.TextData.Verses(Refx).Text
        Dim VerseParses = ModSt.ParseText(VerseText, True, 0, False, "")

        For Each Entry As ModSt.StructEntry In Entrys     'Go thru each Entry in Verse.
            Dim ManlistEntry_Words_Joined As Boolean = True
            ' An entry is joined only if every word in its first location is non-empty and not yet
            ' starred, so overlapping entries cannot join the same words twice.
            For Wrdx = Entry.Locations(0).Wpos To Entry.Locations(0).Wpos + Entry.Locations(0).Wlen - 1   '1
                If VerseParses(Wrdx).Word = "" Or VerseParses(Wrdx).Word.Contains("*") Then ManlistEntry_Words_Joined = False : Exit For
            Next
            If ManlistEntry_Words_Joined Then
                For I = Entry.Locations(0).Wpos To Entry.Locations(0).Wpos + Entry.Locations(0).Wlen - 1   'Make Entry_Words into one "*".
                    ' The first word of the span gets the "*" and absorbs the others with "_"
                    ' between them, and the absorbed words are emptied; e.g. Wpos 3, Wlen 2 over
                    ' "living water" makes word 3 "*living_water" and word 4 "".
                    If I = Entry.Locations(0).Wpos Then VerseParses(Entry.Locations(0).Wpos).Word = "*" + VerseParses(Entry.Locations(0).Wpos).Word Else VerseParses(Entry.Locations(0).Wpos).Word += "_" + VerseParses(I).Word : VerseParses(I).Word = ""
                    ' For multi-word spans, punctuation and spacing inside the span are dropped so
                    ' the rebuilt text keeps the joined word as one token: Bef is cleared on all
                    ' but the first word and Aft on all but the last.
                    If Entry.Locations(0).Wlen > 1 Then If I <> Entry.Locations(0).Wpos Then VerseParses(I).Bef = "" '3
                    If Entry.Locations(0).Wlen > 1 Then If I <> Entry.Locations(0).Wpos + Entry.Locations(0).Wlen - 1 Then VerseParses(I).Aft = "" '3
                Next
            End If
        Next
        ' The verse is rebuilt from Bef+Word+Aft so it can be reparsed with the starred words as
        ' single parse items.
        Dim Verse_WithAsterisks As String = String.Empty
        For Wrdx = 1 To VerseParses.GetUpperBound(0)
            Verse_WithAsterisks += VerseParses(Wrdx).Bef + VerseParses(Wrdx).Word + VerseParses(Wrdx).Aft
        Next

        'TEST: 1 per verse - starting with "*", verses that allow.

        Dim OutBlanks() As ModTest.StructBlanks = Nothing
        Dim OutQ As Integer = 0

        Dim WrdxsUsed() As Integer = Nothing
        Dim Wrdxs As Integer = 0
        Dim ParseAster = ModSt.ParseText(Verse_WithAsterisks, True, 0, False, "")                                              'Array to verify it's not used. Need so can stop testing entry but continuing on with another.

        ' WrdxAster marks words that will become blanks; QuesCt_Wrdx marks words already inside an
        ' accepted phrase. Both are indexed by position in ParseAster.
        Dim WrdxAster(ParseAster.GetUpperBound(0)) As Boolean
        Dim QuesCt_Wrdx(ParseAster.GetUpperBound(0)) As Boolean
        ' Starred words are taken in verse order and common words are skipped, so only the first
        ' QuesMax eligible starred words are recorded in WrdxsUsed.
        For Wrdx = 1 To ParseAster.GetUpperBound(0)
            If ParseAster(Wrdx).Common Then Continue For
            If ParseAster(Wrdx).Word.Substring(0, 1) = "*" Then
                WrdxAster(Wrdx) = True
                ReDim Preserve WrdxsUsed(Wrdxs) : WrdxsUsed(Wrdxs) = Wrdx : Wrdxs += 1
                If Wrdxs = QuesMax Then Exit For  '4
            End If
        Next

        If Wrdxs > 0 Then
            Dim WrdxsUsedYN(Wrdxs - 1) As Boolean
            For XQ = 0 To Wrdxs - 1                                                                                               'Go thru Words w/ stars. Change all to Blanks.
                ' Seed words are drawn at random from WrdxsUsed, using WrdxsUsedYN to track the
                ' draws, so the order of phrases varies between runs.
                Dim Wrdx As Integer = ModCommon.RandomGetUsed(0, Wrdxs - 1, WrdxsUsedYN, -1)
                Dim WrdxUse As Integer = WrdxsUsed(Wrdx)                                                                          'Set WrdxUse (the Wrdx of Word w/ *)
                Dim WrdxAdds() As Integer = Nothing
                Dim WrdxAddsCt As Integer = 0

                ' A seed already swallowed by an earlier phrase is skipped, which keeps phrases
                ' from overlapping.
                If Not QuesCt_Wrdx(WrdxUse) Then

                    Dim QuesCt As Integer = 0                                                                                   'Blanks/Ques in Verse (One at first).

                    Dim ResultWrdx(1) As Integer
                    Dim WrdxFilled(1) As Boolean
                    Dim WrdxEmpty(1) As Boolean
                    ' Both window edges start at the seed; index 0 is the left edge and index 1
                    ' the right edge.
                    For Y = 0 To 1                                                                                              'For i.e. Word w/ * set same Word in each direction 2 Words wide (0-Before, 1-After).
                        ResultWrdx(Y) = WrdxUse
                        WrdxFilled(Y) = False
                        WrdxEmpty(Y) = False
                    Next
                    ' Each pass picks a side at random and tries to move that edge one word
                    ' outward. The loop ends at six plain words, or when both sides are blocked.
                    Do
                        Dim XBA As Integer = ModCommon.RandomGet(0, 1)

                        Dim Sign As Integer = 1
                        If XBA = 0 Then Sign = -1

                        ' A side is blocked when the next word would fall before index 1 or past
                        ' the last parse item. A blocked side may still be picked again, but its
                        ' edge no longer moves, so it simply stays blocked.
                        If ResultWrdx(XBA) + Sign < 1 Or ResultWrdx(XBA) + Sign > ParseAster.GetUpperBound(0) Then      'Wrdx out of bounds or used.
                            WrdxFilled(XBA) = True
                        Else
                            ' A neighbour that belongs to an earlier phrase also blocks that side.
                            If QuesCt_Wrdx(ResultWrdx(XBA) + Sign) Then
                                WrdxFilled(XBA) = True
                            Else

                                ResultWrdx(XBA) += Sign

                                ' Starred neighbours become extra blanks in the window and are
                                ' collected in WrdxAdds instead of counting toward the six plain
                                ' words.
                                If WrdxAster(ResultWrdx(XBA)) Then                                                              '* word

                                    ReDim Preserve WrdxAdds(WrdxAddsCt)
                                    WrdxAdds(WrdxAddsCt) = ResultWrdx(XBA)
                                    WrdxAddsCt += 1

                                Else  'Word
                                    QuesCt += 1
                                    If QuesCt = 6 Then Exit Do   'Too many Words btwn *'s. Done for Test.
                                End If

                            End If
                        End If

                        ' Both sides blocked before six plain words means the window is as large
                        ' as it can get.
                        If WrdxFilled(0) And WrdxFilled(1) Then Exit Do
                    Loop

                    If QuesCt <> 6 Then
                        ' When plain words plus collected starred words reach six, enough starred
                        ' words are turned back into plain words to make six. E.g. QuesCt 4 and
                        ' WrdxAddsCt 3: the loop runs for I = 5 and 6, so two random starred words
                        ' lose their blank.
                        If QuesCt + WrdxAddsCt >= 6 Then                                                                        'Word or Words + *words used >= 6 - Extras allowed.

                            Dim WrdxAddsYN(WrdxAddsCt - 1) As Boolean
                            For I = QuesCt + 1 To 6                                                                             'Words filled is first number, we need to choose some extras to get to 6.
                                Dim AddX As Integer = ModCommon.RandomGetUsed(0, WrdxAddsCt - 1, WrdxAddsYN, -1)
                                WrdxAster(WrdxAdds(AddX)) = False
                            Next

                            QuesCt = 6
                        End If
                    End If

                    ' Windows still short of six plain words produce no item, but the seed stays
                    ' unclaimed.
                    If QuesCt = 6 Then

                        ' Sized one larger than the window so entries can be filled from index 1,
                        ' matching the parse arrays.
                        Dim WrdxOut(ResultWrdx(1) - ResultWrdx(0) + 1) As ModCommon.StructParse
                        Dim WrdxOutx As Integer = 0

                        For I = ResultWrdx(0) To ResultWrdx(1)     'Get Verse Phrase. Mark Verse Words for Common if Aster word in Range.
                            ' The star and join markers are removed, so a joined entry shows as
                            ' its original words separated by spaces.
                            ParseAster(I).Word = ParseAster(I).Word.Replace("*", "").Replace("_", " ")
                            ' Claims each word in the window so later seeds and windows cannot
                            ' reuse it.
                            QuesCt_Wrdx(I) = True
                            WrdxOutx += 1
                            WrdxOut(WrdxOutx) = ParseAster(I)
                            ' Common is set on the words that stay visible and cleared on the
                            ' words that become blanks, which is the flag BlanksQaFind is given
                            ' here.
                            WrdxOut(WrdxOutx).Common = Not WrdxAster(I)
                        Next
                        Dim BlanksQas() As ModTest.StructBlanksQa = ModTest.BlanksQaFind(WrdxOut, True)

                        If BlanksQas IsNot Nothing Then
                            ' Only windows for which BlanksQaFind returns pairs are appended, and
                            ' all of them carry the same verse Refx.
                            ReDim Preserve OutBlanks(OutQ)
                            With OutBlanks(OutQ)     'Sets number of blanks on this verse = # of asterisks, then places text in it.
                                .Refx = Refx : ReDim .Qa(BlanksQas.GetUpperBound(0)) : .Qa = BlanksQas
                            End With
                            OutQ += 1
                        End If

                    End If  '3

                End If  '2

            Next  '1
        End If

        ' Nothing when the verse yields no accepted window.
        Return OutBlanks

    End Function
    ''' <summary>
    ''' Builds one single-blank item per entry in verse Refx. The question is the entry's words
    ''' replaced by "_____" inside a random stretch of up to six surrounding words, and the answer
    ''' is the entry text in upper case.
    ''' </summary>
    Private Function Blanks_FromTextDoWord(Arg As String, Refx As Integer, Entrys() As ModSt.StructEntry) As ModTest.StructBlanks()

        'Word_FromText Instead.
        'Quotations for Kinder. Mark Manlist Lev Entry Words. KeepVerseOrder. Common.


        'Make Entry_Words into "*" - one blank for each Verse.

        'Make new VerseText with each Entry in *word.

        Dim WordsWithAsterisks As New List(Of String)                                       'Words with * from each Entry.

        ' Each entry works from a fresh copy of this parse, so one entry's starring does not
        ' affect another's.
        Dim ParsesVerse As ModCommon.StructParse() = ModSt.ParseText(ModSt.TextData.Verses(Refx).Text, True, 0, False, "")

        For Each Entry As ModSt.StructEntry In Entrys     'Go thru each Entry in Verse.
            Dim ParsesEntry As ModCommon.StructParse() = New ModCommon.StructParse(ParsesVerse.GetUpperBound(0)) {}             'Make copy of Parse for each Entry.
            ParsesVerse.CopyTo(ParsesEntry, 0)

            For Wrdx = Entry.Locations(0).Wpos To Entry.Locations(0).Wpos + Entry.Locations(0).Wlen - 1   'Make Entry_Words into one "*".
                ' Unlike the verse builder, span words are joined with no separator and nothing
                ' checks for already-starred words. E.g. "living" and "water" become
                ' "*livingwater".
                If Wrdx = Entry.Locations(0).Wpos Then ParsesEntry(Entry.Locations(0).Wpos).Word = "*" + ParsesEntry(Entry.Locations(0).Wpos).Word Else ParsesEntry(Entry.Locations(0).Wpos).Word += ParsesEntry(Wrdx).Word : ParsesEntry(Wrdx).Word = ""
                If Entry.Locations(0).Wlen > 1 Then If Wrdx <> Entry.Locations(0).Wpos Then ParsesEntry(Wrdx).Bef = "" '3
                If Entry.Locations(0).Wlen > 1 Then If Wrdx <> Entry.Locations(0).Wpos + Entry.Locations(0).Wlen - 1 Then ParsesEntry(Wrdx).Aft = "" '3
            Next

            Dim Verse_WithAsterisks As String = String.Empty                                                                    'Make new VerseText with Asterisk word.
            For Wrdx = 1 To ParsesEntry.GetUpperBound(0)
                Verse_WithAsterisks += ParsesEntry(Wrdx).Bef + ParsesEntry(Wrdx).Word + ParsesEntry(Wrdx).Aft
            Next
            WordsWithAsterisks.Add(Verse_WithAsterisks)                                                                         'Add to collection.
        Next

        '3 Blanks/Verse. One question each.

        Dim OutBlanks() As ModTest.StructBlanks = Nothing
        Dim OutQ As Integer = 0

        If WordsWithAsterisks.Count > 0 Then
            For Each WordWithAsterisks As String In WordsWithAsterisks
                Dim Parses = ModSt.ParseText(WordWithAsterisks, True, 0, False, "")

                ' ParseStarx finds the first starred parse item; if none is found it stays 0.
                Dim ParseStarx As Integer = 0                                                                                   'Which Parse has * - that's the word.
                For Wrdx = 1 To Parses.GetUpperBound(0)
                    If Parses(Wrdx).Word.StartsWith("*") Then ParseStarx = Wrdx : Exit For
                Next

                'Up to 6 Wrds Aft. Up to 6 Wrds bef.

                Dim QCt As Integer = 0
                Dim Left As Integer = ParseStarx
                Dim Rite As Integer = ParseStarx

                ' Randomly extends the left or right edge until six words are added or both ends
                ' of the text are reached. E.g. star at 3 of 4 words: at most two words to the
                ' left and one to the right can be added, and then the loop ends.
                While (Left <> 1 Or Rite <> Parses.GetUpperBound(0)) And QCt <> 6
                    Select Case ModCommon.RandomGet(0, 1)
                        Case 0 : If Left > 1 Then Left -= 1 : QCt += 1
                        Case 1 : If Rite < Parses.GetUpperBound(0) Then Rite += 1 : QCt += 1
                    End Select
                End While

                Dim Ques As String = String.Empty
                For Wrdx = Left To Rite
                    Ques += Parses(Wrdx).Bef
                    ' Only the starred item is blanked; every other word in the window keeps its
                    ' text and punctuation.
                    If Wrdx = ParseStarx Then Ques += "_____" Else Ques += Parses(Wrdx).Word
                    Ques += Parses(Wrdx).Aft
                Next

                ' The answer is the starred word in upper case with "*", "-" and "'" removed.
                Dim Answer As String = Parses(ParseStarx).Word.ToUpper                                                          'Save Answer.
                Answer = Answer.Replace("*", "").Replace("-", "").Replace("'", "")

                ReDim Preserve OutBlanks(OutQ)
                With OutBlanks(OutQ)
                    .Refx = Refx
                    ReDim .Qa(0) : .Qa(0).Question = Ques : .Qa(0).Answer = Answer
                    OutQ += 1
                End With
            Next
        End If

        Return OutBlanks

    End Function
    ''' <summary>
    ''' Turns the official questions into blanks items for Study, StudyDifficult or BubbleTest. Long
    ''' answers (non-BubbleTest only) are split into quote phrases via Blanks_FromQuesDoQuote, short
    ''' ones become a single question/answer pair, and the result is sorted by IComparerBlanks.
    ''' </summary>
    Private Function Blanks_FromQues(Resource As EnumResource, Range As ModSt.StructRange) As ModTest.StructBlanks()


        Dim BlanksQues() As ModTest.StructBlanks = Nothing
        ' The question set comes from InResourceParams.Range and InResourceParams.Sql, requested
        ' in random order.
        Dim QuesQds() As ModQues.StructQuesQd = ModQues.QuesOfficialQd(InResourceParams.Range, InResourceParams.Sql, ModCommon.EnumSortOrder.Random, True)
        Dim BlanksQuesX As Integer = 0
        If QuesQds Is Nothing Then Return Nothing
        For Each QuesQd As ModQues.StructQuesQd In QuesQds      'Loop all Questions.

            Dim QuesTooBig As Boolean = False
            ' Org codes other than JBQ and PH keep the stored answer unchanged with QuesTooBig
            ' False.
            Dim Answer As String = QuesQd.Answer

            Select Case ModCommon.ModInfo.Orgcodex
                Case ModCommon.EnumOrgcodex.JBQ
                    ' For JBQ the "QUOTATION QUESTION." label is removed from the question text
                    ' before it is shown.
                    QuesQd.Question = QuesQd.Question.Replace("QUOTATION QUESTION.", "").Trim
                    Answer = ModQues.QuesMapAnswerJb(QuesQd, False, False).AnswerEdited
                    ' Edited answers may hold several alternatives separated by "¶", and one of
                    ' them is picked at random.
                    Dim Answers = Answer.Split(New String() {"¶"}, StringSplitOptions.RemoveEmptyEntries)
                    If Answers.Length > 1 Then
                        ' For question key 555 the random pick starts at index 1, so the first
                        ' alternative is never used.
                        Dim I2 As Integer = 0 : If QuesQd.Key = 555 Then I2 = 1
                        Dim x = ModCommon.RandomGet(I2, Answers.Length - 1)
                        Answer = Answers(x).Trim
                    End If
                    ' An answer counts as too big when it is longer than 15 characters or when
                    ' IndexOfCount reports more than 20 spaces.
                    QuesTooBig = Answer.Length > 15 Or ModCommon.IndexOfCount(Answer, " ") > 20


                Case ModCommon.EnumOrgcodex.PH
                    Dim AssignAnswers0 As ModQues.StructQuesMapAnswerJBQ = ModQues.QuesMapAnswerJb(QuesQd, False, False)
                    ' PH answers are split on line feeds, and one line is chosen at random before
                    ' the size check.
                    Dim Answers = AssignAnswers0.AnswerEdited.Split(New String() {vbLf}, StringSplitOptions.RemoveEmptyEntries)
                    If Answers.Length >= 1 Then
                        Dim c2 As Integer = ModCommon.RandomGet(0, Answers.Length - 1)
                        Answer = Answers(c2)
                        QuesTooBig = Answer.Length > 15 Or ModCommon.IndexOfCount(Answer, " ") > 20
                    End If
                    If Answer.Contains("»\ul1«") Then
                        Dim Starters = ModCommon.StringGetSub(Answer, "»\ul1«", "»\ul0«")
                        Answer = ""
                        If Starters.Count > 0 Then
                            Answer = Starters(ModCommon.RandomGet(0, Starters.Count - 1))
                        End If
                    End If
                    ' Formatting codes and brace-delimited text are removed so only plain answer
                    ' text reaches the blanks.
                    Answer = ModRtz.RtzFormatStrip(Answer)
                    Answer = ModCommon.BracketsDelete("{}", Answer, "", 0, -1, False)


            End Select

            ' Questions whose answer ends up empty produce no item.
            If Answer = "" Then Continue For

            ' BubbleTest never takes the quote path, even for long answers.
            If Resource <> EnumResource.BubbleTest And QuesTooBig Then
                ' The answer is passed with no filters, so under JBQ or PH every non-common word
                ' of the answer becomes a blank candidate.
                Dim BlanksQuote() As ModTest.StructBlanks = Blanks_FromQuesDoQuote(Answer, Resource, 0, Nothing, Nothing, Nothing, BlanksQues)
                If BlanksQuote IsNot Nothing Then
                    For Each BlanksQuote1 As ModTest.StructBlanks In BlanksQuote
                        Select Case ModCommon.ModInfo.Orgcodex
                            Case ModCommon.EnumOrgcodex.PH, ModCommon.EnumOrgcodex.JBQ
                                ' Under PH and JBQ the original question text is prefixed to each
                                ' phrase, joined by " … ", so the phrase reads as its
                                ' continuation.
                                BlanksQuote1.Qa(0).Question = QuesQd.Question & " … " & BlanksQuote1.Qa(0).Question
                        End Select
                        ' Each phrase becomes its own item with a random Sort value;
                        ' IComparerBlanks later orders the list by it.
                        ReDim Preserve BlanksQues(BlanksQuesX) : BlanksQues(BlanksQuesX) = BlanksQuote1 : BlanksQues(BlanksQuesX).Sort = ModCommon.RandomGet(0, -1) : BlanksQuesX += 1
                    Next
                End If

            Else

                Select Case Resource
                    Case EnumResource.BubbleTest
                        ' A leading " ... " word is added before the answer is parsed, and the
                        ' question text is attached to the Bef of the first parse item, so the
                        ' question appears ahead of the answer words.
                        Answer = " ... " & Answer  'Start Word.
                        Dim Parses = ModSt.ParseText(Answer.Trim, True, 0, False, "")
                        Parses(1).Bef = QuesQd.Question & Parses(1).Bef
                        Dim QuesAnswers = ModTest.BlanksQaFind(Parses, Resource = EnumResource.BubbleTest)
                        If QuesAnswers IsNot Nothing Then
                            ReDim Preserve BlanksQues(BlanksQuesX)
                            With BlanksQues(BlanksQuesX)
                                ReDim .Qa(QuesAnswers.GetUpperBound(0)) : .Qa = QuesAnswers
                            End With
                            BlanksQuesX += 1
                        End If

                    Case EnumResource.Study, EnumResource.StudyDifficult
                        ' Study answers are normalised to upper case with spaces, quotes (straight
                        ' and smart), apostrophes, hyphens and the punctuation . , : ; removed.
                        ' E.g. "Jesus' sake." becomes "JESUSSAKE".
                        Answer = Answer.ToUpper
                        Answer = Answer.Replace(" ", "").Trim                                                               'No Spaces in Answer.
                        Answer = Answer.Replace("'", "").Trim
                        Answer = Answer.Replace("-", "")
                        Answer = Answer.Replace(Chr(34), "")
                        Answer = Answer.Replace(".", "")
                        Answer = Answer.Replace(",", "")
                        Answer = Answer.Replace(":", "")
                        Answer = Answer.Replace(";", "")
                        Answer = Answer.Replace(ModCommon.CharSmartQuoteLeft, "")
                        Answer = Answer.Replace(ModCommon.CharSmartQuoteRight, "")
                        Answer = Answer.Replace("‘", "")
                        Answer = Answer.Replace("’", "")

                        ' Study items hold one pair with the full question and the normalised
                        ' answer, plus a random Sort value.
                        ReDim Preserve BlanksQues(BlanksQuesX)
                        With BlanksQues(BlanksQuesX)
                            ReDim Preserve .Qa(0)
                            .Qa(0).Question = QuesQd.Question
                            .Qa(0).Answer = Answer
                            .Sort = ModCommon.RandomGet(0, -1)
                            BlanksQuesX += 1
                        End With
                End Select

            End If

        Next
        If BlanksQues IsNot Nothing Then
            ' Items are sorted only when at least one was produced; otherwise Nothing is returned.
            Array.Sort(BlanksQues, New IComparerBlanks)
        End If


        Return BlanksQues
    End Function
    ''' <summary>
    ''' Builds six-plain-word phrases from the text in Arg, or from verse Refx when
    ''' FilterManlistEntrys matches entries for that verse. Which words become blanks depends on the
    ''' filters, the org code and the resource.
    ''' </summary>
    Private Function Blanks_FromQuesDoQuote(Arg As String, Resource As EnumResource, Refx As Integer, FilterManlistEntrys() As ModSt.StructEntry, FilterListidAutolist() As ModSt.EnumListid, FilterEntry() As ModSt.StructEntry, ByRef InBlanks() As ModTest.StructBlanks) As ModTest.StructBlanks()


        Dim Arg2 As String = Arg
        'Make Entry_Words into "*" - come back for each Verse.

        If FilterManlistEntrys IsNot Nothing Then
            ' Only entries that EntryFilter keeps for verse Refx are used; when it returns
            ' Nothing, Arg is used as given.
            Dim ManlistEntrys = ModSt.EntryFilter(FilterManlistEntrys, Refx, -1, -1, "")
            If ManlistEntrys IsNot Nothing Then
                Arg2 = ""
                Dim VerseText As String = ModSt.TextData.Verses(Refx).Text
                Dim VerseParses = ModSt.ParseText(VerseText, True, 0, False, "")

                For Each Entry As ModSt.StructEntry In ManlistEntrys    'Go thru each Entry in Verse. ManlistEntrys (Taken from Layout)
                    Dim ManlistEntry_Words_Joined As Boolean = True
                    For I = Entry.Locations(0).Wpos To Entry.Locations(0).Wpos + Entry.Locations(0).Wlen - 1   '1
                        If VerseParses(I).Word = "" Or VerseParses(I).Word.Contains("*") Then ManlistEntry_Words_Joined = False : Exit For
                    Next
                    If ManlistEntry_Words_Joined Then
                        For I = Entry.Locations(0).Wpos To Entry.Locations(0).Wpos + Entry.Locations(0).Wlen - 1   'Make Entry_Words into one "*".
                            ' Entry words are joined with "_" under one "*". Spacing is not
                            ' cleared here; the rebuild below drops emptied items together with
                            ' their Bef and Aft.
                            If I = Entry.Locations(0).Wpos Then VerseParses(Entry.Locations(0).Wpos).Word = "*" + VerseParses(Entry.Locations(0).Wpos).Word Else VerseParses(Entry.Locations(0).Wpos).Word += "_" + VerseParses(I).Word : VerseParses(I).Word = ""
                        Next
                    End If
                Next
                For Wrdx = 1 To VerseParses.GetUpperBound(0)
                    If VerseParses(Wrdx).Word <> "" Then Arg2 += VerseParses(Wrdx).Bef + VerseParses(Wrdx).Word + VerseParses(Wrdx).Aft
                Next
            End If
        End If

        Dim OutBlanks() As ModTest.StructBlanks = Nothing
        Dim OutQ As Integer = 0

        Dim WrdxsUsed() As Integer = Nothing
        Dim Wrdxs As Integer = 0
        Dim ParseArg2 = ModSt.ParseText(Arg2, True, 0, False, "")                                                                              'Array to verify it's not used. Need so can stop testing entry but continuing on with another.

        Dim WrdxAster(ParseArg2.GetUpperBound(0)) As Boolean
        Dim QuesCt_Wrdx(ParseArg2.GetUpperBound(0)) As Boolean
        For Wrdx = 1 To ParseArg2.GetUpperBound(0)

            ' Any starred word is a candidate. Common words are never candidates, whatever the
            ' filters say.
            Dim FoundLev As Boolean = ParseArg2(Wrdx).Word.Substring(0, 1) = "*"
            If Not ParseArg2(Wrdx).Common Then
                ' Under JBQ or PH, with no FilterEntry, every non-common word becomes a candidate.
                If ModCommon.OrgcodexIn({ModCommon.EnumOrgcodex.JBQ, ModCommon.EnumOrgcodex.PH}) AndAlso FilterEntry Is Nothing Then                                                '2
                    FoundLev = True
                Else
                    If Not FoundLev And FilterListidAutolist IsNot Nothing Then
                        For Each ListidAutolist As ModSt.EnumListid In FilterListidAutolist
                            Select Case ListidAutolist
                                ' Keyword lists select words whose Wordxs entry has Keyword 1 or
                                ' 2, as requested.
                                Case ModSt.EnumListid.Keywords1 : If ModSt.TextData.Wordxs(ParseArg2(Wrdx).WordxKey).Keyword = 1 Then FoundLev = True
                                Case ModSt.EnumListid.Keywords2 : If ModSt.TextData.Wordxs(ParseArg2(Wrdx).WordxKey).Keyword = 2 Then FoundLev = True
                            End Select
                            If FoundLev Then Exit For
                        Next

                    End If

                    If Not FoundLev AndAlso FilterEntry IsNot Nothing Then                                                      'AutolistEntrys
                        For Each Entry As ModSt.StructEntry In FilterEntry
                            ' Entry.Value WordsStartWith, WordsEndWith and WordsContain select begin-with,
                            ' end-with and contain matching of the word against Entry.Text.
                            Dim CategoryBBX As ModQues.EnumQuesCategoryBBX : Select Case Entry.Value
                                Case ModSt.EnumListid.WordsStartWith : CategoryBBX = ModQues.EnumQuesCategoryBBX.BeginWith
                                Case ModSt.EnumListid.WordsEndWith : CategoryBBX = ModQues.EnumQuesCategoryBBX.EndWith
                                Case ModSt.EnumListid.WordsContain : CategoryBBX = ModQues.EnumQuesCategoryBBX.Contain
                            End Select
                            ' A word becomes a candidate if it begins with, ends with, or contains
                            ' Entry.Text, according to the entry's list kind.
                            If ModQues.QuesWordBeginContainEnd(CategoryBBX, ParseArg2(Wrdx).Word, Entry.Text) Then FoundLev = True
                        Next
                    End If
                End If

                ' No cap applies here, unlike the verse builder's QuesMax: every candidate is
                ' recorded as a possible seed.
                If FoundLev Then
                    WrdxAster(Wrdx) = True
                    ReDim Preserve WrdxsUsed(Wrdxs) : WrdxsUsed(Wrdxs) = Wrdx : Wrdxs += 1  '3
                End If
            End If
        Next

        If Wrdxs > 0 Then
            Dim WrdxsUsedYN(Wrdxs - 1) As Boolean
            For XQ = 0 To Wrdxs - 1                                                                                                         'Go thru Words w/ stars. Change all to Blanks.
                Dim Wrdx As Integer = ModCommon.RandomGetUsed(0, Wrdxs - 1, WrdxsUsedYN, -1)
                Dim WrdxUse As Integer = WrdxsUsed(Wrdx)                                                                              'Set WrdxUse (the Wrdx of Word w/ *)
                Dim WrdxAdds() As Integer = Nothing
                Dim WrdxAddsCt As Integer = 0
                Dim TooManyBlanksForThisVerse As Boolean = False

                If Not QuesCt_Wrdx(WrdxUse) Then

                    Dim QuesCt As Integer = 0                                                                                           'Blanks/Ques in Verse (One at first).

                    Dim ResultWrdx(1) As Integer
                    Dim WrdxFilled(1) As Boolean
                    Dim WrdxEmpty(1) As Boolean
                    For Y = 0 To 1                                                                                                      'For i.e. Word w/ * set same Word in each direction 2 Words wide (0-Before, 1-After).
                        ResultWrdx(Y) = WrdxUse
                        WrdxFilled(Y) = False
                        WrdxEmpty(Y) = False
                    Next
                    Do
                        Dim XBA As Integer = ModCommon.RandomGet(0, 1)

                        Dim Sign As Integer = 1
                        If XBA = 0 Then Sign = -1

                        If ResultWrdx(XBA) + Sign < 1 Or ResultWrdx(XBA) + Sign > ParseArg2.GetUpperBound(0) Then
                            WrdxFilled(XBA) = True
                        Else
                            If QuesCt_Wrdx(ResultWrdx(XBA) + Sign) Then
                                WrdxFilled(XBA) = True
                            Else
                                ' BubbleTest grows windows the same way as the verse builder. The
                                ' Study modes use the rule below instead.
                                Select Case Resource
                                    Case EnumResource.BubbleTest
                                        ResultWrdx(XBA) += Sign
                                        If WrdxAster(ResultWrdx(XBA)) Then                                                                    '* word
                                            ReDim Preserve WrdxAdds(WrdxAddsCt) : WrdxAdds(WrdxAddsCt) = ResultWrdx(XBA) : WrdxAddsCt += 1
                                        Else
                                            QuesCt += 1
                                            If QuesCt = 6 Then Exit Do   'Too many Words btwn *'s. Done for Test.
                                        End If
                                    Case EnumResource.Study, EnumResource.StudyDifficult
                                        ' In the Study modes, while TooManyBlanksForThisVerse is
                                        ' False, a side whose current edge word is a candidate is
                                        ' marked empty and does not move. The first passes
                                        ' therefore mark both sides empty, since both edges start
                                        ' on the seed.
                                        If Not TooManyBlanksForThisVerse And WrdxAster(ResultWrdx(XBA)) Then
                                            WrdxEmpty(XBA) = True
                                        Else
                                            ResultWrdx(XBA) += Sign
                                            ' Once the flag is set, edges move on. A candidate
                                            ' stepped onto is turned into a plain word and the
                                            ' flag is cleared. Every step counts toward the six,
                                            ' candidates included. E.g. seed 5 in 10 plain words
                                            ' ends with six words added around it.
                                            If TooManyBlanksForThisVerse And WrdxAster(ResultWrdx(XBA)) Then WrdxAster(ResultWrdx(XBA)) = False : TooManyBlanksForThisVerse = False
                                            QuesCt += 1
                                            If QuesCt = 6 Then Exit Do
                                        End If
                                End Select
                            End If
                        End If

                        ' WrdxEmpty is never cleared inside the loop, so once this condition
                        ' holds, the flag is set again on every pass.
                        If WrdxEmpty(0) And WrdxEmpty(1) Or WrdxEmpty(0) And WrdxFilled(1) Or WrdxEmpty(1) And WrdxFilled(0) Then TooManyBlanksForThisVerse = True

                        If WrdxFilled(0) And WrdxFilled(1) Then Exit Do
                    Loop

                    Select Case Resource
                        Case EnumResource.BubbleTest
                            ' Only BubbleTest tops up a short window by turning extra collected
                            ' candidates into plain words. In the Study modes, a window short of
                            ' six is dropped.
                            If QuesCt <> 6 Then
                                If QuesCt + WrdxAddsCt < 6 Then
                                    'Abort/Return

                                Else
                                    'Words filled is first number, we need to choose some extras to get to 6.
                                    Dim WrdxAddsYN(WrdxAddsCt - 1) As Boolean
                                    For I = QuesCt + 1 To 6
                                        Dim AddX As Integer = ModCommon.RandomGetUsed(0, WrdxAddsCt - 1, WrdxAddsYN, -1)
                                        WrdxAster(WrdxAdds(AddX)) = False
                                    Next

                                    QuesCt = 6
                                End If
                            End If
                    End Select

                    ' The window is emitted only with exactly six counted words, and its words are
                    ' then claimed in QuesCt_Wrdx.
                    If QuesCt = 6 Then

                        Dim WrdxOut(ResultWrdx(1) - ResultWrdx(0) + 1) As ModCommon.StructParse
                        Dim WrdxOutx As Integer = 0

                        For I = ResultWrdx(0) To ResultWrdx(1)     'Get Verse Phrase. Mark Verse Words for Common if Aster word in Range.
                            ParseArg2(I).Word = ParseArg2(I).Word.Replace("*", "").Replace("_", " ")
                            Select Case Resource
                                Case EnumResource.Study, EnumResource.StudyDifficult
                                    ' In the Study modes, phrase words also lose spaces,
                                    ' apostrophes and hyphens, so joined entries match the
                                    ' normalised answers.
                                    ParseArg2(I).Word = ParseArg2(I).Word.Replace(" ", "").Trim                                             'No Spaces in Answer.
                                    ParseArg2(I).Word = ParseArg2(I).Word.Replace("'", "").Trim
                                    ParseArg2(I).Word = ParseArg2(I).Word.Replace("-", "")
                            End Select
                            QuesCt_Wrdx(I) = True
                            WrdxOutx += 1
                            WrdxOut(WrdxOutx) = ParseArg2(I)
                            WrdxOut(WrdxOutx).Common = Not WrdxAster(I)
                        Next
                        ' The second argument to BlanksQaFind is True only for BubbleTest.
                        Dim BlanksQas() As ModTest.StructBlanksQa = ModTest.BlanksQaFind(WrdxOut, Resource = EnumResource.BubbleTest)

                        If BlanksQas IsNot Nothing Then
                            ReDim Preserve OutBlanks(OutQ)
                            With OutBlanks(OutQ)     'Sets number of blanks on this verse = # of asterisks, then places text in it.
                                .Refx = Refx
                                ReDim .Qa(BlanksQas.GetUpperBound(0))
                                .Qa = BlanksQas
                            End With
                            OutQ += 1
                        End If

                    End If  '3

                End If  '2

            Next  '1
        End If

        Return OutBlanks

    End Function

    ''' <summary>
    ''' Maps a blanks configuration to its word or question limit. AllThatFit maps to 100, and any
    ''' value not listed gives 0.
    ''' </summary>
    Private Function Blanks_ConfigMax(Arg As EnumBlanksConfig) As Integer
        Dim Max As Integer
        Select Case Arg
            Case EnumBlanksConfig.x25Words : Max = 25
            Case EnumBlanksConfig.x40Words : Max = 40
            Case EnumBlanksConfig.x50Words : Max = 50
            Case EnumBlanksConfig.AllThatFit : Max = 100
        End Select
        Return Max
    End Function
    ''' <summary>
    ''' Builds the menu text for a configuration. E.g. x40Words with QuesFlag True gives "40
    ''' Questions/Key"; AllThatFit always gives "All that Fit/Key".
    ''' </summary>
    Private Function Blanks_ConfigDescrip(BlanksConfigTemp As EnumBlanksConfig, QuesFlag As Boolean) As String

        Dim OutString As String = String.Empty
        Select Case BlanksConfigTemp
            Case EnumBlanksConfig.AllThatFit : OutString = "All that Fit"
            Case Else

                OutString = Blanks_ConfigMax(BlanksConfigTemp).ToString + " "
                If QuesFlag Then OutString += "Questions" Else OutString += StudyTextLayoutTagWords
        End Select
        OutString += "/Key"

        Return OutString
    End Function
    ''' <summary>
    ''' Entry point for building blanks. PH and JBQ use the official questions; any other org code
    ''' builds from the verse numbers in Range.
    ''' </summary>
    Private Function Blanks_Pop(Resource As EnumResource, Range As ModSt.StructRange) As ModTest.StructBlanks()

        Dim OutBlanks() As ModTest.StructBlanks = Nothing

        Select Case ModCommon.ModInfo.Orgcodex
            Case ModCommon.EnumOrgcodex.PH, ModCommon.EnumOrgcodex.JBQ : OutBlanks = Blanks_FromQues(Resource, Range)
            Case Else
                ' The verse numbers for Range come from ModSt.RangeRefxs, called with True, and
                ' are passed to Blanks_FromText.
                Dim Refxs() As Integer = ModSt.RangeRefxs(Range, True)
                OutBlanks = Blanks_FromText(Resource, Range, Refxs)
        End Select

        Return OutBlanks

    End Function

#End Region

End Module
