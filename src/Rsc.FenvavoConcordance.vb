' Turns resource settings into product number strings, rewrites marker codes in scripture text
' into Rtz layout commands, and prints the concordance pages. FenvavoConcordance_Init must run
' before FenvavoConcordance_PrintPage. It fills Concordances and IMax, sets the font sizes, and
' tags each heading row with the list id found among its entries. PrintPage is called once per
' page. It prints rows from IStart across LayoutColMax columns and moves IStart past the last row
' that fit. It sets e.HasMorePages while rows remain, or when an extra filler page is needed.
' FenvavoColorCodedMarkRedUnderlines edits FenvavoColorCodedItems in place, wrapping question and
' exclamation spans in marker pairs that may cross into following verses.
Partial Module Rsc

#Region "FENVAVO Color Coded Routines"
  ''' <summary>
  ''' Chooses the product number through nested Select Case blocks keyed by Resource, then Division,
  ''' then Config. Any combination not listed falls through and keeps the default.
  ''' </summary>
  Private Function Fenvavo_ProductNbr(Division As ModCommon.EnumDivision, Resource As EnumResource, Config As EnumFenvavoColorCodedPagesConfig, Brackets As Boolean) As String

    ' Default for any resource, division or config that no branch below matches, including
    ' divisions with no case in a resource's block.
    Fenvavo_ProductNbr = "000"
    Select Case Resource
      ' The package resources pick their number by Division alone, so Config has no effect on
      ' them.
      Case EnumResource.PackageQuizBookDeluxe
        Select Case Division
          Case ModCommon.EnumDivision.UPCJR_Junior
            Fenvavo_ProductNbr = "087"
          Case ModCommon.EnumDivision.UPCSR_Experienced
            Fenvavo_ProductNbr = "007"
        End Select

      Case EnumResource.FenvavoFlashcards
        Select Case Division
          Case ModCommon.EnumDivision.UPCJR_Junior
            Select Case Config
              Case EnumFenvavoColorCodedPagesConfig.FullSizeRegular
                Fenvavo_ProductNbr = "059"
              Case EnumFenvavoColorCodedPagesConfig.FullSizeJumbo
                Fenvavo_ProductNbr = "056"
            End Select
          ' Beginner flashcards match only the Default config; the full-size configs used by the
          ' other divisions give "000" here.
          Case ModCommon.EnumDivision.UPCJR_Beginner
            Select Case Config
              Case EnumFenvavoColorCodedPagesConfig.Default
                Fenvavo_ProductNbr = "059"
            End Select
          Case ModCommon.EnumDivision.UPCSR_Experienced
            Select Case Config
              Case EnumFenvavoColorCodedPagesConfig.FullSizeRegular
                Fenvavo_ProductNbr = "004"
              Case EnumFenvavoColorCodedPagesConfig.FullSizeJumbo
                Fenvavo_ProductNbr = "026"
            End Select
          Case ModCommon.EnumDivision.UPCSR_Intermediate
            Select Case Config
              Case EnumFenvavoColorCodedPagesConfig.FullSizeJumbo
                Fenvavo_ProductNbr = "016"
            End Select
        End Select

      Case EnumResource.PackageConcordanceLists
        Select Case Division
          Case ModCommon.EnumDivision.UPCJR_Junior
            Fenvavo_ProductNbr = "083"
          Case ModCommon.EnumDivision.UPCSR_Experienced
            Fenvavo_ProductNbr = "003"
        End Select

      Case EnumResource.PackageFenvavoStudyPkg
        Select Case Division
          Case ModCommon.EnumDivision.UPCJR_Junior
            Fenvavo_ProductNbr = "084"
          Case ModCommon.EnumDivision.UPCSR_Experienced
            Fenvavo_ProductNbr = "028"
        End Select

      Case EnumResource.PackageFenvavoWorkBook
        Select Case Division
          Case ModCommon.EnumDivision.UPCJR_Junior
            Fenvavo_ProductNbr = "082"
          Case ModCommon.EnumDivision.UPCSR_Experienced
            Fenvavo_ProductNbr = "002"
        End Select

      ' Suffixed numbers are distinct strings, not variants of one number. For example, Junior
      ' with FullSizeJumbo_B returns "054b", while FullSizeJumbo returns "054".
      Case EnumResource.FenvavoColorCodedPages
        Select Case Division
          Case ModCommon.EnumDivision.UPCJR_Junior
            Select Case Config
              Case EnumFenvavoColorCodedPagesConfig.FullSizeRegular
                Fenvavo_ProductNbr = "052"
              Case EnumFenvavoColorCodedPagesConfig.FullSizeJumbo
                Fenvavo_ProductNbr = "054"
              Case EnumFenvavoColorCodedPagesConfig.FullSizeJumbo_B
                Fenvavo_ProductNbr = "054b"
              Case EnumFenvavoColorCodedPagesConfig.CrossVerses
                Fenvavo_ProductNbr = "053"
              Case EnumFenvavoColorCodedPagesConfig.Pocket
                Fenvavo_ProductNbr = "055"
              Case EnumFenvavoColorCodedPagesConfig.Pocket_B
                Fenvavo_ProductNbr = "055b"
              Case EnumFenvavoColorCodedPagesConfig.UniqueBeginnings
                Fenvavo_ProductNbr = "051"
              Case EnumFenvavoColorCodedPagesConfig.AlphaFullSizeRegular
                Fenvavo_ProductNbr = "052a"
              Case EnumFenvavoColorCodedPagesConfig.AlphaFullSizeJumbo
                Fenvavo_ProductNbr = "054a"
              Case EnumFenvavoColorCodedPagesConfig.AlphaPocket
                Fenvavo_ProductNbr = "055a"
            End Select
          Case ModCommon.EnumDivision.UPCJR_Beginner
            Select Case Config
              Case EnumFenvavoColorCodedPagesConfig.FullSizeRegular
                Fenvavo_ProductNbr = "057"
              Case EnumFenvavoColorCodedPagesConfig.FullSizeJumbo
                Fenvavo_ProductNbr = "058"
              Case EnumFenvavoColorCodedPagesConfig.FullSizeJumbo_B
                Fenvavo_ProductNbr = "058b"
              Case EnumFenvavoColorCodedPagesConfig.AlphaFullSizeRegular
                Fenvavo_ProductNbr = "057a"
              Case EnumFenvavoColorCodedPagesConfig.AlphaFullSizeJumbo
                Fenvavo_ProductNbr = "058a"
            End Select
          Case ModCommon.EnumDivision.UPCSR_Experienced
            Select Case Config
              Case EnumFenvavoColorCodedPagesConfig.FullSizeRegular
                Fenvavo_ProductNbr = "022"
              Case EnumFenvavoColorCodedPagesConfig.FullSizeJumbo
                Fenvavo_ProductNbr = "024"
              Case EnumFenvavoColorCodedPagesConfig.FullSizeJumbo_B
                Fenvavo_ProductNbr = "024b"
              Case EnumFenvavoColorCodedPagesConfig.CrossVerses
                Fenvavo_ProductNbr = "023"
              Case EnumFenvavoColorCodedPagesConfig.Pocket
                Fenvavo_ProductNbr = "025"
              Case EnumFenvavoColorCodedPagesConfig.Pocket_B
                Fenvavo_ProductNbr = "025b"
              Case EnumFenvavoColorCodedPagesConfig.UniqueBeginnings
                Fenvavo_ProductNbr = "021"
              Case EnumFenvavoColorCodedPagesConfig.AlphaFullSizeRegular
                Fenvavo_ProductNbr = "022a"
              Case EnumFenvavoColorCodedPagesConfig.AlphaFullSizeJumbo
                Fenvavo_ProductNbr = "024a"
              Case EnumFenvavoColorCodedPagesConfig.AlphaPocket
                Fenvavo_ProductNbr = "025a"
            End Select
          Case ModCommon.EnumDivision.UPCSR_Intermediate
            Select Case Config
              Case EnumFenvavoColorCodedPagesConfig.FullSizeRegular
                Fenvavo_ProductNbr = "012"
              Case EnumFenvavoColorCodedPagesConfig.FullSizeJumbo
                Fenvavo_ProductNbr = "014"
              Case EnumFenvavoColorCodedPagesConfig.CrossVerses
                Fenvavo_ProductNbr = "013"
              Case EnumFenvavoColorCodedPagesConfig.Pocket
                Fenvavo_ProductNbr = "015"
              Case EnumFenvavoColorCodedPagesConfig.AlphaFullSizeRegular
                Fenvavo_ProductNbr = "012a"
              Case EnumFenvavoColorCodedPagesConfig.AlphaFullSizeJumbo
                Fenvavo_ProductNbr = "014a"
              Case EnumFenvavoColorCodedPagesConfig.AlphaPocket
                Fenvavo_ProductNbr = "015a"
            End Select
        End Select
    End Select

    ' Wrapping adds a trailing space, so "052" becomes "[052] ", and an unmatched combination
    ' becomes "[000] ".
    If Brackets= True Then Fenvavo_ProductNbr = "[" & Fenvavo_ProductNbr & "] "

  End Function

  ''' <summary>
  ''' Rewrites every span from "╚" to the next "╝" in each line into Rtz commands. The commands hold
  ''' the current font, shift the pen, switch to the superscript font, then restore the font and
  ''' baseline at the closing marker. The array is changed in place through ByRef.
  ''' </summary>
  Private Sub FenvavoColorCodedPages_SuperscriptConvertCodes(ByRef BodyLines() As String, Fontx As ModSettings.EnumSettingsFonts, FontsizeSuperscript As Single)

    'Adjust the scripture so that footnote and variant characters are superscripted
    '==============================================================================
    Dim StartPos As Integer
    Dim EndPos As Integer
    Dim Pcode As String

    Dim RtzFont As String
    Dim Prefix As String

    ' The superscript font command is built once and pasted into every code in every line.
    RtzFont = ModRtz.RtzFontx(Fontx, FontsizeSuperscript, 0, 0, 0)
    For i As Integer = 0 To BodyLines.Length - 1
      ' Drops the space after this closing sequence and the space before the opening sequence, so
      ' no gap is left beside the raised characters.
      BodyLines(i) = BodyLines(i).Replace("/»\b0« ", "/»\b0«")
      BodyLines(i) = BodyLines(i).Replace(" »\b1«\", "»\b1«\")
      ' Each pass rewrites only the first opening marker still in the line and rescans from the
      ' start. The loop runs as long as a "╚" remains.
      Do Until BodyLines(i).IndexOf("╚") = -1
        StartPos = BodyLines(i).IndexOf("╚")
        ' EndPos is the first "╝" anywhere in the line, so the span is correct only when that
        ' closing marker comes after the opening one.
        EndPos = BodyLines(i).IndexOf("╝")
        Pcode = BodyLines(i).Substring(StartPos, EndPos - StartPos + 1)
        ' The character after "╚" is read through Val, so a non-digit gives type 0.
        Dim Ptype As Integer = CInt(Val(Pcode.Substring(1,1)))
        Prefix = String.Empty
        Select Case True
          ' Codes holding "<" get a zero X offset and a two-unit X offset after the span. For
          ' example, "╚0<a╝" becomes FHold, RtzXOffset0, RtzYOffset0, the font, "<a", FRestore,
          ' YReturn, RtzXOffset2.
          Case Pcode.IndexOf("<") >= 0
            Select Case Ptype
              Case 0
                Pcode = Pcode.Replace("╚0","├FHold┤├RtzXOffset" & "0" & "┤├RtzYOffset0┤" & RtzFont)
              Case 1
                ' Type 1 returns X to a saved position and raises the text by six units instead of
                ' holding the font. It is the same in both branches.
                Pcode = Pcode.Replace("╚1","├XReturn┤├RtzYOffset6┤" & RtzFont)
            End Select
            Prefix = "├RtzXOffset2┤"
          Case Else
            Select Case Ptype
              Case 0
                ' Without "<", type 0 shifts right by two before the superscript and adds nothing
                ' after it.
                Pcode = Pcode.Replace("╚0","├FHold┤├RtzXOffset2┤├RtzYOffset0┤" & RtzFont)
              Case 1
                Pcode = Pcode.Replace("╚1","├XReturn┤├RtzYOffset6┤" & RtzFont)
            End Select
        End Select

        ' The closing marker always restores the font and baseline. Prefix is empty unless the "<"
        ' branch set it.
        Pcode = Pcode.Replace("╝", "├FRestore┤" & "├YReturn┤" & Prefix)
        ' The span's start and original length, EndPos - StartPos + 1, go to ModCommon.MidEquals
        ' together with the rebuilt code.
        BodyLines(i) = ModCommon.MidEquals(BodyLines(i), StartPos, EndPos - StartPos + 1, Pcode)
      Loop
    Next

  End Sub

  ''' <summary>
  ''' Marks the words of each question or exclamation entry in FenvavoColorCodedItems. An opening
  ''' marker goes before the first word and a closing marker after the last. When an entry runs past
  ''' its verse, the markers continue into the following items.
  ''' </summary>
  Private Sub FenvavoColorCodedMarkRedUnderlines()
    Dim FenvavoColorCodedRedUnderlines() As ModSt.StructEntry
    Dim iUnderline As Integer
    Dim iLines As Integer                                         'Underline word number

    ' Only the two junior divisions get these markers; every other division leaves the items
    ' untouched.
    Select Case InResourceParams.Division
      Case ModCommon.EnumDivision.UPCJR_Beginner, ModCommon.EnumDivision.UPCJR_Junior
        ' Reads the Questions and Exclamations entries in chronological order. If the read returns
        ' Nothing, no item is changed.
        FenvavoColorCodedRedUnderlines = ModSt.ManlistDbread(Nothing, New ModSt.EnumListid() {ModSt.EnumListid.Questions, ModSt.EnumListid.Exclamations}, ModCommon.EnumSortOrder.Chrono, 0, 0, 0, "", False, False, False, False, False)

        If FenvavoColorCodedRedUnderlines IsNot Nothing Then
          For iFenvavo As Integer = 0 To FenvavoColorCodedItems.Count - 1

            'Find an underline marker for this scripture line
            '------------------------------------------------
            For iUnderline = 0 To FenvavoColorCodedRedUnderlines.Length - 1
              ' Only the first location of an entry is used. Its Refx must equal the item's Key
              ' for the entry to start in this verse.
              If FenvavoColorCodedRedUnderlines(iUnderline).Locations(0).Refx = FenvavoColorCodedItems(iFenvavo).Key Then
                ' The item's current text is parsed, so markers written for an earlier entry on
                ' the same verse are kept and added to.
                Dim Lines() As ModCommon.StructParse = ModCommon.ParseGeneric(FenvavoColorCodedItems(iFenvavo).Text, 0, False, "")

                'Mark a dotted underline for question marks for this word
                '--------------------------------------------------------
                Select Case FenvavoColorCodedRedUnderlines(iUnderline).Listid
                  Case ModSt.EnumListid.Questions
                    ' The opening marker is appended to the text before the word at Wpos. Wpos
                    ' indexes the parsed array directly.
                    Lines(FenvavoColorCodedRedUnderlines(iUnderline).Locations(0).Wpos).Bef &= "▐→?█"
                  Case ModSt.EnumListid.Exclamations
                    Lines(FenvavoColorCodedRedUnderlines(iUnderline).Locations(0).Wpos).Bef &= "▐→!█"
                End Select

                'Turn off the dotted underline for question marks
                '------------------------------------------------
                iLines = FenvavoColorCodedRedUnderlines(iUnderline).Locations(0).Wpos + FenvavoColorCodedRedUnderlines(iUnderline).Locations(0).Wlen - 1
                ' The last word's index is Wpos + Wlen - 1. For example, Wpos 3 and Wlen 2 end at
                ' word 4, which fits a verse whose parsed array has five elements.
                If iLines <= Lines.Length - 1 Then                    'This question mark is in the same verse
                  Select Case FenvavoColorCodedRedUnderlines(iUnderline).Listid
                    Case ModSt.EnumListid.Questions
                      Lines(iLines).Aft = "←▌?█" & Lines(iLines).Aft
                    Case ModSt.EnumListid.Exclamations
                      Lines(iLines).Aft = "←▌!█" & Lines(iLines).Aft
                  End Select
                Else                                                  'This question mark spans into the following verses
                  ' iFrom is the total word count and iTo is the number of words from Wpos to the
                  ' end of this verse. For example, Wpos 5 and Wlen 4 in a seven-element array
                  ' give iFrom 4 and iTo 2, so two words remain for later verses.
                  Dim iFrom As Integer = FenvavoColorCodedRedUnderlines(iUnderline).Locations(0).Wlen
                  Dim iTo As Integer = Lines.Length - FenvavoColorCodedRedUnderlines(iUnderline).Locations(0).Wpos
                  Dim iLoop As Integer = iFenvavo
                  Do
                    iLoop += 1
                    ' Each pass moves to the next item in FenvavoColorCodedItems. The underline is
                    ' assumed to continue in the items that directly follow.
                    Dim Lines2() As ModCommon.StructParse = ModCommon.ParseGeneric(FenvavoColorCodedItems(iLoop).Text, 0, False, "")
                    Select Case FenvavoColorCodedRedUnderlines(iUnderline).Listid
                      Case ModSt.EnumListid.Questions
                        ' Continuation verses reopen the marker at element 1, which is treated as
                        ' their first word, just as their words are counted from index 1.
                        Lines2(1).Bef &= "▐→?█"
                      Case ModSt.EnumListid.Exclamations
                        Lines2(1).Bef &= "▐→!█"
                    End Select
                    Dim UpperBound As Integer = Lines2.Length - 1
                    Dim Verse2 As ModSt.StructTextData.StructVerse
                    Verse2 = New ModSt.StructTextData.StructVerse
                    Verse2 = FenvavoColorCodedItems(iLoop)
                    ' iPoint is the index of the last underlined word in this verse. In the
                    ' example above it is 4 - 2 = 2, so the marker closes after the verse's second
                    ' word.
                    Dim iPoint As Integer = iFrom - iTo
                    If iPoint <= UpperBound Then                      'Here is the point where this underline ends
                      Select Case FenvavoColorCodedRedUnderlines(iUnderline).Listid
                        Case ModSt.EnumListid.Questions
                          Lines2(iPoint).Aft = "←▌?█" & Lines2(iPoint).Aft
                        Case ModSt.EnumListid.Exclamations
                          Lines2(iPoint).Aft = "←▌!█" & Lines2(iPoint).Aft
                      End Select
                      ' Only the verse where the underline ends is rejoined here. The Exit Do that
                      ' follows stops the scan of later verses.
                      Verse2.Text = ModCommon.ParsesJoin(Lines2, -1, -1, False, False)
                      FenvavoColorCodedItems(iLoop) = Verse2
                      Exit Do
                    Else                                              'Continue this underline on to the next verse
                      ' A following verse that is fully underlined adds its word count to iTo. If
                      ' it has UpperBound 2, iTo grows from 2 to 4 and the next verse closes at
                      ' iPoint 1. The underline must end within the remaining items of
                      ' FenvavoColorCodedItems.
                      iTo += UpperBound
                      Verse2.Text = ModCommon.ParsesJoin(Lines2, -1, -1, False, False)
                      FenvavoColorCodedItems(iLoop) = Verse2
                    End If
                  Loop
                End If
                ' The starting verse is copied out, given its rejoined text and stored back at its
                ' index. This runs after any following verses were already stored.
                Dim Verse As ModSt.StructTextData.StructVerse
                Verse = New ModSt.StructTextData.StructVerse
                Verse = FenvavoColorCodedItems(iFenvavo)
                Verse.Text = ModCommon.ParsesJoin(Lines, -1, -1, False, False)
                FenvavoColorCodedItems(iFenvavo) = Verse
              Else
              End If

            Next

          Next
        End If

      ' Other divisions fall through with no change.
      Case Else

    End Select

  End Sub

#End Region

#Region "FENVAVO Concordance Routines"
  ''' <summary>
  ''' Prepares the concordance for printing. It sets the layout and font sizes from the paper size,
  ''' loads the rows, and tags heading rows with list information. It resets Concordances and IMax,
  ''' which FenvavoConcordance_PrintPage reads.
  ''' </summary>
  Private Sub FenvavoConcordance_Init(TempConfig As EnumConcordanceConfig)

    Dim Ifx As Integer
    Dim Occurs As Integer
    Dim Listid As ModSt.EnumListid
    Dim ConcordanceItems As List(Of StructConcordance)

    ' The layout is set to SingleColumn on every call, whatever config is passed in.
    ConcordanceConfig = EnumConcordanceConfig.SingleColumn
    Concordances = New List(Of StructConcordance)

    ' A paper size with no case here leaves ConcordanceFontsizeVerse at whatever value it already
    ' held.
    Select Case InResourceParams.PaperSize
      Case ModPrint.EnumPaperSize.Letter
        Select Case ModCommon.ModInfo.Orgcodex
          Case ModCommon.EnumOrgcodex.CHORAL, ModCommon.EnumOrgcodex.FOURUP_SHAPE
            ConcordanceFontsizeVerse = 10
          Case Else
            ConcordanceFontsizeVerse = 8.5
        End Select
      Case ModPrint.EnumPaperSize.DELUXE, ModPrint.EnumPaperSize.DELUXE_VIRTUAL
        ConcordanceFontsizeVerse = 7.5
        If PrintAdjustForMassiveSize = True Then ConcordanceFontsizeVerse = 7
      Case ModPrint.EnumPaperSize.BASIC, ModPrint.EnumPaperSize.BASIC_VIRTUAL
        ConcordanceFontsizeVerse = 7
    End Select
    ConcordanceFontsizeRef = ConcordanceFontsizeVerse
    ' The reference-list font is nine tenths of the verse font, so 8.5 gives 7.65.
    ConcordanceFontsizeRefList = CSng(ConcordanceFontsizeVerse * 0.9)
    ConcordanceItems = Concordance_GetConcordances(0, 0, True)

    'Mark list items for the starting concordance of a list
    '------------------------------------------------------
    Occurs = 0
    ' Rows with text are headings and the empty-text rows after them are their entries. Scanning
    ' backward, each entry is seen before its heading, so the heading can be tagged once its
    ' entries are counted.
    For Ifx = ConcordanceItems.Count - 1 To 0 Step -1
      If ConcordanceItems(Ifx).Text <> "" Then
        If Listid <> ModSt.EnumListid.None Then
          Dim Concord As StructConcordance
          Concord = New StructConcordance
          Concord = ConcordanceItems(Ifx)
          Concord.FenvavoListid = Listid
          ' A heading with Occurs 3 whose entries include two tagged with a list id gets that list
          ' id and HasListExceptions, because 3 differs from 2. Equal counts leave the flag unset.
          If Concord.Occurs <> Occurs Then Concord.HasListExceptions = True
          ConcordanceItems(Ifx) = Concord
          ' The counters are cleared at each tagged heading so entries of one heading never count
          ' toward the one above it.
          Listid = ModSt.EnumListid.None
          Occurs = 0
        End If
      Else
        ' Each tagged entry overwrites Listid, so the heading ends up with the id of its first
        ' tagged entry in forward order.
        If ConcordanceItems(Ifx).FenvavoListid <> ModSt.EnumListid.None Then
          Listid = ConcordanceItems(Ifx).FenvavoListid
          Occurs += 1
        End If
      End If
    Next

    ' IMax is the last valid row index and is -1 for an empty list. PrintPage uses it to detect
    ' that printing has finished.
    Concordances = ConcordanceItems
    IMax = Concordances.Count - 1

  End Sub

  ''' <summary>
  ''' Prints one page of concordance rows, starting each column at the saved PrintY. Each row is a
  ''' text string of Rtz position and font codes that is parsed and drawn. A row that would cross
  ''' the footer stops the column, records where to resume and requests another page.
  ''' </summary>
  Private Sub FenvavoConcordance_PrintPage(e As Printing.PrintPageEventArgs)

    'Print up to LayoutColMax columns across the page
    '------------------------------------------------
    Dim BodyLinesSize As Size                           'Maximum usable page print area by current column
    Dim ColumnIndex As Integer                          'Column across page: 0, 1, 2
    Dim PrintY As Single                                'Offset within a column
    Dim HeaderHeight As Integer

    Dim Scale As Single

    Dim Ifx As Integer
    Dim LayoutColLast As Integer
    Dim ListCurrents() As ModSt.EnumListid

    ' The gutter is recomputed from the page count on every page.
    ModRtz.PrintGutterLeft = CalcGutter(PageCount)

    'BodyLinesSize configures how much of the page to use in the printing
    '--------------------------------------------------------------------
    BodyLinesSize = LayoutMarginBounds.Size
    ' The usable height is the margin height plus ModRtz.PrintHeightAdjust. The footer height is
    ' subtracted later, in the fit test.
    BodyLinesSize.Height += ModRtz.PrintHeightAdjust

    Scale = CalcScale(InResourceParams.PaperSize)

    'Do not initiate concordance print if it has already ended on a previous page
    '----------------------------------------------------------------------------
    If IMax < IStart = True And ModCommon.ProgInfo.Id = EnumProgId.Georg Then
      ' Once every row has printed, this program prints header and footer only. This is how the
      ' extra page requested at the end of a call becomes a blank filler page.
      FillerPageFlag = True                             'Mark that a filler page must be printed
    End If

    ' The list each column is inside starts empty on every page. A list that continues from the
    ' previous page therefore gets no "*" marks until its heading row is printed again.
    ReDim ListCurrents(LayoutColMax - 1)                             'Clear out running list

    'PrintY is the current line offset in the column.
    'Since the top of the page of other columns should start out the same,
    'we save that value and reset it every column page, so that you don't
    'end up cumulatively stepping further and further down
    'the page.
    '---------------------------------------------------------------------
    PrintY = ModRtz.PrintY
    LayoutColLast = IStart                                           'This must be tracked because Col 1 through n can advance IStart
    For ColumnIndex = 0 To LayoutColMax - 1
      ModRtz.PrintY = PrintY
      IStart = LayoutColLast
      ' Columns split the full page bounds width, not the margin width. For example, a width of
      ' 850 with two columns places column 1 at the gutter plus 425.
      LayoutOffsetX = CInt(ModRtz.PrintGutterLeft + ColumnIndex * PdocLocal.DefaultPageSettings.Bounds.Width / LayoutColMax)

      'Print Header Text
      '-----------------
      HeaderHeight = CInt(PrintHeaderAlternatingHeight())
      ' The header height is added before any row, so the rows start below it.
      ModRtz.PrintY += HeaderHeight

      'Write the concordance column body
      '---------------------------------
      If FillerPageFlag = False Then

        'Initialize print attributes: font, spacing, ...
        '-----------------------------------------------------------------
        Dim PrintFontRef As New Drawing.Font(ModSettings.SettingsFonts(ModSettings.EnumSettingsFonts.Standard, 0).Font.Name, ConcordanceFontsizeRef)
        Dim PrintFontVerse As New Drawing.Font(ModSettings.SettingsFonts(ModSettings.EnumSettingsFonts.Standard, 0).Font.Name, ConcordanceFontsizeVerse)
        ' The height of "X" in the verse font is the unit for every row height, the fit test and
        ' the highlight rectangle.
        Dim PrintHeightStandard As Single = MeasureTextHeight(e.Graphics, "X", PrintFontVerse)
        Dim WidthMax As Single

        'Measure the longest value in the column
        '---------------------------------------
        If ModSt.ForceBreakdownMode = True Then
          ' The section column gets the width of five "Z" characters only in breakdown mode.
          ' Otherwise WidthMax stays 0 and the reference column sits at 160.
          WidthMax = MeasureTextWidth(e.Graphics, "ZZZZZ", PrintFontRef)
        Else
        End If

        'Set offsets to the right and clear out line accumulator
        '-------------------------------------------------------
        Dim WidthRef As Single = MeasureTextWidth(e.Graphics, "ZZZ 99:99", PrintFontRef)
        Dim WidthDash As Single = MeasureTextWidth(e.Graphics, "–", PrintFontRef)
        Dim OffsetSection As Single = 160
        ' The columns are laid out left to right. With WidthMax 0, a reference width of 50 and
        ' Scale 1, OffsetRef is 160, OffsetFrom 150 and OffsetTo 212, and OffsetDash is 214 plus
        ' the dash width.
        Dim OffsetRef As Single = OffsetSection + WidthMax
        Dim OffsetVerse As Single = 50
        Dim OffsetParallel As Single = 70
        Dim OffsetListexcept As Single = 90
        Dim OffsetFrom As Single = OffsetRef - 10
        Dim OffsetTo As Single = OffsetRef + WidthRef + 2 * Scale
        Dim OffsetDash As Single = OffsetTo + WidthDash + 2 * Scale
        Dim WidthContext As Single = BodyLinesSize.Width - OffsetDash - 10
        Dim OffsetX As Integer = LayoutOffsetX
        ' If every remaining row fits, IStart becomes IMax + 1, which the next call reads as
        ' finished.
        Dim IStartFooter As Integer = IMax + 1

        'Calculate and print a block of lines that fit in to the rectangle
        '-----------------------------------------------------------------
        For Ifx = IStart To IMax
          ModCommon.UpdateProgress(True, Ifx, IMax, "")
          Dim PrintHeightx As Single = PrintHeightStandard
          ' Heading rows reserve three standard heights in the fit test; every other row reserves
          ' one.
          If Concordances(Ifx).Text <> "" Then PrintHeightx = PrintHeightStandard * 3

          'If the print height of this line goes past the end of the rectangle, then stop
          '-----------------------------------------------------------------------------
          If (PrintHeightx + ModRtz.PrintY) > (BodyLinesSize.Height - ModRtz.PrintFooterHeight) Then
            ' The row that did not fit is where the next page resumes.
            IStartFooter = Ifx
            e.HasMorePages = True
            Exit For
          End If

          'Print Header
          '------------
          Dim PrintLines() As String
          Dim CurrentLine As String = String.Empty

          ' And binds tighter than Or. This block runs for every heading row, and for the first
          ' row of a column when that row's OccursLineCount exceeds 1.
          Select Case Concordances(Ifx).Text <> "" Or Ifx = IStart And Concordances(Ifx).OccursLineCount > 1       'Concordance line or list item
            Case True
              ' The heading text and occurrence count come from the row's parent, Parentx, so a
              ' continued entry can repeat its heading.
              CurrentLine &= "├X" & OffsetX.ToString & "┤" & RtzFontx(EnumSettingsFonts.Standard, ConcordanceFontsizeVerse, -1, 0, 0) & Concordances(Concordances(Ifx).Parentx).Text & RtzFontx(EnumSettingsFonts.Standard, ConcordanceFontsizeVerse, 0, 0, 0) & " (" & Concordances(Concordances(Ifx).Parentx).Occurs.ToString & ")"

              If Concordances(Ifx).OccursLineCount > 1 Then       'This is a continuing list item
                ' For a continuation, the heading is printed at once with " CONTINUED..." and the
                ' buffer is cleared. The row's own content then follows on its own line.
                CurrentLine &= RtzFontx(EnumSettingsFonts.Standard, ConcordanceFontsizeVerse, 0, -1, 0) & " CONTINUED..."
                PrintLines = RtzParse(e.Graphics, True, CurrentLine, LayoutMarginBounds.Width, 0, 0, False, False)
                ModRtz.PrintLines(e.Graphics, PrintLines, 0)
                CurrentLine = ""
              Else
                ' Setting the column's current list here is what lets the later rows of this
                ' heading be checked for the "*" mark.
                ListCurrents(ColumnIndex) = Concordances(Ifx).FenvavoListid
                Dim ListMember As String = String.Empty
                Select Case Concordances(Ifx).FenvavoListid
                  Case ModSt.EnumListid.None
                  Case Else                                           'This is a list item
                    CurrentLine &= "├X" & OffsetFrom.ToString & "┤" & RtzBoxONx(EnumBoxStyle.Square, EnumSettingsColors.Black, EnumSettingsColors.White, EnumSettingsColors.Black, False) & ModSt.ListidDescrip(Concordances(Ifx).FenvavoListid, False) & "├BoxOFF┤"
                    ' HasListExceptions comes from FenvavoConcordance_Init, where the heading's
                    ' Occurs differed from its count of tagged entries.
                    If Concordances(Ifx).HasListExceptions = True Then CurrentLine &= " except *"
                End Select
              End If
          End Select

          'Print consecutive lines (running concordance)
          '---------------------------------------------
          Select Case Concordances(Ifx).Concord.Location.Refx > 0                             'A verse concordance line
            ' Rows with a verse location print the markers, the reference and the highlighted
            ' context. Rows without one print only their reference list.
            Case True
              Dim VerseRef As String
              'Mark consecutive lines with a "C"
              '---------------------------------
              Select Case Concordances(Ifx).FenvavoConsecutiveVerses = True
                Case True
                  ' "C" takes priority; "R" is written only for rows not marked consecutive.
                  CurrentLine &= "├X" & (OffsetX + OffsetVerse).ToString & "┤" & ModRtz.RtzFontx(EnumSettingsFonts.Text, ConcordanceFontsizeVerse, 0, 0, 0) & "C"
                Case Else
                  Select Case Concordances(Ifx).FenvavoRepeatedInVerse = True
                    Case True
                      CurrentLine &= "├X" & (OffsetX + OffsetVerse).ToString & "┤" & ModRtz.RtzFontx(EnumSettingsFonts.Text, ConcordanceFontsizeVerse, 0, 0, 0) & "R"
                  End Select
              End Select

              'Mark an asterisk for list item exceptions
              '-----------------------------------------
              Select Case ListCurrents(ColumnIndex) <> ModSt.EnumListid.None And Concordances(Ifx).FenvavoListid = ModSt.EnumListid.None
                ' A "*" marks an entry that is not tagged with the list of the heading it sits
                ' under.
                Case True
                  CurrentLine &= "├X" & (OffsetX + OffsetListexcept).ToString & "┤" & ModRtz.RtzFontx(EnumSettingsFonts.Text, ConcordanceFontsizeVerse, 0, 0, 0) & "*"
              End Select

              'Mark parallel attributes
              '------------------------
              Select Case Concordances(Ifx).FenvavoBeginsVerse = True
                Case True
                  CurrentLine &= "├X" & (OffsetX + OffsetParallel).ToString & "┤" & ModRtz.RtzFontx(EnumSettingsFonts.Text, ConcordanceFontsizeVerse, 0, 0, 0) & "B"
                Case Else
                  ' "B" wins over "E", and "E" is printed only under the UPCSR organization code.
                  Select Case ModCommon.ModInfo.Orgcodex = ModCommon.EnumOrgcodex.UPCSR And Concordances(Ifx).FenvavoEndsVerse = True
                    Case True
                      CurrentLine &= "├X" & (OffsetX + OffsetParallel).ToString & "┤" & ModRtz.RtzFontx(EnumSettingsFonts.Text, ConcordanceFontsizeVerse, 0, 0, 0) & "E"
                  End Select
              End Select

              'Print the verse reference
              '-------------------------
              VerseRef = TextData.Verses(Concordances(Ifx).Concord.Location.Refx).Ref
              CurrentLine &= ModRtz.RtzFontx(EnumSettingsFonts.Text, ConcordanceFontsizeRef, 0, 0, 0)
              ' In breakdown mode the verse's section id is printed at OffsetSection, ahead of the
              ' reference.
              If ModSt.ForceBreakdownMode = True Then
                Dim SubSection As String = TextData.Verses(Concordances(Ifx).Concord.Location.Refx)._SectionId
                CurrentLine &= "├X" & (OffsetX + OffsetSection).ToString & "┤" & SubSection
              Else
              End If
              ' The reference, a dash and the context go at the column offsets computed above. The
              ' context is limited to WidthContext and highlighted with ConcordanceBoldItalic.
              CurrentLine &= "├X" & (OffsetX + OffsetRef).ToString & "┤" & VerseRef & "├X" & (OffsetX + OffsetTo).ToString & "┤–├X" & (OffsetX + OffsetDash).ToString & "┤" & ModRtz.RtzFontx(EnumSettingsFonts.Text, ConcordanceFontsizeVerse, 0, 0, 0)
              CurrentLine &= ConcordanceGetHilitedContext(Concordances(Ifx).Concord.Location, ModRtz.EnumHiliteStyle.ConcordanceBoldItalic, False, WidthContext, PrintFontVerse)
            Case Else

              'Print resulting verse locations in the niche
              '--------------------------------------------
              Select Case True
                ' Non-verse rows print their Refs text, if any, in the smaller reference-list
                ' font.
                Case Concordances(Ifx).Refs <> ""
                  Select Case ConcordanceConfig
                    Case EnumConcordanceConfig.SingleColumn
                      ' A dot leader up to just before the reference column is drawn only when the
                      ' references fit on a single line.
                      If Concordances(Ifx).RefsLineCount = 1 Then
                        CurrentLine &= "├RtzDots" & (OffsetX + OffsetRef - 5).ToString & "┤"
                      End If
                  End Select
                  CurrentLine &= "├X" & (OffsetX + OffsetRef).ToString & "┤" & ModRtz.RtzFontx(EnumSettingsFonts.Text, ConcordanceFontsizeRefList, 0, 0, 0) & Concordances(Ifx).Refs
              End Select
          End Select

          'Build line with FENVAVO attributes
          '-------------------------------
          If CurrentLine <> "" Then
            Dim ParentChar As String = Concordances(Concordances(Ifx).Parentx).Text.Substring(0, 1)
            Debug.Print(ParentChar)
            If Val(ParentChar) > 0 Then ParentChar = "#"

            If Concordances(Ifx).Concord.Location.Refx > 0 Then
              ' Verses missing from SubsetDivisionRefs get a filled band behind the reference and
              ' context. It is drawn before the text so the text overlays it.
              Select Case SubsetDivisionRefs.Contains(TextData.Verses(Concordances(Ifx).Concord.Location.Refx).Ref) = False
                Case True
                  Dim OffsetLeft As Integer = 3                               'Distance from the left margin to start the white out
                  Dim OffsetMarginLeft As Integer = CInt(PrintMarginLeft + PrintGutterLeft + OffsetX + OffsetRef - OffsetLeft)
                  Dim OffsetMarginTop As Integer = CInt(PrintMarginTop + ModRtz.PrintY + 3)
                  ' The margins and gutter cancel, leaving a width of BodyLinesSize.Width -
                  ' OffsetX - OffsetRef + 9. For example, 800 - 0 - 160 + 9 = 649.
                  Dim WidthWhiteOut As Integer = BodyLinesSize.Width - OffsetMarginLeft + ModRtz.PrintMarginLeft + ModRtz.PrintGutterLeft + (OffsetLeft * 2)
                  Using WhiteOutBrush As New SolidBrush(SettingsColors(ModSettings.EnumSettingsFonts.Standard, EnumSettingsColors.ListAlternatePrimary).Color)
                    e.Graphics.FillRectangle(WhiteOutBrush, OffsetMarginLeft, OffsetMarginTop, WidthWhiteOut, PrintHeightStandard)
                  End Using
              End Select
            End If
            ' The row is parsed to the margin width and then drawn.
            PrintLines = RtzParse(e.Graphics, True, CurrentLine, LayoutMarginBounds.Width, 0, 0, False, False)
            ModRtz.PrintLines(e.Graphics, PrintLines, 0)
          End If

        Next
        ' The next column, or the next page, resumes at the first row that did not fit.
        IStart = IStartFooter
        PrintFontRef.Dispose()
        PrintFontVerse.Dispose()

      End If

      'Print the top header
      '--------------------
      Fenvavo_Header(e, BodyLinesSize.Width, InResourceParams.Resource, EnumResource.Concordance, InTheme, "Concordance", "", "", PrintedPageCount, LayoutOffsetX)

      'Print the footer on the bottom of the print area
      '------------------------------------------------
      If InResourceParams.FooterFlag = True Then PrintFooter(e, ModListViewExReport.EnumReportsFooter.Prohibited, "", ModSettings.EnumSettingsFonts.Standard, BodyLinesSize.Width, e.MarginBounds.Height, True, FillerPageFlag)
    Next

    ' When this program has printed every row and needs an even page count, an odd count with one
    ' more page still to go requests that page. Outside a package, or on its last resource, the
    ' next call then prints it as a filler page.
    If ModCommon.ProgInfo.Id = EnumProgId.Georg And IStart > IMax And InResourceParams.MakePageCountEvenFlag = True And ModCommon.IsOdd(PageCount) = True And (PackageFlag = False Or PackageCount = PackageResources.Count - 1) Then
      e.HasMorePages = True
    End If

    SampleCheck(e, PageCount, 5)

  End Sub

#End Region

End Module
