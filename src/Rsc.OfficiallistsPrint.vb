' Builds the entry arrays for printed official verse lists, then paginates them. Each
' Officiallists_Init_Add_* function takes StructEntry records and returns a new array: verse
' openings from memory records, repeated tags collapsed, verse-number lists split into lines, and
' entry text broken into lines that fit. Text widths are measured on the supplied Graphics with
' PrintFont against Params.RefWidth or Params.EntryWidth. Officiallists_PrintPage then walks
' HoldEntrys from OfficialListsStart toward OfficialListsMax, calling
' Officiallists_PrintPage_Format, and sets e.HasMorePages. Module-level state such as PrintY and
' OfficialListsStart carries the position from one page event to the next.
Partial Module Rsc

   ''' <summary>
   ''' Makes one entry per memory record, spanning RefxLow to RefxHigh. The entry text is the verse
   ''' at RefxLow passed through ParseWords with 1 and a jump limit. The title is chosen by Orgcodex
   ''' and, for some groups, by Listid and SortOrder.
   ''' </summary>
   Private Function Officiallists_Init_Add_Verses(ByVal Listid As ModSt.EnumListid, ByVal SortOrder As ModCommon.EnumSortOrder, ByVal Memorys As List(Of ModSt.StructTextData.StructMemory)) As ModSt.StructEntry()

      Dim newpage As Boolean
      Dim InEntrys As New List(Of ModSt.StructEntry)

      For Each memory As ModSt.StructTextData.StructMemory In Memorys
         Dim jumpbeg As Int32
         Select Case ModCommon.ModInfo.Orgcodex
            Case ModCommon.EnumOrgcodex.CMA
               ' CMA passes a fixed 5 to ParseWords in place of the verse's JumpBeg. The CMA
               ' branch below still uses the verse's own JumpBeg to place its ">" marker.
               jumpbeg = 5
            Case Else
               jumpbeg = ModSt.TextData.Verses(memory.RefxLow).JumpBeg
         End Select
         Dim text As String = ModSt.ParseWords(ModSt.TextData.Verses(memory.RefxLow).Text, 1, jumpbeg, True, False).Trim
         Dim title As String = String.Empty
         Select Case ModCommon.ModInfo.Orgcodex
            Case ModCommon.EnumOrgcodex.UPCJR, ModCommon.EnumOrgcodex.UPCSR
               title = "Unique Beginnings"
            Case ModCommon.EnumOrgcodex.AACS
               title = "Jump List"
            Case ModCommon.EnumOrgcodex.MACSA, ModCommon.EnumOrgcodex.OVBQ
               Select Case Listid
                  Case ModSt.EnumListid.Verse1
                     title = "1st Quiz-a-thon FTVs"
                  Case ModSt.EnumListid.Verse2
                     title = "2nd Quiz-a-thon FTVs"
                  Case ModSt.EnumListid.Verse
                     title = "All Text FTVs"
               End Select
            Case ModCommon.EnumOrgcodex.CMA
               title = "Verses — Alphabetical"
               Dim jumpfound As Boolean = False
               Dim newtext As String = String.Empty
               ' Rebuilds the text word by word and appends ">" to word number JumpBeg, counting
               ' from 1. For example, "For God so loved the" with JumpBeg 3 becomes "For God so>
               ' loved the". If no word number equals JumpBeg, ReplaceJumpNotValidSymbol is added
               ' to the end instead.
               Dim words() As String = text.Split(" "c)
               For indx As Int32 = 0 To words.Length - 1
                  newtext += words(indx)
                  If indx + 1 = ModSt.TextData.Verses(memory.RefxLow).JumpBeg Then
                     newtext = newtext.Trim & ">"
                     jumpfound = True
                  End If
                  newtext += " "
               Next
               text = newtext.Trim
               If Not jumpfound Then text += ReplaceJumpNotValidSymbol
            Case ModCommon.EnumOrgcodex.NAZ,
                 ModCommon.EnumOrgcodex.SA,
                 ModCommon.EnumOrgcodex.WBB
               ' Builds the title from the list and the sort order. For example, VerseMemorySingle
               ' with Alpha gives "Pre-Jump Singles — Alpha Order".
               title = "Pre-Jump "
               Select Case Listid
                  Case ModSt.EnumListid.Verse
                     title += "Combined"
                  Case ModSt.EnumListid.VerseMemorySingle
                     title += "Singles"
                  Case ModSt.EnumListid.VerseMemoryMultiple
                     title += "Multiples"
               End Select
               title += " — "
               Select Case SortOrder
                  Case ModCommon.EnumSortOrder.Chrono
                     title += "Verse Order"
                  Case ModCommon.EnumSortOrder.Alpha
                     title += "Alpha Order"
               End Select
            Case Else
         End Select
         Dim Entry As New ModSt.StructEntry
         ReDim Entry.Locations(0)
         Entry.Locations(0).Refx = memory.RefxLow
         Entry.Locations(0).RefxTo = memory.RefxHigh
         Entry.Text = text
         ' TextTag holds the whole verse, uppercased, with "' " turned into a space.
         ' Officiallists_Init_Add_ReduceOverLimit compares entries by this value.
         Entry.TextTag = ModSt.ParseWords(ModSt.TextData.Verses(memory.RefxLow).Text, 0, 0, False, False).ToUpper.Replace("' ", " ")
         Entry.Title = title
         InEntrys.Add(Entry)
      Next
      Dim OutEntrys As ModSt.StructEntry()
      OutEntrys = InEntrys.ToArray

      ' Only Alpha re-sorts, using the Alt comparer. Any other order keeps the order of Memorys.
      If SortOrder = ModCommon.EnumSortOrder.Alpha Then
         Array.Sort(OutEntrys, New ModSt.IComparerSortEntry(ModCommon.EnumSortOrder.Alt))
      End If

      ' For the UPC codes, a page break is requested only for the alphabetical single-memory list.
      ' Every other Orgcodex starts the list on a new page.
      Select Case ModCommon.ModInfo.Orgcodex
         Case ModCommon.EnumOrgcodex.UPCJR,
              ModCommon.EnumOrgcodex.UPCSR,
              ModCommon.EnumOrgcodex.UPC2
            If Listid = ModSt.EnumListid.VerseMemorySingle And SortOrder = ModCommon.EnumSortOrder.Alpha Then newpage = True
         Case Else
            newpage = True
      End Select
      ' The flag goes on the first entry only. The length check keeps an empty list from indexing
      ' past the array.
      If OutEntrys.Length > 0 Then OutEntrys(0).NewPage = newpage

      Select Case ModCommon.ModInfo.Orgcodex
         Case ModCommon.EnumOrgcodex.CMA
         Case Else
            ' Outside CMA, text longer than five words is shortened. It keeps parses 1 to 3, adds
            ' an ellipsis, then parses Length-2 to Length.
            For indx As Int32 = 0 To OutEntrys.Length - 1
               Dim cnt As Int32 = ModCommon.StringWordCount(OutEntrys(indx).Text.Trim)
               If cnt > 5 Then
                  Dim Parses() As ModCommon.StructParse = ModCommon.ParseGeneric(OutEntrys(indx).Text.Trim, 0, False, "")
                  OutEntrys(indx).Text = ModCommon.ParsesJoin(Parses, 1, 3, True, False).Trim & "…" & ModCommon.ParsesJoin(Parses, Parses.Length - 2, Parses.Length, True, False)
               End If
            Next
      End Select

      Return OutEntrys

   End Function

   ''' <summary>
   ''' A Nothing input returns an empty array, not Nothing.
   ''' </summary>
   Private Function Officiallists_Init_Add_ReduceOverLimit(g As Graphics, Params As StructOfficiallistsParams, InEntrys As ModSt.StructEntry()) As ModSt.StructEntry()

      Dim OutEntrys As New List(Of ModSt.StructEntry)

      If InEntrys Is Nothing Then Return OutEntrys.ToArray

      Select Case ModCommon.ModInfo.Orgcodex
         Case ModCommon.EnumOrgcodex.AG
            ' AG collects the distinct TextTags in order of first appearance. For each tag, the
            ' first matching entry is reused as a template.
            Dim tags As New List(Of String)
            For Each Entry As ModSt.StructEntry In InEntrys
               If Not tags.Contains(Entry.TextTag) Then tags.Add(Entry.TextTag)
            Next
            For Each tag As String In tags
               Dim refs As New List(Of Int32)
               Dim [set] As New List(Of ModSt.StructEntry)
               For Each rec As ModSt.StructEntry In InEntrys
                  If rec.TextTag = tag Then
                     [set].Add(rec)
                     If Not refs.Contains(rec.Locations(0).Refx) Then
                        refs.Add(rec.Locations(0).Refx)
                     End If
                  End If
               Next
               Dim item As ModSt.StructEntry = [set].Item(0)
               item.DisplayRefs = ""
               ' The count added to TextDisplay is the number of distinct Refx values, not the
               ' number of entries. Two entries on the same verse count once.
               item.TextDisplay += " (" & refs.Count.ToString & ")"
               Dim chapterkey As Int32 = 0
               For Each verseref As Int32 In refs
                  Dim valuewidth As Single = ModCommon.MeasureTextWidth(g, item.DisplayRefs, ModRtz.PrintFont)
                  Dim itemwidth As Single = ModCommon.MeasureTextWidth(g, "," & ModSt.TextData.Verses(verseref).Nbr.ToString, ModRtz.PrintFont)
                  Dim valuef As String = String.Empty
                  ' When the chapter changes, any line being built is emitted and the next number
                  ' is prefixed with the chapter's Mini and ":". For example, verses 4 and 5 of
                  ' one chapter, then verse 1 of the next, give "Mini:4,5" and then a second line
                  ' "Mini:1".
                  Select Case ModSt.TextData.Verses(verseref).ChapterKey
                     Case chapterkey
                     Case Else
                        chapterkey = ModSt.TextData.Verses(verseref).ChapterKey
                        If Not item.DisplayRefs = "" Then
                           OutEntrys.Add(item)
                           item.DisplayRefs = ""
                        End If
                        valuef = ModSt.TextData.Chapters(chapterkey).Mini & ":"
                  End Select
                  ' If the next number would push the line past RefWidth, the line ends with ","
                  ' and is emitted. The following line starts with a two-space indent.
                  If valuewidth + itemwidth > Params.RefWidth Then
                     item.DisplayRefs += ","
                     OutEntrys.Add(item)
                     item.DisplayRefs = "  "
                     itemwidth = MeasureTextWidth(g, item.DisplayRefs, PrintFont)
                  Else
                     If Not item.DisplayRefs = "" Then valuef = ","
                  End If
                  valuef += ModSt.TextData.Verses(verseref).Nbr.ToString
                  item.DisplayRefs += valuef
               Next
               ' Emits the last partial line for the tag. Each tag therefore yields at least one
               ' entry.
               OutEntrys.Add(item)
            Next

         Case Else
            ' Groups are recognised by a change of TextTag from one entry to the next. Equal tags
            ' must be adjacent for each tag to be handled once.
            Dim tag1 As String = String.Empty
            For Each Entry As ModSt.StructEntry In InEntrys
               If Not Entry.TextTag = tag1 Then
                  tag1 = Entry.TextTag
                  Dim UniqueEntrys As New List(Of ModSt.StructEntry)
                  Dim SeenRefxs As New List(Of Int32)
                  Dim occurs As Int32 = 0
                  For Each centry As ModSt.StructEntry In InEntrys
                     If centry.TextTag = Entry.TextTag Then
                        occurs += 1
                        If Not SeenRefxs.Contains(centry.Locations(0).Refx) Then
                           SeenRefxs.Add(centry.Locations(0).Refx)
                           UniqueEntrys.Add(centry)
                        End If
                     End If
                  Next
                  ' occurs counts every entry carrying the tag, including repeats of the same
                  ' Refx. At 20 or fewer, one entry per distinct verse is kept. Above 20, a single
                  ' entry with Occurs set replaces the group; 25 occurrences, for example, become
                  ' one entry with Occurs = 25.
                  If occurs <= 20 Then
                     OutEntrys.AddRange(UniqueEntrys)
                  Else
                     Dim newEntry As New ModSt.StructEntry
                     newEntry = Entry
                     newEntry.Occurs = occurs
                     OutEntrys.Add(newEntry)
                  End If
               End If
            Next
      End Select

      Return OutEntrys.ToArray
   End Function

   ''' <summary>
   ''' Unlike Officiallists_Init_Add_ReduceOverLimit, a Nothing input returns Nothing. The
   ''' Array.Sort calls reorder the caller's array in place.
   ''' </summary>
   Private Function Officiallists_Init_Add_ReduceChapterLists(g As Graphics, Params As StructOfficiallistsParams, Listid As ModSt.EnumListid, SortOrder As ModCommon.EnumSortOrder, Entrys As ModSt.StructEntry()) As ModSt.StructEntry()

      Dim OutEntrys As ModSt.StructEntry() = Nothing

      If Entrys Is Nothing Then Return OutEntrys

      ' The CR, SP and VS lists use a fixed sort: Number for SA and UPC2, Value for every other
      ' Orgcodex. All other lists use the SortOrder passed in.
      Select Case Listid
         Case ModSt.EnumListid.List_CR,
              ModSt.EnumListid.List_SP,
              ModSt.EnumListid.List_VS
            Select Case ModCommon.ModInfo.Orgcodex
               Case ModCommon.EnumOrgcodex.SA,
                    ModCommon.EnumOrgcodex.UPC2
                  Array.Sort(Entrys, New ModSt.IComparerSortEntry(ModCommon.EnumSortOrder.Number))
               Case Else
                  Array.Sort(Entrys, New ModSt.IComparerSortEntry(ModCommon.EnumSortOrder.Value))
            End Select
         Case Else
            Array.Sort(Entrys, New ModSt.IComparerSortEntry(SortOrder))
      End Select

      Dim InEntrys As New List(Of ModSt.StructEntry)
      For Each InEntry As ModSt.StructEntry In Entrys
         Dim width As Single = 0
         Dim refs As String = String.Empty
         Dim col As New List(Of String)
         Dim refp As New List(Of String)
         ' Packs "Nbr," items into lines no wider than RefWidth. When an item would overflow, the
         ' current line is closed and a new one begun with that item.
         For Each Refx As Int32 In InEntry.Refxs
            refp.Add(ModSt.TextData.Verses(Refx).Nbr.ToString)
            Dim add As String = ModSt.TextData.Verses(Refx).Nbr.ToString & ","
            Dim wid As Single = MeasureTextWidth(g, add, PrintFont)
            If wid + width > Params.RefWidth Then
               width = 0
               col.Add(refs)
               refs = ""
            End If
            refs += add
            width += wid
         Next
         ' Only the last line loses its trailing comma. For example, if RefWidth fits three items,
         ' verses 1, 2, 5 and 8 give "1,2,5," and "8".
         refs = refs.TrimEnd(","c)
         col.Add(refs)
         Select Case ModCommon.ModInfo.Orgcodex
            Case ModCommon.EnumOrgcodex.AG,
               ModCommon.EnumOrgcodex.SA
               ' AG and SA keep a single entry. If the numbers fit on one line they become the
               ' TextTag; otherwise the TextTag is the location count, such as "7 times".
               If col.Count = 1 Then
                  InEntry.TextTag = col.Item(0)
                  InEntrys.Add(InEntry)
               Else
                  InEntry.TextTag = InEntry.Locations.Length.ToString & " times"
                  InEntrys.Add(InEntry)
               End If
            Case Else
               ' Other organizations get one entry per line. Lines after the first are flagged
               ' FenvavoContinuation and have Refxs emptied.
               For cnt As Int32 = 0 To col.Count - 1
                  Dim newEntry As New ModSt.StructEntry
                  newEntry = InEntry
                  newEntry.Refxs = New Int32() {}
                  newEntry.TextTag = col.Item(cnt)
                  If cnt > 0 Then newEntry.FenvavoContinuation = True
                  InEntrys.Add(newEntry)
               Next
         End Select
      Next

      Dim Outentrys1 As New List(Of ModSt.StructEntry)
      ' Any entry whose TextTag is still empty gets one built from its Refxs, as verse numbers
      ' joined by commas.
      For Each InEntry As ModSt.StructEntry In InEntrys
         If InEntry.TextTag = "" Then
            For Each refx As Int32 In InEntry.Refxs
               StringAddDelim(InEntry.TextTag, ",")
               InEntry.TextTag += ModSt.TextData.Verses(refx).Nbr.ToString
            Next
         End If
         Outentrys1.Add(InEntry)
      Next
      OutEntrys = Outentrys1.ToArray
      Return OutEntrys

   End Function

   ''' <summary>
   ''' Entries with empty Text are skipped. A Nothing input returns Nothing.
   ''' </summary>
   Private Function Officiallists_Init_Add_SentenceFormat(g As Graphics, Params As StructOfficiallistsParams, Entrys As ModSt.StructEntry(), ShrinkageCount As Int32) As ModSt.StructEntry()

      Dim OutEntrys As ModSt.StructEntry() = Nothing

      If Entrys Is Nothing Then Return OutEntrys
      Dim upciseries As Int32
      For Each InEntry As ModSt.StructEntry In Entrys
         If InEntry.Text = "" Then Continue For
         Dim width As Single = 0
         Dim refMini As String = String.Empty

         ' Info, with ">" removed, is shown in parentheses after the text. Without Info, AACS and
         ' WBB show the verse's _Locator instead.
         If Not InEntry.Info = "" Then
            refMini = "(" & InEntry.Info.Replace(">", "") & ")"
         Else
            Select Case ModCommon.ModInfo.Orgcodex
               Case ModCommon.EnumOrgcodex.AACS,
                        ModCommon.EnumOrgcodex.WBB
                  refMini = "(" & ModSt.TextData.Verses(InEntry.Locations(0).Refx)._Locator.ToString & ")"
            End Select
         End If
         ' The TrimEnd drops the joining space when refMini is empty, so no trailing space is
         ' added.
         Dim text As String = InEntry.Text & (" " & refMini).TrimEnd

         Dim Parses() As ModCommon.StructParse = ModCommon.ParseGeneric(text, 0, False, "")
         ' Walks parses from index 1 and breaks lines on width. The trimmed width is used for the
         ' overflow test, so a word's trailing space alone never forces a break. The untrimmed
         ' width is what accumulates.
         For cnt As Int32 = 1 To Parses.Length - 1
            Dim p1 As String = ModCommon.ParsesJoin(Parses, cnt, cnt, False, False)
            Dim wid As Single = ModCommon.MeasureTextWidth(g, p1, PrintFont)
            Dim wid2 As Single = ModCommon.MeasureTextWidth(g, p1.TrimEnd, PrintFont)
            ' A new output line starts at the first word and whenever the next word would pass
            ' EntryWidth. For example, a nine-word text with room for four words gives lines with
            ' Wpos at w, w+4 and w+8 and Wlen of 4, 4 and 1.
            If cnt = 1 Or wid2 + width > Params.EntryWidth Then
               Dim indxCur As Int32 = ArrayMax(OutEntrys)
               ReDim Preserve OutEntrys(indxCur)
               With OutEntrys(indxCur)
                  .Text = RtzFontx(ModSettings.EnumSettingsFonts.Standard, Params.Fontsize, 0, 0, 0)
                  ReDim .Locations(0)
                  .Listid = InEntry.Listid
                  .Locations(0).Refx = InEntry.Locations(0).Refx
                  ' Wpos maps the line back to its first word in the source entry. Wlen starts at
                  ' 0 and is incremented for each word added below.
                  .Locations(0).Wpos = InEntry.Locations(0).Wpos + cnt - 1
                  .Locations(0).Wlen = 0 ' We up this below so that it starts at zero
                  .Locations(0).RefxTo = InEntry.Locations(0).RefxTo
                  ' upciseries goes up once per source entry. Its first line gets
                  ' FenvavoSeriesStart "*", and later lines get FenvavoContinuation. Every line of
                  ' one source entry shares the same FenvavoSeries.
                  If cnt = 1 Then
                     upciseries += 1
                     .FenvavoSeriesStart = "*"
                  Else
                     .FenvavoContinuation = True
                  End If
               End With
               width = 0
            End If
            OutEntrys(OutEntrys.Length - 1).FenvavoSeries = upciseries
            OutEntrys(OutEntrys.Length - 1).Text += p1
            OutEntrys(OutEntrys.Length - 1).Locations(0).Wlen += 1
            width += wid
         Next
      Next
      Return OutEntrys
   End Function

   Private Sub Officiallists_PrintPage(e As Printing.PrintPageEventArgs, ShrinkageCount As Int32)

      Dim Printed As Boolean

      Dim scaledefault As Single = CalcScale(InResourceParams.PaperSize)
      ' With 34x112 paper, PrintHeightAdjust changes only when the footer is on; otherwise it
      ' keeps its previous value. Other paper sizes use 30 scaled by the paper's default scale.
      Select Case InResourceParams.PaperSize
         Case ModPrint.EnumPaperSize._34x112
            If InResourceParams.FooterFlag Then PrintHeightAdjust = -15
         Case Else
            PrintHeightAdjust = CInt(30 * scaledefault)
      End Select
      Dim size As New Drawing.Size(LayoutMarginBounds.Width, LayoutMarginBounds.Height + PrintHeightAdjust)

      PrintGutterLeft = CalcGutter(PageCount)

      Dim y0 As Single = PrintY
      Dim ints As Int32 = OfficialListsStart
      ' Each layout cell restarts from the same entry index and the same PrintY. LayoutOffsetX
      ' moves the cell across the page width in equal column slices.
      For y As Int32 = 0 To LayoutRowMax - 1
         For x As Int32 = 0 To LayoutColMax - 1
            OfficialListsStart = ints
            PrintY = y0
            LayoutOffsetX = x * PdocLocal.DefaultPageSettings.Bounds.Width / LayoutColMax
            ' Once the entries are exhausted, only a header is printed, and only for the listed
            ' paper sizes. Printed is then passed to the footer call.
            If OfficialListsStart >= OfficialListsMax Then
               Select Case InResourceParams.PaperSize
                  Case ModPrint.EnumPaperSize._34x112
                     PrintHeader(e, "", "", "", PrintedPageCount, size.Width, 0, True, False, True)
                  Case ModPrint.EnumPaperSize._115x56, ModPrint.EnumPaperSize._23x112
                     PrintHeaderAlternating(e.Graphics, "", "", PrintedPageCount, size.Width, 0, True, ModCommon.TopOfPageY, Printed, True, False)
               End Select
               Printed = True
            Else
               Select Case OfficiallistsConfig
                  Case EnumOfficialListsConfig.ChapterLists
                     Dim firstpage As Boolean = True
                     ' Formats repeatedly until Officiallists_PrintPage_Format reports a full page
                     ' by returning True, which requests another page. A zero OfficialListsMax
                     ' ends the loop at once.
                     Do Until (OfficialListsMax = 0) OrElse OfficialListsStart >= OfficialListsMax
                        If Officiallists_PrintPage_Format(e.Graphics, size, HoldEntrys, OfficialListsStart, OfficialListsMax, firstpage, True, False, True, True, ShrinkageCount, 0) Then
                           e.HasMorePages = True
                           Exit Do
                        Else
                           firstpage = False
                        End If
                     Loop
                  Case EnumOfficialListsConfig.Lists
                     Dim firstpage As Boolean = True
                     Dim firstentry As Boolean = True
                     Dim newlist As Boolean = False
                     Dim newsub As Boolean = False
                     Do Until OfficialListsStart >= OfficialListsMax
                        Dim listid As ModSt.EnumListid = HoldEntrys(OfficialListsStart).Listid
                        Dim title As String = HoldEntrys(OfficialListsStart).Title
                        Dim subtitle As String = HoldEntrys(OfficialListsStart).DisplaySubTitle
                        Dim listidprior As ModSt.EnumListid = ModSt.EnumListid.None
                        Dim titleprior As String = String.Empty
                        Dim chapterkey As Int32 = 0
                        If OfficialListsStart > 0 Then
                           listidprior = HoldEntrys(OfficialListsStart - 1).Listid
                           titleprior = HoldEntrys(OfficialListsStart - 1).Title
                           chapterkey = ModSt.TextData.Verses(HoldEntrys(OfficialListsStart - 1).Locations(0).Refx).ChapterKey
                        End If
                        ' A new list begins when the Listid or Title differs from the previous
                        ' entry.
                        newlist = listid <> listidprior Or title <> titleprior
                        newsub = HoldEntrys(OfficialListsStart).NewSub
                        ' No break is tested on the page's first entry, so each page takes at
                        ' least one entry. A break happens on a NewPage flag, on a new list once
                        ' PrintY passes the height, or on a new sub once PrintY passes 90 percent
                        ' of the height.
                        If Not firstentry Then
                           If (HoldEntrys(OfficialListsStart).NewPage) Or (newlist And PrintY > size.Height) Or (newsub And PrintY > size.Height * 0.9) Then
                              PrintY = TopOfPageY
                              ForceTopOfPage = True
                              e.HasMorePages = True
                              Exit Do
                           End If
                        End If
                        ForceTopOfPage = False
                        Dim AddSubHeader As Boolean = HoldEntrys(OfficialListsStart).DisplaySubTitle <> ""
                        If Officiallists_PrintPage_Format(e.Graphics, size, HoldEntrys, OfficialListsStart, OfficialListsMax, firstentry, firstpage, newlist, AddSubHeader, newsub, 0, 0) Then
                           e.HasMorePages = True
                           PrintY = TopOfPageY
                           Exit Do
                        Else
                           firstentry = False
                        End If
                     Loop
                     ' Clears the more-pages request once every entry is printed. The check after
                     ' the loops can set it again.
                     If OfficialListsStart >= OfficialListsMax Then e.HasMorePages = False
               End Select
            End If
            If InResourceParams.FooterFlag Then
               PrintFooter(e, ModListViewExReport.EnumReportsFooter.Prohibited, "", ModSettings.EnumSettingsFonts.Standard, size.Width, e.MarginBounds.Height, True, Printed)
            End If
         Next
      Next

      Select Case OfficiallistsConfig
         Case EnumOfficialListsConfig.ChapterLists
            ' Besides unfinished entries, the Georg program asks for one more page when
            ' MakePageCountEvenFlag is set and ResourcePageCount is odd. Within a package, this
            ' applies only to its last resource.
            If (IStart < IMax) OrElse
            (ModCommon.ProgInfo.Id = ModCommon.EnumProgId.Georg And
            IStart > IMax And
            InResourceParams.MakePageCountEvenFlag And
            IsOdd(ResourcePageCount) And
            (Not PackageFlag Or PackageCount = PackageResources.Count - 1)) Then
               e.HasMorePages = True
            End If
         Case EnumOfficialListsConfig.Lists
            If (OfficialListsStart < OfficialListsMax) OrElse
            (ModCommon.ProgInfo.Id = ModCommon.EnumProgId.Georg And
            OfficialListsStart >= OfficialListsMax And
            InResourceParams.MakePageCountEvenFlag And
            IsOdd(ResourcePageCount) And
            (Not PackageFlag Or PackageCount = PackageResources.Count - 1)) Then
               e.HasMorePages = True
            End If
         Case Else
      End Select

      SampleCheck(e, PageCount, 1)

   End Sub

End Module
