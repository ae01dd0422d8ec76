Imports System.Drawing.Printing

''' <summary>
''' Paper sizes, margins and print jobs: a job renders its pages once; a preview shows those pages,
''' and headers, footers and images are drawn through ModRtz.
''' </summary>
Public Module ModPrint

    Public Enum EnumPaperSize
        Letter
        Legal
        Legal8by11
        Legal11by14
        A4
        A4P3Pg2Cols
        A4P3Pg3Cols
        A5
        A5Landscape
        Executive
        Statement
        HalfLetter
        HalfLetterBooklet
        Ledger
        Tabloid
        Card3x5
        _8x11inch
        _11x8inch
        _115x56
        _23x112
        _34x112
        Halfsize72_108
        HalfsizeJumbo68_108
        BASIC
        BASIC_VIRTUAL
        DELUXE
        DELUXE_VIRTUAL
        DELUXE_IMAGE
        HORZ
        HORZ_VIRTUAL
        Folded
        FoldedSingle
        Stapled
        JOURNAL
        LargePrint
        AxnLetter
        AxnLandscape
        Axs
        Lg
        Sm
        Xs
        Manualx18
        Manualx20
        NarrowBook
        NarrowTablet
        SplitTablet
        [Short]
        Wide
        ToSpec
    End Enum

    ''' <summary>Where a line of print is aligned; as a bold flag (RtzFontx) it is on.</summary>
    Public Enum EnumPrintAlignment
        LeftMargin = 1
    End Enum

    ''' <summary>Scale of the pages drawn as images (DELUXE_IMAGE) against the printed ones.</summary>
    Public ImageFactor As Single = 2
    ''' <summary>The document the main window prints resources with.</summary>
    Public PdocGlobal As New PrintDocument
    ''' <summary>The job prints to a PDF printer: drawing starts at the paper's edge.</summary>
    Public PrintPdf As Boolean

    Private PrintPageStart As Integer = 1
    Private PrintPagesDone As Integer

    ''' <summary>The paper of a size, in hundredths of an inch; two-up sizes are whole sheets, their _VIRTUAL one page.</summary>
    Public Function PdocPaperSize(PaperSize As EnumPaperSize) As Printing.PaperSize
        Dim W As Integer = 850, H As Integer = 1100
        Select Case PaperSize
            Case EnumPaperSize.Legal : H = 1400
            Case EnumPaperSize.Legal11by14 : W = 1100 : H = 1400
            Case EnumPaperSize.A4, EnumPaperSize.A4P3Pg2Cols, EnumPaperSize.A4P3Pg3Cols : W = 827 : H = 1169
            Case EnumPaperSize.A5 : W = 583 : H = 827
            Case EnumPaperSize.A5Landscape : W = 827 : H = 583
            Case EnumPaperSize.Executive : W = 725 : H = 1050
            Case EnumPaperSize.Statement, EnumPaperSize.HalfLetter, EnumPaperSize.HalfLetterBooklet, EnumPaperSize.Folded, EnumPaperSize.FoldedSingle,
                 EnumPaperSize.Stapled, EnumPaperSize.BASIC_VIRTUAL, EnumPaperSize.DELUXE_VIRTUAL, EnumPaperSize.DELUXE_IMAGE, EnumPaperSize.Axs, EnumPaperSize.Sm
                W = 550 : H = 850
            Case EnumPaperSize.Ledger : W = 1700 : H = 1100
            Case EnumPaperSize.Tabloid : W = 1100 : H = 1700
            Case EnumPaperSize.Card3x5 : W = 500 : H = 300
            Case EnumPaperSize._8x11inch : W = 800
            Case EnumPaperSize._11x8inch : W = 1100 : H = 800
            Case EnumPaperSize._115x56 : W = 1150 : H = 560
            Case EnumPaperSize._23x112 : W = 230 : H = 1120
            Case EnumPaperSize._34x112 : W = 340 : H = 1120
            Case EnumPaperSize.Halfsize72_108 : W = 720 : H = 1080
            Case EnumPaperSize.HalfsizeJumbo68_108 : W = 680 : H = 1080
            Case EnumPaperSize.BASIC, EnumPaperSize.DELUXE, EnumPaperSize.AxnLandscape, EnumPaperSize.Wide : W = 1100 : H = 850
            Case EnumPaperSize.HORZ_VIRTUAL : H = 550
            Case EnumPaperSize.Xs : W = 425 : H = 550
            Case EnumPaperSize.NarrowBook, EnumPaperSize.NarrowTablet : W = 600 : H = If(PaperSize = EnumPaperSize.NarrowBook, 900, 1000)
            Case EnumPaperSize.[Short] : H = 700
        End Select
        Return New Printing.PaperSize(PaperSize.ToString.TrimStart("_"c), W, H)
    End Function

    ''' <summary>
    ''' The left and top margins of a size plus the adjustments, less the printer's hard margin
    ''' (where drawing starts on a printer).
    ''' </summary>
    Public Sub PdocBeginPrint_CalcMargins(PaperSize As EnumPaperSize, LeftAdjust As Integer, TopAdjust As Integer, ByRef MarginLeft As Single, ByRef MarginTop As Single, HardMargin As Integer)
        Dim Margin As Integer = 50
        Dim Paper As Printing.PaperSize = PdocPaperSize(PaperSize)
        If Math.Min(Paper.Width, Paper.Height) <= 300 Then
            Margin = 15
        ElseIf Math.Min(Paper.Width, Paper.Height) <= 600 Then
            Margin = 35
        End If
        MarginLeft = Margin + LeftAdjust - HardMargin
        MarginTop = Margin + TopAdjust - HardMargin
    End Sub

    ''' <summary>
    ''' Sets a document's paper, orientation and margins for a job (MarginBounds then holds the page
    ''' less the margins) and returns the margins to draw at.
    ''' </summary>
    Public Sub PdocBeginPrint(Pdoc As PrintDocument, Action As PrintAction, PaperSize As EnumPaperSize, Landscape As Boolean, LeftAdjust As Integer, TopAdjust As Integer, ByRef MarginLeft As Single, ByRef MarginTop As Single, Pdf As Boolean)
        With Pdoc.DefaultPageSettings
            ' Mono's preview draws a page on the paper upright whatever Landscape says: a previewed
            ' landscape page gets the paper turned instead.
            Dim Paper As Printing.PaperSize = PdocPaperSize(PaperSize)
            Dim Turn As Boolean = Landscape AndAlso Pdoc.PrintController IsNot Nothing AndAlso Pdoc.PrintController.IsPreview
            .PaperSize = If(Turn, New Printing.PaperSize(Paper.PaperName, Paper.Height, Paper.Width), Paper)
            .Landscape = Landscape And Not Turn
            Dim Hard As Integer = 0
            If Action = PrintAction.PrintToPrinter AndAlso Not Pdf Then Hard = CInt(Math.Max(.HardMarginX, .HardMarginY))
            PdocBeginPrint_CalcMargins(PaperSize, LeftAdjust, TopAdjust, MarginLeft, MarginTop, Hard)
            .Margins = New Margins(CInt(MarginLeft + Hard), CInt(MarginLeft + Hard), CInt(MarginTop + Hard), CInt(MarginTop + Hard))
        End With
    End Sub

    ''' <summary>
    ''' Prints a document whose handlers are set. A preview renders the pages first and, when the
    ''' job was not cancelled, shows them (ShowDialog); otherwise ShowDialog asks for the printer.
    ''' </summary>
    Public Sub PdocStart(Pdoc As PrintDocument, PaperSize As EnumPaperSize, Action As PrintAction, ShowDialog As Boolean)
        PrintPdf = Pdoc.PrinterSettings.PrinterName.ToUpper.Contains("PDF")
        Pdoc.DefaultPageSettings.PaperSize = PdocPaperSize(PaperSize)
        Dim Cancelled As Boolean
        Dim OnBegin As PrintEventHandler = Sub(Sender As Object, e As PrintEventArgs) PrintPagesDone = 0
        Dim OnPage As PrintPageEventHandler = Sub(Sender As Object, e As PrintPageEventArgs)
                                                  PrintPagesDone += 1
                                                  Cancelled = Cancelled Or e.Cancel
                                              End Sub
        AddHandler Pdoc.BeginPrint, OnBegin
        AddHandler Pdoc.PrintPage, OnPage
        Try
            If Action = PrintAction.PrintToPreview Then
                Dim Preview As New PreviewPrintController
                Pdoc.PrintController = Preview
                Pdoc.Print()
                Dim Pages() As PreviewPageInfo = Preview.GetPreviewPageInfo
                If ShowDialog AndAlso Not Cancelled AndAlso Pages.Length > 0 Then PdocPreview(Pdoc, Pages)
            Else
                If ShowDialog Then
                    Using Dialog As New PrintDialog With {.Document = Pdoc, .UseEXDialog = True}
                        If Dialog.ShowDialog() <> DialogResult.OK Then Return
                    End Using
                End If
                Pdoc.PrinterSettings.PrintToFile = (Action = PrintAction.PrintToFile)
                Pdoc.PrintController = New StandardPrintController
                Pdoc.Print()
            End If
        Finally
            RemoveHandler Pdoc.BeginPrint, OnBegin
            RemoveHandler Pdoc.PrintPage, OnPage
        End Try
    End Sub

    ''' <summary>Shows rendered pages in a preview; printing from it prints those pages.</summary>
    Private Sub PdocPreview(Pdoc As PrintDocument, Pages() As PreviewPageInfo)
        Dim Replay As New PrintDocument With {.DocumentName = Pdoc.DocumentName}
        Replay.DefaultPageSettings.PaperSize = Pdoc.DefaultPageSettings.PaperSize
        Replay.DefaultPageSettings.Landscape = Pdoc.DefaultPageSettings.Landscape
        Dim Index As Integer
        AddHandler Replay.BeginPrint, Sub(Sender As Object, e As PrintEventArgs) Index = 0
        AddHandler Replay.PrintPage, Sub(Sender As Object, e As PrintPageEventArgs)
                                         e.Graphics.DrawImage(Pages(Index).Image, e.PageBounds)
                                         Index += 1
                                         e.HasMorePages = Index < Pages.Length
                                     End Sub
        Using Dialog As New PrintPreviewDialog With {.Document = Replay, .StartPosition = FormStartPosition.Manual, .Bounds = Screen.PrimaryScreen.WorkingArea, .WindowState = FormWindowState.Maximized}
            Dialog.ShowDialog()
        End Using
    End Sub

    ''' <summary>
    ''' Readies the print state for a job: the font, the margins, the footer's room (FooterFlag),
    ''' the first page number; Reset also clears the position, gutter and colour.
    ''' </summary>
    Public Sub PrintStart(Reset As Boolean, PaperSize As EnumPaperSize, Font As Font, PageStart As Integer, LeftAdjust As Integer, TopAdjust As Integer, FooterFlag As Boolean)
        If Font IsNot Nothing Then PrintFont = Font
        PdocBeginPrint_CalcMargins(PaperSize, LeftAdjust, TopAdjust, PrintMarginLeft, PrintMarginTop, 0)
        PrintPageStart = PageStart
        PrintPagesDone = 0
        Dim LineHeight As Single = PrintFontOf(EnumSettingsFonts.Standard, 8).GetHeight(100)
        PrintFooterHeight = If(FooterFlag, 2 * LineHeight + 6, 0)
        PrintFooterGap = If(FooterFlag, LineHeight / 2, 0)
        If Reset Then
            PrintY = 0 : TopOfPageY = 0 : PrintGutterLeft = 0 : PrintHeightAdjust = 0
            Using Bmp As New Bitmap(1, 1), G As Graphics = Graphics.FromImage(Bmp)
                Dim HoldFont As Font = PrintFont
                PrintLines(G, {RtzColorx(EnumSettingsColors.Black, False)})
                PrintFont = HoldFont
            End Using
        End If
    End Sub

    ''' <summary>The font RtzFontx makes, the PrintFont kept as it is.</summary>
    Private Function PrintFontOf(Fontx As EnumSettingsFonts, Size As Single, Optional Bold As Integer = 0) As Font
        Dim HoldFont As Font = PrintFont
        RtzFontx(Fontx, Size, Bold)
        Dim F As Font = PrintFont
        PrintFont = HoldFont
        Return F
    End Function

    ''' <summary>
    ''' Prints the title (with an answer key mark), the page number (PageNbr -1: none), the
    ''' subtitle and instruction lines and a rule at PrintY, and moves PrintY below them. A
    ''' filler page gets the page number only.
    ''' </summary>
    Public Sub PrintHeader(e As PrintPageEventArgs, Title As String, Subtitle As String, Instructions As String, PageNbr As Integer, Width As Single, XOffset As Single, Divider As Boolean, AnswerKey As Boolean, FillerPage As Boolean)
        Dim g As Graphics = e.Graphics, HoldFont As Font = PrintFont
        Dim Nbr As String = If(PageNbr >= 0, PageNbr.ToString, "")
        Dim Head As String = RtzColorx(EnumSettingsColors.Black, False)
        If Not FillerPage Then
            Head &= "├X" & XOffset.ToString & "┤" & RtzFontx(EnumSettingsFonts.ReportHead, 14, -1) & Title
            If AnswerKey Then Head &= "  " & RtzFontx(EnumSettingsFonts.ReportHead, 9, -1) & RtzBoxONx(EnumBoxStyle.Square, EnumSettingsColors.Black, EnumSettingsColors.Black, EnumSettingsColors.White) & " ANSWER KEY ├BoxOFF┤"
        End If
        If Nbr <> "" Then Head &= RtzFontx(EnumSettingsFonts.Standard, 9) & RtzJustify(g, HorizontalAlignment.Right, Nbr, XOffset, Width)
        PrintLines(g, {Head})
        If Not FillerPage Then
            For Each Part As String() In {New String() {Subtitle, "0"}, New String() {Instructions, "-1"}}
                If If(Part(0), "").Trim = "" Then Continue For
                Dim Lines() As String = RtzParse(g, True, RtzFontx(EnumSettingsFonts.Standard, 10, 0, CInt(Part(1))) & Part(0).Trim, Width)
                RtzLinesX(Lines, XOffset)
                PrintLines(g, Lines)
            Next
            If Divider Then
                PrintY += 2
                PrintLines(g, {RtzDivider("├ZDividerThin~", EnumSettingsColors.Black, XOffset, XOffset + Width)})
            End If
            PrintY += 8
        End If
        PrintFont = HoldFont
    End Sub

    ''' <summary>
    ''' A running head: the title and page number on the outer side (right on odd pages), the
    ''' subtitle (boxed with SubtitleBoxed) on the inner, a rule below. At the top of the page it
    ''' goes at Top and PrintY stays; otherwise it goes at PrintY and PrintY moves below it. A filler
    ''' page gets the page number only.
    ''' </summary>
    Public Sub PrintHeaderAlternating(g As Graphics, Title As String, Optional Subtitle As String = "", Optional PageNbr As Integer = 0, Optional Width As Single = 0, Optional XShift As Single = 0, Optional TopOfPage As Boolean = True, Optional Top As Single = 0, Optional FillerPage As Boolean = False, Optional Divider As Boolean = True, Optional SubtitleBoxed As Boolean = False)
        Dim HoldY As Single = PrintY, HoldFont As Font = PrintFont
        Dim Y As Single = If(TopOfPage, Top, PrintY)
        Dim Nbr As String = If(PageNbr > 0, PageNbr.ToString, "")
        If FillerPage Then Title = "" : Subtitle = ""
        Dim Odd As Boolean = PageNbr Mod 2 = 1
        Dim Outer As String = RtzFontx(EnumSettingsFonts.ReportHead, 11, -1) & If(Odd, If(Title, "") & "    " & Nbr, Nbr & "    " & If(Title, "")).Trim
        Dim Inner As String = RtzFontx(EnumSettingsFonts.Standard, 10, If(SubtitleBoxed, -1, 0))
        If If(Subtitle, "") <> "" Then Inner &= If(SubtitleBoxed, RtzBoxONx(EnumBoxStyle.Square, EnumSettingsColors.Black, EnumSettingsColors.Black, EnumSettingsColors.White) & Subtitle & "├BoxOFF┤", Subtitle)
        Dim Line As String = "├Y" & Y.ToString & "┤" & RtzColorx(EnumSettingsColors.Black, False) & "├X" & XShift.ToString & "┤"
        Line &= If(Odd, Inner & RtzJustify(g, HorizontalAlignment.Right, Outer, XShift, Width), Outer & RtzJustify(g, HorizontalAlignment.Right, Inner, XShift, Width))
        If Divider Then Line &= "├Y" & (Y + PrintHeaderAlternatingHeight() - 5).ToString & "┤" & RtzDivider("├ZDividerThin~", EnumSettingsColors.Black, XShift, XShift + Width)
        PrintLines(g, {Line})
        PrintY = If(TopOfPage, HoldY, Y + PrintHeaderAlternatingHeight())
        PrintFont = HoldFont
    End Sub

    ''' <summary>The height PrintHeaderAlternating takes: its title line and the rule below.</summary>
    Public Function PrintHeaderAlternatingHeight() As Single
        Return PrintFontOf(EnumSettingsFonts.ReportHead, 11, -1).GetHeight(100) + 8
    End Function

    ''' <summary>
    ''' The footer at the bottom of Height (when the job has footers): a rule, the notice of the
    ''' footer kind and the page number (Text, or the page of the job). A filler page also says
    ''' it is blank. PrintY and the font stay.
    ''' </summary>
    Public Sub PrintFooter(e As PrintPageEventArgs, Footer As EnumReportsFooter, Optional Text As String = "", Optional Fontx As EnumSettingsFonts = EnumSettingsFonts.Standard, Optional Width As Single = 0, Optional Height As Single = 0, Optional Divider As Boolean = True, Optional FillerPage As Boolean = False)
        If PrintFooterHeight <= 0 Then Return
        Dim g As Graphics = e.Graphics, HoldY As Single = PrintY, HoldFont As Font = PrintFont
        If Width <= 0 Then Width = e.MarginBounds.Width
        If Height <= 0 Then Height = e.MarginBounds.Height
        Dim Page As String = If(String.IsNullOrEmpty(Text), (PrintPageStart + PrintPagesDone).ToString, Text)
        Dim Notice As String = "© " & ModInfo.Season.ToString & " " & ModInfo.Orgcode
        Select Case Footer
            Case EnumReportsFooter.Permitted : Notice &= " – Permission is granted to copy this page for quiz practice."
            Case EnumReportsFooter.Prohibited : Notice &= " – Duplication or scanning of this page is prohibited."
            Case EnumReportsFooter.BrideRex : Notice &= " – Printed for personal study only."
            Case EnumReportsFooter.PageNbr : Notice = ""
        End Select
        Dim Lines As New List(Of String)
        If FillerPage Then Lines.Add("├Y" & (Height / 2).ToString & "┤" & RtzFontx(Fontx, 10, 0, -1) & RtzJustify(g, HorizontalAlignment.Center, "This page is intentionally blank.", 0, Width))
        Dim Y As Single = Height - PrintFooterHeight + PrintFooterGap
        Dim Line As String = "├Y" & Y.ToString & "┤" & RtzColorx(EnumSettingsColors.Black, False)
        If Divider Then Line &= RtzDivider("├ZDividerThin~", EnumSettingsColors.Black, 0, Width)
        Line &= "├Y" & (Y + 3).ToString & "┤" & RtzFontx(Fontx, 8) & "├X0┤" & Notice
        Line &= RtzJustify(g, If(Footer = EnumReportsFooter.PageNbr, HorizontalAlignment.Center, HorizontalAlignment.Right), Page, 0, Width)
        Lines.Add(Line)
        PrintLines(g, Lines.ToArray)
        PrintY = HoldY
        PrintFont = HoldFont
    End Sub

    ''' <summary>An image at X, Y (from the margins) in W by H, keeping its shape with KeepAspect.</summary>
    Public Sub PrintImage(g As Graphics, X As Single, Y As Single, W As Single, H As Single, Img As Image, KeepAspect As Boolean)
        If Img Is Nothing OrElse Img.Width = 0 OrElse Img.Height = 0 Then Return
        Dim R As New RectangleF(PrintMarginLeft + PrintGutterLeft + X, PrintMarginTop + Y, W, H)
        If KeepAspect Then
            Dim Scale As Single = Math.Min(W / Img.Width, H / Img.Height)
            R = New RectangleF(R.X + (W - Img.Width * Scale) / 2, R.Y + (H - Img.Height * Scale) / 2, Img.Width * Scale, Img.Height * Scale)
        End If
        g.DrawImage(Img, R)
    End Sub

End Module
