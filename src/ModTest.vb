''' <summary>
''' Tests made of blanks: fill-in items (StructBlanks) built from verse or answer words, and the
''' bubble test's question lines (StructTestTq) and lettered answer list (StructTestTa).
''' </summary>
Public Module ModTest

    Public Enum EnumTestSecType
        Fitb
    End Enum

    Public Enum EnumTestType
        Blanks
        BlanksSpaced
    End Enum

    ''' <summary>One question part with one blank ("_____") and the word that fills it.</summary>
    Public Structure StructBlanksQa
        Public Question As String
        Public Answer As String
    End Structure

    ''' <summary>A test item: its parts in order, the verse it comes from and a sort key.</summary>
    Public Structure StructBlanks
        Public Qa() As StructBlanksQa
        Public Refx As Integer
        Public Sort As Integer
        Public Used As Boolean
    End Structure

    ''' <summary>An answer of the lettered answer list; spaces are kept as "+".</summary>
    Public Structure StructTestTa
        Public Text As String
    End Structure

    ''' <summary>A question line with one blank; Codex is the index of its answer. A line starting with "*" begins a question, the others continue it.</summary>
    Public Structure StructTestTq
        Public Codex As Integer
        Public Text As String
    End Structure

    Private TestRandom As New Random

    ''' <summary>A new test is being set up (options panel): the questions are mixed in a new order.</summary>
    Public Sub TestStart()
        TestRandom = New Random
    End Sub

    ''' <summary>
    ''' Makes one part for each word that is not Common (Parses is 1-based): the text since the
    ''' previous blank with "_____" for the word. The text after the last blank ends the last part.
    ''' Bubble test answers keep their case; the others (grids, study) are upper case. Nothing when
    ''' no word is left to blank.
    ''' </summary>
    Public Function BlanksQaFind(Parses() As ModCommon.StructParse, BubbleTest As Boolean) As StructBlanksQa()
        Dim Qas As New List(Of StructBlanksQa)
        Dim Text As String = ""
        For I As Integer = 1 To Parses.GetUpperBound(0)
            Dim P As ModCommon.StructParse = Parses(I)
            If P.Common OrElse P.Word = "" Then
                Text &= P.Bef & P.Word & P.Aft
            Else
                Qas.Add(New StructBlanksQa With {.Question = Text & P.Bef & "_____" & P.Aft, .Answer = If(BubbleTest, P.Word, P.Word.ToUpper)})
                Text = ""
            End If
        Next
        If Qas.Count = 0 Then Return Nothing
        Dim Out() As StructBlanksQa = Qas.ToArray
        Out(Out.Length - 1).Question &= Text
        Return Out
    End Function

    ''' <summary>How starred words become blanks for a test type: (0) the word gives way to a blank, (1) the blank is spaced.</summary>
    Public Function ReplaceAsterisksFlags(TestType As EnumTestType) As Boolean()
        Return {True, TestType = EnumTestType.BlanksSpaced}
    End Function

    ''' <summary>
    ''' Puts the item's parts on question lines from Assigned on, each with its answer in the
    ''' answer list (a repeated answer shares its letter when ShareAnswers). An item that does not
    ''' fit in Tqs is not placed. Returns the item's number of blanks.
    ''' </summary>
    Public Function TestBlanksAdd(Blank As StructBlanks, Assigned As Integer, ShareAnswers As Boolean, Tqs() As StructTestTq, Tas() As StructTestTa) As Integer
        Dim Count As Integer = If(Blank.Qa Is Nothing, 0, Blank.Qa.Length)
        If Count = 0 OrElse Assigned + Count > Tqs.Length Then Return Count
        For I As Integer = 0 To Count - 1
            Dim Answer As String = Blank.Qa(I).Answer.Trim.Replace(" ", "+")
            Dim Codex As Integer = If(ShareAnswers, Array.FindIndex(Tas, Function(Ta) Ta.Text = Answer), -1)
            If Codex < 0 Then
                Codex = Array.FindIndex(Tas, Function(Ta) Ta.Text Is Nothing)
                Tas(Codex).Text = Answer
            End If
            Tqs(Assigned + I).Text = If(I = 0, "*", "") & Blank.Qa(I).Question
            Tqs(Assigned + I).Codex = Codex
        Next
        Return Count
    End Function

    ''' <summary>The letter code of an answer index: 0 "A" … 25 "Z", 26 "AA" …</summary>
    Public Function TestCodeConvert(Codex As Integer) As String
        Dim Code As String = ""
        Dim N As Integer = Codex + 1
        Do While N > 0
            N -= 1
            Code = Chr(65 + N Mod 26) & Code
            N \= 26
        Loop
        Return Code
    End Function

    ''' <summary>Sorts the answer list alphabetically (empty places last) and points the questions at the new places.</summary>
    Public Sub TestMatAnswersAlpha(Tas() As StructTestTa, Tqs() As StructTestTq)
        Dim Order() As Integer = Enumerable.Range(0, Tas.Length).OrderBy(Function(I) Tas(I).Text Is Nothing).ThenBy(Function(I) Tas(I).Text, StringComparer.OrdinalIgnoreCase).ToArray
        Dim Sorted() As StructTestTa = Order.Select(Function(I) Tas(I)).ToArray
        Dim NewIndex(Tas.Length - 1) As Integer
        For N As Integer = 0 To Order.Length - 1
            NewIndex(Order(N)) = N
        Next
        Sorted.CopyTo(Tas, 0)
        For Q As Integer = 0 To Tqs.Length - 1
            If Tqs(Q).Text <> "" Then Tqs(Q).Codex = NewIndex(Tqs(Q).Codex)
        Next
    End Sub

    ''' <summary>Mixes the questions of a fill-in-the-blank section: each keeps its lines together.</summary>
    Public Sub TestMatQuestionsMix(SecType As EnumTestSecType, Tqs() As StructTestTq)
        Dim Questions As New List(Of List(Of StructTestTq))
        For Each Tq As StructTestTq In Tqs
            If Questions.Count = 0 OrElse If(Tq.Text, "").StartsWith("*") Then Questions.Add(New List(Of StructTestTq))
            Questions(Questions.Count - 1).Add(Tq)
        Next
        Dim I As Integer = 0
        For Each Question In Questions.OrderBy(Function(Q) TestRandom.Next).ToList
            For Each Tq As StructTestTq In Question
                Tqs(I) = Tq
                I += 1
            Next
        Next
    End Sub

End Module
