Imports System.Drawing.Printing

''' <summary>Reports of a list view's columns and rows, and the table cells reports draw with.</summary>
Public Module ModListViewExReport

    ''' <summary>
    ''' Only Report makes ReportPrint draw the titles above the table on each page; None starts the
    ''' table at the top margin.
    ''' </summary>
    Public Enum EnumReportHeading
        None
        Report
    End Enum

    ''' <summary>The notice a page footer carries.</summary>
    Public Enum EnumReportsFooter
        PageNbr
        Permitted
        Prohibited
        BrideRex
    End Enum

    ''' <summary>
    ''' Titles may be Nothing, which ReportPrint treats as no titles.
    ''' </summary>
    Public Structure StructReport
        Public HorizontalGridlines As Boolean
        Public Landscape As Boolean
        Public Layout As EnumReportHeading
        Public Titles As List(Of String)
    End Structure

    ''' <summary>
    ''' Prints the list's rows under its column headings (widths in the list's proportions) page
    ''' after page, with the titles above (Layout Report) and the page number below.
    ''' </summary>
    Public Sub ReportPrint(Lsv As ListView, Pdoc As PrintDocument, Action As PrintAction, Settings As StructReport)
        ' Row is the index of the next list item to print and Page the page count; both handlers
        ' share them through the closures, so they carry over from one page to the next.
        Dim Row, Page As Integer
        Dim Titles As List(Of String) = If(Settings.Titles, New List(Of String))
        Dim FontTitle As New Font(Lsv.Font.FontFamily, 14, FontStyle.Bold), FontHead As New Font(Lsv.Font, FontStyle.Bold)
        ' Resetting at BeginPrint makes each print run, such as a preview followed by a printout,
        ' start again at the first item and page 1.
        Dim OnBegin As PrintEventHandler = Sub(Sender As Object, e As PrintEventArgs)
                                               Row = 0 : Page = 0
                                           End Sub
        Dim OnPage As PrintPageEventHandler =
            Sub(Sender As Object, e As PrintPageEventArgs)
                Dim g As Graphics = e.Graphics, M As Rectangle = e.MarginBounds, Y As Single = M.Top
                ' Each row is the font's line height plus 6 units of padding.
                Dim RowH As Single = Lsv.Font.GetHeight(g) + 6
                Page += 1
                If Settings.Layout = EnumReportHeading.Report Then
                    For Each Title As String In Titles
                        ReportsCell(g, Title, M.Left, Y, M.Width, FontTitle.GetHeight(g) + 4, FontTitle, HorizontalAlignment.Center, False, False, False, Color.Black, Color.White, 0)
                        Y += FontTitle.GetHeight(g) + 4
                    Next
                    ' Half a row of space separates the titles from the heading row.
                    Y += RowH / 2
                End If
                Dim Total As Single = 0
                For Each Col As ColumnHeader In Lsv.Columns
                    Total += Col.Width
                Next
                ' Scale fits the columns to the margin width in their list proportions, so columns
                ' of 100 and 300 on an 800-wide margin become 200 and 600. A zero total keeps a
                ' scale of 1 and avoids dividing by zero.
                Dim Scale As Single = If(Total > 0, M.Width / Total, 1)
                ' RowX -1 is the heading row, which is drawn at the top of every page.
                For RowX As Integer = -1 To Lsv.Items.Count - 1
                    If RowX >= 0 Then
                        ' Items printed on earlier pages are skipped.
                        If RowX < Row Then Continue For
                        ' An item is drawn only if room remains for it and for the footer row
                        ' below it.
                        If Y + 2 * RowH > M.Bottom Then Exit For
                    End If
                    Dim X As Single = M.Left
                    For Each Col As ColumnHeader In Lsv.Columns
                        If RowX < 0 Then
                            ReportsCell(g, Col.Text, X, Y, Col.Width * Scale, RowH, FontHead, Col.TextAlign, True, True, False, Color.Black, Color.Gainsboro, 3)
                        ElseIf Col.Index < Lsv.Items(RowX).SubItems.Count Then
                            ReportsCell(g, Lsv.Items(RowX).SubItems(Col.Index).Text, X, Y, Col.Width * Scale, RowH, Lsv.Font, Col.TextAlign, False, False, False, Color.Black, Color.White, 3)
                        End If
                        X += Col.Width * Scale
                    Next
                    Y += RowH
                    If RowX >= 0 Then
                        ' After each drawn item, Row names the item after it, so it holds the
                        ' first item of the next page when the page fills.
                        Row = RowX + 1
                        If Settings.HorizontalGridlines Then g.DrawLine(Pens.Gray, M.Left, Y, M.Right, Y)
                    End If
                Next
                ' The page number takes the last row height inside the margins, which the check
                ' before each item keeps clear.
                ReportsCell(g, "Page " & Page.ToString, M.Left, M.Bottom - RowH, M.Width, RowH, Lsv.Font, HorizontalAlignment.Right, False, False, False, Color.Black, Color.White, 0)
                ' The page fills with as many items as fit, and printing continues while some
                ' items are still unprinted.
                e.HasMorePages = Row < Lsv.Items.Count
            End Sub
        Pdoc.DefaultPageSettings.Landscape = Settings.Landscape
        Pdoc.DefaultPageSettings.Margins = New Margins(50, 50, 50, 50)
        ' The handlers are attached only for this print and detached in Finally, even when
        ' PdocStart fails, so a reused PrintDocument does not run them again.
        AddHandler Pdoc.BeginPrint, OnBegin
        AddHandler Pdoc.PrintPage, OnPage
        Try
            PdocStart(Pdoc, EnumPaperSize.Letter, Action, True)
        Finally
            RemoveHandler Pdoc.BeginPrint, OnBegin
            RemoveHandler Pdoc.PrintPage, OnPage
        End Try
    End Sub

    ''' <summary>
    ''' A table cell in page coordinates: filled with BackColor (Fill), framed (Border), the text in
    ''' ForeColor aligned across and centred down, Indent in from the sides, wrapped (Wrap) or cut
    ''' short with an ellipsis.
    ''' </summary>
    Public Sub ReportsCell(g As Graphics, Text As String, X As Single, Y As Single, Width As Single, Height As Single, Font As Font, Align As HorizontalAlignment, Border As Boolean, Fill As Boolean, Wrap As Boolean, ForeColor As Color, BackColor As Color, Indent As Integer)
        ' The fill is drawn first so that the border lies on top of it.
        If Fill Then
            Using B As New SolidBrush(BackColor)
                g.FillRectangle(B, X, Y, Width, Height)
            End Using
        End If
        If Border Then g.DrawRectangle(Pens.Black, X, Y, Width, Height)
        Using B As New SolidBrush(ForeColor), Sf As New StringFormat With {.LineAlignment = StringAlignment.Center}
            ' Left and any other alignment besides Center and Right map to Near.
            Sf.Alignment = If(Align = HorizontalAlignment.Center, StringAlignment.Center, If(Align = HorizontalAlignment.Right, StringAlignment.Far, StringAlignment.Near))
            If Not Wrap Then
                Sf.FormatFlags = StringFormatFlags.NoWrap
                Sf.Trimming = StringTrimming.EllipsisCharacter
            End If
            ' The text area is narrowed by Indent on each side, and Nothing is drawn as empty
            ' text.
            g.DrawString(If(Text, ""), Font, B, New RectangleF(X + Indent, Y, Width - 2 * Indent, Height), Sf)
        End Using
    End Sub

End Module
