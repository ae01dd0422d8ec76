' Lays out study-text pages and sets up the item list for color-coded pages. Margin notes go
' through a fixed chain that shares one 1-based Notes array and its NotesMax count. Pop adds
' entries for one word at a time, Consolidate marks repeated words and folds neighbouring
' duplicates together, Process picks a font size and vertical positions, and Print writes the
' lines. Print reads the Lines that Process builds, and Consolidate appends to the Hilites and
' Wposs lists that Pop creates, so the calls must run in that order. Inserts and chapter numbers
' print straight through ModRtz, moving its shared PrintY cursor.
Partial Module Rsc
#Region "Undeclared Variables"
   '***Undeclared Variables
#End Region
#Region "StudyText"
   '***Undeclared Variables
#End Region
#Region "_StudyText"
   '***UnDeclared Variables
   Dim LayoutOffsetX As Integer
#End Region
#Region "_StudyText"
#Region "Print Page"
   ''' <summary>
   ''' Loads the insert rows for the current insert index (StudyTextInsertsIndex is zero-based here,
   ''' so one is added) from the verbiage CSV at the page's scale and color mode, then prints each
   ''' row in order.
   ''' </summary>
   Private Sub StudyText_PrintPage_Insert(ByVal e As System.Drawing.Printing.PrintPageEventArgs, ByVal DocSize As Size, ByVal Scale As Single)
      'Print Inserts

      Dim VerbiageList1 As List(Of StructVerbiage) = VerbiageGetFromCsv(InResourceParams.Division, "", EnumResource.StudyText.ToString, EnumSubTag.Insert.ToString, StudyTextInsertsIndex + 1, InResourceParams.PaperSize, Scale, InResourceParams.ColorFlag)
      For Each VerbiageX1 In VerbiageList1
         Select Case True
            ' A row whose first text names a .jpg or .png file is treated as an image. Any other
            ' row is text.
            Case VerbiageX1.Texts(0).Contains(".jpg"), VerbiageX1.Texts(0).Contains(".png")
               VerbiageImagePrint(e.Graphics, DocSize, Scale, VerbiageX1, True)
            Case Else
               Dim LineAry As New List(Of String)
               ' Each text row is wrapped on its own, as a one-item list, from LayoutOffsetX
               ' across the full document width, and then printed at once, so rows never share
               ' lines.
               Dim VerbiageX2List1 As New List(Of StructVerbiage)
               VerbiageX2List1.Add(VerbiageX1)
               LineAry.AddRange(VerbiagesPrint(e.Graphics, Scale, VerbiageX2List1, LayoutOffsetX, DocSize.Width, 0))
               ModRtz.PrintLines(e.Graphics, LineAry.ToArray, 0)
         End Select
      Next VerbiageX1

   End Sub
   Private Sub StudyText_PrintPage_ChapterNbr(ByVal e As System.Drawing.Printing.PrintPageEventArgs, ByVal I As Integer, ByVal XCenter As Single, ByRef HeaderChapters As String)
      'Chapter Nbr
      Dim YSave As Integer = ModRtz.PrintY

      Dim ChapterStr As String = ModSt.ChapterxFormat(StudyTextLines(I).Chapterx, 0, ModSt.EnumRefStyle.ChapterNbr)
      Dim FontSizeFinal As Single = StudyTextFontsizeChapter
      ' Three-character chapter strings are scaled to 66 percent so they fit the same space. For
      ' example, a chapter size of 30 becomes 19.8 for "119".
      If ChapterStr.Length = 3 Then FontSizeFinal = FontSizeFinal * 0.66
      Dim LineAry(0) As String
      ' The RtzXOffset token centres the number on XCenter. The font token in front of it sets the
      ' chapter size for this line only.
      LineAry(0) = ModRtz.RtzFontx(ModSettings.EnumSettingsFonts.Standard, FontSizeFinal, -1, 0, 0) & "├RtzXOffset" & XCenter.ToString & "┤" & ChapterStr
      ModRtz.PrintLines(e.Graphics, LineAry, 0)
      ModRtz.PrintY = YSave
      ' HeaderChapters collects the chapters on the page for the running header. A chapter number
      ' is appended after a comma unless the header already equals this chapter's full reference.
      If HeaderChapters <> ModSt.ChapterxFormat(StudyTextLines(I).Chapterx, 0, ModSt.EnumRefStyle.Full) Then HeaderChapters &= ", " & ModSt.ChapterxFormat(StudyTextLines(I).Chapterx, 0, ModSt.EnumRefStyle.ChapterNbr)
   End Sub
   Private Sub StudyText_PrintPage_Notes_Pop(ByVal Config As EnumStudyTextConfig, ByVal Word As StructStudyTextWord, ByVal Y As Single, ByVal Textheight As Single, ByRef Notes() As StructNotesGrid, ByRef NotesMax As Integer, ByRef UsedMemorys As List(Of Integer))
      'adds notes for headers, endnotes(if any), items high-lighted in a white circle,  and glos

      Dim NoteY As Single = Textheight * 0.2

      '----Memory entries
      Select Case ModInfo.Orgcodex
         Case EnumOrgcodex.AG, EnumOrgcodex.HhG, EnumOrgcodex.WBB
            ' UsedMemorys is the caller's list of verses already checked, so each Refx is looked
            ' up at most once, no matter how many of its words pass through here.
            If Not UsedMemorys.Contains(Word.Refx) Then
               UsedMemorys.Add(Word.Refx)
               Dim Memory As ModSt.StructTextData.StructMemory = ModSt.MemoryGet(Word.Refx)
               ' A memory note is made only at the first verse of the memory's range, and it is
               ' positioned at the current print cursor rather than at the word.
               If Memory.RefxLow = Word.Refx Then
                  NotesMax += 1
                  ReDim Preserve Notes(NotesMax)
                  With Notes(NotesMax)
                     .Hilites = New List(Of ModSt.StructHilite)
                     .Wposs = New List(Of Integer)
                     .Refx = Word.Refx
                     .Wordx = 0
                     .TargetY = ModRtz.PrintY
                     .Endnote = "├\i1┤" & Memory.Heading & ", " & Memory.Prompt & "├\i0┤"
                  End With
               End If
            End If
         Case EnumOrgcodex.FM
            ' Finds the paired entries at this word's exact verse and word position. Each entry's
            ' text is then searched across all verses to find the other places the same term
            ' occurs.
            Dim Pairs() As ModSt.StructEntry = ModSt.EntryFilter(StudyTextPairs, Word.Refx, Word.Wpos, -1, "")
            If Pairs IsNot Nothing Then
               For Each Entryx In Pairs
                  '-- Each appositive term Entryx.Text
                  Dim Pairs2() As ModSt.StructEntry = ModSt.EntryFilter(StudyTextPairs, -1, -1, -1, Entryx.Text)
                  If Pairs2 IsNot Nothing Then
                     For Each Entryy In Pairs2
                        ' Occurrences in the word's own verse are skipped. Each occurrence
                        ' elsewhere becomes one note that highlights that location in bold
                        ' italics.
                        If Entryy.Locations(0).Refx <> Word.Refx Then
                           Dim Hilites(0) As ModSt.StructHilite
                           With Hilites(0)
                              .Style = EnumHiliteStyle.BoldItalic
                              .Location = Entryy.Locations(0)
                           End With
                           NotesMax += 1
                           ReDim Preserve Notes(NotesMax)
                           With Notes(NotesMax)
                              .Key = Entryy.Text
                              .Refx = Word.Refx
                              .RefxOther = Entryy.Locations(0).Refx
                              .Wposs = New List(Of Integer)
                              .Wposs.Add(Entryy.Locations(0).Wpos)
                              .Hilites = New List(Of ModSt.StructHilite)
                              .Hilites.AddRange(Hilites)
                              .TargetY = Y - NoteY
                           End With
                        End If
                        ' Every matched key is recorded as popped, including the same-verse ones
                        ' that got no note.
                        StudyTextNotesKeysPopped.Add(Entryy.Key)
                     Next Entryy
                  End If
               Next
            End If
      End Select

      '----Unique kewords as hilited notes
      Dim NotesOK As Boolean = True
      ' Keyword notes are turned off for the AG_ECC division under AG and for the Study
      ' configuration under WBB. All other combinations allow them.
      Select Case ModInfo.Orgcodex
         Case EnumOrgcodex.AG
            Select Case InResourceParams.Division
               Case EnumDivision.AG_ECC
                  '-- Not OK
                  NotesOK = False
            End Select
         Case EnumOrgcodex.WBB
            Select Case Config
               Case EnumStudyTextConfig.Study
                  '-- Not OK
                  NotesOK = False
            End Select
      End Select
      If NotesOK Then
         '-- Is OK
         Dim NoteWordx As Integer = WordWordx(Word.Text.ToUpper)
         ' Only words whose Keyword flag is 2 qualify. A concordance read then finds every place
         ' the word occurs.
         If TextData.Wordxs(NoteWordx).Keyword = 2 Then
            StudyTextNotesKeysPopped.Add(NoteWordx)
            Dim ConList() As ModSt.StructConcord = ModSt.ConcordDbread(Nothing, ModSt.EnumSearchBy.WordxKey, NoteWordx, "", False)
            Dim Refxs As New List(Of Integer)
            For Each Concord As ModSt.StructConcord In ConList
               If Not Refxs.Contains(Concord.Location.Refx) Then Refxs.Add(Concord.Location.Refx)
            Next Concord
            ' A note is added only when the word occurs in more than one distinct verse. For
            ' example, occurrences in verses 5, 5 and 9 give two verses, so a note is made.
            If Refxs.Count > 1 Then
               '-- Note needed
               Dim NoteOK As Boolean = True
               If NotesMax > 0 Then
                  For I = 1 To NotesMax
                     ' Skips the word if a note with the same verse and word index already exists,
                     ' so a word repeated within one verse yields a single note.
                     If Notes(I).Refx = Word.Refx And Notes(I).Wordx = NoteWordx Then
                        '-- Note is already in Notes
                        NoteOK = False
                        Exit For
                     End If
                  Next I
               End If
               If NoteOK Then
                  NotesMax += 1
                  ReDim Preserve Notes(NotesMax)
                  With Notes(NotesMax)
                     .Hilites = New List(Of ModSt.StructHilite)
                     .Refx = Word.Refx
                     .Wordx = NoteWordx
                     .TargetY = Y - NoteY
                     .Wposs = New List(Of Integer)
                     ' Wposs gathers the word positions from every other verse. RefxOther ends up
                     ' as the verse of the last such concordance entry.
                     For Each Concord In ConList
                        If Concord.Location.Refx <> .Refx Then
                           .RefxOther = Concord.Location.Refx
                           .Wposs.Add(Concord.Location.Wpos)
                        End If
                     Next
                  End With
               End If
            End If
         End If
      End If

      Select Case ModInfo.Orgcodex
         Case EnumOrgcodex.AG, EnumOrgcodex.WBB, EnumOrgcodex.HhG
            '----Endnotes
            If Word.Endnotes.Count > 0 Then
               ' One note per endnote pointer. Its text is the bold letter in brackets followed by
               ' the matching endnote from StudyTextEndnotes, matched on both verse and letter. If
               ' nothing matches, the Endnote field stays unset.
               For Each EndnotePointer In Word.Endnotes
                  NotesMax += 1
                  ReDim Preserve Notes(NotesMax)
                  With Notes(NotesMax)
                     .Hilites = New List(Of ModSt.StructHilite)
                     .Wposs = New List(Of Integer)
                     .Refx = Word.Refx
                     .Wordx = 0
                     .TargetY = Y - NoteY
                     For Each Endnote In StudyTextEndnotes
                        If Endnote.Refx = Word.Refx And Endnote.Letter = EndnotePointer.Letter Then
                           .Endnote = "├\b1┤[" & EndnotePointer.Letter & "] ├\b0┤" & Endnote.Text
                        End If
                     Next Endnote
                  End With
               Next EndnotePointer
            End If
      End Select
   End Sub
   Private Sub StudyText_PrintPage_Notes_Consolidate(ByRef Notes() As StructNotesGrid, ByRef NotesMax As Integer)
      'Remove notes that follow notes with identical Wordx's
      'if eliminated, merge hilites and endnotes into the preceeding Note
      'Because Hilites just non-arrow wposs hilites,
      'Or the word may be undefined because it is a custom text pair

      'Set first to arrow
      For I = 1 To NotesMax
         For J = I + 1 To NotesMax
            ' Marks a repeated word, or a repeated non-empty custom key, with one arrow character
            ' on the earlier note and another on the later one. Process prints these in the
            ' Wingdings font.
            If (Notes(I).Wordx > 0 And Notes(I).Wordx = Notes(J).Wordx) Or (Notes(I).Key <> "" And Notes(I).Key = Notes(J).Key) Then
               Notes(I).Arrow = "ê"
               Notes(J).Arrow = "é"
            End If
         Next J
      Next I

      'remove second record and merge hilites and endnotes into first record
      Dim K As Integer
      For I = 1 To NotesMax
         ' A note is folded into the surviving note K when it has no endnote and no arrow, points
         ' at the same other verse as the note before it, and comes from the same verse or the
         ' next one. Otherwise it is kept and compacted down to slot K.
         If Not (Notes(I).Endnote = "" And Notes(I).Arrow = "" And Notes(I).RefxOther = Notes(I - 1).RefxOther And Notes(I).Refx <= Notes(I - 1).Refx + 1) Then
            K += 1
            Notes(K) = Notes(I)
         Else
            ' Merged counts only the absorbed notes, while WordsPrinted below counts the survivor
            ' too. Three notes that collapse into one give Merged 2 and WordsPrinted 3.
            Notes(K).Merged += 1
            If Notes(I).Hilites.Count > 0 Then
               Notes(K).Hilites.AddRange(Notes(I).Hilites)
            End If
         End If
         Notes(K).WordsPrinted += 1
         ' When a note was just copied into slot K, both slots hold the same list. The check stops
         ' that list from being appended to itself, so only an absorbed note's positions are
         ' added.
         If Notes(K).Wposs IsNot Notes(I).Wposs Then Notes(K).Wposs.AddRange(Notes(I).Wposs)
      Next I
      NotesMax = K
      ' Trims the array to the surviving count. Slot 0 is kept because later loops compare each
      ' note with the one before it.
      ReDim Preserve Notes(NotesMax)

   End Sub
   Private Function StudyText_PrintPage_Notes_Process(ByVal e As System.Drawing.Printing.PrintPageEventArgs, ByVal DocSize As Size, ByVal YTop As Integer, ByVal XOffset As Integer, ByVal LineWidth As Integer, ByVal ColorFlag As Boolean, ByRef Notes() As StructNotesGrid, ByRef NotesMax As Integer) As Single
      'Sets note actualY's if collision

      'Determine font
      '--------------
      '-Font
      For I = 1 To NotesMax
         ' A note aimed above YTop would overlap the chapter header area, so an attached debugger
         ' is stopped there.
         If Notes(I).TargetY < YTop Then
            System.Diagnostics.Debugger.Break() 'Something was printed in the chapter header spot (ahead of notes printing)
         End If
      Next I
      Dim FontSize As Single
      ' Sets the starting size for the shrink loop below. The loop lowers the size before the
      ' first try, so 9.5 is first tried at 9.0.
      Select Case InResourceParams.PaperSize
         Case ModPrint.EnumPaperSize.Halfsize72_108
            FontSize = 9.5
         Case ModPrint.EnumPaperSize.HalfsizeJumbo68_108
            Select Case ModInfo.Orgcodex
               Case EnumOrgcodex.FM
                  FontSize = 8.5
               Case Else
                  FontSize = 8.5
            End Select
         Case Else
            FontSize = 9.5
      End Select

      'Format strings, spacing and print
      '---------------------------------
      Dim DocBottom As Integer = DocSize.Height - ModRtz.PrintFooterHeight - ModRtz.PrintFooterGap
      Dim NotesYMax As Single = 0
      '-Determine the best font size
      Do
         ' Each pass shrinks the font by half a point and rebuilds every note at that size, until
         ' the last note ends above DocBottom.
         FontSize -= 0.5
         ModRtz.PrintFont = ModCommon.FontSet(ModRtz.PrintFont.Name, FontSize, False, False, False)
         Dim TextHeight As Single = ModCommon.MeasureTextHeight(e.Graphics, "X", ModRtz.PrintFont)
         Dim NoteTemp As String,
             TextLines() As String
         '-Set TargetY to ActualY
         For I = 1 To NotesMax
            ' Positions are reset to their targets on every pass, so shifts from a larger font do
            ' not carry over.
            Notes(I).ActualY = Notes(I).TargetY
         Next I
         '-Format lines and set actualy for collisions
         For I = 1 To NotesMax
            NoteTemp = ModRtz.RtzColorx(ModSettings.EnumSettingsColors.Used0, True)
            If Notes(I).Endnote <> "" Then
               '-Endnote 
               NoteTemp &= ModRtz.RtzFontx(ModSettings.EnumSettingsFonts.Standard, FontSize, 0, 0, 0) & Notes(I).Endnote
            Else
               '-Cross Reference
               Select Case ModInfo.Orgcodex
                  Case EnumOrgcodex.FM, EnumOrgcodex.AG, EnumOrgcodex.WBB, EnumOrgcodex.HhG
                     '-Break out image for non-image nbr references (1 is the default for uninit records, so I can't check for > 1, because records generated in glos have initial verses set to 0
                     If ModSt.TextData.Verses(Notes(I).RefxOther).Memory <> EnumMemory.None Then
                        NoteTemp = NoteTemp & ModSt.RangeFilterImageRtzFromRefx(ModInfo.Orgcodex, Notes(I).RefxOther, ColorFlag, FontSize + 1, False) & ModRtz.RtzColorx(ModSettings.EnumSettingsColors.Black, False) & ModRtz.RtzFontx(ModSettings.EnumSettingsFonts.Standard, FontSize, 0, 0, 0)
                     End If
               End Select
               Dim RefNbr As String = ModSt.RefxFormat(Notes(I).RefxOther, 0, ModSt.EnumRefStyle.Mini)
               Select Case ModInfo.Orgcodex
                  Case EnumOrgcodex.OW, EnumOrgcodex.AL
                     ' When the text holds just one book (upper bound 1), the book name is removed
                     ' from the mini reference.
                     If ModSt.TextData.Books.GetUpperBound(0) = 1 Then
                        RefNbr = RefNbr.Replace(ModSt.TextData.Books(1).Maxi & " ", "")
                     End If
                     'Grey out refs to verses not included in subset/podium
                     If Not SubsetDivisionRefs.Contains(ModSt.TextData.Verses(Notes(I).RefxOther).Ref) Then
                        ' References to verses outside SubsetDivisionRefs are drawn inside a gray
                        ' square box.
                        RefNbr = ModRtz.RtzBoxONx(EnumBoxStyle.Square, EnumSettingsColors.None, EnumSettingsColors.FENVAVO_OutOfRangeGray, EnumSettingsColors.Black, False) & RefNbr & "├BoxOFF┤"
                     End If
               End Select
               NoteTemp = NoteTemp & RefNbr & "  "
               ' Arrowed notes show the repeated word in upper case, or the custom key when the
               ' note has no word index, followed by the arrow. This happens only on the two
               ' half-size papers.
               If Notes(I).Arrow <> "" Then
                  Select Case InResourceParams.PaperSize
                     Case ModPrint.EnumPaperSize.Halfsize72_108, ModPrint.EnumPaperSize.HalfsizeJumbo68_108
                        If Notes(I).Wordx > 0 Then
                           NoteTemp &= ModSt.TextData.Wordxs(Notes(I).Wordx).Word.ToUpper.Trim
                        Else
                           NoteTemp &= Notes(I).Key
                        End If
                        NoteTemp &= " " & ModRtz.RtzFontx(ModSettings.EnumSettingsFonts.Wingdings, FontSize, 0, 0, 0) & Notes(I).Arrow & ModRtz.RtzFontx(ModSettings.EnumSettingsFonts.Standard, FontSize, 0, 0, 0)
                  End Select
               Else
                  Select Case ModInfo.Orgcodex
                     Case EnumOrgcodex.FM
                        ' FM prints the other verse with the bold-italic highlights stored by Pop.
                        Dim Hilites() As ModSt.StructHilite = Notes(I).Hilites.ToArray
                        NoteTemp &= ModSt.HiliteFormat(ModSt.TextData.Verses(Notes(I).RefxOther).Text, Nothing, Hilites, False, Nothing, 0, 0, FontSize, "")
                     Case Else
                        'Print custom hilites
                        Dim HiliteMode As New ModSt.StructHiliteMode
                        With HiliteMode
                           .Mode = EnumHiliteMode.Keywords
                           If ColorFlag Then
                              .Style = EnumHiliteStyle.KeywordsColors
                           Else
                              .Style = EnumHiliteStyle.None
                           End If
                           ReDim .Refxs(0)
                           .Refxs(0) = Notes(I).RefxOther
                           .KeywordOccursHiliteLimit = ModSt.KeywordOccursLimitForStudyTextHiliting
                        End With
                        ' Builds one single-word highlight for each stored position in the other
                        ' verse: an inverse round mark in color, or a bar in black and white.
                        Dim Hilites(Notes(I).Wposs.Count - 1) As ModSt.StructHilite
                        Dim J As Integer = 0
                        For Each Wpos In Notes(I).Wposs
                           With Hilites(J)
                              If ColorFlag Then
                                 .Style = EnumHiliteStyle.KeywordsRoundInverse
                              Else
                                 .Style = EnumHiliteStyle.KeywordsBar
                              End If
                              .Location.Wpos = Wpos
                              .Location.Wlen = 1
                           End With
                           J += 1
                        Next Wpos
                        NoteTemp &= ModSt.HiliteFormat(ModSt.TextData.Verses(Notes(I).RefxOther).Text, HiliteMode, Hilites, False, Nothing, 0, 0, FontSize, "")
                  End Select
               End If
            End If
            ' The note is wrapped to LineWidth and shifted by XOffset. The first line gets a font
            ' token so the note starts at the chosen size.
            TextLines = ModRtz.RtzParse(e.Graphics, True, NoteTemp, LineWidth, 0, 0, False, False)
            ModRtz.RtzLinesX(TextLines, XOffset)
            TextLines(0) = ModRtz.RtzFontx(ModSettings.EnumSettingsFonts.Standard, FontSize, 0, 0, 0) & TextLines(0)
            With Notes(I)
               .LineHeight = TextHeight
               .Lines = New List(Of String)
               .Lines.AddRange(TextLines)
               ' Height is the line count times the text height, plus half a line of gap after
               ' every note but the last. For example, 3 lines at 10 units give 35.
               .Height = TextLines.Length * TextHeight
               If I < NotesMax Then .Height += TextHeight / 2
            End With
         Next I
         '-Adjust records ActualY for first pass collisions 
         Dim Y As Single = Notes(1).TargetY
         ' Pushes each note down to the bottom of the one above when they would overlap. For
         ' example, note 1 at 100 with height 30 moves a note aimed at 120 down to 130.
         For I = 1 To NotesMax
            If Notes(I).ActualY < Y Then
               Notes(I).ActualY = Y
            Else
               Y = Notes(I).ActualY
            End If
            Y += Notes(I).Height
         Next I
         '-Test the fontsize
         NotesYMax = Notes(NotesMax).ActualY + Notes(NotesMax).Height
         ' If the notes run past the footer, the notes are first slid upward. Only when that fails
         ' does the loop try a smaller font.
         If NotesYMax > DocBottom Then
            If StudyText_PrintPage_Notes_Process_Adjust(YTop, DocBottom, TextHeight, Notes, NotesMax) Then
               NotesYMax = Notes(NotesMax).ActualY + Notes(NotesMax).Height
            End If
         End If

      Loop Until NotesYMax <= DocBottom

      ' Returns the last font size tried, which the notes' lines were built with.
      Return FontSize
   End Function
   ''' <summary>
   ''' Slides notes upward in half-line steps to pull the stack above the page bottom. Returns True
   ''' only when the stack then starts at or below Ytop and ends at or above PageYmax.
   ''' </summary>
   Private Function StudyText_PrintPage_Notes_Process_Adjust(ByVal Ytop As Single, ByVal PageYmax As Single, ByVal TextHeight As Single, ByRef Notes() As StructNotesGrid, ByVal NotesMax As Integer) As Single
      '-Try to adjust records to accomodate notes.1key
      Dim Adjusted As Boolean
      '-Adjust for second pass collisions
      Do
         ' Works from the last note upward and stops at the first note that, once moved, no longer
         ' overlaps the note above it. Only the bottom run of touching notes moves on each pass.
         For I = NotesMax To 1 Step -1
            Notes(I).ActualY -= TextHeight / 2
            If Not (Notes(I).ActualY < Notes(I - 1).ActualY + Notes(I - 1).Height) Then Exit For
         Next I
         'Insure first record actualY still >= YTop,
         '       last record ending y <= PageYMax
         '       after readjustment
      Loop Until Notes(1).ActualY < Ytop Or
                 (Notes(1).ActualY >= Ytop And
                  Notes(NotesMax).ActualY + Notes(NotesMax).Height <= PageYmax)
      ' The loop can also end with the first note above Ytop. In that case False is returned and
      ' the caller tries a smaller font.
      If Notes(1).ActualY >= Ytop And Notes(NotesMax).ActualY + Notes(NotesMax).Height <= PageYmax Then
         Adjusted = True
      End If
      Return Adjusted

   End Function
   Private Sub StudyText_PrintPage_Notes_Print(ByVal e As System.Drawing.Printing.PrintPageEventArgs, ByVal DocSize As Size, ByVal YTop As Integer, ByVal Notes() As StructNotesGrid, ByVal NotesMax As Integer, ByVal Fontsize As Single)
      For I = 1 To NotesMax
         With Notes(I)
            If .Lines.Count > 0 Then
               ' Each note is placed at its computed ActualY, printed, and followed by a half-line
               ' offset.
               ModRtz.PrintLines(e.Graphics, {"├Y" & Notes(I).ActualY.ToString & "┤"}, 0)
               ModRtz.PrintLines(e.Graphics, Notes(I).Lines.ToArray, 0)
               ModRtz.PrintLines(e.Graphics, {"├RtzYOffset" & (Notes(I).LineHeight / 2).ToString & "┤"}, 0)
            End If
         End With
         ' The running totals count notes printed, the words they stand for, and the merges, using
         ' the figures from Consolidate.
         StudyTextNotesPrinted += 1
         StudyTextNotesWordsPrinted += Notes(I).WordsPrinted
         StudyTextNotesMerged += Notes(I).Merged
      Next I
      NotesMax = 0
      Erase Notes

   End Sub
#End Region
#End Region
#Region "_FenvavoColorCodedPages"
   Private Sub FenvavoColorCodedPages_Init(ByVal TempConfig As EnumFenvavoColorCodedPagesConfig)

      ' Stores the configuration in shared state, where the rest of this setup and later steps
      ' read it.
      FenvavoColorCodedPagesConfig = TempConfig

      Select Case FenvavoColorCodedPagesConfig
         Case EnumFenvavoColorCodedPagesConfig.FullSizeRegular, EnumFenvavoColorCodedPagesConfig.FullSizeJumbo, EnumFenvavoColorCodedPagesConfig.FullSizeJumbo_B, EnumFenvavoColorCodedPagesConfig.CrossVerses, EnumFenvavoColorCodedPagesConfig.UniqueBeginnings, EnumFenvavoColorCodedPagesConfig.AlphaFullSizeRegular, EnumFenvavoColorCodedPagesConfig.AlphaFullSizeJumbo
            ' Full-size and cross-verse or beginnings layouts ask for an even page count. Pocket
            ' layouts do not.
            InResourceParams.MakePageCountEvenFlag = True
         Case EnumFenvavoColorCodedPagesConfig.Pocket, EnumFenvavoColorCodedPagesConfig.Pocket_B, EnumFenvavoColorCodedPagesConfig.AlphaPocket
            InResourceParams.MakePageCountEvenFlag = False
      End Select

      '****Landscape****
      Select Case FenvavoColorCodedPagesConfig
         Case EnumFenvavoColorCodedPagesConfig.Pocket, EnumFenvavoColorCodedPagesConfig.Pocket_B, EnumFenvavoColorCodedPagesConfig.AlphaPocket
            ' Pocket configurations print landscape. Landscape is only ever set to True here,
            ' never cleared.
            Landscape = True
      End Select
      '****Bible Order****
      FenvavoColorCodedPagesBibleOrder = False
      Select Case FenvavoColorCodedPagesConfig
         Case EnumFenvavoColorCodedPagesConfig.FullSizeJumbo_B, EnumFenvavoColorCodedPagesConfig.Pocket_B
            ' The _B variants keep verses in plain text order and skip the sorted breakdown below.
            FenvavoColorCodedPagesBibleOrder = True
      End Select

      '****Csv****
      Dim ProductNbr As String = Fenvavo_ProductNbr(InResourceParams.Division, InResourceParams.Resource, InResourceParams.Config, False)
      ' Price and shrink settings come from the single verbiage row keyed "Item#" plus the product
      ' number. The debugger is stopped when there is not exactly one such row.
      Dim VerbiageTemp = VerbiageGetFromCsv(EnumDivision.None, "", "Item#" & ProductNbr, "", 0, InResourceParams.PaperSize, 1, InResourceParams.ColorFlag)
      '-Price
      If VerbiageTemp.Count <> 1 Then System.Diagnostics.Debugger.Break() 'There is no price record or more than one price record in verbiage.csv
      FenvavoPrice = VerbiageTemp(0).Price
      '-Archive Shrink records for class use
      ShrinkFontx = VerbiageTemp(0).Fontx
      ShrinkFontsize = VerbiageTemp(0).FontSize
      ShrinkTargetPageCount = VerbiageTemp(0).PageTarget
      ' These values are stored for later use by the rest of the module.
      ShrinkFactor = 0.5

      '****Set items to print****
      FenvavoColorCodedItems.Clear()
      Dim VersesTemp As New List(Of ModSt.StructTextData.StructVerse)

      '-Verses
      '--All verses
      If (ModSt.ForceBreakdownMode And Not FenvavoColorCodedPagesBibleOrder) Then
         ' Breakdown mode supplies its own verse list. Otherwise verses are copied from index 1,
         ' so slot 0 is left out.
         VersesTemp.AddRange(ModSt.ForceBreakdownModeAllVerses)
      Else
         For I = 1 To ModSt.TextData.Verses.GetUpperBound(0)
            VersesTemp.Add(ModSt.TextData.Verses(I))
         Next I
      End If
      If (ModSt.ForceBreakdownMode And Not FenvavoColorCodedPagesBibleOrder) Then
         Select Case FenvavoColorCodedPagesConfig
            Case EnumFenvavoColorCodedPagesConfig.CrossVerses, EnumFenvavoColorCodedPagesConfig.UniqueBeginnings
               Dim Temp As New List(Of ModSt.StructTextData.StructVerse)
               For Each Verse In VersesTemp
                  Select Case FenvavoColorCodedPagesConfig
                     Case EnumFenvavoColorCodedPagesConfig.CrossVerses
                        ' Headings are set on the loop copy, and that copy is what gets added to
                        ' Temp, so the sort and the printed headings see the new text.
                        Verse._Heading = "Verse " & Verse.Nbr.ToString
                     Case EnumFenvavoColorCodedPagesConfig.UniqueBeginnings
                        ' The heading is the verse's first raw character in upper case, so a verse
                        ' starting "and" gets "-- A --". Each Raw must therefore have at least one
                        ' character.
                        Verse._Heading = "-- " & Verse.Raw.Substring(0, 1).ToUpper & " --"
                  End Select
                  Temp.Add(Verse)
               Next
               Dim SortOrder As EnumSortOrder
               Select Case FenvavoColorCodedPagesConfig
                  Case EnumFenvavoColorCodedPagesConfig.CrossVerses
                     SortOrder = EnumSortOrder.FenvavoCrossVerses
                  Case EnumFenvavoColorCodedPagesConfig.UniqueBeginnings
                     SortOrder = EnumSortOrder.FenvavoUniqueBeginnings
               End Select
               Dim VersesSorted() As ModSt.StructTextData.StructVerse = Temp.ToArray
               ' Sorts the headed verses with the comparer's order for this configuration.
               Array.Sort(VersesSorted, New ModSt.IComparerSortVerse(SortOrder))
               FenvavoColorCodedItems.AddRange(VersesSorted)
            Case Else
               FenvavoColorCodedItems.AddRange(VersesTemp)
         End Select
      Else
         FenvavoColorCodedItems.AddRange(VersesTemp)
      End If

      '-Add color coded text data
      Select Case FenvavoColorCodedPagesConfig
         Case EnumFenvavoColorCodedPagesConfig.UniqueBeginnings
            'Mark unique beginning verses with a new terminology
            FenvavoColorCodedMarkRedUnderlines()
      End Select

      ' IMax is the last zero-based index into the item list.
      IMax = FenvavoColorCodedItems.Count - 1

   End Sub
#End Region
End Module
