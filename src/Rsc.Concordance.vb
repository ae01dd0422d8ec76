' Builds a printable concordance and prints it page by page. Concordance_GetConcordances turns
' word occurrences, or for the two-column-lists layout the named list entries, into one flat list
' grouped by text. In that list a heading row carries the text and its count, and the rows after
' it point back to it through Parentx: excerpt rows for rarer words, and wrapped reference-list
' rows for commoner ones. Concordance_PrintPage expects rows of that shape in Concordances and
' walks them from IStart to IMax. It breaks columns and pages when height runs out and leaves
' IStart at the first unprinted row. ConcordanceGetHilitedContext supplies each excerpt's verse
' context with the target word highlighted.
#Region " Option Statements "

Option Explicit On
Option Infer Off
Option Strict On

#End Region

Imports System.Drawing.Printing
Imports System.IO

Partial Module Rsc

#Region " Subs and Functions "

#Region " Concordance "

   ''' <summary>
   ''' Returns the rows for the print pass in heading-then-detail order. Zero for RefListOccursLimit
   ''' turns off reference lists for any word with occurrences. When ExceptionsInputs is set, the
   ''' include, exclude and limit files are read first and can override ExcerptOccursLimit.
   ''' </summary>
   Private Function Concordance_GetConcordances(ByVal ExcerptOccursLimit As Integer, ByVal RefListOccursLimit As Integer, ByVal ExceptionsInputs As Boolean) As List(Of StructConcordance)
      Dim OccursLineCount As Integer
      Dim RefsLineCount As Integer
      Dim RefxPrevious As Integer
      Dim EntryCount As Integer
      Dim ParentIndex As Integer
      Dim Occurs As Integer
      Dim IncludeWords() As String = Nothing
      Dim ExcludeWords() As String = Nothing
      ' Both word arrays stay Nothing when ExceptionsInputs is False or a file is absent, and the
      ' later checks skip a Nothing array.
      If ExceptionsInputs Then ConcordanceGetExceptions(IncludeWords, ExcludeWords, ExcerptOccursLimit)
      Dim Entries As New List(Of StructEntry)

      ' TwoColumnsLists builds entries from stored lists instead of the concordance table. Every
      ' other layout uses one entry per concord record.
      Select Case ConcordanceConfig
         Case EnumConcordanceConfig.TwoColumnsLists
            Dim Listids As New List(Of EnumListid)
            ' Only JBQ and TBQ add lists here. For any other code Listids stays empty, so this
            ' layout yields no entries.
            Select Case ModInfo.Orgcodex
               Case EnumOrgcodex.JBQ, EnumOrgcodex.TBQ
                  Listids.Add(EnumListid.Propers)
                  Listids.Add(EnumListid.NumbersAll)
            End Select
            For Each Listid As EnumListid In Listids
               ' Number lists are sorted by Number for BBT and BBB and by Value for the rest.
               ' Proper lists keep Alpha.
               Dim SortOrder As EnumSortOrder = EnumSortOrder.Alpha
               Select Case Listid
                  Case EnumListid.NumbersCardinal, EnumListid.NumbersOrdinal, EnumListid.NumbersAll
                     Select Case ModInfo.Orgcodex
                        Case EnumOrgcodex.BBT, EnumOrgcodex.BBB
                           SortOrder = EnumSortOrder.Number
                        Case Else
                           SortOrder = EnumSortOrder.Value
                     End Select
               End Select
               Dim ListEntries() As StructEntry = ManlistDbread(New StructRange, New EnumListid() {Listid}, SortOrder, 0, 0, 0, "", False, False, False, False, False)
               Dim Texts As New List(Of String)
               ' Counts each distinct text once by scanning the whole list. For texts A, A, B, k=0
               ' finds 2 for A, k=1 is a repeat and keeps Occurs=2, and k=2 finds 1 for B. A
               ' repeat therefore carries the count of the last new text seen, which is its own
               ' count only when equal texts sit next to each other.
               For k As Integer = 0 To ListEntries.Length - 1
                  If Not Texts.Contains(ListEntries(k).Text) Then
                     Texts.Add(ListEntries(k).Text)
                     Occurs = 0
                     For Each ListEntry As StructEntry In ListEntries
                        If ListEntry.Text = ListEntries(k).Text Then Occurs += 1
                     Next
                     ' Collapses the listids to NumbersAll or Propers on each text's first entry.
                     ' This lets the print pass start a new list when the group changes.
                     Select Case ListEntries(k).Listid
                        Case EnumListid.NumbersCardinal, EnumListid.NumbersOrdinal, EnumListid.NumbersAll
                           ListEntries(k).Listid = EnumListid.NumbersAll
                        Case Else
                           ListEntries(k).Listid = EnumListid.Propers
                     End Select
                  End If
                  ListEntries(k).Occurs = Occurs
               Next
               Entries.AddRange(ListEntries)
            Next

         Case Else
            ' Each concord record becomes an entry with a single location. Its Occurs is the
            ' word's total count rather than a count within this read.
            Dim Concords() As StructConcord = ConcordDbread(New StructRange, EnumSearchBy.WordxKey, -1, "", True)
            For Each Concord As StructConcord In Concords
               Dim NewEntry As New StructEntry
               NewEntry.WordxKey = Concord.WordxKey
               NewEntry.Text = TextData.Wordxs(Concord.WordxKey).Word
               NewEntry.Locations = New StructLocation(0) {}
               NewEntry.Locations(0) = Concord.Location
               ' In breakdown mode the verse locator replaces the record's locator, and the
               ' entries are then re-sorted by word and locator so equal words stay adjacent.
               If ForceBreakdownMode Then NewEntry.Locations(0).Locator = TextData.Verses(NewEntry.Locations(0).Refx)._Locator
               NewEntry.Occurs = TextData.Wordxs(Concord.WordxKey).Occurs
               Entries.Add(NewEntry)
            Next
            If ForceBreakdownMode Then
               Dim EntryArray() As StructEntry = Entries.ToArray
               Array.Sort(EntryArray, New IComparerSortEntry(EnumSortOrder.WordxByLocator))
               Entries.Clear()
               Entries.AddRange(EntryArray)
            End If
      End Select

      Dim TextPrevious As String = String.Empty
      Dim RefxsListed As New List(Of Integer)
      Dim Result As New List(Of StructConcordance)
      Dim Concordance As New StructConcordance
      ' Widths are measured with the printer's measurement graphics and the reference-list font,
      ' so the wrapping below follows printed sizes rather than screen sizes.
      Dim FontRefList As New Font(ModSettings.SettingsFonts(0, 0).Font.Name, ConcordanceFontsizeRefList)
      Dim PrtDoc As New PrintDocument
      Dim Gr As Graphics = PrtDoc.PrinterSettings.CreateMeasurementGraphics()
      Dim RefsWidthMax As Single
      ' RefsWidthMax is the widest a reference-list row may grow: 325 on Letter paper and 190 on
      ' any other size.
      Select Case InResourceParams.PaperSize
         Case ModPrint.EnumPaperSize.Letter
            RefsWidthMax = 325.0!
         Case Else
            RefsWidthMax = 190.0!
      End Select
      ' Proper, place, body-part and animal entries are read in Chrono order. They are used only
      ' to tag UPC excerpt rows with the list a word belongs to.
      Dim Propers() As StructEntry = ManlistDbread(New StructRange, New EnumListid() {EnumListid.ProperPeople, EnumListid.ProperPlaces, EnumListid.BodyParts, EnumListid.Animals}, EnumSortOrder.Chrono, 0, 0, 0, "", False, False, False, False, False)

      For Each Entry As StructEntry In Entries
         EntryCount += 1
         UpdateProgress(True, EntryCount, Entries.Count, "")
         Dim IncludeFlag As Boolean = False
         ' The include file is uppercased before splitting, so a word matches only if its Word
         ' text is in upper case exactly as written there.
         If IncludeWords IsNot Nothing AndAlso Not Array.IndexOf(IncludeWords, TextData.Wordxs(Entry.WordxKey).Word) < 0 Then IncludeFlag = True

         ' A change of text starts a new heading row, so equal texts must be adjacent. Parentx of
         ' a heading is its own index (Result.Count before the add), and per-word counters and the
         ' listed-verse set reset here.
         If Entry.Text <> TextPrevious Then
            ParentIndex = Result.Count
            Concordance = New StructConcordance
            Concordance.Text = Entry.Text
            Concordance.WordxKey = Entry.WordxKey
            Concordance.Occurs = Entry.Occurs
            Concordance.Listid = Entry.Listid
            Concordance.Parentx = ParentIndex
            Result.Add(Concordance)
            RefxsListed = New List(Of Integer)
            OccursLineCount = 0
            RefsLineCount = 0
            RefxPrevious = 0
         End If

         Dim ExcludeFlag As Boolean = False
         ' The heading row was already added above, so an excluded word still gets its heading and
         ' count but no excerpt or reference rows.
         If ExcludeWords IsNot Nothing AndAlso Not Array.IndexOf(ExcludeWords, TextData.Wordxs(Entry.WordxKey).Word) < 0 Then ExcludeFlag = True

         If Not ExcludeFlag Then
            Select Case True
               ' Tiers by count. With ExcerptOccursLimit 5 and RefListOccursLimit 50, a word with
               ' 3 occurrences gets one excerpt row each, 20 gets reference-list rows, and 80 gets
               ' only its heading. A limit of 0 or an included word forces excerpt rows.
               Case Entry.Occurs <= ExcerptOccursLimit Or IncludeFlag Or ExcerptOccursLimit = 0
                  OccursLineCount += 1
                  Concordance = New StructConcordance
                  Concordance.Parentx = ParentIndex
                  Concordance.WordxKey = Entry.WordxKey
                  Concordance.Concord.Location = Entry.Locations(0)
                  Concordance.OccursLineCount = OccursLineCount

                  Select Case ModInfo.Orgcodex
                     Case EnumOrgcodex.UPCJR, EnumOrgcodex.UPCSR
                        If Entry.Locations(0).Wpos = 1 Then Concordance.FenvavoBeginsVerse = True
                        If Entry.Locations(0).Wpos = TextData.Verses(Entry.Locations(0).Refx).Words Then Concordance.FenvavoEndsVerse = True
                  End Select

                  Select Case ModInfo.Orgcodex
                     Case EnumOrgcodex.UPCJR, EnumOrgcodex.UPCSR
                        Dim ListIndex As Integer
                        ' From the second excerpt row of a word on, the row is compared with the
                        ' previous row's verse. With previous Refx 41, a current 42 marks
                        ' consecutive verses and a current 41 marks a repeat in the same verse.
                        ' RefxPrevious resets to 0 at each heading.
                        If OccursLineCount > 1 Then
                           Select Case True
                              Case Entry.Locations(0).Refx = RefxPrevious + 1
                                 Concordance.FenvavoConsecutiveVerses = True
                              Case Entry.Locations(0).Refx = RefxPrevious
                                 Concordance.FenvavoRepeatedInVerse = True
                           End Select
                        End If
                        RefxPrevious = Entry.Locations(0).Refx
                        If Entry.Locations(0).Wpos = 1 Then Concordance.FenvavoBeginsVerse = True
                        If Entry.Locations(0).Wpos = TextData.Verses(Entry.Locations(0).Refx).Words Then Concordance.FenvavoEndsVerse = True

                        ' Looks first for a list entry at exactly this verse and word position.
                        ' Its listid then becomes the row's FenvavoListid.
                        ListIndex = Array.FindIndex(Propers, Function(Proper As StructEntry) Proper.Locations(0).Refx = Entry.Locations(0).Refx AndAlso Proper.Locations(0).Wpos = Entry.Locations(0).Wpos)
                        If Not ListIndex < 0 Then
                           Concordance.FenvavoListid = Propers(ListIndex).Listid
                        Else
                           ' Otherwise the entries of the same verse are scanned, relying on
                           ' Chrono order to keep them together. For a multi-word entry at Wpos 7
                           ' whose second parsed word (index 2) equals this word, 7+2-1=8 matches
                           ' an occurrence at Wpos 8.
                           ListIndex = Array.FindIndex(Propers, Function(Proper As StructEntry) Proper.Locations(0).Refx = Entry.Locations(0).Refx)
                           If Not ListIndex < 0 Then
                              Do While Not ListIndex > Propers.GetUpperBound(0)
                                 If Not Propers(ListIndex).Locations(0).Refx = Entry.Locations(0).Refx Then Exit Do
                                 Dim WordPos As Integer = 1
                                 If Propers(ListIndex).Text.Contains(" ") Then
                                    Dim Words() As StructParse = ParseGeneric(Propers(ListIndex).Text, 0, False, "")
                                    For k As Integer = 1 To Words.GetUpperBound(0)
                                       If Words(k).Word = TextData.Wordxs(Entry.WordxKey).Word Then WordPos = k
                                    Next
                                 End If
                                 If Propers(ListIndex).Locations(0).Wpos + WordPos - 1 = Entry.Locations(0).Wpos Then
                                    Concordance.FenvavoListid = Propers(ListIndex).Listid
                                    Exit Do
                                 End If
                                 ListIndex += 1
                              Loop
                           End If
                        End If
                  End Select
                  Result.Add(Concordance)

               ' Reference-list tier: each verse is listed once per word, because RefxsListed is
               ' reset at every heading.
               Case Entry.Occurs <= RefListOccursLimit
                  If Not RefxsListed.Contains(Entry.Locations(0).Refx) Then
                     RefxsListed.Add(Entry.Locations(0).Refx)
                     ' Adds ", " and measures the row including it plus the next ref. On Letter,
                     ' 300 plus 30 exceeds 325, so a fresh row is opened and RefsLineCount rises.
                     ' The previous row keeps its trailing delimiter.
                     If Entry.Text = TextPrevious Then
                        StringAddDelim(Concordance.Refs, ", ")
                        Result(Result.Count - 1) = Concordance
                        Dim RefsWidth As Single = MeasureTextWidth(Gr, Result(Result.Count - 1).Refs, FontRefList)
                        Dim RefWidth As Single = MeasureTextWidth(Gr, TextData.Verses(Entry.Locations(0).Refx).Ref, FontRefList)
                        If RefWidth + RefsWidth > RefsWidthMax Then
                           Concordance = New StructConcordance
                           Concordance.Parentx = ParentIndex
                           Result.Add(Concordance)
                           RefsLineCount += 1
                        End If
                     Else
                        ' The first listed verse of a word always opens a new reference row
                        ' numbered 1 under the heading.
                        Concordance = New StructConcordance
                        Concordance.Parentx = ParentIndex
                        Result.Add(Concordance)
                        RefsLineCount = 1
                     End If
                     Concordance.WordxKey = Entry.WordxKey
                     ' The ref text is appended and the updated row is stored back into the last
                     ' Result slot. Without this write-back the list would not show the change.
                     Concordance.Refs &= TextData.Verses(Entry.Locations(0).Refx).Ref
                     Concordance.RefsLineCount = RefsLineCount
                     Result(Result.Count - 1) = Concordance
                  End If
            End Select
         End If
         TextPrevious = Entry.Text
      Next

      ' Progress is reset, and the measurement objects created above are released before
      ' returning.
      UpdateProgress(True, 0, 0, "")
      Gr.Dispose()
      PrtDoc.Dispose()
      FontRefList.Dispose()
      Dim ConcordanceList As New List(Of StructConcordance)
      ConcordanceList = Result
      Return ConcordanceList
   End Function

   ''' <summary>
   ''' Reads optional override files from PathProgFiles, each split on CRLF with blank lines
   ''' dropped.
   ''' </summary>
   Private Sub ConcordanceGetExceptions(ByRef IncludeWords() As String, ByRef ExcludeWords() As String, ByRef ExcerptOccursLimit As Integer)
      Dim FileOccurs As New FileInfo(PathProgFiles & "\ConcordanceIncludeOccurs.txt")
      Dim FileInclude, FileExclude As FileInfo
      If FileOccurs.Exists Then
         Dim Lines() As String = My.Computer.FileSystem.ReadAllText(FileOccurs.FullName).Split(New String() {vbCrLf}, StringSplitOptions.RemoveEmptyEntries)
         ' Only the first line of the limit file is used. Val turns "12" into 12 and non-numeric
         ' text into 0, and a 0 limit makes every word get excerpt rows.
         ExcerptOccursLimit = CInt(Val(Lines(0)))
      End If
      FileInclude = New FileInfo(PathProgFiles & "\ConcordanceIncludeWords.txt")
      If FileInclude.Exists Then IncludeWords = My.Computer.FileSystem.ReadAllText(FileInclude.FullName).ToUpper().Split(New String() {vbCrLf}, StringSplitOptions.RemoveEmptyEntries)
      FileExclude = New FileInfo(PathProgFiles & "\ConcordanceExcludeWords.txt")
      If FileExclude.Exists Then ExcludeWords = My.Computer.FileSystem.ReadAllText(FileExclude.FullName).ToUpper().Split(New String() {vbCrLf}, StringSplitOptions.RemoveEmptyEntries)
   End Sub

   ''' <summary>
   ''' Prints one page for the PrintDocument handler. It relies on IStart, IMax, PrintY,
   ''' Concordances and FillerPageFlag set up before printing and carried between calls, and sets
   ''' HasMorePages to request the next call.
   ''' </summary>
   Private Sub Concordance_PrintPage(ByVal e As System.Drawing.Printing.PrintPageEventArgs)
      PrintGutterLeft = CalcGutter(PageCount)
      Dim PrintMarginBounds As New Size(LayoutMarginBounds.Width, LayoutMarginBounds.Height + PrintHeightAdjust)
      Dim Scale As Single = CalcScale(InResourceParams.PaperSize)

      ' Once every row is printed, the Pririlor program prints a filler page with headers and
      ' footers only.
      If IStart > IMax And ProgInfo.Id = EnumProgId.Pririlor Then
         FillerPageFlag = True
      End If

      ' Each layout column restarts from the same top Y and the same first row. IStart moves
      ' forward only after the body is laid out.
      Dim TopPrintY As Single = PrintY
      Dim IStartPage As Integer = IStart

      For LayoutCol As Integer = 0 To LayoutColMax - 1
         PrintY = TopPrintY
         IStart = IStartPage
         ' LayoutOffsetX splits the full page width evenly among the layout columns after the
         ' gutter for this page.
         LayoutOffsetX = CInt(PrintGutterLeft + (LayoutCol * PdocLocal.DefaultPageSettings.Bounds.Width / LayoutColMax))

         Dim PrintHeadHeight As Integer = CInt(PrintHeaderAlternatingHeight)
         PrintY += PrintHeadHeight
         Dim IY As Integer = CInt(PrintY)

         Dim ColLettersPrevious As String = String.Empty
         Dim ColLetters As String = String.Empty

         If FillerPageFlag = False Then
            Dim DividerX As Integer = 0
            ' Two-column layouts place the divider at half the margin width from the layout
            ' offset. SingleColumn leaves it at 0.
            Select Case ConcordanceConfig
               Case EnumConcordanceConfig.TwoColumns, EnumConcordanceConfig.TwoColumnsLists
                  DividerX = CInt(LayoutOffsetX + (PrintMarginBounds.Width / 2))
            End Select


            Dim FontRef As New Font(ModSettings.SettingsFonts(0, 0).Font.Name, ConcordanceFontsizeRef)
            Dim FontVerse As New Font(ModSettings.SettingsFonts(0, 0).Font.Name, ConcordanceFontsizeVerse)
            Dim YhlineHt As Single = MeasureTextHeight(e.Graphics, "X", FontVerse)
            Dim Xfont As Single

            ' Xfont reserves room for a section id only in breakdown mode, and is otherwise 0.
            If ForceBreakdownMode Then Xfont = MeasureTextWidth(e.Graphics, "ZZZZZ", FontRef)
            Dim Xtab As Single

            ' The ref column width comes from a sample string. UPC codes use a wider sample for
            ' longer book abbreviations.
            Select Case ModInfo.Orgcodex
               Case EnumOrgcodex.UPCJR, EnumOrgcodex.UPCSR
                  Xtab = MeasureTextWidth(e.Graphics, "ZZZ 99:99", FontVerse)

               Case Else
                  Xtab = MeasureTextWidth(e.Graphics, "ZZ 99:99", FontVerse)
            End Select
            Dim XDash As Single = MeasureTextWidth(e.Graphics, "–", FontVerse)

            Dim Xsection As Single
            Dim Xbodyref As Single
            Dim Xcont As Single
            Dim Xbeginend As Single
            ' X offsets within a column. With two columns, Scale 1 and no breakdown, refs start at
            ' 15, the dash at 15+Xtab+2, and the verse text a dash width plus 2 further.
            Select Case ConcordanceConfig
               Case EnumConcordanceConfig.SingleColumn
                  Xbodyref = 160.0!
                  Xcont = 50.0!
                  Xbeginend = 70.0!
               Case EnumConcordanceConfig.TwoColumns, EnumConcordanceConfig.TwoColumnsLists
                  Xsection = 15 * Scale
                  Xbodyref = Xsection + Xfont
            End Select
            Dim XbodyrefVerseCont As Single = Xbodyref + Xtab + 2 * Scale
            Dim Xverse As Single = XbodyrefVerseCont + XDash + 2 * Scale
            Dim Xverselinecont2 As Single = 20.0!

            Dim Xverseend As Single
            Select Case ConcordanceConfig
               Case EnumConcordanceConfig.SingleColumn
                  Xverseend = PrintMarginBounds.Width - Xverse - 10
               Case EnumConcordanceConfig.TwoColumns, EnumConcordanceConfig.TwoColumnsLists
                  ' In two-column layouts verse text must end before half the width, less a
                  ' quarter-sized share of the column gap (Xverselinecont2 times 0.75).
                  Xverseend = CSng((PrintMarginBounds.Width / 2) - Xverse - (Xverselinecont2 * 0.75))
            End Select

            Dim ColumnLineCount As Integer = 0
            Dim Xnoreset As Integer = LayoutOffsetX
            ' IStartNext defaults past IMax, so a page that fits all remaining rows ends the run.
            Dim IStartNext As Integer = IMax + 1
            '-----------------------------------------------------------------------------------------------
            For j As Integer = IStart To IMax
               UpdateProgress(True, j, IMax, "")

               Dim ListStart As Boolean = False
               Select Case ConcordanceConfig
                  Case EnumConcordanceConfig.TwoColumnsLists
                     ' In TwoColumnsLists a row whose listid is nonzero and differs from the
                     ' previous row's heading forces a new page. The first row of a page is
                     ' exempt.
                     If Not IStart = j And j > 0 Then
                        If CBool(Concordances(j).Listid) And Not Concordances(j).Listid = Concordances(Concordances(j - 1).Parentx).Listid Then ListStart = True
                     End If
               End Select

               ' A heading row needs two line heights in two-column layouts and one in
               ' SingleColumn. Any other row needs one.
               Dim ColumnFeedY As Single = YhlineHt
               If Concordances(j).Text <> "" Then
                  Select Case ConcordanceConfig
                     Case EnumConcordanceConfig.SingleColumn
                        ColumnFeedY = YhlineHt * 1!
                     Case EnumConcordanceConfig.TwoColumns, EnumConcordanceConfig.TwoColumnsLists
                        ColumnFeedY = YhlineHt * 2!
                  End Select
               End If

               '********* Initialize strings
               Dim Rtz0 As String = String.Empty

               ' When the row does not fit, a new page is started for a list start, for
               ' SingleColumn, or when the right column is already in use. Otherwise printing
               ' moves to the right column.
               If ListStart Or (ColumnFeedY + PrintY > (PrintMarginBounds.Height - PrintFooterHeight)) Then
                  If ListStart Or (ConcordanceConfig = EnumConcordanceConfig.SingleColumn) Or (ColumnLineCount > 0) Then
                     IStartNext = j
                     e.HasMorePages = True
                     Exit For
                  End If
                  ColumnLineCount += 1

                  ' Switching to the right column shifts X past the divider, draws the divider
                  ' line from IY down to the footer, and resets Y to the column top IY.
                  Xnoreset = CInt(DividerX + Xverselinecont2)
                  Rtz0 = "├ZColumnline" & 0 & "~" & DividerX.ToString & "~" & IY.ToString & "~" &
                            (PrintMarginBounds.Height - IY - PrintFooterHeight).ToString & "┤"
                  Rtz0 &= "├Y" & IY.ToString & "┤"
               End If

               Dim Rtz As String = String.Empty

               ' Only heading rows have Text. They print the parent's text followed by its total
               ' count in parentheses.
               If Concordances(j).Text <> "" Then
                  Rtz &= "├X" & Xnoreset.ToString & "┤" &
                              RtzFontx(EnumSettingsFonts.Standard, ConcordanceFontsizeVerse, -1, 0, 0) &
                              Concordances(Concordances(j).Parentx).Text &
                              RtzFontx(EnumSettingsFonts.Standard, ConcordanceFontsizeVerse, 0, 0, 0) & " (" & Concordances(Concordances(j).Parentx).Occurs.ToString & ")"

                  If Concordances(j).OccursLineCount > 1 Then
                     Rtz &= RtzFontx(EnumSettingsFonts.Standard, ConcordanceFontsizeVerse, 0, -1, 0) & " CONTINUED..." & vbNewLine
                  End If

               End If

               ' Write the refs
               Select Case True
                  ' Excerpt rows have a verse index. In SingleColumn, dots are drawn only before
                  ' the first excerpt row of a word.
                  Case (Concordances(j).Concord.Location.Refx > 0)
                     Select Case ConcordanceConfig
                        Case EnumConcordanceConfig.SingleColumn
                           If Concordances(j).OccursLineCount = 1 Then
                              Rtz &= "├RtzDots" & (Xnoreset + Xbodyref - 5).ToString & "┤"
                           End If
                     End Select

                     ' C marks consecutive verses and R a repeat within a verse. The two are
                     ' exclusive as set when the rows were built.
                     Select Case True
                        Case Concordances(j).FenvavoConsecutiveVerses
                            Rtz &= "├X" & (Xnoreset + Xcont).ToString & "┤" &
                                      RtzFontx(EnumSettingsFonts.Standard, ConcordanceFontsizeVerse, 0, 0, 0) & "C"
                        Case Concordances(j).FenvavoRepeatedInVerse
                            Rtz &= "├X" & (Xnoreset + Xcont).ToString & "┤" &
                                      RtzFontx(EnumSettingsFonts.Standard, ConcordanceFontsizeVerse, 0, 0, 0) & "R"
                     End Select


                     ' B takes priority over E, and E is shown only for UPCSR.
                     Select Case True
                        Case Concordances(j).FenvavoBeginsVerse
                            Rtz &= "├X" & (Xnoreset + Xbeginend).ToString & "┤" &
                                      RtzFontx(EnumSettingsFonts.Standard, ConcordanceFontsizeVerse, 0, 0, 0) & "B"
                        Case (ModInfo.Orgcodex = EnumOrgcodex.UPCSR) And Concordances(j).FenvavoEndsVerse
                            Rtz &= "├X" & (Xnoreset + Xbeginend).ToString & "┤" &
                                      RtzFontx(EnumSettingsFonts.Standard, ConcordanceFontsizeVerse, 0, 0, 0) & "E"
                     End Select
                     '-----------------------------------------------------------

                     Dim RefNew As String = TextData.Verses(Concordances(j).Concord.Location.Refx).Ref

                     Select Case ModInfo.Orgcodex
                        Case EnumOrgcodex.UPCSR, EnumOrgcodex.UPCJR
                           ' For UPC codes a ref outside SubsetDivisionRefs is boxed in gray.
                           If Not SubsetDivisionRefs.Contains(TextData.Verses(Concordances(j).Concord.Location.Refx).Ref) Then
                              RefNew = RtzBoxONx(EnumBoxStyle.Square, EnumSettingsColors.None, EnumSettingsColors.FENVAVO_OutOfRangeGray, EnumSettingsColors.Black, False) & RefNew & "├BoxOFF┤"
                           End If
                     End Select
                     Rtz &= RtzFontx(EnumSettingsFonts.Text, ConcordanceFontsizeRef, 0, 0, 0)
                     If ForceBreakdownMode Then
                        Dim Tmp As String = TextData.Verses(Concordances(j).Concord.Location.Refx)._SectionId
                        Rtz &= "├X" & (Xnoreset + Xsection).ToString & "┤" & Tmp
                     End If

                     Rtz &= "├X" & (Xnoreset + Xbodyref).ToString & "┤" & RefNew & "├X" & (Xnoreset + XbodyrefVerseCont).ToString & "┤" &
                        "–" & "├X" & (Xnoreset + Xverse).ToString & "┤" & RtzFontx(EnumSettingsFonts.Text, ConcordanceFontsizeVerse, 0, 0, 0)

                     ' The context is limited to Xverseend, so it fits between the verse start and
                     ' the column edge.
                     Rtz &= ConcordanceGetHilitedContext(Concordances(j).Concord.Location,
                                                         EnumHiliteStyle.ConcordanceDotBlack,
                                                         True, Xverseend, FontVerse)

                  ' Reference-list rows print their prebuilt comma list at the ref position in the
                  ' smaller list font.
                  Case Concordances(j).Refs <> ""

                     Select Case ConcordanceConfig
                        Case EnumConcordanceConfig.SingleColumn
                           If Concordances(j).RefsLineCount = 1 Then
                              Rtz &= "├RtzDots" & (Xnoreset + Xbodyref - 5).ToString & "┤"
                           End If
                     End Select

                     Rtz &= "├X" & (Xnoreset + Xbodyref).ToString & "┤" &
                                  RtzFontx(EnumSettingsFonts.Text, ConcordanceFontsizeRefList, 0, 0, 0) &
                                  Concordances(j).Refs
               End Select

               ' Collects the running-header letters for this page, adding a letter only when it
               ' differs from the last one added.
               If Rtz <> "" Then
                  Dim Letter As String = String.Empty
                  Select Case ConcordanceConfig
                     Case EnumConcordanceConfig.TwoColumnsLists
                        Letter = ListidDescrip(Concordances(Concordances(j).Parentx).Listid, False)
                     Case Else
                        Letter = Concordances(Concordances(j).Parentx).Text.Substring(0, 1)
                        Debug.Print(Letter)
                        ' A leading digit of 1 to 9 is grouped under "#". Val gives 0 for "0" and
                        ' for letters, so those are kept as they are.
                        If Val(Letter) > 0 Then
                           Letter = "#"
                        End If
                  End Select

                  If Letter <> ColLettersPrevious Then
                     StringAddDelim(ColLetters, ", ")
                     ColLetters &= Letter

                     ColLettersPrevious = Letter
                  End If
                  PrintLines(e.Graphics, RtzParse(e.Graphics, True, Rtz0 & Rtz, LayoutMarginBounds.Width, 0, 0, False, False), 0)
               End If

            Next j
            ' IStart moves to the first row that did not fit, or past IMax when all rows fit.
            IStart = IStartNext
            FontRef.Dispose()
            FontVerse.Dispose()
         End If


         Dim HeaderMain As String = String.Empty

         ' In TwoColumnsLists outside UPC, the collected list names become the main header and the
         ' side letters are cleared.
         Select Case ModInfo.Orgcodex
            Case EnumOrgcodex.UPCJR, EnumOrgcodex.UPCSR
               HeaderMain = "Concordance"
            Case Else
               Select Case ConcordanceConfig
                  Case EnumConcordanceConfig.TwoColumnsLists
                     HeaderMain = ColLetters
                     ColLetters = ""
                  Case Else
                     HeaderMain = ResourceDescrip(EnumResource.Concordance)
               End Select
         End Select
         ' Non-breaking spaces pad the letters on both sides.
         If ColLetters <> "" Then ColLetters = ChrW(160) & ColLetters & ChrW(160)
         PrintHeaderAlternating(e.Graphics, HeaderMain, ColLetters, PrintedPageCount, PrintMarginBounds.Width, 0, True, TopOfPageY, FillerPageFlag, True, False)
         If InResourceParams.FooterFlag Then
            Select Case ModInfo.Orgcodex
               Case EnumOrgcodex.NAZ
                  PrintFooter(e, EnumReportsFooter.BrideRex, "", EnumSettingsFonts.Standard, PrintMarginBounds.Width, e.MarginBounds.Height, True, FillerPageFlag)
               Case Else
                  PrintFooter(e, EnumReportsFooter.Prohibited, "", EnumSettingsFonts.Standard, PrintMarginBounds.Width, e.MarginBounds.Height, True, FillerPageFlag)
            End Select
         End If

      Next ' LayoutCol

      ' print a filler page if the page count must be made even
      If ProgInfo.Id = EnumProgId.Pririlor And IStart > IMax And InResourceParams.MakePageCountEvenFlag And IsOdd(PageCount) _
         And (Not PackageFlag Or (PackageCount = PackageResources.Count - 1)) Then
         ' Asks for one more, filler, page when the even-page option is on and the count is odd.
         ' In a package this happens only for the last resource.
         e.HasMorePages = True
      End If

      SampleCheck(e, PageCount, 5)

   End Sub

   ''' <summary>
   ''' Returns formatted verse context around Location no wider than WidthContext in the given font,
   ''' with the target word styled as TargetWordStyle.
   ''' </summary>
   Private Function ConcordanceGetHilitedContext(ByVal Location As StructLocation, ByVal TargetWordStyle As EnumHiliteStyle, ByVal MarkWordWithDiamond As Boolean, ByVal WidthContext As Single, ByVal FontContext As Font) As String
      Dim Offset As Integer = 0
      Dim Context As String = ContextOfWord(Location, CInt(WidthContext), MarkWordWithDiamond, False, Offset, FontContext.Name, FontContext.Size)
      Dim HiliteMode As New StructHiliteMode
      ' Keyword highlighting per code: none for BBT, BBB and FM, a bar for the keyword group and
      ' UPC, and bold for CMA. Other codes keep the default StructHiliteMode.
      Select Case ModInfo.Orgcodex
         Case EnumOrgcodex.BBT, EnumOrgcodex.BBB, EnumOrgcodex.FM
            HiliteMode.Mode = EnumHiliteMode.None
         Case EnumOrgcodex.PH, EnumOrgcodex.AACS, EnumOrgcodex.MACSA, EnumOrgcodex.OVBQ
            HiliteMode.Mode = EnumHiliteMode.Keywords
            HiliteMode.Style = EnumHiliteStyle.KeywordsBar
         Case EnumOrgcodex.UPCJR, EnumOrgcodex.UPCSR
            HiliteMode.Mode = EnumHiliteMode.None
            HiliteMode.Mode = EnumHiliteMode.Keywords
            HiliteMode.Style = EnumHiliteStyle.KeywordsBar
         Case EnumOrgcodex.CMA
            HiliteMode.Mode = EnumHiliteMode.Keywords
            HiliteMode.Style = EnumHiliteStyle.Bold
      End Select
      ' Keyword highlighting is limited to this one verse, with the same Offset used for the
      ' target word.
      HiliteMode.Refxs = RefxsInit(Location.Refx, 0)
      HiliteMode.Offset = Offset
      HiliteMode.KeywordOccursHiliteLimit = KeywordOccursLimitForStudyTextHiliting
      ' The target position is made relative to the context by subtracting Offset. Wpos 12 with
      ' Offset 9 highlights word 3 of Context, one word long.
      Dim Hilites(0) As StructHilite
      Dim Formatted As String
      With Hilites(0)
         .Style = TargetWordStyle
         .Location.Wpos = Location.Wpos - Offset
         .Location.Wlen = 1
      End With
      Formatted = HiliteFormat(Context, HiliteMode, Hilites, False, Nothing, 0, 0, FontContext.Size, "")
      Return Formatted
   End Function

#End Region ' Concordance

#End Region ' Subs and Functions

#Region " Types "
#End Region ' Types

#Region " Variables "

   ' resource prepare params

   ' resource print page layout

#End Region ' Variables

End Module
