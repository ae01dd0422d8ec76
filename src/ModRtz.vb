Imports System.Drawing.Drawing2D
Imports System.Globalization
Imports System.Text
Imports System.Text.RegularExpressions

''' <summary>
''' Rtz, the program's own rich-text markup, and its layout and drawing. A code is ├name args┤
''' (a code may hold another, e.g. a colour code as a field); everything else is text.
'''   F name~size~style  font (RtzFontx)        \b1 \b0 \i1 \i0 \ul1 \ul0  style on / off
'''   cf n               colour n of SettingsColors
'''   X n, X+n           x position, absolute / moved right     Y n   top of the line (PrintY)
'''   Li n               tab to n, and wrapped lines start at n  ZTab n   tab to n
'''   RtzXOffset n, RtzYOffset n   move right / down           RtzDots n   dot leader to n
'''   FHold FRestore XReturn YReturn   hold font, x and y, and go back to them
'''   Halfline Quarterline   half / quarter line of space
'''   Box.. BoxOFF, BarHigh.. BarHighOFF, BarLow.. BarLowOFF   box and under bars (RtzBoxONx ..)
'''   ZDividerThin/Thick/Dot~colour~x1~x2  rule         ZColumnline style~x~y~height  vertical rule
'''   ZDrawRectangle/ZDrawRounded§w~h~back~border~pen~0~radius  shape  ZBorder style~l~r~t~b~  frame
'''   ZMemoryDot§type~width~colour~number~  memory dot and verse number
'''   RtzBlank format~prompt, RtzBlankBig ..  blank to fill in       Bub col~row~number~answer  answer bubble
''' Positions are page units from PrintMarginLeft + PrintGutterLeft and from PrintMarginTop.
''' </summary>
Public Module ModRtz

    Public Enum EnumBarStyle
        None
        Once
        Twice
        Thrice
        Dots
        Thick
        Thin
    End Enum

    Public Enum EnumBoxStyle
        None
        Square
        Round
    End Enum

    Public Enum EnumHiliteMode
        None
        Keywords
        TargetWord
    End Enum

    Public Enum EnumHiliteStyle
        None
        Bold
        Italic
        BoldItalic
        BoldItalicUnderline
        ConcordanceBold
        ConcordanceBoldItalic
        ConcordanceDotBlack
        KeywordsBar
        KeywordsColors
        KeywordsRoundBW
        KeywordsRoundInverse
        ShadeBlackWithWhiteRound
    End Enum

    Public Enum EnumMarkupScheme
        Rtz
        Rtf
    End Enum

    Public Enum EnumTabTable
        Concordance
    End Enum

    ''' <summary>The heading or body of a table cell.</summary>
    Public Structure StructCellText
        Public Text As String
        Public Backcolor As Color
        Public Forecolor As Color
        Public LightGray As Boolean
    End Structure

    ''' <summary>A table cell. Tabs split its text in columns, line feeds in lines.</summary>
    Public Structure StructCell
        Public X As Single
        Public Width As Single
        Public BorderWidth As Single
        Public SplitLineHorz As Boolean
        Public SplitLineVert As Boolean
        Public Font As Font
        Public Heading As StructCellText
        Public Body As StructCellText
    End Structure

    ''' <summary>A row of cells drawn at Y in page coordinates.</summary>
    Public Structure StructCluster
        Public Y As Single
        Public Cells As List(Of StructCell)
        Public FontBody As Font
        Public FontHeading As Font
        Public HeightFactor As Single
        Public Padding As Single
        Public TotalHeightBody As Single
    End Structure

    'print state
    Public PrintFont As Font = New Font(FontFamily.GenericSerif, 11)
    Public PrintY As Single
    Public PrintMarginLeft As Single
    Public PrintMarginTop As Single
    Public PrintGutterLeft As Single
    Public PrintFooterGap As Single
    Public PrintFooterHeight As Single
    Public PrintHeightAdjust As Integer
    ''' <summary>Line pitch as a multiple of the font height.</summary>
    Public PrintVertGap As Single = 1

    Private Const CodeOpen As Char = "├"c
    Private Const CodeClose As Char = "┤"c
    Private RtzColorNow As Color = Color.Black
    Private ReadOnly RtzFonts As New Dictionary(Of String, Font)
    Private RtzFormatX As StringFormat

    ''' <summary>An open box or bar: its code values and the text it covers on the line.</summary>
    Private Class RtzSpan
        Public A() As Integer
        Public X1 As Single = Single.NaN
        Public X2, Y, H, Asc As Single
        Public Function Copy() As RtzSpan
            Return DirectCast(MemberwiseClone(), RtzSpan)
        End Function
    End Class

    ''' <summary>Where the layout stands: font, colour, position, indent and open spans.</summary>
    Private Class RtzState
        Public Font As Font
        Public Color As Color
        Public X, Y, Li, HoldX, HoldY, LineH, Extra As Single
        Public LiCode As String = ""
        Public HoldFont As Font
        Public Box, BarHi, BarLo As RtzSpan
        Public Function Copy() As RtzState
            Dim C As RtzState = DirectCast(MemberwiseClone(), RtzState)
            If Box IsNot Nothing Then C.Box = Box.Copy()
            If BarHi IsNot Nothing Then C.BarHi = BarHi.Copy()
            If BarLo IsNot Nothing Then C.BarLo = BarLo.Copy()
            Return C
        End Function
        Public Sub LineStart(Top As Single)
            X = 0 : Y = Top : Li = 0 : LiCode = "" : LineH = 0 : Extra = 0
        End Sub
    End Class

#Region "Codes"

    ''' <summary>The font code; it also makes the font the PrintFont. Size 0 or less keeps the size.</summary>
    Public Function RtzFontx(Fontx As EnumSettingsFonts, Size As Single, Optional Bold As Integer = 0, Optional Italic As Integer = 0, Optional Underline As Integer = 0) As String
        Dim Name As String = PrintFont.Name
        If SettingsFonts IsNot Nothing AndAlso Fontx >= 0 AndAlso Fontx <= SettingsFonts.GetUpperBound(1) AndAlso SettingsFonts(0, Fontx).Font IsNot Nothing Then Name = SettingsFonts(0, Fontx).Font.Name
        Dim Style As FontStyle = If(Bold <> 0, FontStyle.Bold, 0) Or If(Italic <> 0, FontStyle.Italic, 0) Or If(Underline <> 0, FontStyle.Underline, 0)
        PrintFont = RtzFontGet(Name, If(Size > 0, Size, PrintFont.Size), Style)
        Return CodeOpen & "F" & Name & "~" & Size.ToString & "~" & CInt(Style).ToString & CodeClose
    End Function

    ''' <summary>The colour code; without ColorFlag the text prints black.</summary>
    Public Function RtzColorx(Colorx As EnumSettingsColors, Optional ColorFlag As Boolean = True) As String
        Return CodeOpen & "cf" & CInt(If(ColorFlag, Colorx, EnumSettingsColors.Black)).ToString & CodeClose
    End Function

    ''' <summary>The colour of a keyword level (1, 2, 3 used); black without ColorFlag.</summary>
    Public Function RtzKeywordColorx(Keyword As Integer, ColorFlag As Boolean) As EnumSettingsColors
        If Not ColorFlag Then Return EnumSettingsColors.Black
        Select Case Keyword
            Case 1 : Return EnumSettingsColors.Used1
            Case 2 : Return EnumSettingsColors.Used2
            Case 3 : Return EnumSettingsColors.Used3
            Case Else : Return EnumSettingsColors.Used0
        End Select
    End Function

    ''' <summary>
    ''' Starts a box behind the text up to ├BoxOFF┤: Border and Back colours (None: not drawn), the
    ''' text in Fore; Padded reaches a quarter line past the text.
    ''' </summary>
    Public Function RtzBoxONx(Style As EnumBoxStyle, Optional Border As EnumSettingsColors = EnumSettingsColors.None, Optional Back As EnumSettingsColors = EnumSettingsColors.White, Optional Fore As EnumSettingsColors = EnumSettingsColors.Black, Optional Padded As Boolean = False) As String
        If Style = EnumBoxStyle.None Then Return ""
        Return CodeOpen & "Box" & CInt(Style) & "~" & CInt(Border) & "~" & CInt(Back) & "~" & CInt(Fore) & "~" & If(Padded, 1, 0) & CodeClose
    End Function

    ''' <summary>Starts a bar under the text up to ├BarHighOFF┤; without Spaces it skips the spaces.</summary>
    Public Function RtzBarHighONx(Style As EnumBarStyle, Colorx As EnumSettingsColors, Optional Spaces As Boolean = False) As String
        Return CodeOpen & "BarHigh" & CInt(Style) & "~" & CInt(Colorx) & "~" & If(Spaces, 1, 0) & CodeClose
    End Function

    ''' <summary>Starts a bar below the high bar, up to ├BarLowOFF┤.</summary>
    Public Function RtzBarLowONx(Style As EnumBarStyle, Colorx As EnumSettingsColors) As String
        Return CodeOpen & "BarLow" & CInt(Style) & "~" & CInt(Colorx) & "~1" & CodeClose
    End Function

    ''' <summary>A rule from X1 to X2 at the top of its line; Prefix names it ("├ZDividerThin~").</summary>
    Public Function RtzDivider(Prefix As String, Colorx As EnumSettingsColors, X1 As Single, X2 As Single) As String
        Return Prefix & CInt(Colorx) & "~" & X1.ToString & "~" & X2.ToString & CodeClose
    End Function

    ''' <summary>Text (and Prefix, e.g. a box) placed left, centred or right in Width from X.</summary>
    Public Function RtzJustify(g As Graphics, Align As HorizontalAlignment, Text As String, X As Single, Width As Single, Optional Prefix As String = "") As String
        Dim S As New RtzState With {.Font = PrintFont, .Color = RtzColorNow}
        For Each T As String In RtzTokens(Prefix & Text)
            RtzStep(g, T, S, 0)
        Next
        Dim Left As Single = X
        If Align = HorizontalAlignment.Center Then Left = X + (Width - S.X) / 2
        If Align = HorizontalAlignment.Right Then Left = X + Width - S.X
        Return CodeOpen & "X" & Left.ToString & CodeClose & Prefix & Text
    End Function

    Public Sub RtzLinesPrefix(Lines() As String, Prefix As String)
        If Lines Is Nothing Then Return
        For I As Integer = 0 To Lines.Length - 1
            Lines(I) = Prefix & Lines(I)
        Next
    End Sub

    ''' <summary>Each line starts at X (a wrapped line's own indent code still follows).</summary>
    Public Sub RtzLinesX(Lines() As String, X As Single)
        RtzLinesPrefix(Lines, CodeOpen & "X" & X.ToString & CodeClose)
    End Sub

    ''' <summary>The text without its codes.</summary>
    Public Function RtzStrip(Text As String) As String
        Dim Sb As New StringBuilder, Depth As Integer
        For Each C As Char In If(Text, "")
            If C = CodeOpen Then
                Depth += 1
            ElseIf C = CodeClose AndAlso Depth > 0 Then
                Depth -= 1
            ElseIf Depth = 0 Then
                Sb.Append(C)
            End If
        Next
        Return Sb.ToString
    End Function

    ''' <summary>The text without its codes, also the stored form »code«.</summary>
    Public Function RtzFormatStrip(Text As String) As String
        Return Regex.Replace(RtzStrip(Text), "»[^«»]*«", "")
    End Function

    ''' <summary>HTML line breaks, bold, italic, underline and entities as Rtz.</summary>
    Public Function RtzFromHtml(Html As String) As String
        Dim S As String = Regex.Replace(If(Html, ""), "<br\s*/?>|</p\s*>", vbLf, RegexOptions.IgnoreCase)
        S = Regex.Replace(S, "<p(\s[^>]*)?>", "", RegexOptions.IgnoreCase)
        For Each Pair As String() In {New String() {"b|strong", "\b"}, New String() {"i|em", "\i"}, New String() {"u", "\ul"}}
            S = Regex.Replace(S, "<(" & Pair(0) & ")(\s[^>]*)?>", CodeOpen & Pair(1) & "1" & CodeClose, RegexOptions.IgnoreCase)
            S = Regex.Replace(S, "</(" & Pair(0) & ")\s*>", CodeOpen & Pair(1) & "0" & CodeClose, RegexOptions.IgnoreCase)
        Next
        Return Net.WebUtility.HtmlDecode(S)
    End Function

#End Region

#Region "Layout"

    ''' <summary>
    ''' Breaks Rtz text into printed lines that fit Width: at line feeds, and between words. Width
    ''' is the right edge, but a text that opens (├X┤) at or past it gets Width from there. A
    ''' wrapped line starts at the ├Li┤ indent (its code goes first) or at IndentHanging; the first
    ''' line at IndentFirst. Justify spreads wrapped lines to the edge; NoWrap breaks only at line
    ''' feeds. Codes stay where they are. With SetPrintFont the PrintFont is the font at the end.
    ''' </summary>
    Public Function RtzParse(g As Graphics, SetPrintFont As Boolean, Text As String, Width As Single, Optional IndentFirst As Single = 0, Optional IndentHanging As Single = 0, Optional Justify As Boolean = False, Optional NoWrap As Boolean = False) As String()
        Dim Tokens As List(Of String) = RtzTokens(If(Text, ""))
        Dim Lines As New List(Of String), Line As New StringBuilder, Seg As New List(Of String), Gaps As New List(Of Integer)
        Dim S As New RtzState With {.Font = PrintFont, .Color = RtzColorNow}
        Dim Rel As Boolean
        For Each T As String In Tokens
            If T.StartsWith(CodeOpen & "X") AndAlso T <> CodeOpen & "XReturn" & CodeClose AndAlso Not T.StartsWith(CodeOpen & "X+") Then Rel = RtzNum(T.Substring(2, T.Length - 3)) >= Width : Exit For
            If T(0) <> CodeOpen AndAlso T.Trim <> "" Then Exit For
        Next
        ' A font code after the first text would leave the PrintFont in that font, so the first
        ' line gets the font the text starts in.
        Dim FirstFont As Integer = Tokens.FindIndex(Function(T) T.StartsWith(CodeOpen & "F") AndAlso T <> CodeOpen & "FHold" & CodeClose AndAlso T <> CodeOpen & "FRestore" & CodeClose)
        Dim FirstText As Integer = Tokens.FindIndex(Function(T) T(0) <> CodeOpen AndAlso T.Trim <> "")
        If FirstText >= 0 AndAlso FirstFont > FirstText Then Line.Append(RtzFontCode(S.Font))
        S.LineStart(0)
        S.X = IndentFirst
        If IndentFirst <> 0 Then Line.Append(CodeOpen & "X+" & IndentFirst.ToString & CodeClose)
        Dim LineText, Placed As Boolean, LineStartX As Single = Single.NaN, WordEnd As Single, SegEnd As Single = Single.NaN
        Dim SegStart As RtzState = S.Copy()
        Dim Limit As Func(Of Single) = Function() If(NoWrap Or Width <= 0, Single.MaxValue, If(Rel, If(Single.IsNaN(LineStartX), S.X, LineStartX) + Width, Width))
        ' A blank to fill in (├RtzBlank..┤) takes its place on the line as a word does.
        Dim IsWord As Func(Of String, Boolean) = Function(T) (T(0) <> CodeOpen OrElse T.StartsWith(CodeOpen & "RtzBlank")) AndAlso T <> vbTab AndAlso T.Trim <> ""
        Dim StepText As Action(Of String) =
            Sub(T As String)
                If IsWord(T) AndAlso Single.IsNaN(LineStartX) Then LineStartX = S.X
                RtzStep(g, T, S, 0)
                If IsWord(T) Then SegEnd = S.X
            End Sub
        Dim Commit As Action =
            Sub()
                For Each T As String In Seg
                    Line.Append(T)
                Next
                If Not Single.IsNaN(SegEnd) Then WordEnd = SegEnd : LineText = True
                Seg.Clear()
                SegEnd = Single.NaN
                SegStart = S.Copy()
            End Sub
        Dim NewLine As Action(Of String) =
            Sub(Prefix As String)
                Line.Clear() : Gaps.Clear()
                Line.Append(Prefix)
                LineText = False : Placed = False : LineStartX = Single.NaN : WordEnd = 0
            End Sub
        For Each T As String In Tokens
            If T = vbLf Then
                Commit()
                Lines.Add(Line.ToString)
                NewLine("")
                S.LineStart(0)
                SegStart = S.Copy()
                Continue For
            End If
            Dim IsCode As Boolean = T(0) = CodeOpen AndAlso Not IsWord(T)
            Dim IsPosition As Boolean = T = vbTab OrElse (IsCode AndAlso RtzIsPosition(T))
            If IsPosition Then Commit() : Gaps.Clear()
            Seg.Add(T)
            StepText(T)
            ' Text placed at or past the edge by a position code stays on its line.
            If IsPosition AndAlso S.X >= Limit() Then Placed = True
            If Not IsCode AndAlso T <> vbTab Then
                If T.Trim = "" Then
                    Commit()
                    Gaps.Add(Line.Length)
                ElseIf LineText AndAlso Not Placed AndAlso S.X > Limit() Then
                    ' The word goes to a new line with the words and codes joined to it.
                    Dim L As String = Line.ToString
                    Dim Inner As List(Of Integer) = Gaps.FindAll(Function(I) I < L.Length)
                    If Justify AndAlso Inner.Count > 0 AndAlso Limit() > WordEnd Then
                        Dim Spread As Single = (Limit() - WordEnd) / Inner.Count
                        For K As Integer = Inner.Count - 1 To 0 Step -1
                            L = L.Insert(Inner(K), CodeOpen & "RtzXOffset" & Spread.ToString & CodeClose)
                        Next
                    End If
                    Lines.Add(L)
                    Dim Hold As RtzState = SegStart
                    NewLine(If(Hold.LiCode <> "", Hold.LiCode, If(IndentHanging <> 0, CodeOpen & "X+" & IndentHanging.ToString & CodeClose, "")))
                    S = Hold.Copy()
                    S.X = If(Hold.LiCode <> "", Hold.Li, IndentHanging)
                    SegEnd = Single.NaN
                    For Each R As String In Seg
                        StepText(R)
                    Next
                End If
            End If
        Next
        Commit()
        If Line.Length > 0 OrElse Lines.Count = 0 Then Lines.Add(Line.ToString)
        If SetPrintFont Then PrintFont = S.Font
        Return Lines.ToArray
    End Function

    ''' <summary>
    ''' Draws the lines at PrintY, each below the last by its tallest font (times PrintVertGap and
    ''' 1 + VertGap) plus its half and quarter lines. A line of codes only takes no height. The
    ''' font and colour carry on from line to line and to the next call.
    ''' </summary>
    Public Sub PrintLines(g As Graphics, Lines() As String, Optional VertGap As Single = 0)
        If Lines Is Nothing Then Return
        Dim S As New RtzState With {.Font = PrintFont, .Color = RtzColorNow}
        For Each Line As String In Lines
            If Line Is Nothing Then Continue For
            Dim Tokens As List(Of String) = RtzTokens(Line)
            S.LineStart(PrintY)
            ' Boxes and shapes first, so the text is drawn over them.
            If S.Box IsNot Nothing OrElse Line.Contains(CodeOpen & "Box") OrElse Line.Contains(CodeOpen & "ZDraw") Then
                Dim B As RtzState = S.Copy()
                For Each T As String In Tokens
                    RtzStep(g, T, B, 1)
                Next
                RtzSpanEnd(g, B.Box, 0, 1)
            End If
            For Each T As String In Tokens
                RtzStep(g, T, S, 2)
            Next
            RtzSpanEnd(g, S.Box, 0, 2)
            RtzSpanEnd(g, S.BarHi, 1, 2)
            RtzSpanEnd(g, S.BarLo, 2, 2)
            Dim H As Single = 0
            If RtzStrip(Line) <> "" Then H = If(S.LineH > 0, S.LineH, S.Font.GetHeight(g)) * PrintVertGap * (1 + VertGap)
            PrintY = S.Y + H + S.Extra
        Next
        PrintFont = S.Font
        RtzColorNow = S.Color
    End Sub

    ''' <summary>Splits Rtz into codes, line feeds, tabs, and runs of spaces or of other text.</summary>
    Private Function RtzTokens(Text As String) As List(Of String)
        Dim Tokens As New List(Of String), I As Integer
        While I < Text.Length
            Dim C As Char = Text(I), J As Integer = I + 1
            If C = CodeOpen Then
                Dim Depth As Integer = 1
                While J < Text.Length AndAlso Depth > 0
                    If Text(J) = CodeOpen Then Depth += 1
                    If Text(J) = CodeClose Then Depth -= 1
                    J += 1
                End While
                If Depth = 0 Then Tokens.Add(Text.Substring(I, J - I)) Else J = I + 1
            ElseIf C = vbCr OrElse C = vbLf Then
                If C = vbCr AndAlso J < Text.Length AndAlso Text(J) = vbLf Then J += 1
                Tokens.Add(vbLf)
            ElseIf C = vbTab Then
                Tokens.Add(vbTab)
            ElseIf C = "»"c AndAlso Regex.IsMatch(Text.Substring(I), "^»\\[a-z]+[01]«") Then
                ' The stored form of a style code, as in the question files: »\ul1«.
                J = Text.IndexOf("«"c, I) + 1
                Tokens.Add(CodeOpen & Text.Substring(I + 1, J - I - 2) & CodeClose)
            Else
                While J < Text.Length AndAlso (Text(J) = " "c) = (C = " "c) AndAlso Text(J) <> CodeOpen AndAlso Text(J) <> "»"c AndAlso Text(J) <> vbCr AndAlso Text(J) <> vbLf AndAlso Text(J) <> vbTab
                    J += 1
                End While
                Tokens.Add(Text.Substring(I, J - I))
            End If
            I = J
        End While
        Return Tokens
    End Function

    Private Function RtzIsPosition(T As String) As Boolean
        Return T.StartsWith(CodeOpen & "Li") OrElse T.StartsWith(CodeOpen & "ZTab") OrElse T.StartsWith(CodeOpen & "RtzDots") OrElse (T.StartsWith(CodeOpen & "X") AndAlso T <> CodeOpen & "XReturn" & CodeClose)
    End Function

    ''' <summary>
    ''' Applies a token at the state's position. Mode 0 only measures, 1 draws boxes and shapes,
    ''' 2 draws the text and the rest.
    ''' </summary>
    Private Sub RtzStep(g As Graphics, Token As String, S As RtzState, Mode As Integer)
        If Token = vbLf Then Return
        If Token = vbTab Then
            S.X = CSng((Math.Floor(S.X / 50) + 1) * 50)
            Return
        End If
        If Token(0) <> CodeOpen Then
            RtzTextRun(g, Token, S, Mode)
            Return
        End If
        Dim Code As String = Token.Substring(1, Token.Length - 2)
        Dim H As Single = S.Font.GetHeight(g)
        Select Case True
            Case Code = "BoxOFF"
                RtzSpanEnd(g, S.Box, 0, Mode) : S.Box = Nothing
            Case Code = "BarHighOFF"
                RtzSpanEnd(g, S.BarHi, 1, Mode) : S.BarHi = Nothing
            Case Code = "BarLowOFF"
                RtzSpanEnd(g, S.BarLo, 2, Mode) : S.BarLo = Nothing
            Case Code = "Halfline", Code = "Quarterline"
                Dim D As Single = If(Code = "Halfline", H / 2, H / 4)
                If S.LineH = 0 Then S.Y += D Else S.Extra += D
            Case Code = "FHold"
                S.HoldFont = S.Font : S.HoldX = S.X : S.HoldY = S.Y
            Case Code = "FRestore"
                If S.HoldFont IsNot Nothing Then S.Font = S.HoldFont
            Case Code = "XReturn"
                S.X = S.HoldX
            Case Code = "YReturn"
                S.Y = S.HoldY
            Case Code.StartsWith("Box")
                RtzSpanEnd(g, S.Box, 0, Mode)
                S.Box = New RtzSpan With {.A = RtzInts(Code.Substring(3), 5)}
            Case Code.StartsWith("BarHigh")
                RtzSpanEnd(g, S.BarHi, 1, Mode)
                S.BarHi = New RtzSpan With {.A = RtzInts(Code.Substring(7), 3)}
            Case Code.StartsWith("BarLow")
                RtzSpanEnd(g, S.BarLo, 2, Mode)
                S.BarLo = New RtzSpan With {.A = RtzInts(Code.Substring(6), 3)}
            Case Code.StartsWith("RtzXOffset")
                S.X += RtzNum(Code.Substring(10))
            Case Code.StartsWith("RtzYOffset")
                S.Y += RtzNum(Code.Substring(10))
            Case Code.StartsWith("RtzDots")
                Dim X2 As Single = RtzNum(Code.Substring(7))
                If Mode = 2 AndAlso X2 > S.X + 6 Then
                    Using P As New Pen(S.Color, 1)
                        P.DashPattern = New Single() {1, 3}
                        Dim Y As Single = PY(S.Y) + RtzAscent(g, S.Font) - 1
                        g.DrawLine(P, PX(S.X + 3), Y, PX(X2 - 3), Y)
                    End Using
                End If
                S.X = Math.Max(S.X, X2)
            Case Code.StartsWith("RtzBlank")
                Dim A() As String = Code.Substring(If(Code.StartsWith("RtzBlankBig"), 11, 8)).Split("~"c)
                Dim W As Single = H * If(Code.StartsWith("RtzBlankBig"), 5, 3)
                If Mode = 2 Then
                    Dim Prompt As String = If(A.Length > 1, A(1).Replace("*", "").Trim, "")
                    If Prompt <> "" Then RtzDrawText(g, Prompt, S, S.Color)
                    Dim Style As Integer = CInt(RtzNum(A(0)))
                    RtzBarDraw(g, New RtzSpan With {.A = {If(Style > 0, Style, EnumBarStyle.Once), EnumSettingsColors.Black, 1}, .X1 = S.X, .X2 = S.X + W, .Y = S.Y, .H = H, .Asc = RtzAscent(g, S.Font)}, False)
                End If
                S.X += W : S.LineH = Math.Max(S.LineH, H)
            Case Code.StartsWith("ZMemoryDot")
                Dim A() As String = Code.Substring(10).TrimStart("§"c).Split("~"c)
                Dim W As Single = RtzNum(A(1)), Nbr As String = If(A.Length > 3, A(3).Trim, "")
                If Mode = 2 Then
                    If Nbr = "0" Then Nbr = ""
                    Dim NbrW As Single = RtzWidth(g, Nbr, S.Font), D As Single = H * 0.55F
                    Dim Xn As Single = S.X + Math.Max(W - NbrW, 0)
                    If Nbr <> "" Then RtzDrawText(g, Nbr, New RtzState With {.X = Xn, .Y = S.Y, .Font = S.Font}, S.Color)
                    Dim Xd As Single = If(Nbr = "", S.X + (W - D) / 2, Xn - D - 1)
                    ModSt.MemoryDotDrawImage(g, New Point(CInt(PX(Xd)), CInt(PY(S.Y) + (H - D) / 2)), CInt(D), 0, CType(CInt(RtzNum(A(0))), ModSt.EnumRangeFilter), "", RtzColorOf(RtzColorIndex(A(2))))
                End If
                S.X += Math.Max(W, RtzWidth(g, Nbr, S.Font)) : S.LineH = Math.Max(S.LineH, H)
            Case Code.StartsWith("ZColumnline")
                Dim A() As Integer = RtzInts(Code.Substring(11), 4)
                If Mode = 2 Then
                    Using P As New Pen(Color.Black, If(A(0) = 1, 2, 0.5F))
                        If A(0) = 2 Then P.DashStyle = DashStyle.Dot
                        g.DrawLine(P, PX(A(1)), PY(A(2)), PX(A(1)), PY(A(2) + A(3)))
                    End Using
                End If
            Case Code.StartsWith("ZDivider")
                Dim A() As String = Code.Split("~"c)
                If Mode = 2 AndAlso A.Length >= 4 Then
                    Using P As New Pen(RtzColorOf(RtzColorIndex(A(1))), If(A(0).EndsWith("Thick"), 2, If(A(0).EndsWith("Dot"), 1, 0.5F)))
                        If A(0).EndsWith("Dot") Then P.DashStyle = DashStyle.Dot
                        g.DrawLine(P, PX(RtzNum(A(2))), PY(S.Y), PX(RtzNum(A(3))), PY(S.Y))
                    End Using
                End If
            Case Code.StartsWith("ZDrawRectangle"), Code.StartsWith("ZDrawRounded")
                Dim A() As Integer = RtzInts(Code.Substring(Code.IndexOf("§"c) + 1), 7)
                Dim Round As Boolean = Code.StartsWith("ZDrawRounded")
                If Mode = 1 Then RtzShape(g, New RectangleF(PX(S.X), PY(S.Y), A(0), A(1)), Round, If(Round, Math.Max(A(6), 1) * 6, 0), A(2), A(3), Math.Max(A(4), 1) * 0.75F)
            Case Code.StartsWith("ZBorder")
                Dim A() As Integer = RtzInts(Code.Substring(7), 5)
                If Mode = 2 Then RtzShape(g, New RectangleF(PX(A(1)), PY(A(3)), A(2) - A(1), A(4) - A(3)), False, 0, -1, EnumSettingsColors.Black, 1 + A(0))
            Case Code.StartsWith("ZTab")
                S.X = Math.Max(S.X, RtzNum(Code.Substring(4)))
            Case Code.StartsWith("Li")
                S.Li = RtzNum(Code.Substring(2)) : S.LiCode = Token : S.X = Math.Max(S.X, S.Li)
            Case Code.StartsWith("\b"), Code.StartsWith("\i"), Code.StartsWith("\ul")
                Dim Bit As FontStyle = If(Code(1) = "b"c, FontStyle.Bold, If(Code(1) = "i"c, FontStyle.Italic, FontStyle.Underline))
                S.Font = RtzFontGet(S.Font.Name, S.Font.Size, If(Code.EndsWith("0"), S.Font.Style And Not Bit, S.Font.Style Or Bit))
            Case Code.StartsWith("cf")
                S.Color = RtzColorOf(RtzColorIndex(Code.Substring(2)))
            Case Code.StartsWith("Bub")
                RtzBubbles(g, Code.Substring(3).Split("~"c), S, Mode)
            Case Code.StartsWith("X")
                If Code.StartsWith("X+") Then S.X += RtzNum(Code.Substring(2)) Else S.X = RtzNum(Code.Substring(1))
            Case Code.StartsWith("Y")
                S.Y = RtzNum(Code.Substring(1))
            Case Code.StartsWith("F")
                Dim A() As String = Code.Substring(1).Split("~"c)
                If A.Length >= 3 Then
                    Dim Size As Single = RtzNum(A(1))
                    S.Font = RtzFontGet(A(0), If(Size > 0, Size, S.Font.Size), CType(CInt(RtzNum(A(2))), FontStyle))
                End If
        End Select
    End Sub

    ''' <summary>A run of text at the state's position, under the open box and bars.</summary>
    Private Sub RtzTextRun(g As Graphics, Text As String, S As RtzState, Mode As Integer)
        Dim W As Single = RtzWidth(g, Text, S.Font), H As Single = S.Font.GetHeight(g), Blank As Boolean = Text.Trim = ""
        S.LineH = Math.Max(S.LineH, H)
        For Each Sp As RtzSpan In {S.Box, S.BarHi, S.BarLo}
            If Sp Is Nothing Then Continue For
            If Blank AndAlso Sp Is S.BarHi AndAlso Sp.A(2) = 0 Then
                RtzSpanEnd(g, Sp, 1, Mode)
                Continue For
            End If
            If Single.IsNaN(Sp.X1) Then Sp.X1 = S.X : Sp.Y = S.Y
            Sp.X2 = S.X + W : Sp.H = Math.Max(Sp.H, H) : Sp.Asc = Math.Max(Sp.Asc, RtzAscent(g, S.Font))
        Next
        If Mode = 2 AndAlso Not Blank Then RtzDrawText(g, Text, S, If(S.Box IsNot Nothing AndAlso S.Box.A(3) >= 0, RtzColorOf(S.Box.A(3)), S.Color))
        S.X += W
    End Sub

    Private Sub RtzDrawText(g As Graphics, Text As String, S As RtzState, Col As Color)
        Using B As New SolidBrush(Col)
            g.DrawString(Text, S.Font, B, PX(S.X), PY(S.Y), RtzFormat())
        End Using
    End Sub

    ''' <summary>Draws a box (in mode 1) or bar (in mode 2) up to the text so far; it goes on after.</summary>
    Private Sub RtzSpanEnd(g As Graphics, Sp As RtzSpan, Kind As Integer, Mode As Integer)
        If Sp Is Nothing OrElse Single.IsNaN(Sp.X1) Then Return
        If Kind = 0 AndAlso Mode = 1 AndAlso Sp.A(0) <> EnumBoxStyle.None Then
            Dim Pad As Single = If(Sp.A(4) = 1, Sp.H / 4, 1)
            RtzShape(g, New RectangleF(PX(Sp.X1) - Pad, PY(Sp.Y), Sp.X2 - Sp.X1 + 2 * Pad, Sp.H), Sp.A(0) = EnumBoxStyle.Round, Sp.H / 2, Sp.A(2), Sp.A(1), 0.75F)
        End If
        If Kind > 0 AndAlso Mode = 2 Then RtzBarDraw(g, Sp, Kind = 2)
        Sp.X1 = Single.NaN
        Sp.H = 0 : Sp.Asc = 0
    End Sub

    Private Sub RtzBarDraw(g As Graphics, Sp As RtzSpan, Low As Boolean)
        Dim Style As EnumBarStyle = CType(Sp.A(0), EnumBarStyle)
        Dim Y As Single = PY(Sp.Y) + If(Low, Sp.H + 1, Sp.Asc + 1.5F)
        Using P As New Pen(RtzColorOf(Sp.A(1)), If(Style = EnumBarStyle.Thick, 2.5F, If(Style = EnumBarStyle.Thin, 0.4F, 0.8F)))
            If Style = EnumBarStyle.Dots Then P.DashStyle = DashStyle.Dot
            Dim Count As Integer = If(Style = EnumBarStyle.Twice, 2, If(Style = EnumBarStyle.Thrice, 3, 1))
            For I As Integer = 0 To Count - 1
                g.DrawLine(P, PX(Sp.X1), Y + I * 2.2F, PX(Sp.X2), Y + I * 2.2F)
            Next
        End Using
    End Sub

    ''' <summary>A filled and bordered rectangle or rounded rectangle; colour -1 is not drawn.</summary>
    Private Sub RtzShape(g As Graphics, R As RectangleF, Round As Boolean, Radius As Single, Back As Integer, Border As Integer, PenWidth As Single)
        If R.Width <= 0 OrElse R.Height <= 0 Then Return
        Using Path As GraphicsPath = RoundedPath(R, If(Round, 2 * Math.Min(Radius, Math.Min(R.Width, R.Height) / 2), 0))
            If Back >= 0 Then
                Using B As New SolidBrush(RtzColorOf(Back))
                    g.FillPath(B, Path)
                End Using
            End If
            If Border >= 0 Then
                Using P As New Pen(RtzColorOf(Border), PenWidth)
                    g.DrawPath(P, Path)
                End Using
            End If
        End Using
    End Sub

    ''' <summary>Question Nbr and its answer bubble (the answer code in it, when given) at column, row of a grid below the line top.</summary>
    Private Sub RtzBubbles(g As Graphics, A() As String, S As RtzState, Mode As Integer)
        If A.Length < 3 Then Return
        Dim H As Single = S.Font.GetHeight(g), RowH As Single = H * 1.5F, Row As Integer = CInt(RtzNum(A(1)))
        S.Extra = Math.Max(S.Extra, Row * RowH + H * 0.3F)
        If Mode <> 2 Then Return
        Dim X As Single = (RtzNum(A(0)) - 1) * 185, Y As Single = S.Y + (Row - 1) * RowH + H * 0.3F
        RtzDrawText(g, A(2) & ".", New RtzState With {.X = X + 28 - RtzWidth(g, A(2) & ".", S.Font), .Y = Y, .Font = S.Font}, Color.Black)
        Dim R As New RectangleF(PX(X + 34), PY(Y) - H * 0.1F, H * 1.2F, H * 1.2F)
        g.DrawEllipse(Pens.Black, R)
        If A.Length > 3 AndAlso A(3).Trim <> "" Then
            Using Bold As New Font(S.Font, FontStyle.Bold), F As New StringFormat With {.Alignment = StringAlignment.Center, .LineAlignment = StringAlignment.Center}
                g.DrawString(A(3).Trim, Bold, Brushes.Black, R, F)
            End Using
        End If
    End Sub

#End Region

#Region "Helpers"

    Private Function PX(X As Single) As Single
        Return PrintMarginLeft + PrintGutterLeft + X
    End Function

    Private Function PY(Y As Single) As Single
        Return PrintMarginTop + Y
    End Function

    Private Function RtzFormat() As StringFormat
        If RtzFormatX Is Nothing Then
            RtzFormatX = New StringFormat(StringFormat.GenericTypographic)
            RtzFormatX.FormatFlags = RtzFormatX.FormatFlags Or StringFormatFlags.MeasureTrailingSpaces Or StringFormatFlags.NoWrap
        End If
        Return RtzFormatX
    End Function

    Private Function RtzWidth(g As Graphics, Text As String, F As Font) As Single
        If String.IsNullOrEmpty(Text) Then Return 0
        Return g.MeasureString(Text, F, PointF.Empty, RtzFormat()).Width
    End Function

    ''' <summary>The baseline below the top of a line of F.</summary>
    Private Function RtzAscent(g As Graphics, F As Font) As Single
        Return F.GetHeight(g) * F.FontFamily.GetCellAscent(F.Style) / Math.Max(1, F.FontFamily.GetLineSpacing(F.Style))
    End Function

    Private Function RtzFontGet(Name As String, Size As Single, Style As FontStyle) As Font
        Dim Key As String = Name & "|" & Size.ToString(CultureInfo.InvariantCulture) & "|" & CInt(Style)
        Dim F As Font = Nothing
        If Not RtzFonts.TryGetValue(Key, F) Then
            Try
                F = New Font(Name, Size, Style)
            Catch ex As ArgumentException
                F = New Font(Name, Size)
            End Try
            RtzFonts(Key) = F
        End If
        Return F
    End Function

    Private Function RtzFontCode(F As Font) As String
        Return CodeOpen & "F" & F.Name & "~" & F.Size.ToString & "~" & CInt(F.Style).ToString & CodeClose
    End Function

    Private Function RtzNum(Text As String) As Single
        Dim V As Single
        If Single.TryParse(Text, NumberStyles.Float, CultureInfo.CurrentCulture, V) Then Return V
        Return CSng(Val(Text))
    End Function

    ''' <summary>The numbers of a code's fields, at least Count of them.</summary>
    Private Function RtzInts(Text As String, Count As Integer) As Integer()
        Dim A() As String = Text.Split("~"c)
        Dim N(Math.Max(Count, A.Length) - 1) As Integer
        For I As Integer = 0 To A.Length - 1
            N(I) = CInt(RtzNum(A(I)))
        Next
        Return N
    End Function

    ''' <summary>A colour field: a number, or a colour code.</summary>
    Private Function RtzColorIndex(Text As String) As Integer
        Return CInt(RtzNum(Text.Replace(CodeOpen & "cf", "").Replace(CodeClose, "")))
    End Function

    Private Function RtzColorOf(Index As Integer) As Color
        If SettingsColors IsNot Nothing AndAlso Index >= 0 AndAlso Index <= SettingsColors.GetUpperBound(1) Then Return SettingsColors(0, Index).Color
        Return Color.Black
    End Function

#End Region

#Region "Tables"

    Public Function CellInit() As StructCell
        Dim Cell As New StructCell With {.BorderWidth = 1}
        Cell.Heading.Text = "" : Cell.Heading.Forecolor = Color.Black
        Cell.Body.Text = "" : Cell.Body.Forecolor = Color.Black
        Return Cell
    End Function

    Public Function ClusterInit() As StructCluster
        Return New StructCluster With {.Cells = New List(Of StructCell), .HeightFactor = 0.5, .Padding = 1}
    End Function

    ''' <summary>
    ''' Draws the cells side by side at Cluster.Y (page coordinates): a heading band when a cell
    ''' has a heading, then the body (TotalHeightBody high, or its lines plus HeightFactor of a
    ''' line). Returns the height drawn.
    ''' </summary>
    Public Function ClusterDraw(g As Graphics, Cluster As StructCluster) As Single
        Dim FontBody As Font = If(Cluster.FontBody, PrintFont)
        Dim FontHeading As Font = If(Cluster.FontHeading, RtzFontGet(FontBody.Name, FontBody.Size, FontStyle.Bold))
        Dim HeadLines As Integer = 0, BodyLines As Integer = 1
        For Each Cell As StructCell In Cluster.Cells
            If Not String.IsNullOrEmpty(Cell.Heading.Text) Then HeadLines = Math.Max(HeadLines, RtzCellLines(Cell.Heading.Text).Length)
            BodyLines = Math.Max(BodyLines, RtzCellLines(Cell.Body.Text).Length)
        Next
        Dim HeadH As Single = If(HeadLines > 0, HeadLines * FontHeading.GetHeight(g) + 2 * Cluster.Padding, 0)
        Dim BodyH As Single = Cluster.TotalHeightBody
        If BodyH <= 0 Then BodyH = (BodyLines + Cluster.HeightFactor) * FontBody.GetHeight(g) + 2 * Cluster.Padding
        For Each Cell As StructCell In Cluster.Cells
            If HeadH > 0 Then RtzCellText(g, Cell, Cell.Heading, FontHeading, New RectangleF(Cell.X, Cluster.Y, Cell.Width, HeadH), Cluster.Padding)
            RtzCellText(g, Cell, Cell.Body, If(Cell.Font, FontBody), New RectangleF(Cell.X, Cluster.Y + HeadH, Cell.Width, BodyH), Cluster.Padding)
            If Cell.BorderWidth > 0 Then
                Using P As New Pen(Color.Black, Cell.BorderWidth)
                    g.DrawRectangle(P, Cell.X, Cluster.Y, Cell.Width, HeadH + BodyH)
                    If HeadH > 0 Then g.DrawLine(P, Cell.X, Cluster.Y + HeadH, Cell.X + Cell.Width, Cluster.Y + HeadH)
                End Using
            End If
        Next
        Return HeadH + BodyH
    End Function

    Private Function RtzCellLines(Text As String) As String()
        Return If(Text, "").Replace(vbCr, "").Split(vbLf(0))
    End Function

    ''' <summary>A cell's text in R: lines in bands top to bottom, tab parts in columns, centred.</summary>
    Private Sub RtzCellText(g As Graphics, Cell As StructCell, Part As StructCellText, F As Font, R As RectangleF, Padding As Single)
        If Not Part.Backcolor.IsEmpty Then
            Using B As New SolidBrush(Part.Backcolor)
                g.FillRectangle(B, R)
            End Using
        End If
        Dim Lines() As String = RtzCellLines(Part.Text)
        Dim Cols As Integer = 1
        For Each L As String In Lines
            Cols = Math.Max(Cols, L.Split(vbTab(0)).Length)
        Next
        Dim BandH As Single = R.Height / Lines.Length, ColW As Single = R.Width / Cols
        Using B As New SolidBrush(If(Part.LightGray, Color.LightGray, If(Part.Forecolor.IsEmpty, Color.Black, Part.Forecolor))),
              Sf As New StringFormat With {.Alignment = StringAlignment.Center, .LineAlignment = StringAlignment.Center},
              P As New Pen(Color.Black, Math.Max(Cell.BorderWidth / 2, 0.5F))
            For I As Integer = 0 To Lines.Length - 1
                Dim Parts() As String = Lines(I).Split(vbTab(0))
                For J As Integer = 0 To Parts.Length - 1
                    g.DrawString(Parts(J), F, B, New RectangleF(R.X + J * ColW + Padding, R.Y + I * BandH, ColW - 2 * Padding, BandH), Sf)
                Next
                If Cell.SplitLineVert AndAlso I > 0 Then g.DrawLine(P, R.X, R.Y + I * BandH, R.Right, R.Y + I * BandH)
            Next
            If Cell.SplitLineHorz Then
                For J As Integer = 1 To Cols - 1
                    g.DrawLine(P, R.X + J * ColW, R.Y, R.X + J * ColW, R.Bottom)
                Next
            End If
        End Using
    End Sub

#End Region

#Region "Rtf"

    ''' <summary>Rtz as RTF: styles, fonts, colours (table indexes + 1), boxes, bars, tabs, line feeds.</summary>
    Public Function RtzToRtf(Rtz As String) As String
        Dim Sb As New StringBuilder
        For Each T As String In RtzTokens(If(Rtz, ""))
            If T = vbLf Then
                Sb.Append("\par ")
            ElseIf T = vbTab Then
                Sb.Append("\tab ")
            ElseIf T(0) <> CodeOpen Then
                For Each C As Char In T
                    If AscW(C) > 127 Then Sb.Append("\u" & CShort(AscW(C) - If(AscW(C) > 32767, 65536, 0)) & "?") Else Sb.Append(C)
                Next
            Else
                Dim Code As String = T.Substring(1, T.Length - 2)
                Select Case True
                    Case Code = "\b1", Code = "\i1", Code = "\ul1"
                        Sb.Append(Code.Substring(0, Code.Length - 1) & " ")
                    Case Code = "\b0", Code = "\i0"
                        Sb.Append(Code & " ")
                    Case Code = "\ul0", Code = "BarHighOFF", Code = "BarLowOFF"
                        Sb.Append("\ulnone ")
                    Case Code = "BoxOFF"
                        Sb.Append("\highlight0\cf0 ")
                    Case Code.StartsWith("cf")
                        Sb.Append("\cf" & (RtzColorIndex(Code.Substring(2)) + 1) & " ")
                    Case Code.StartsWith("Box")
                        Dim A() As Integer = RtzInts(Code.Substring(3), 5)
                        Sb.Append("\highlight" & (A(2) + 1) & "\cf" & (A(3) + 1) & " ")
                    Case Code.StartsWith("BarHigh"), Code.StartsWith("BarLow")
                        Select Case CType(RtzInts(Code.Substring(If(Code.StartsWith("BarHigh"), 7, 6)), 1)(0), EnumBarStyle)
                            Case EnumBarStyle.Twice : Sb.Append("\uldb ")
                            Case EnumBarStyle.Thrice, EnumBarStyle.Thick : Sb.Append("\ulth ")
                            Case EnumBarStyle.Dots : Sb.Append("\uld ")
                            Case Else : Sb.Append("\ul ")
                        End Select
                    Case Code.StartsWith("X"), Code.StartsWith("Li"), Code.StartsWith("ZTab"), Code.StartsWith("RtzDots")
                        If Code <> "XReturn" Then Sb.Append("\tab ")
                    Case Code.StartsWith("F") AndAlso Code <> "FHold" AndAlso Code <> "FRestore"
                        Dim A() As String = Code.Substring(1).Split("~"c)
                        If A.Length >= 3 Then
                            Dim Style As Integer = CInt(RtzNum(A(2)))
                            Sb.Append("\f" & RtfFontIndex(A(0)) & If(RtzNum(A(1)) > 0, "\fs" & CInt(RtzNum(A(1)) * 2), "") & If((Style And 1) <> 0, "\b", "\b0") & If((Style And 2) <> 0, "\i ", "\i0 "))
                        End If
                End Select
            End If
        Next
        Return Sb.ToString
    End Function

    Private Function RtfFontIndex(Name As String) As Integer
        If SettingsFonts Is Nothing Then Return 0
        For I As Integer = 0 To SettingsFonts.GetUpperBound(1)
            If SettingsFonts(0, I).Font IsNot Nothing AndAlso SettingsFonts(0, I).Font.Name = Name Then Return I
        Next
        Return 0
    End Function

    ''' <summary>The font table of the settings fonts, \f index = EnumSettingsFonts; Charset adds \fcharset0.</summary>
    Public Function RtfFontTable(Charset As Boolean) As String
        Dim Sb As New StringBuilder("{\fonttbl")
        If SettingsFonts IsNot Nothing Then
            For I As Integer = 0 To SettingsFonts.GetUpperBound(1)
                Dim Name As String = If(SettingsFonts(0, I).Font Is Nothing, PrintFont.Name, SettingsFonts(0, I).Font.Name)
                Sb.Append("{\f" & I & "\fnil" & If(Charset, "\fcharset0", "") & " " & Name & ";}")
            Next
        End If
        Return Sb.Append("}").ToString
    End Function

    ''' <summary>The colour table of the settings colours: \cf n+1 is colour n (\cf0 automatic).</summary>
    Public Function RtfColorTable() As String
        Dim Sb As New StringBuilder("{\colortbl ;")
        If SettingsColors IsNot Nothing Then
            For I As Integer = 0 To SettingsColors.GetUpperBound(1)
                Dim C As Color = SettingsColors(0, I).Color
                Sb.Append("\red" & C.R & "\green" & C.G & "\blue" & C.B & ";")
            Next
        End If
        Return Sb.Append("}").ToString
    End Function

    ''' <summary>
    ''' Paragraph indents (twips) and the tab stops of a layout, set from the font size: for the
    ''' concordance, the word, section id, reference and context columns.
    ''' </summary>
    Public Function RtfTabTable(Table As EnumTabTable, FontSize As Single, LeftIndent As Integer, FirstIndent As Integer) As String
        Dim Em As Integer = CInt(FontSize * 20)
        Dim Stops() As Integer = {}
        Select Case Table
            Case EnumTabTable.Concordance
                Stops = {14 * Em, 18 * Em, 25 * Em}
        End Select
        Dim Sb As New StringBuilder("\pard\li" & LeftIndent & "\fi" & FirstIndent)
        For Each X As Integer In Stops
            Sb.Append("\tx" & (LeftIndent + X))
        Next
        Return Sb.Append(" ").ToString
    End Function

#End Region

End Module
