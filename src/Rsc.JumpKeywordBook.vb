' Lays out pages for three printed resources: a grid of flashcards, a two-column jump list and a
' keyword book. Each *_Init routine fills the module-level HoldEntrys array and IMax, and must run
' before the matching *_PrintPage handler, which the print pipeline calls once per page. Pages are
' built as strings of inline ├…┤ tokens for position, font, color and borders; RtzParse wraps them
' into lines and PrintLines draws them at the running PrintY. Module state such as IStart,
' FlashcardsPrinted, PageCount and FillerPageFlag carries over between calls, so each page resumes
' where the last one stopped, and e.HasMorePages asks the pipeline for another call.
Imports System.Drawing.Printing

Partial Module Rsc
	'------------------------------------------------------------------------------------------------------------------
#Region "Dim"

#End Region
	'------------------------------------------------------------------------------------------------------------------
#Region "Resource Print"
#End Region
	'------------------------------------------------------------------------------------------------------------------
#Region "Jump"
#End Region
	'------------------------------------------------------------------------------------------------------------------
#Region "Flashcards"
#End Region
	'------------------------------------------------------------------------------------------------------------------

#Region "Flashcards Border *NONE"
	''' <summary>
	''' Used only for Single Resource Jobs]
	''' </summary>
	Private Sub FlashcardsBorder_PrintPage(e As Printing.PrintPageEventArgs)
		' PDF output gets positive margin offsets and printer output gets negative ones, so the
		' same grid math serves both.
		If PrintPdf Then
			PrintMarginLeft = 2
			PrintMarginTop = 2
		Else
			PrintMarginLeft = -2
			PrintMarginTop = -2
		End If
		' The page is a 3 by 4 grid, 12 cards a page; cells step by a third or a quarter of the
		' margin box, while boxes are 20 or 30 pixels narrower in total, which leaves the gaps;
		' e.g. width 750 gives ColWidth 250 and BoxWidth 243, a 7 pixel gap.
		Dim ColWidth As Integer = CInt(e.MarginBounds.Width / 3)
		Dim RowHeight As Integer = CInt(e.MarginBounds.Height / 4)
		Dim BoxWidth As Integer = CInt((e.MarginBounds.Width - 20) / 3)
		Dim BoxHeight As Integer = CInt((e.MarginBounds.Height - 30) / 4)
		Dim BoxLeft, BoxRight, BoxTop, BoxBottom, X, Y, N As Integer
		Dim RefFont, RefFont2 As Font

		' Page number sits at the top of the page, positioned at the right edge of the margin
		' bounds.
		PrintLines(e.Graphics, {"├Y0┤" _
								 & "├X" & (e.MarginBounds.Width + e.MarginBounds.Left).ToString & "┤" _
								 & RtzFontx(EnumSettingsFonts.Standard, 8, 0, 0, 0) & PageCount.ToString})
		RefFont = New Font(SettingsFonts(0, 0).Font.Name, 11, FontStyle.Bold)
		RefFont2 = New Font(SettingsFonts(0, 0).Font.Name, 10, FontStyle.Bold)
		UpdateProgress(True, PageCount, IMax)
		For Row As Integer = 0 To 3
			For Column As Integer = 0 To 2
				' Cards fill row by row after those already printed on earlier pages; e.g. on the
				' second page (FlashcardsPrinted 12), row 1 column 2 gives N = 12 + 3 + 2 = 17;
				' cells past the last entry are left empty.
				N = FlashcardsPrinted + (Row * 3) + Column
				If N > HoldEntrys.GetUpperBound(0) Then Continue For
				BoxLeft = e.MarginBounds.Left + (ColWidth * Column)
				BoxRight = BoxLeft + BoxWidth
				BoxTop = e.MarginBounds.Top + (RowHeight * Row)
				BoxBottom = BoxTop + BoxHeight
				' Text is inset 3 pixels on every side, which is why the text area is the box less
				' 6 each way.
				X = BoxLeft + 3
				Y = BoxTop + 3
				Dim TextAreaWidth As Integer = BoxWidth - 6
				Dim TextAreaHeight As Integer = BoxHeight - 6
				' Border token carrying the box edges; it is prepended to the first body line at
				' the end, so the border is drawn with the body text.
				Dim BoxLine As String = "├ZBorder" & 0 & "~" & BoxLeft.ToString.Trim _
							& "~" & BoxRight.ToString.Trim _
							& "~" & BoxTop.ToString.Trim _
							& "~" & BoxBottom.ToString.Trim _
							& "~┤"
				' Title row is light gray, 3 pixels below the box top; both Select blocks below
				' append to it, the range filter image only for QuotesWithRef and the full
				' reference for QuotesWithRef and Questions.
				Dim TitleLine As String = "├Y" & (BoxTop + 3).ToString & "┤" _
									& RtzFontx(EnumSettingsFonts.Standard, 11, -1, 0, 0) _
									& "├cf" & CfLightGray & "┤" _
									& "├X" & X.ToString & "┤"
				Select Case FlashcardsConfig
					Case EnumFlashcardsConfig.QuotesWithRef
						TitleLine &= RangeFilterImageRtzFromRefx(ModInfo.Orgcodex, HoldEntrys(N).Locations(0).Refx, False, 11, False) _
									 & RtzFontx(EnumSettingsFonts.Standard, 11, -1, 0, 0)
				End Select
				Select Case FlashcardsConfig
					Case EnumFlashcardsConfig.QuotesWithRef, EnumFlashcardsConfig.Questions
						TitleLine &= RefxFormat(HoldEntrys(N).Locations(0).Refx, 0, EnumRefStyle.Full)
				End Select
				' Card number is 1-based (N + 1) and right-justified within the text area, 3
				' pixels in from its right edge.
				TitleLine &= RtzJustify(e.Graphics, HorizontalAlignment.Right, (N + 1).ToString, X,
									  TextAreaWidth - 3) _
					  & "├Halfline┤"
				Dim Halfline As String = ""
				Dim RtzLines() As String = Nothing
				Dim Body As String = String.Empty
				Dim Fontsize As Single = InResourceParams.Fontsize
				' Shrink-to-fit loop: the body is rebuilt at the current size, wrapped to the text
				' width and measured; if lines plus half-lines fit the box it stops, otherwise the
				' size drops by 0.5 and it tries again; e.g. line height 16, 10 lines and 2
				' half-lines need 160 + 16 = 176, so a 170 pixel area forces another pass.
				Do
					Body = String.Empty
					Dim HalflineCount As Integer
					Select Case FlashcardsConfig
						' Verse-based cards show the verse text of the entry's first location with
						' highlighting mode None.
						Case EnumFlashcardsConfig.QuotesWithRef, EnumFlashcardsConfig.QuotesWithoutRef, EnumFlashcardsConfig.Verses
							Dim DataHilite As New ModSt.StructHiliteMode
							DataHilite.Mode = EnumHiliteMode.None
							DataHilite.Refxs = ModSt.RefxsInit(HoldEntrys(N).Locations(0).Refx)
							Body = ModSt.HiliteFormat(ModSt.TextData.Verses(HoldEntrys(N).Locations(0).Refx).Text, DataHilite, , , , , 0, Fontsize)
						' Question cards list every non-statistical question whose low reference
						' matches the entry; answers are blanked so only questions print, with
						' half-line gaps between them.
						Case EnumFlashcardsConfig.Questions
							Body = RtzColorx(EnumSettingsColors.Used0, False) _
							 & "├Y" & (Y + RefFont.Height + 5).ToString & "┤" _
							 & RtzFontx(EnumSettingsFonts.Standard, Fontsize, 0, 0, 0)
							Dim P As New ModQues.StructQuesFormatSettings
							P.Fontx = EnumSettingsFonts.Printed
							P.FontSize = Fontsize
							P.Tabs = ModQues.QuesFormatTabs(e.Graphics, SettingsFonts(0, 5).Font)
							P.SameLineAns = True
							' Statistical questions are left out.
							Dim SQds() = ModQues.QuesFileToQd(ModQues.QuesFileOfficial, "QuesRefxLow=" & HoldEntrys(N).Locations(0).Refx.ToString _
																& " And QuesKind<>" & EnumQuesKind.Statistical, EnumSortOrder.Key, False)
							If SQds IsNot Nothing Then
								For I As Integer = 0 To SQds.GetUpperBound(0)
									SQds(I).Answer = ""
									If I > 0 Then Body &= "├Halfline┤"
									Body &= SQds(I).Question & vbCrLf
								Next
							End If
					End Select
					' Each half-line marker adds half a line of height, so the fit test needs
					' their count as well as the wrapped line count.
					HalflineCount = IndexOfCount(Body, "├Halfline┤")
					RtzLines = RtzParse(e.Graphics, True, Body, BoxWidth - 6)
					For I As Integer = 0 To RtzLines.GetUpperBound(0)
						' Wrapped lines carry no position of their own, so each gets the box's X.
						RtzLines(I) = "├X" & X.ToString & "┤" & RtzLines(I)
					Next
					Dim TextPrintLineHeight As Integer = CInt(PrintFont.GetHeight(e.Graphics) + 1)
					If (TextPrintLineHeight * RtzLines.Length) + ((TextPrintLineHeight / 2) * HalflineCount) <= TextAreaHeight Then Exit Do
					Fontsize -= 0.5
				Loop
				RtzLines(0) = BoxLine & RtzLines(0)
				PrintLines(e.Graphics, {TitleLine})
				PrintLines(e.Graphics, RtzLines)
				PrintLines(e.Graphics, {Halfline})
			Next
		Next
		RefFont.Dispose()
		RefFont2.Dispose()
		' Advances by a full page of 12 even when the last page has empty cells.
		FlashcardsPrinted += 12
		e.HasMorePages = If(PageCount < IMax, True, False)
		SampleCheck(e, PageCount)
	End Sub
#End Region
	''' <summary>
	''' IMax becomes the last valid index, which the page loops use as an inclusive bound.
	''' </summary>
	Private Sub Jump_Init(TempConfig As ModSt.EnumJumpConfig)
		JumpConfig = TempConfig
		HoldEntrys = ModSt.JumpToEntry(HoldRefxs, JumpConfig)
		IMax = HoldEntrys.GetUpperBound(0)
	End Sub

	''' <summary>
	''' Relies on Jump_Init having set HoldEntrys, IMax and JumpConfig; IStart carries the next
	''' entry between pages.
	''' </summary>
	Private Sub Jump_PrintPage(e As Printing.PrintPageEventArgs)
		Dim Fontsize As Single
		Dim FontsizeText As Single
		Dim PrintDimensions As New Size(LayoutMarginBounds.Width, CInt(LayoutMarginBounds.Height - TopOfPageY))
		PrintGutterLeft = CalcGutter(PageCount)
		Dim ReportTitle As String = String.Empty
		Dim Tabx, Tabx2, Tabx3 As Integer
		Dim ColWidthX As Single
		Dim DotsCharLen As Single
		Dim LineHeight As Integer
		Dim VersesBox As Boolean
		Dim HeaderHeight As Single
		Dim RecordsStart As Integer
		' HMNI and SOH titles combine the division name with Unique Beginnings or Unique Endings;
		' other orgs use the resource description.
		Select Case ModInfo.Orgcodex
			Case EnumOrgcodex.HMNI, EnumOrgcodex.SOH
				ReportTitle = DivisionDescrip(InResourceParams.Division)
				Select Case JumpConfig
					Case ModSt.EnumJumpConfig.First, ModSt.EnumJumpConfig.FirstReverse
						ReportTitle &= " Unique Beginnings"
					Case ModSt.EnumJumpConfig.Last, ModSt.EnumJumpConfig.LastReverse
						ReportTitle &= " Unique Endings"
				End Select
			Case Else
				ReportTitle = ResourceDescrip(EnumResource.Jump)
		End Select
		' Reverse variants share the forward title, e.g. FirstReverse shows as First.
		ReportTitle &= " – " & JumpConfig.ToString.Replace("Reverse", "")
		' Paper size sets the two font sizes, the column width and the gap added after each entry;
		' other paper sizes leave them all at zero.
		Select Case InResourceParams.PaperSize
			Case EnumPaperSize.SplitTablet, EnumPaperSize.Letter
				Fontsize = 9
				FontsizeText = 11
				ColWidthX = 725
				DotsCharLen = 7
			Case EnumPaperSize.NarrowBook, EnumPaperSize.NarrowTablet
				Fontsize = 8
				FontsizeText = 9
				ColWidthX = 450
				DotsCharLen = 5

		End Select
		' Tab stops scale with the text size; at 11, Tabx2 = 22 and Tabx3 = CInt(93.5) = 94, and
		' at 9 they are 18 and CInt(76.5) = 76, since CInt rounds halves to even.
		Tabx = CInt(0 * (FontsizeText / 10))
		Tabx2 = CInt(20 * (FontsizeText / 10))
		Tabx3 = CInt(85 * (FontsizeText / 10))
		' Without memory verses the image column is dropped: the reference moves to Tabx and the
		' body shifts left by the same amount, e.g. 94 - 22 = 72.
		If MemoryVersesFound = False Then
			Tabx3 -= Tabx2
			Tabx2 = 0
		End If
		' Each layout column holds two text columns, so body text gets half the column width less
		' its indent, e.g. 725 / 2 - 94 = 268.5.
		Dim ColWidthAvailable As Single = (ColWidthX / 2) - Tabx3
		Dim Indent As Integer = 10
		Select Case ModInfo.Orgcodex
			Case EnumOrgcodex.FBVS, EnumOrgcodex.FM, EnumOrgcodex.AACS
				VersesBox = True
		End Select
		Using LineHeightFont As New Font(SettingsFonts(0, 0).Font.Name, FontsizeText)
			LineHeight = CInt(MeasureTextHeight(e.Graphics, "X", LineHeightFont))
		End Using
		HeaderHeight = PrintHeaderAlternatingHeight()
		' Every layout column restarts from this same first record, so all layout columns on a
		' page show the same entries.
		RecordsStart = IStart
		For LayoutColumnNbr As Integer = 0 To LayoutColMax - 1
			' Each layout column starts at its share of the page width; e.g. width 1100 with two
			' columns puts the second at 550.
			LayoutOffsetX = CInt((LayoutColumnNbr * PdocLocal.DefaultPageSettings.Bounds.Width) / LayoutColMax)
			PrintHeaderAlternating(e.Graphics, ReportTitle, , PrintedPageCount, PrintDimensions.Width, , True, TopOfPageY, FillerPageFlag)
			PrintY = HeaderHeight
			Dim YHeader As Integer = CInt(PrintY)
			IStart = RecordsStart
			If FillerPageFlag = False Then
				' First text column ends at half the print width; the first overflow moves to the
				' second column and a second overflow ends the page.
				Dim ColBreak As Integer = CInt(LayoutOffsetX + (PrintDimensions.Width / 2))
				Dim ColumnBreaks As Integer = 0
				Dim ColX As Integer = LayoutOffsetX
				' Stays at IMax + 1 when every remaining entry fits, which makes IStart exceed
				' IMax and marks the list as finished.
				Dim IEnd As Integer = IMax + 1
				For I As Integer = IStart To IMax
					UpdateProgress(True, I, IMax)
					Dim HighLight As Boolean = False
					Dim DataHilite As New ModSt.StructHiliteMode
					DataHilite.Mode = EnumHiliteMode.Keywords
					DataHilite.PeoplePlacesFlag = VersesBox
					DataHilite.Refxs = ModSt.RefxsInit(HoldEntrys(I).Locations(0).Refx)
					Select Case VersesFullConfig
						Case EnumVersesFullConfig.MemoryBw, EnumVersesFullConfig.AlphabeticalBw
							DataHilite.Style = EnumHiliteStyle.KeywordsBar
						Case EnumVersesFullConfig.MemoryColor
							DataHilite.Style = EnumHiliteStyle.KeywordsRoundInverse
							HighLight = True
					End Select
					Dim BodyText As String = String.Empty
					Select Case PackagePrintingResourceThis
						Case EnumResource.VersesFull
							Select Case ModInfo.Orgcodex
								Case EnumOrgcodex.FM
									Dim RefTo As Integer = HoldEntrys(I).Locations(0).RefxTo
									If RefTo = 0 Then RefTo = HoldEntrys(I).Locations(0).Refx
									For J As Integer = HoldEntrys(I).Locations(0).Refx To RefTo
										StringAddDelim(BodyText, " (" & TextData.Verses(J).Nbr.ToString & ") ")
										BodyText &= TextData.Verses(J).Text
									Next
									Exit Select
								Case Else
									BodyText = ModSt.HiliteFormat(TextData.Verses(HoldEntrys(I).Locations(0).Refx).Text,
														 DataHilite, , , , , 0, FontsizeText)
							End Select
						Case EnumResource.Jump
							BodyText = RtzFontx(EnumSettingsFonts.Text, Fontsize, 0, 0, 0) _
									& HoldEntrys(I).Text
					End Select
					Dim TitleLine As String = String.Empty
					Dim BodyRtzLines() As String = RtzParse(e.Graphics, True, BodyText, ColWidthAvailable)
					' Entry does not fit above the footer and its gap: after a column break the
					' page ends and the next page resumes at this entry; otherwise a vertical rule
					' is drawn at ColBreak from the header down and Y returns to the header.
					If (BodyRtzLines.Length * LineHeight) + PrintY > LayoutMarginBounds.Height - PrintFooterHeight - PrintFooterGap Then
						If ColumnBreaks > 0 Then '19Mar12 Fix first entry larger than page 
							IEnd = I
							e.HasMorePages = True
							Exit For
						Else
							ColumnBreaks += 1
							ColX = ColBreak + Indent
							TitleLine = "├ZColumnline" & 0 & "~" & ColBreak.ToString _
								& "~" & YHeader.ToString _
								& "~" & (PrintDimensions.Height - YHeader - PrintFooterHeight).ToString _
								& "┤"
							TitleLine &= "├Y" & YHeader.ToString & "┤"
						End If
					End If
					Dim DotsLine As String = String.Empty
					Dim ColumnEntry As String = String.Empty
					' FM shows a mini reference range in the reference column; other orgs show the
					' memory image, when memory verses exist, followed by the verse reference.
					Select Case ModInfo.Orgcodex
						Case EnumOrgcodex.FM
							ColumnEntry = "├X" & (ColX + Tabx).ToString & "┤" _
										& RtzColorx(EnumSettingsColors.TextVerse, HighLight) _
										& RtzFontx(EnumSettingsFonts.Text, Fontsize, 0, 0, 0) _
										& RefxFormat(HoldEntrys(I).Locations(0).Refx, HoldEntrys(I).Locations(0).RefxTo, EnumRefStyle.Mini)
						Case Else
							If MemoryVersesFound = True Then
								DotsLine = "├X" & (ColX + Tabx).ToString & "┤" _
											& RangeFilterImageRtzFromRefx(ModInfo.Orgcodex, HoldEntrys(I).Locations(0).Refx, False, CInt(Fontsize), False)
							End If
							ColumnEntry = "├X" & (ColX + Tabx2).ToString & "┤" _
										& RtzColorx(EnumSettingsColors.TextVerse, HighLight) _
										& RtzFontx(EnumSettingsFonts.Text, Fontsize, -1, 0, 0) _
										& TextData.Verses(HoldEntrys(I).Locations(0).Refx).Ref
					End Select
					' Body lines are moved to the text column, and the first line gets the
					' prefixes plus a dot leader ending 2 pixels before the text.
					RtzLinesX(BodyRtzLines, ColX + Tabx3)
					BodyRtzLines(0) = TitleLine _
								& DotsLine _
								& ColumnEntry _
								& "├RtzDots" & (ColX + Tabx3 - 2).ToString & "┤" _
								& BodyRtzLines(0)
					PrintLines(e.Graphics, BodyRtzLines)
					' Adds a small fixed gap after each entry.
					PrintY += DotsCharLen
				Next
				IStart = IEnd
			End If
			If InResourceParams.FooterFlag Then
				Dim AllowedPrint As EnumReportsFooter = EnumReportsFooter.Prohibited
				' Footer printing is permitted only for the NorvoVex program id.
				If ProgInfo.Id = EnumProgId.NorvoVex Then AllowedPrint = EnumReportsFooter.Permitted
				PrintFooter(e, AllowedPrint, , , PrintDimensions.Width, e.MarginBounds.Height, True, FillerPageFlag)
			End If
		Next
		' For Georg with even page counts requested, finishing on an odd page adds one blank
		' filler page.
		If (IStart > IMax) And (IsOdd(PageCount) And InResourceParams.MakePageCountEvenFlag) And (ProgInfo.Id = EnumProgId.Georg) Then
			FillerPageFlag = True
			e.HasMorePages = True
		End If
		SampleCheck(e, PageCount)
	End Sub

	''' <summary>
	''' Alphabetical or chronological keyword lists are loaded with the list occurrence limit; IMax
	''' is Length - 1, and the count is logged to PrivateMessages.
	''' </summary>
	Private Sub KeywordBook_Init(TempConfig As EnumKeywordBookConfig)
		KeywordBookConfig = TempConfig
		Select Case KeywordBookConfig
			Case EnumKeywordBookConfig.Chronological
				HoldEntrys = ModSt.KeywordDbread(, ModSt.EnumListid.Keywords, ModSt.KeywordOccursLimitForLists, , True, EnumSortOrder.Chrono)
			Case EnumKeywordBookConfig.Alphabetical
				HoldEntrys = ModSt.KeywordDbread(, ModSt.EnumListid.Keywords, ModSt.KeywordOccursLimitForLists, , False, EnumSortOrder.Alpha)
		End Select
		IMax = HoldEntrys.Length - 1
		PrivateMessages.Add(TempConfig.ToString & ": " & HoldEntrys.Length.ToString)
		' Smaller paper overrides the resource font size for the whole book.
		Select Case InResourceParams.PaperSize
			Case EnumPaperSize.SplitTablet
				InResourceParams.Fontsize = 9
			Case EnumPaperSize.NarrowBook, EnumPaperSize.NarrowTablet
				InResourceParams.Fontsize = 7.5
		End Select
	End Sub

	''' <summary>
	''' Groups keyword entries, prints each group's keywords as a heading followed by the verses
	''' they occur in, and stops at the first group that does not fit.
	''' </summary>
	Private Sub KeywordBook_PrintPage(e As Printing.PrintPageEventArgs)
		Dim INextGroup As Integer
		Dim TopOfPageYCustom As Integer
		' SplitTablet takes 15 more pixels off the usable height; narrow sizes keep the standard
		' height.
		Select Case InResourceParams.PaperSize
			Case EnumPaperSize.SplitTablet
				TopOfPageYCustom = -15
			Case EnumPaperSize.NarrowBook, EnumPaperSize.NarrowTablet
		End Select
		Dim PrintDimensions As New Size(LayoutMarginBounds.Width, CInt(LayoutMarginBounds.Height + TopOfPageYCustom - TopOfPageY))
		PrintGutterLeft = CalcGutter(PageCount)
		' For Georg, once all entries are printed, any further page is a blank filler.
		If (IStart > IMax) And (ProgInfo.Id = EnumProgId.Georg) Then FillerPageFlag = True
		Dim HeaderHeight As Integer = CInt(PrintHeaderAlternatingHeight())
		PrintY += HeaderHeight
		Dim ReportTitle As String = String.Empty
		Dim BookScope As String = String.Empty
		' Start Y and entry are saved so each layout column begins from the same place.
		Dim PrintYAtFirstColumn As Single = PrintY
		Dim IStartAtFirstColumn As Integer = IStart
		For N As Integer = 0 To LayoutColMax - 1
			PrintY = PrintYAtFirstColumn
			IStart = IStartAtFirstColumn
			LayoutOffsetX = CInt((N * PdocLocal.DefaultPageSettings.Bounds.Width) / LayoutColMax)
			BookScope = ""
			Dim TitleFirstEntryfont As Font = New Font(SettingsFonts(0, 0).Font.Name, InResourceParams.Fontsize)
			' Verse line positions come from measured sample strings: IChap, IVnum, IDash and ITxt
			' follow one after another; e.g. widths 14, 50 and 12 at offset 0 give 0, 14, 64 and
			' 76.
			Dim PrefixCharsString As String = "XX"
			Dim SuffixCharsString As String = "XX 99:99"
			If TextData.Books.GetUpperBound(0) = 1 Then SuffixCharsString = "X 99:99"
			Dim DashString As String = "—"
			Select Case ModInfo.Orgcodex
				Case EnumOrgcodex.HMNI, EnumOrgcodex.SOH
					SuffixCharsString = "XXX 99:99"
				Case EnumOrgcodex.FM, EnumOrgcodex.FBV, EnumOrgcodex.SOU, EnumOrgcodex.FOG
					PrefixCharsString = "XXX"
			End Select
			Dim PrefixCharsPixels As Integer = CInt(MeasureWidth(PrefixCharsString, TitleFirstEntryfont))
			Dim SuffixCharsPixels As Integer = CInt(MeasureWidth(SuffixCharsString, TitleFirstEntryfont))
			Dim DashPixels As Integer = CInt(MeasureWidth(DashString, TitleFirstEntryfont))
			TitleFirstEntryfont.Dispose()
			If FillerPageFlag = False Then
				Dim IChap As Integer = LayoutOffsetX
				Dim IVnum As Integer = IChap + PrefixCharsPixels
				Dim IDash As Integer = IVnum + SuffixCharsPixels
				Dim ITxt As Integer = IDash + DashPixels
				Dim GroupsPrinted As Integer = 0
				Dim BodyText As String = String.Empty
				Dim RefFirst As String = String.Empty
				Dim RefLast As String = String.Empty
				Dim LetterPrevious As String = String.Empty
				Dim IFinalRec As Integer = IMax + 1
				' Keyword texts build up comma-separated in BodyText until the current group
				' closes.
				For I As Integer = IStart To IMax
					UpdateProgress(True, I, IMax)
					If BodyText <> "" Then BodyText &= ", "
					Dim DataHilite As New ModSt.StructHiliteMode
					DataHilite.Mode = EnumHiliteMode.Keywords
					DataHilite.Style = EnumHiliteStyle.KeywordsBar
					DataHilite.KeywordOccursHiliteLimit = ModSt.KeywordOccursLimitForLists
					BodyText &= ModSt.HiliteFormat(HoldEntrys(I).Text.Trim, DataHilite, , , , , 0, InResourceParams.Fontsize)
					Dim PrintOccurencesHoweverMany As Boolean = False
					Dim RecEffective As Integer
					' Chronological groups close when the next entry starts at a different verse,
					' or at the last entry, and show one verse; alphabetical entries form one
					' group each and show their Occurs locations.
					Select Case KeywordBookConfig
						Case EnumKeywordBookConfig.Chronological
							RecEffective = 1
							If I = IMax Then
								PrintOccurencesHoweverMany = True
							Else
								If HoldEntrys(I).Locations(0).Refx <> HoldEntrys(I + 1).Locations(0).Refx Then PrintOccurencesHoweverMany = True
							End If
						Case EnumKeywordBookConfig.Alphabetical
							RecEffective = HoldEntrys(I).Occurs
							PrintOccurencesHoweverMany = True
					End Select

					If PrintOccurencesHoweverMany Then
						' Heading is wrapped to the full layout width and shifted into the current
						' layout column.
						BodyText = RtzFontx(EnumSettingsFonts.Standard, InResourceParams.Fontsize, -1, 0, 0) _
									 & BodyText
						Dim RtzLinesHead() As String = RtzParse(e.Graphics, True, BodyText, LayoutMarginBounds.Width)
						RtzLinesX(RtzLinesHead, LayoutOffsetX)


						Dim BodyDesign As String = RtzFontx(EnumSettingsFonts.Standard, InResourceParams.Fontsize, -1, 0, 0) _
								 & "├X" & IChap.ToString & "┤" _
								 & "├cf" & CfUsed0 & "┤" 'Book Abbreviation
						Dim HiliteModeInitial As New ModSt.StructHiliteMode
						HiliteModeInitial.Mode = EnumHiliteMode.Keywords
						HiliteModeInitial.Style = EnumHiliteStyle.KeywordsBar
						HiliteModeInitial.KeywordOccursHiliteLimit = ModSt.KeywordOccursLimitForLists
						Dim HiliteOverride() As ModSt.StructHilite = Nothing
						Dim Recs As Integer = 0
						Dim EntryNextAvailableN As Integer = 0
						' Chronological makes one pass for one verse line; alphabetical walks the
						' locations, adds a bold one-word override for each, and writes a verse
						' line whenever the next location is in a different verse, so several hits
						' in one verse share a line; e.g. locations in verses 10, 10 and 12 give
						' two lines.
						Do
							Dim NextRefIsDifferent As Boolean = False
							Select Case KeywordBookConfig
								Case EnumKeywordBookConfig.Chronological
									HiliteModeInitial.Refxs = ModSt.RefxsInit(HoldEntrys(I).Locations(0).Refx)
								Case EnumKeywordBookConfig.Alphabetical
									ReDim Preserve HiliteOverride(Recs)
									With HiliteOverride(Recs)
										.Style = EnumHiliteStyle.KeywordsBar
										.Bold = True
										HiliteModeInitial.Refxs = ModSt.RefxsInit(HoldEntrys(I).Locations(EntryNextAvailableN).Refx)
										.Location = HoldEntrys(I).Locations(EntryNextAvailableN)
										.Location.Wlen = 1
									End With
									Dim Refn1 As Integer = HoldEntrys(I).Locations(EntryNextAvailableN).Refx
									Dim RefnNext As Integer = -1
									If EntryNextAvailableN + 1 <= HoldEntrys(I).Locations.GetUpperBound(0) Then RefnNext = HoldEntrys(I).Locations(EntryNextAvailableN + 1).Refx
									NextRefIsDifferent = (Refn1 <> RefnNext)
									EntryNextAvailableN += 1
							End Select

							Recs += 1
							If (Recs = RecEffective) OrElse NextRefIsDifferent Then
								BodyDesign &= vbLf
								BodyDesign &= "├X" & IChap.ToString & "┤"

								' Memory image appears only for verses whose _Memory value is
								' positive.
								If ModSt.TextData.Verses(HiliteModeInitial.Refxs(0))._Memory > 0 Then
									BodyDesign &= "├cf" & CfUsed0 & "┤" & RangeFilterImageRtzFromRefx(ModInfo.Orgcodex, HiliteModeInitial.Refxs(0), False, CInt(InResourceParams.Fontsize), False) 'Memory Check
								End If
								BodyDesign &= "├X" & IVnum.ToString & "┤" _
												 & RtzFontx(EnumSettingsFonts.Standard, InResourceParams.Fontsize, 0, 0, 0) _
												 & RefxFormat(HiliteModeInitial.Refxs(0), , EnumRefStyle.Mini) _
												 & "├X" & IDash.ToString & "┤" _
												 & "—" _
												 & "├Li" & ITxt.ToString & "┤"
								BodyDesign &= ModSt.HiliteFormat(ModSt.TextData.Verses(HiliteModeInitial.Refxs(0)).Text, HiliteModeInitial, HiliteOverride, , , , 0, InResourceParams.Fontsize)
								Recs = 0
							End If
							If RecEffective = 1 Then Exit Do
							If EntryNextAvailableN = RecEffective Then Exit Do
						Loop
						Dim RtzLinesVerses() As String = RtzParse(e.Graphics, True, BodyDesign, LayoutOffsetX + LayoutMarginBounds.Width)
						' Group height is heading lines plus verse lines times the print font
						' height.
						Dim LINEHEIGHT As Integer = CInt(PrintFont.GetHeight(e.Graphics))
						Dim PageAdd As Integer = (RtzLinesHead.Length + RtzLinesVerses.Length) * LINEHEIGHT
						' The page's first group always prints even if too tall, so a page always
						' makes progress.
						If PageAdd + PrintY > (PrintDimensions.Height - PrintFooterHeight) AndAlso GroupsPrinted > 0 Then
							' A group that does not fit restarts the next page from INextGroup,
							' the entry after the last printed group. In chronological order
							' this keeps all keywords that share a verse together.
							IFinalRec = INextGroup
							e.HasMorePages = True
							Exit For
						Else
							GroupsPrinted += 1
							If GroupsPrinted > 1 Then
								' Dotted divider between groups, never before the first one on a
								' page.
								Dim Divider As String = RtzDivider("├ZDividerDot~", EnumSettingsColors.Black, IChap, LayoutMarginBounds.Width + IChap)
								PrintLines(e.Graphics, RtzParse(e.Graphics, True, Divider, LayoutOffsetX + LayoutMarginBounds.Width))
							End If
							' Heading is drawn 2 pixels higher, and Y is restored before the
							' verses.
							PrintY -= 2
							PrintLines(e.Graphics, RtzLinesHead)
							PrintY += 2
							PrintLines(e.Graphics, RtzLinesVerses)
							' First and last references on the page feed the chronological header
							' range.
							If RefFirst = "" Then RefFirst = ModSt.TextData.Verses(HoldEntrys(I).Locations(0).Refx).Ref
							RefLast = ModSt.TextData.Verses(HoldEntrys(I).Locations(0).Refx).Ref
							' First letters feed the alphabetical header index; letters whose Val
							' is positive collapse to "#", and repeats are skipped.
							Dim Letter As String = HoldEntrys(I).Text.Substring(0, 1)
							If Val(Letter) > 0 Then Letter = "#"
							If Letter <> LetterPrevious Then
								StringAddDelim(BookScope, ", ")
								BookScope &= Letter
								LetterPrevious = Letter
							End If
							BodyText = ""
							' The next page resumes here if a later group overflows.
							INextGroup = I + 1
						End If
					End If
				Next
				' IFinalRec stays IMax + 1 when everything fit, so IStart then passes IMax.
				IStart = IFinalRec
				Select Case KeywordBookConfig
					Case EnumKeywordBookConfig.Chronological
						ReportTitle = "Chronological"
						BookScope = RefFirst & "—" & RefLast
					Case EnumKeywordBookConfig.Alphabetical
						ReportTitle = "Alphabetical"
				End Select
			End If
			' Header is printed after the body because the title and BookScope are only known once
			' the groups are placed.
			PrintHeaderAlternating(e.Graphics, ReportTitle, NBSP & BookScope & NBSP,
								  PrintedPageCount, PrintDimensions.Width, , True, TopOfPageY, FillerPageFlag, , True)

			If InResourceParams.FooterFlag Then PrintFooter(e, EnumReportsFooter.Prohibited, , , PrintDimensions.Width, e.MarginBounds.Height, True, FillerPageFlag)
		Next
		' Even-count padding applies only outside a package or on the package's last resource.
		If (ProgInfo.Id = EnumProgId.Georg) And (IStart > IMax) And InResourceParams.MakePageCountEvenFlag And IsOdd(PageCount) _
			And ((PackageFlag = False) Or (PackageCount = PackageResources.Count - 1)) Then
			e.HasMorePages = True
		End If
		SampleCheck(e, PageCount)
	End Sub

End Module
