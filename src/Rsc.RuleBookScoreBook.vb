' Builds print layouts for three resources: a rapid-fire question list, a rule book read from a
' SQLite file, and a score book or score pad. Every layout is a list of markup strings in which
' embedded codes such as ├Y, ├X and ├Li set the position and indent, and PrintLines or RtzParse
' then draws or wraps them. RuleBook_Init and ScoreBook_Init must run before their print routines,
' because they fill the element lists and set IMax. Each print routine is then called once per
' page and keeps its progress in shared module state: PageCount, IStart, PrintY and, for the rule
' book, each element's CarryoverLines.
Imports System.Data.SQLite
Imports System.Drawing.Printing
Imports System.IO
Imports NorvoVex.ModCommon
Imports NorvoVex.ModSettings
Imports NorvoVex.ModSt
Imports NorvoVex.ModRtz
Imports NorvoVex.ModSql
Imports System.Drawing
Imports DevComponents.DotNetBar
Imports NorvoVex.ModPrint
Imports NorvoVex.ModListViewExReport

Partial Module Rsc

#Region "Constantsx"


#End Region

#Region "Structures"

#End Region

#Region "Globals"

#End Region

#Region "Rapid Fire"

    ''' <summary>
    ''' Lays out one part's questions as markup lines. Each run of consecutive questions with the
    ''' same verse gets a reference marker and, in WithVerses mode, the verse text in a rounded box.
    ''' Each question then takes one row, with the question on the left and its numbered answers on
    ''' the right. Ystart is advanced by the full height used, and TotalLineCount is added to, never
    ''' reset, so callers can total it across parts.
    ''' </summary>
    Private Function RapidFire_GetParsedLines(ByVal g As Graphics, ByVal RapidFireConfig As EnumRapidFireConfig,
                                              ByVal Fontx As EnumSettingsFonts, ByVal Fontsize As Single, ByVal DocSize As Size,
                                              ByVal Scale As Single, ByVal Part As StructUnitPart,
                                              ByVal CondenseFlag As Boolean, ByVal SaveToImage As Boolean,
                                              ByVal Xstart As Single, ByRef Ystart As Single,
                                              ByRef TotalLineCount As Integer) As List(Of String)

        Dim Lines As New List(Of String)

        ' The fixed gaps scale with the drawing scale; with Scale 2 they are 6 units between
        ' questions and 8 after the last one.
        Dim YgapReference As Single = 3 * Scale
        Dim YGapEnd As Single = 4 * Scale

        ' All three sizes derive from the scaled base size. With Fontsize 10 and Scale 1.5,
        ' Fontsize1 and Fontsize3 are 15 and the reference font Fontsize2 is 12.
        Dim Fontsize1 As Single = Fontsize * Scale
        Dim QuestionWidthFactor As Single = 0.65
        Dim Fontsize2 As Single = Fontsize1 * 0.8
        Dim Fontsize3 As Single = Fontsize1

        Dim ColReferenceX As Single
        Dim ColReferenceWidth As Single
        Dim ColQuestionX As Single
        Dim ColQuestionWidth As Single
        Dim ColNumberX As Single
        Dim ColNumberWidth As Single
        Dim ColAnswerX As Single
        Dim ColAnswerWidth As Single
        Dim ColOriginWidth As Single

        ColReferenceX = Xstart
        ' The reference column is as wide as two characters in a font 1.75 times the reference
        ' size, which leaves room for the memory dot and the verse number.
        Using F As New System.Drawing.Font(SettingsFonts(0, Fontx).Font.Name, Fontsize2 * 1.75)
            ColReferenceWidth = ModCommon.MeasureWidth("XX", F)
        End Using
        ' Verse text wraps across the whole width except the reference column and a 3-unit margin.
        ColOriginWidth = DocSize.Width - ColReferenceWidth - 3
        ColQuestionX = Xstart + ColReferenceWidth + 5 * Scale
        ' The question column ends at 65% of the page width. With a width of 1000 and ColQuestionX
        ' at 40, it is 610 wide.
        ColQuestionWidth = DocSize.Width * QuestionWidthFactor - ColQuestionX
        ColNumberX = Xstart + ColQuestionX + ColQuestionWidth + 15 * Scale
        Using F As New System.Drawing.Font(SettingsFonts(0, Fontx).Font.Name, Fontsize3)
            ColNumberWidth = ModCommon.MeasureWidth("X", F)
        End Using
        ' The answer column starts one character width after the number column and runs to the
        ' right edge.
        ColAnswerX = ColNumberX + ColNumberWidth
        ColAnswerWidth = DocSize.Width - ColAnswerX

        ' Row heights come from the height of one "X": Fhq at the verse font is used for verse
        ' lines, and FhA at the question and answer font is used for rows.
        Dim Fhq As Single
        Using F As New System.Drawing.Font(SettingsFonts(0, Fontx).Font.Name, Fontsize1)
            Fhq = MeasureTextHeight(g, "X", F)
        End Using
        Dim FhA As Single
        Using F As New System.Drawing.Font(SettingsFonts(0, Fontx).Font.Name, Fontsize3)
            FhA = MeasureTextHeight(g, "X", F)
        End Using

        Dim Hx As StructHiliteMode = Nothing
        Hx.Mode = EnumHiliteMode.None
        Hx.BoldEverything = True
        Hx.BaseColorx = EnumSettingsColors.MainText

        Dim BorderColorx As EnumSettingsColors = EnumSettingsColors.BoxBorderGray
        Dim RefBackColorx As EnumSettingsColors = EnumSettingsColors.BoxBackgroundGray
        Dim DividerColorx As EnumSettingsColors = EnumSettingsColors.BoxDividerGray

        ' PrevRef starts at 0, so the first question opens a reference block unless its Refx is
        ' also 0.
        Dim PrevRef As Integer

        For IQ As Integer = 0 To Part.Sqs.Count - 1

            Dim Sq As StructSq = Part.Sqs(IQ)

            ' A new block starts whenever the reference differs from the one before. A verse that
            ' comes back after another verse gets a second block.
            If PrevRef <> Sq.Refx Then

                ' Adds 5 scaled units between reference blocks but none above the first.
                If IQ <> 0 Then Ystart = Ystart + 5 * Scale

                ' The reference marker sits at the column's X and sets the reference font. It
                ' holds a memory-dot command whose tilde-separated arguments are the verse's
                ' memory value, the column width, 0 and the verse number.
                Dim RefString As String = "├X" & ColReferenceX.ToString & "┤" & RtzFontx(Fontx, Fontsize2, -1, 0, 0) &
                                          "├ZMemoryDot§" & CStr(TextData.Verses(Sq.Refx)._Memory) & "~" &
                                          ColReferenceWidth.ToString & "~0~" & TextData.Verses(Sq.Refx).Nbr.ToString & "~┤"

                Select Case RapidFireConfig

                    Case EnumRapidFireConfig.WithVerses

                        ' The verse is highlighted, wrapped to ColOriginWidth, and then every
                        ' wrapped line is indented to the question column.
                        Dim Sx As String = "├Y" & Ystart.ToString &
                                                       "┤" & HiliteFormat(TextData.Verses(Sq.Refx).Text, Hx, Nothing, False, Nothing, 0, 1, Fontsize1, "")
                        Dim Parsed() As String = RtzParse(g, True, Sx, ColOriginWidth,
                                                          0, 0, False, False)
                        RtzLinesPrefix(Parsed, "├Li" & ColQuestionX.ToString & "┤")
                        TotalLineCount += Parsed.Length

                        ' HqTotal is the verse block height, and HqSep adds 5% of a line to the
                        ' box. Three lines at Fhq 20 give HqTotal 60 and HqSep 1.
                        Dim HqTotal As Integer = CInt(Parsed.Length * Fhq)
                        Dim HqSep As Integer = Fhq * 0.05

                        Dim SpaceAfter As String = String.Empty
                        ' The spacing suffix on the box command depends on the paper size; any
                        ' size not listed passes none.
                        Select Case InResourceParams.PaperSize
                            Case EnumPaperSize.Letter
                                SpaceAfter = "~2~0~2"
                            Case EnumPaperSize.HORZ_VIRTUAL, EnumPaperSize.HORZ, EnumPaperSize.DELUXE_VIRTUAL, EnumPaperSize.DELUXE
                                SpaceAfter = "~1~0~1"
                            Case EnumPaperSize.DELUXE_IMAGE
                                SpaceAfter = "~2~0~2"
                            Case Else
                        End Select

                        Dim Gap As Single = 2
                        ' The first verse line is prefixed with the rounded background box, the
                        ' reference marker, and a second ├Y at the same Ystart. Without that
                        ' second ├Y the verse text would not start level with the top of the box.
                        ' The box starts Gap left of the question column, is shifted by the print
                        ' gutter, and is tall enough to cover every verse line.
                        Parsed(0) = "├Y" & Ystart.ToString & "┤" & "├X" & (PrintGutterLeft + ColQuestionX - Gap).ToString & "┤" &
                                    "├ZDrawRounded§" & (DocSize.Width - ColQuestionX + Gap * 2 + Xstart).ToString & "~" & (Parsed.Length * Fhq + HqSep).ToString & "~" &
                                    RefBackColorx & "~" & BorderColorx & SpaceAfter & "┤" & RefString &
                                    "├Y" & Ystart.ToString & "┤" & Parsed(0)
                        Parsed(Parsed.GetUpperBound(0)) &= "├\b0┤"
                        Ystart = Ystart + HqTotal

                        Lines.AddRange(Parsed)

                    ' Without verses, only the reference marker is emitted at the current Y; no
                    ' box or verse text is added.
                    Case EnumRapidFireConfig.WithoutVerses
                        If Part.Sqs.Count > 0 Then
                            Lines.Add("├Y" & Ystart.ToString & "┤" & RefString)
                        End If

                End Select

                PrevRef = Sq.Refx

            End If

            ' Every question gets this gap, whether or not it started a new reference block.
            Ystart = Ystart + YgapReference

            Dim Q As String = Sq.Question
            ' Angle-bracketed sections and pipe characters are removed from the question, and then
            ' the result is trimmed.
            Q = BracketsDelete("<>", Q, "", 0, -1, False)
            Q = Q.Replace("|", "")
            Q = Q.Trim

            Dim Hq As String = RtzColorx(EnumSettingsColors.Used0, False) & RtzFontx(Fontx, Fontsize3, 0, 0, 0) & Q

            ' More than one "=" in the answer counts as several answers, so "(n)" is appended. The
            ' non-breaking space keeps the count from wrapping away from the last word; an answer
            ' with two "=" signs adds "(2)".
            Dim AnswerCount As Integer = IndexOfCount(Sq.Answer, "=")
            If AnswerCount > 1 Then
                Hq = Hq & ChrW(160) & "(" & AnswerCount.ToString & ")"
            End If

            ' The question wraps within its column, and every wrapped line is positioned at the
            ' question column's X.
            Dim Parsed1() As String = RtzParse(g, True, Hq, ColQuestionWidth + Xstart,
                                               0, 0, False, False)
            RtzLinesPrefix(Parsed1, "├X" & ColQuestionX & "┤")
            Dim Total1 As Integer = CInt(Parsed1.Length * FhA)
            Dim A As String = Sq.Answer
            ' The answer is laid out with arrow bullets: numbers at ColNumberX and text at
            ' ColAnswerX. CondenseFlag is passed to SqFormat, and the colour is reset afterwards.
            A = RtzFontx(Fontx, Fontsize3, 0, 0, 0) & SqFormat(A, Nothing, EnumSqBullet.Arrow,
            0, ColNumberX, ColAnswerX,
            0, 1, Fontsize3, False, False, True, CondenseFlag)
            A = A & "├cf" & CStr(0) & "┤"

            ' Any run of commas is reduced to single commas before wrapping.
            A = StringReplaceAll(A, ",,", ",")

            Dim Parsed2() As String = RtzParse(g, True, A, ColAnswerX + ColAnswerWidth + Xstart,
                                               0, 0, False, False)
            Dim Total2 As Integer = CInt(Parsed2.Length * FhA)

            ' The row is as tall as the taller column. A question of 2 lines beside an answer of 3
            ' lines at FhA 18 gives a Total of 54.
            Dim Total As Integer = Total1
            If Total2 > Total Then Total = Total2

            Dim NbrLines As Integer = 0
            ' Both columns' first lines are pinned to the same Ystart, so question and answer
            ' start level with each other.
            If Parsed1 IsNot Nothing Then
                Parsed1(0) = "├Y" & Ystart.ToString & "┤" & Parsed1(0)
                Lines.AddRange(Parsed1)
                NbrLines = Parsed1.Length
            End If

            If Parsed2 IsNot Nothing Then
                Parsed2(0) = "├Y" & Ystart.ToString & "┤" & Parsed2(0)
                Lines.AddRange(Parsed2)
                If Parsed2.Length > NbrLines Then NbrLines = Parsed2.Length
            End If

            ' The line count takes the taller column, not the sum of both.
            TotalLineCount += NbrLines

            Ystart = Ystart + Total

            ' NextRef stays 0 for the last question, so no divider is drawn below it in WithVerses
            ' mode.
            Dim NextRef As Integer = 0
            If IQ < Part.Sqs.Count - 1 Then NextRef = Part.Sqs(IQ + 1).Refx

            ' Not binds before And, and And before Or. In WithoutVerses mode every row gets a
            ' divider. With verses, a divider appears only when another question follows under the
            ' same verse, or the next Refx is 0. The divider sits 20% of a line above the new
            ' Ystart.
            If RapidFireConfig = EnumRapidFireConfig.WithoutVerses Or
            Not (IQ = Part.Sqs.Count - 1) And (NextRef = 0 Or Sq.Refx = NextRef) Then
                Lines.Add("├Y" & (Ystart - FhA * 0.2).ToString & "┤" & RtzDivider("├ZDividerThin~",
                    DividerColorx, ColQuestionX, DocSize.Width + Xstart))
            End If

        Next

        ' Adds the end gap. In WithoutVerses mode, a part with one question on a verse with a
        ' nonzero memory value gets another 5 scaled units.
        Ystart = Ystart + YGapEnd
        If RapidFireConfig = EnumRapidFireConfig.WithoutVerses Then
            If Part.Sqs.Count = 1 AndAlso TextData.Verses(Part.Sqs(0).Refx)._Memory <> 0 Then
                Ystart = Ystart + 5 * Scale
            End If
        End If

        ' The image is named with the first and last questions' references. This indexing needs at
        ' least one question in the part.
        If SaveToImage Then
            Dim Ref1 As Integer = Part.Sqs(0).Refx
            Dim Ref2 As Integer = Part.Sqs(Part.Sqs.Count - 1).Refx
            ImageCreateFromParsedLines("RF", DocSize, Ystart, Ref1, Ref2, Lines)
        End If

        Return Lines

    End Function

#End Region

#Region "Rule Book"

    ''' <summary>
    ''' Asks the user for a rule-book database and loads its RuleBookElement rows, in key order,
    ''' into RuleBookElements. The version is the file name's first space-separated word, so "A1
    ''' Rules.datadb" gives "A1". If the dialog is cancelled, the result is an empty array and IMax
    ''' is -1, so printing has no elements to flow.
    ''' </summary>
    Private Sub RuleBook_Init()

        RuleBookElements = Nothing

        Dim RuleBookElementsx As New List(Of StructRuleBookElement)

        Dim DialogOpen As New OpenFileDialog

        With DialogOpen
            .AutoUpgradeEnabled = False
            .Title = "Select file to print"
            .InitialDirectory = PathRuleBooks
            .Filter = "RTF Files|*.datadb"
            .Multiselect = False
        End With

        If DialogOpen.ShowDialog = DialogResult.OK Then

            Dim FInfo As New FileInfo(DialogOpen.FileName)
            Dim Names() As String = FInfo.Name.Split(" "c)
            RuleBookVersion = Names(0)

            Dim CnRuleBook As SQLiteConnection

            CnRuleBook = SQLiteConn(DialogOpen.FileName)

            Dim RecordCount1 As Integer = -1

            Dim Rdr As SQLiteDataReader
            Rdr = SQLiteDr(CnRuleBook, "SELECT * FROM RuleBookElement ORDER BY RuleBookElementKey",
                           RecordCount1)

            Dim RecordNbr As Integer

            If Rdr.HasRows Then

                Do While Rdr.Read()

                    ' Progress is reported before the counter is incremented, so it runs from 0 up
                    ' to one less than the record count.
                    UpdateProgress(True, RecordNbr, RecordCount1, "")
                    RecordNbr += 1

                    Dim E As StructRuleBookElement = Nothing

                    E.NewPage = SqlGetValueInt(Rdr, "RuleBookElementNewPage")
                    E.Type = CType(SqlGetValueInt(Rdr, "RuleBookElementType"), EnumRuleBookElement)
                    E.Indent = SqlGetValueInt(Rdr, "RuleBookElementIndent")
                    E.Tag = SqlGetValueStr(Rdr, "RuleBookElementTag")
                    E.Rtf = SqlGetValueStr(Rdr, "RuleBookElementRtf")

                    ' There are two carryover lists per element, one for each layout column index
                    ' 0 and 1. RuleBook_PrintPage keeps overflow lines in them, separately for
                    ' each column.
                    ReDim E.CarryoverLines(1)
                    For I1 As Integer = 0 To 1
                        E.CarryoverLines(I1) = New List(Of String)
                    Next

                    RuleBookElementsx.Add(E)

                Loop

            End If

            ' The reader is closed before its connection.
            Rdr.Close()
            Rdr.Dispose()
            CnRuleBook.Close()
            CnRuleBook.Dispose()

        End If

        DialogOpen.Dispose()
        DialogOpen = Nothing

        ' Runs whether or not a file was chosen, so RuleBookElements is never left Nothing after
        ' this call.
        RuleBookElements = RuleBookElementsx.ToArray

        IMax = RuleBookElementsx.Count - 1

    End Sub
    ''' <summary>
    ''' Prints one rule-book page. Page 1 carries the edition lines and intro verbiage, and page 2
    ''' is left blank. From page 3 on, elements are flowed from IStart; each is wrapped into lines,
    ''' and any lines that do not fit are kept in CarryoverLines for the next page. HasMorePages is
    ''' set while elements remain, or to pad the page count to an even number.
    ''' </summary>
    Private Sub RuleBook_PrintPage(ByVal e As PrintPageEventArgs)

        Dim NewPageSectionTitle As Boolean

        ' The body height excludes the top-of-page offset and a further 25 units of reserve.
        Dim MarginBoundx As New Size(LayoutMarginBounds.Width,
                                          CInt(LayoutMarginBounds.Height - TopOfPageY))

        MarginBoundx.Height -= 25

        ' Once every element has been printed, for this program id the page becomes a filler page
        ' that prints only a header.
        If IStart > IMax And ProgInfo.Id = EnumProgId.Georg Then
            FillerPageFlag = True
        End If

        ' The gutter is recalculated from the page number on every page.
        PrintGutterLeft = CalcGutter(PageCount)
        PrintFooterGap = 0

        Dim Factor As Single = 1

        ' Spacing, fonts and line heights are indexed by element type. Comment is not set below,
        ' so its spacing stays 0.
        Dim BlanksBefore([Enum].GetNames(GetType(EnumRuleBookElement)).Length - 1) As Single
        Dim BlanksAfter([Enum].GetNames(GetType(EnumRuleBookElement)).Length - 1) As Single
        Dim FontDescriptors([Enum].GetNames(GetType(EnumRuleBookElement)).Length - 1) As System.Drawing.Font

        BlanksBefore(EnumRuleBookElement.SectionTitle) = 0
        BlanksBefore(EnumRuleBookElement.Section) = 15
        BlanksBefore(EnumRuleBookElement.SubHeading) = 10
        BlanksBefore(EnumRuleBookElement.Rule) = 0
        BlanksBefore(EnumRuleBookElement.Bullet) = 0

        BlanksAfter(EnumRuleBookElement.SectionTitle) = 8 * Factor
        BlanksAfter(EnumRuleBookElement.Section) = 2 * Factor
        BlanksAfter(EnumRuleBookElement.SubHeading) = 2 * Factor
        BlanksAfter(EnumRuleBookElement.Rule) = 2 * Factor
        BlanksAfter(EnumRuleBookElement.Bullet) = 2 * Factor

        FontDescriptors(EnumRuleBookElement.SectionTitle) = New System.Drawing.Font(SettingsFonts(0, EnumSettingsFonts.Arial).Font.Name,
                                                16 * Factor, System.Drawing.FontStyle.Bold)
        FontDescriptors(EnumRuleBookElement.Section) = New System.Drawing.Font(SettingsFonts(0, EnumSettingsFonts.Arial).Font.Name,
                                                14 * Factor, System.Drawing.FontStyle.Bold)
        FontDescriptors(EnumRuleBookElement.SubHeading) = New System.Drawing.Font(SettingsFonts(0, EnumSettingsFonts.Arial).Font.Name,
                                                10 * Factor)
        FontDescriptors(EnumRuleBookElement.Rule) = New System.Drawing.Font(SettingsFonts(0, EnumSettingsFonts.Arial).Font.Name,
                                                10 * Factor)
        FontDescriptors(EnumRuleBookElement.Bullet) = New System.Drawing.Font(SettingsFonts(0, EnumSettingsFonts.Arial).Font.Name,
                                                10 * Factor)
        ' Comments share the Rule font object.
        FontDescriptors(EnumRuleBookElement.Comment) = FontDescriptors(EnumRuleBookElement.Rule)

        Dim HeightBlank([Enum].GetNames(GetType(EnumStudyTextIndentx)).Length - 1) As Single
        ' Stores the height of one line for each element type, used as the step per printed line
        ' and in the fit checks.
        For Each EnumT As EnumRuleBookElement In [Enum].GetValues(GetType(EnumRuleBookElement))
            HeightBlank(EnumT) = MeasureTextHeight(e.Graphics, "X", FontDescriptors(EnumT))
        Next

        ' Each indent level shifts an element by half the width of a sample citation number. A
        ' width of 60 puts indent 2 at 60 units.
        Dim WidthCiteNumber As Single = MeasureTextWidth(e.Graphics, "X.X.X.XX.",
                                                         FontDescriptors(EnumRuleBookElement.SubHeading)) * Factor
        Dim WidthCiteNumbera As Single = WidthCiteNumber / 2

        ' The "space" before bullet text is measured as two characters wide.
        Dim WidthOfASpace As Single = MeasureTextWidth(e.Graphics, "XX", FontDescriptors(EnumRuleBookElement.Rule)) * Factor

        Dim YPrintx, XMax As Single

        YPrintx = PrintY

        XMax = MarginBoundx.Width - PrintMarginLeft

        ' Every column restarts from the same element index and Y position, so each column flows
        ' the elements independently, with its own carryover list.
        Dim IStartSaved As Integer = IStart

        For IColumn As Integer = 0 To LayoutColMax - 1

            PrintY = YPrintx
            IStart = IStartSaved

            ' Columns divide the page width evenly; a width of 850 with 2 columns gives offsets 0
            ' and 425.
            LayoutOffsetX = IColumn * PdocLocal.DefaultPageSettings.Bounds.Width / LayoutColMax

            ' Pages 1 and 2 skip the element flow; Continue For moves on to the next column.
            Select Case PageCount

                Case 1
                    Dim Lines As New List(Of String)
                    Lines.Add("├X" & LayoutOffsetX.ToString & "┤" &
        "├\b1┤" & "├\i1┤" & RuleBookVersion & " Edition" & "├\b0┤" & "├\i0┤")
                    Lines.Add("├X" & LayoutOffsetX.ToString & "┤" &
        "├\i1┤" & "effective from July " & RuleBookVersion & "├\i0┤")
                    Dim VerbiagesIn As List(Of StructVerbiage) = VerbiageGetFromCsv(InResourceParams.Division, "",
                        EnumResource.RuleBook.ToString, "Intro", 0,
                        InResourceParams.PaperSize, 1,
                        InResourceParams.ColorFlag)
                    Lines.AddRange(VerbiagesPrint(e.Graphics, 1, VerbiagesIn, LayoutOffsetX,
                                                  MarginBoundx.Width, 0))
                    PrintLines(e.Graphics, Lines.ToArray, 0)
                    Continue For

                Case 2
                    Continue For


            End Select

            If FillerPageFlag Then

                PrintHeaderAlternating(e.Graphics, ResourceDescrip(EnumResource.RuleBook), "", PageCount,
                                           MarginBoundx.Width, 0,
                                           True, TopOfPageY, FillerPageFlag, True,
                               False)

            Else
                ' YPos is measured from the top of the body area and starts at 0 on each column.
                Dim YPos As Integer = 0
                Dim I As Integer = IStart

                Do Until I > IMax

                    UpdateProgress(True, I, IMax, "")

                    Dim NewPage1forced As Boolean = False
                    ' After a Section is drawn, the flag is set, so the next element that is not a
                    ' Comment forces a page break. Comments that directly follow still print under
                    ' the section.
                    If NewPageSectionTitle Then
                        Select Case RuleBookElements(I).Type
                            Case EnumRuleBookElement.Comment
                                GoTo Continue1
                            Case Else
                        End Select
                        If NewPageSectionTitle Then
                            NewPage1forced = True
                            NewPageSectionTitle = False
                        End If
                    End If

Continue1:

                    ' The left offset grows by half a citation width per indent level.
                    Dim OffsetX1 As Integer = LayoutOffsetX + WidthCiteNumbera * RuleBookElements(I).Indent
                    Dim XLi As Integer = OffsetX1

                    ' XLi is the hanging indent for wrapped lines: rules wrap after the citation
                    ' number, and bullets one space further in.
                    Select Case RuleBookElements(I).Type
                        Case EnumRuleBookElement.Section, EnumRuleBookElement.SubHeading
                        Case EnumRuleBookElement.Rule
                            XLi = OffsetX1 + WidthCiteNumber
                        Case EnumRuleBookElement.Bullet
                            XLi = OffsetX1 + WidthCiteNumber + WidthOfASpace
                        Case EnumRuleBookElement.Comment
                            If NewPageSectionTitle Then
                                XLi = OffsetX1 + 100
                            Else
                                XLi = OffsetX1
                            End If
                        Case Else
                    End Select

                    Dim Lines() As String = Nothing
                    Dim Hq As String = String.Empty
                    Dim H As String = String.Empty

                    ' Lines carried over from the previous page are printed first and skip the
                    ' break and spacing checks below.
                    If RuleBookElements(I).CarryoverLines(IColumn).Count > 0 Then

                        Lines = RuleBookElements(I).CarryoverLines(IColumn).ToArray

                    Else

                        ' An element flagged NewPage breaks the page unless it is already the
                        ' first on the page, which stops it breaking the page every time. A forced
                        ' break always exits.
                        If (Not I = IStart) And RuleBookElements(I).NewPage Or
                            NewPage1forced Then
                            Exit Do
                        End If

                        If Not I = IStart And BlanksBefore(RuleBookElements(I).Type) > 0 Then
                            YPos += BlanksBefore(RuleBookElements(I).Type)
                        End If

                        Dim Prompt As String = String.Empty
                        ' The font prefix comes from the type's font: CInt of True is -1, which
                        ' turns bold or italic on.
                        Hq = RtzFontx(EnumSettingsFonts.Arial, FontDescriptors(RuleBookElements(I).Type).Size,
                                        CInt(FontDescriptors(RuleBookElements(I).Type).Bold),
                                        CInt(FontDescriptors(RuleBookElements(I).Type).Italic), 0)

                        Select Case RuleBookElements(I).Type
                            Case EnumRuleBookElement.Section, EnumRuleBookElement.SubHeading
                                H = "├X" & OffsetX1 & "┤" &
                                        "├\b1┤" & RuleBookElements(I).Tag & " " &
                                        RuleBookElements(I).Rtf & "├\b0┤"

                            Case EnumRuleBookElement.Rule
                                Prompt = RuleBookElements(I).Rtf
                                H = "├X" & OffsetX1 & "┤" &
                                "├\b1┤" & RuleBookElements(I).Tag & "├\b0┤" & "├Li" & XLi.ToString & "┤"

                            Case EnumRuleBookElement.Bullet
                                Prompt = RuleBookElements(I).Rtf
                                H = "├X" & (OffsetX1 + WidthCiteNumber).ToString & "┤" &
                                "●" & "├Li" & XLi.ToString & "┤"

                            Case EnumRuleBookElement.Comment
                                If NewPageSectionTitle Then
                                    YPos = 125
                                End If
                                H = "├X" & OffsetX1 & "┤" & "├Li" & XLi.ToString & "┤"
                                Prompt = RuleBookElements(I).Rtf
                            Case Else
                        End Select

                        Dim Parsed As New List(Of String)

                        If Prompt <> "" Then
                            ' Prompt text wraps to the right limit measured from the hanging
                            ' indent, plus 60 units.
                            Parsed.AddRange(RtzParse(e.Graphics, True, Hq & Prompt,
                            CInt(LayoutOffsetX + XMax - XLi + 60),
                            0, 0, True, False))
                        End If

                        Dim I1 As Integer = 0

                        ' Elements without prompt text, such as sections and subheadings, become
                        ' one line made of the font prefix and the header.
                        If Prompt = "" Then
                            ReDim Lines(0)
                            Lines(0) = Hq & H
                        Else
                            ' The first wrapped line carries the header, and each later line is
                            ' moved to the hanging indent.
                            ReDim Lines(Parsed.Count - 1)
                            For I1 = 0 To Parsed.Count - 1
                                If I1 = 0 Then
                                    Lines(I1) = Hq & H
                                Else
                                    Lines(I1) = "├X" & XLi.ToString & "┤"
                                End If
                                Lines(I1) &= Parsed(I1)
                            Next
                        End If

                    End If

                    Dim BlanksAfterFactor As Single = 2.5
                    Dim NewPageForced2 As Boolean = False
                    If YPos + HeightBlank(RuleBookElements(I).Type) * BlanksAfterFactor >
                            MarginBoundx.Height - PrintFooterHeight - PrintFooterGap Then
                        NewPageForced2 = True
                    End If

                    For I2 As Integer = 0 To Lines.Length - 1

                        Dim BlankZpre As Single = 0

                        If I2 = 0 Then

                            Select Case RuleBookElements(I).Type
                                ' A heading is kept with what follows. The space needed runs
                                ' through the following elements up to the first line of the next
                                ' Rule. For Section, SubHeading, Rule this is 15+hSection+2, then
                                ' 10+hSub+2, then 0+hRule.
                                Case EnumRuleBookElement.SectionTitle, EnumRuleBookElement.Section

                                    BlankZpre = BlanksBefore(RuleBookElements(I).Type) +
                                         HeightBlank(RuleBookElements(I).Type) + BlanksAfter(RuleBookElements(I).Type)
                                    Dim I1 As Integer = I + 1
                                    Do While I1 <= IMax
                                        BlankZpre = BlankZpre + BlanksBefore(RuleBookElements(I1).Type) + HeightBlank(RuleBookElements(I1).Type)
                                        If RuleBookElements(I1).Type = EnumRuleBookElement.Rule Then Exit Do
                                        BlankZpre = BlankZpre + BlanksAfter(RuleBookElements(I1).Type)
                                        I1 = I1 + 1
                                    Loop

                                Case Else
                                    BlankZpre = BlanksBefore(RuleBookElements(I).Type) +
                                         HeightBlank(RuleBookElements(I).Type)
                            End Select
                        Else
                            ' A continuation line needs only one line height.
                            BlankZpre = HeightBlank(RuleBookElements(I).Type)
                        End If

                        ' When a line does not fit, it and every line after it are stored in this
                        ' column's carryover, with the font prefix added so formatting comes back
                        ' on the next page. IStart points at this element, and control jumps to
                        ' the footer.
                        If YPos + BlankZpre > MarginBoundx.Height -
                            PrintFooterHeight - PrintFooterGap Then
                            Lines(I2) = Hq & Lines(I2)
                            RuleBookElements(I).CarryoverLines(IColumn).Clear()
                            For I3 As Integer = I2 To Lines.Length - 1

                                RuleBookElements(I).CarryoverLines(IColumn).Add(Lines(I3))

                            Next
                            e.HasMorePages = True
                            IStart = I
                            GoTo NextLoop
                        End If

                        ' Each line is placed at YPos and the element's X offset, then drawn
                        ' straight away.
                        Dim Sx As String = "├Y" & YPos.ToString & "┤" &
                        "├X" & OffsetX1.ToString & "┤" & Lines(I2)
                        PrintLines(e.Graphics, {Sx}, 0)

                        Select Case RuleBookElements(I).Type
                            Case EnumRuleBookElement.Section
                                ' A section gets a thick rule, a logo 20 units below PrintY, and a
                                ' 600-unit vertical line centred under the logo. PrintY is then
                                ' set to 75.
                                Dim LineSep As String = RtzDivider("├ZDividerThick~", EnumSettingsColors.Black, XLi, LayoutOffsetX + XMax + PrintMarginLeft)
                                PrintLines(e.Graphics, {LineSep}, 0)
                                Dim LogoX As Integer = OffsetX1
                                Dim LogoY As Integer = PrintY + 20
                                Dim LogoWidth As Single = 200
                                Dim LogoHeight As Single = 50
                                Dim Bm As New Bitmap(ModSt.LogoGetFile("C:\Users\Owner\Documents\Studio Projects\Graphics\Logos\" & ModInfo.Orgcodex.ToString,
                                                                        ModInfo.Orgcodex, EnumDivision.None, True, False,
                                                                       "Title.jpg", True))
                                PrintImage(e.Graphics, LogoX, LogoY, LogoWidth, LogoHeight, Bm, True)
                                Bm.Dispose()
                                ' DrawLine works in page coordinates, so the margins and gutter
                                ' are added here, unlike the markup positions.
                                Dim Ax As Single = PrintMarginLeft + OffsetX1 + PrintGutterLeft + LogoWidth / 2
                                Dim Ty As Single = PrintMarginTop + LogoY + LogoHeight + 5
                                Dim Lx As Single = 600
                                Dim P As New Pen(Color.Black, 2)
                                P.DashStyle = Drawing2D.DashStyle.Solid
                                e.Graphics.DrawLine(P, Ax, Ty, Ax, Ty + Lx)
                                P.Dispose()

                                NewPageSectionTitle = True
                                PrintY = 75

                            Case EnumRuleBookElement.SubHeading
                                ' A subheading nudges PrintY up 5 before its thin rule is drawn.
                                PrintY = PrintY - 5
                                Dim LineSep As String = RtzDivider("├ZDividerThin~", EnumSettingsColors.Black, XLi, LayoutOffsetX + XMax + PrintMarginLeft)
                                PrintLines(e.Graphics, {LineSep}, 0)

                            Case Else
                        End Select

                        ' Moves down one line height per printed line; the element's after-spacing
                        ' follows once all its lines are printed.
                        YPos = YPos + HeightBlank(RuleBookElements(I).Type)

                    Next

                    YPos = YPos + BlanksAfter(RuleBookElements(I).Type)

                    I += 1

                Loop

' Reached both by overflow and by running out of elements; either way, IStart records where the
' next page resumes.
NextLoop:

                IStart = I

                ' The number printed on the page is two less than the page count, so page 3 shows
                ' 1.
                PrintFooter(e, EnumReportsFooter.PageNbr, (PageCount - 2).ToString,
                                        EnumSettingsFonts.Arial, MarginBoundx.Width, MarginBoundx.Height,
                                        True, False)

            End If

        Next

        ' Padding to an even page count is checked first and adds a page even when no elements
        ' remain.
        If InResourceParams.MakePageCountEvenFlag And IsOdd(PageCount) Then

            e.HasMorePages = True

        Else

            If IStart <= IMax Then e.HasMorePages = True

        End If

        SampleCheck(e, PageCount, 1)

    End Sub

#End Region

#Region "Score Book"

    ''' <summary>
    ''' Builds the list of page kinds, one per page. A score book is a sample page followed by 50
    ''' board and score pairs, 101 pages in all. A score pad is a blank page and 31 score sheets, 32
    ''' in all. Other resources leave the list empty. IMax is the count, not the last index, because
    ''' pages are numbered from 1.
    ''' </summary>
    Private Sub ScoreBook_Init()

        ScoreBookElements = New List(Of EnumScoreBookElement)

        Select Case InResourceParams.Resource

            Case EnumResource.ScoreBook

                ScoreBookElements.Add(EnumScoreBookElement.Sample)

                For I As Integer = 1 To 50

                    ScoreBookElements.Add(EnumScoreBookElement.Board)
                    ScoreBookElements.Add(EnumScoreBookElement.Score)

                Next

            Case EnumResource.ScorePad

                ScoreBookElements.Add(EnumScoreBookElement.Blank)

                For I As Integer = 1 To 31

                    ScoreBookElements.Add(EnumScoreBookElement.Score)

                Next

        End Select

        IMax = ScoreBookElements.Count

    End Sub
    ''' <summary>
    ''' Prints one score-book page as a grid of cells, LayoutRowMax rows by LayoutColMax columns.
    ''' Every cell on the page shows the same element, chosen by PageCount - 1.
    ''' </summary>
    Private Sub ScoreBook_PrintPage(ByVal e As PrintPageEventArgs)

        Dim MarginBounds As New Size(LayoutMarginBounds.Width,
                                          CInt(LayoutMarginBounds.Height - TopOfPageY))

        PrintGutterLeft = 0

        For IRow As Integer = 0 To LayoutRowMax - 1

            ' Rows divide the page height evenly, as columns divide the width below.
            LayoutOffsetY = CInt(IRow * PdocLocal.DefaultPageSettings.Bounds.Height / LayoutRowMax)

            For IColumn As Integer = 0 To LayoutColMax - 1

                LayoutOffsetX = CInt(IColumn * PdocLocal.DefaultPageSettings.Bounds.Width / LayoutColMax)

                ' Each cell's Y combines its row offset, the top margin, the current PrintY and 5
                ' units.
                Dim YPos As Integer = LayoutOffsetY + PrintMarginTop + PrintY + 5

                Select Case ScoreBookElements(PageCount - 1)

                    Case EnumScoreBookElement.Blank
                        ' A blank page skips only the current cell, so the rest of the grid is
                        ' still looped over but draws nothing.
                        Continue For

                    Case EnumScoreBookElement.Board
                        ScoreBook_PrintPage_Board(e.Graphics, MarginBounds, YPos)

                    Case EnumScoreBookElement.Score
                        ' Score and sample pages both use the sheet routine, which is passed the
                        ' element kind.
                        ScoreBook_PrintPage_Sheet(e.Graphics, MarginBounds, YPos,
                                              ScoreBookElements(PageCount - 1))

                    Case EnumScoreBookElement.Sample

                        ScoreBook_PrintPage_Sheet(e.Graphics, MarginBounds, YPos,
                                              ScoreBookElements(PageCount - 1))

                End Select

            Next
        Next

        ' Pages continue until PageCount reaches IMax; a score pad stops after page 32.
        e.HasMorePages = PageCount < IMax

    End Sub

#End Region

End Module
