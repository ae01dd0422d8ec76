' Prints chart-style auxiliary pages and memory pages, and builds the fill-in blanks used by
' word-game and test resources. AuxPageChart_PrintPage_Chart prints instruction verbiage and then
' draws bordered table clusters through ModRtz. It draws either one group per breakdown block or
' column groups of HoldEntrys starting at a given offset, and it returns how many entries it
' placed. AuxPageMemories_Init sets IMax to the highest image section, and
' AuxPageMemories_PrintPage compares ResourcePageCount with IMax to set HasMorePages. Blanks_Init
' resets the shared Blanks counters and, depending on the program id, fills BlanksRange, Blanks
' and IMax; Blanks_FromText gathers candidate entries for a set of verses and turns them into
' deduplicated, randomly ordered blanks.
Imports DevComponents.DotNetBar
Imports NetSpell.SpellChecker

Imports VB = Microsoft.VisualBasic

Partial Module Rsc

	''' <summary>
	''' Draws the whole chart block RepeatOnPage + 1 times down the page. Done is reset at the start
	''' of each pass, so the returned count comes from the last pass only. Offset is the index in
	''' HoldEntrys of the first entry to place.
	''' </summary>
	Private Function AuxPageChart_PrintPage_Chart(ByVal g As Graphics, ByVal DocSize As Size, ByVal Scale As Single, ByVal LayoutColx As Integer, ByVal Xstart As Integer, ByVal Ystart As Integer, ByVal Offset As Integer) As Integer
		Dim Done As Integer
		Dim ResourcePageHold As Integer = ResourcePageCount

		' For every org code except CMA, any resource page after the first is collapsed to 2, so
		' later pages all read page 2's instructions.
		Select Case ModInfo.Orgcodex
			Case ModCommon.EnumOrgcodex.CMA
			Case Else
				If ResourcePageHold <> 1 Then ResourcePageHold = 2
		End Select

		For iRepeat As Integer = 0 To AuxPageChartParams.RepeatOnPage
			Done = 0

			'** instructions
			Dim Ystart1 As Single = PrintY
			Dim Instructions As New List(Of String)
			Dim InstructionsVerb As List(Of Rsc.StructVerbiage) = VerbiageGetFromCsv(InResourceParams.Division, "", PackageResources(PackageCount).ToString, "Instructions", ResourcePageHold, InResourceParams.PaperSize, Scale, InResourceParams.ColorFlag)
			If InstructionsVerb.Count > 0 Then
				If InstructionsVerb(0).Texts.Length > 0 Then
					'** instructions for -> vertical
					Dim StructHold As New Rsc.StructVerbiage
					StructHold = InstructionsVerb(0)
					' Each repeat moves the vertically placed instructions down by half the
					' document height; with a height of 1000, repeat 1 starts 500 lower.
					StructHold.YstartVert += DocSize.Height / 2 * iRepeat
					InstructionsVerb(0) = StructHold

					Instructions.AddRange(VerbiagesPrint(g, Scale, InstructionsVerb, LayoutOffsetX, DocSize.Width, 0))
				End If
			End If
			' Optional blank lines after the instructions, set in the standard font at the chart
			' verbiage size.
			If AuxPageChartParams.Verbiage.SkipLines > 0 Then
				Instructions.Add(ModRtz.RtzFontx(ModSettings.EnumSettingsFonts.Standard, AuxPageChartParams.Verbiage.FontSize, 0, 0, 0))
				Instructions.AddRange(VerbiagesAddSkipLines(AuxPageChartParams.Verbiage.SkipLines))
			End If
			PrintLines(g, Instructions.ToArray)
			' The height the instructions used (the PrintY advance) less 10; the table starts this
			' far below Ystart.
			Dim yOffset As Single = PrintY - Ystart1 - 10

			'*********************************
			'** printing column data
			Dim XOffset As Integer = AuxPageChartParams.Verbiage.Tabxs(0)
			Dim Column3Filter As ModSt.EnumRangeFilter = ModSt.EnumRangeFilter.None
			Dim InFilterClearedFlag As Boolean
			' For the verse chart, org codes 32 and 33 widen the gutter and mark memory verses
			' with a dot. CMA instead keeps only rows whose memory value matches that of the entry
			' at Offset.
			Select Case PackageResources(PackageCount)
				Case Rsc.EnumResource.AuxPageChartVerses
					Select Case ModInfo.Orgcodex
						Case 32, 33
							InFilterClearedFlag = True
						Case ModCommon.EnumOrgcodex.CMA
							Column3Filter = ModSt.TextData.Verses(HoldEntrys(Offset).Locations(0).Refx)._Memory
					End Select
			End Select
			' XEntrysMax is the width of one column group, the sum of all column widths.
			Dim XEntrysMax As Integer = 0
			For Each XWidth As Integer In AuxPageChartParams.ColWidths
				XEntrysMax += XWidth
			Next
			Dim XGutter As Integer = CInt(10 * Scale)
			If InFilterClearedFlag = True Then XGutter = CInt(20 * Scale)
			Dim XGroupWidth As Integer = XEntrysMax * AuxPageChartParams.ColGroupMax + XGutter * (AuxPageChartParams.ColGroupMax - 1)
			' Centres all groups on the page. With widths 100, 50 and 50 (200), two groups and
			' scale 1, the group width is 200 * 2 + 10 = 410, and on an 800-wide page the left
			' gutter is 400 - 205 = 195.
			Dim XGutterLeft As Integer = CInt(DocSize.Width / 2 - XGroupWidth / 2)
			Dim XStartPage As Single = LayoutOffsetX + ModRtz.PrintMarginLeft + XGutterLeft + XOffset
			Dim YStartPage As Single = Ystart + yOffset
			Dim X As Single = XStartPage
			Dim Y As Single = YStartPage
			Dim YGroupHigh As Single
			Dim IColGroupMax As Integer

			' Org codes 1, 2 and FM draw one group per breakdown block instead of paging through
			' HoldEntrys.
			Select Case ModInfo.Orgcodex
				Case 1, 2, ModCommon.EnumOrgcodex.FM
					Dim BlocksMax As Integer = ModSt.BreakdownBlockMax()
					If BlocksMax > 0 Then
						For iBlock As Integer = 1 To BlocksMax
							Dim YGroupStart As Single = Y
							' Each block group has three header rows followed by one row per
							' memory. The header rows are a block label with its number, the block
							' description, and the column names.
							Dim Cluster1 As ModRtz.StructCluster = ModRtz.ClusterInit()
							Cluster1.Y = Y
							Cluster1.FontBody = AuxPageChartParams.Font
							Cluster1.TotalHeightBody = CInt(AuxPageChartParams.RowHeight)
							Dim Cell1 As ModRtz.StructCell = ModRtz.CellInit()
							Cell1.X = X
							Cell1.Width = XEntrysMax
							Cell1.Body.Text = ModCommon.OrgcodexVerbiage(ModCommon.EnumVerbiage.BlockMonth) & " " & CStr(iBlock)
							Cell1.BorderWidth = 1.5
							Cluster1.Cells.Add(Cell1)
							ModRtz.ClusterDraw(g, Cluster1)
							Y += Cluster1.TotalHeightBody
							'40) FORMAT: Title: Block Name (enumerate blocks in database if there is more than one)
							Dim Cluster2 As ModRtz.StructCluster = ModRtz.ClusterInit()
							Cluster2.Y = Y
							Cluster2.FontBody = AuxPageChartParams.Font
							Cluster2.TotalHeightBody = CInt(AuxPageChartParams.RowHeight)
							Dim Cell2 As ModRtz.StructCell = ModRtz.CellInit()
							Cell2.X = X
							Cell2.Width = XEntrysMax
							Dim BlockHeading As String = String.Empty
							Dim ModuleRefxs As ModSt.StructBreakdown = ModSt.BreakdownFromBlock(iBlock)
							' Brackets and parentheses are removed from the description, and the
							' block's reference count is appended; a block with 12 references ends
							' in " (12)".
							BracketsDelete("()", ModuleRefxs.Description, BlockHeading, 0, -1, False)
							BlockHeading = BlockHeading.Replace("(", "").Replace(")", "").Trim
							BlockHeading += " (" & ModuleRefxs.Refxs.Count.ToString & ")"
							Cell2.Body.Text = BlockHeading
							Cell2.BorderWidth = 1.5
							Cluster2.Cells.Add(Cell2)
							ModRtz.ClusterDraw(g, Cluster2)
							Y += Cluster2.TotalHeightBody
							'***********************
							Dim Cluster3 As ModRtz.StructCluster = ModRtz.ClusterInit()
							Cluster3.Y = Y
							Cluster3.FontBody = AuxPageChartParams.Font
							Cluster3.TotalHeightBody = CInt(AuxPageChartParams.RowHeight)
							Dim XCell As Single = X
							For iCol As Integer = 0 To AuxPageChartParams.ColNames.Count - 1
								Dim Cell3 As ModRtz.StructCell = ModRtz.CellInit
								Cell3.X = XCell
								Cell3.BorderWidth = 1.5
								Cell3.Width = AuxPageChartParams.ColWidths(iCol)
								Cell3.Body.Text = AuxPageChartParams.ColNames(iCol)
								Cluster3.Cells.Add(Cell3)
								XCell += Cell3.Width
							Next
							ModRtz.ClusterDraw(g, Cluster3)
							Y += Cluster3.TotalHeightBody
							'***********************
							Dim Memories() As ModSt.StructTextData.StructMemory = ModSt.MemoryDbRead(New ModSt.StructRange With {.Type = ModSt.EnumRangeType.Breakdown, .Breakdownx = ModSt.BreakdownxFromBlockx(iBlock)}, ModSt.EnumRangeFilter.Memory)
							' Memory rows reuse the column header cells' X and width so the
							' columns line up. Only column 0 gets text, the memory heading;
							' columns 1 and 2 hold a space.
							For iMemory As Integer = 0 To Memories.Length - 1
								Dim ClusterA As ModRtz.StructCluster = ModRtz.ClusterInit()
								ClusterA.Y = Y
								ClusterA.Padding = 2
								ClusterA.FontBody = AuxPageChartParams.Font
								ClusterA.TotalHeightBody = CInt(AuxPageChartParams.RowHeight)
								For iCol As Integer = 0 To AuxPageChartParams.ColNames.Count - 1
									Dim CellA As ModRtz.StructCell = ModRtz.CellInit
									CellA.X = Cluster3.Cells(iCol).X
									CellA.Width = Cluster3.Cells(iCol).Width
									CellA.BorderWidth = 1.5
									Select Case iCol
										Case 0
											CellA.Body.Text = Memories(iMemory).Heading
										Case 1
											CellA.Body.Text = " "
										Case 2
											CellA.Body.Text = " "
									End Select
									ClusterA.Cells.Add(CellA)
								Next
								ModRtz.ClusterDraw(g, ClusterA)
								Y += ClusterA.TotalHeightBody
							Next
							Dim YGroupEnd As Single = Y
							Dim YGroupDelta As Single = YGroupEnd - YGroupStart
							' YGroupHigh keeps the tallest group in the current band. After
							' ColGroupMax groups have been placed across, X returns to the left
							' edge and the next band starts 10 below the tallest group.
							If YGroupDelta > YGroupHigh Then YGroupHigh = YGroupDelta
							X += (XEntrysMax + XGutter)
							IColGroupMax += 1
							If IColGroupMax = AuxPageChartParams.ColGroupMax Then
								IColGroupMax = 0
								X = XStartPage
								YStartPage += YGroupHigh + 10
								YGroupHigh = 0
							End If
							Y = YStartPage
						Next
					End If
					' Reports every entry in HoldEntrys as placed, whatever Offset was.
					Done = HoldEntrys.Length
				Case Else
					' Other org codes place up to ColGroupMax groups side by side. Each group has
					' a heading row and up to RowMax entry rows.
					For iColGroup As Integer = 0 To AuxPageChartParams.ColGroupMax - 1

						' A group is started only while Offset plus the rows already drawn is
						' still inside HoldEntrys.
						If Done + Offset < HoldEntrys.Length Then
							Y = YStartPage

							Dim ClusterHeading As ModRtz.StructCluster = ModRtz.ClusterInit
							ClusterHeading.Y = Y
							ClusterHeading.FontBody = AuxPageChartParams.Font
							ClusterHeading.HeightFactor = AuxPageChartParams.RowHeightFactor
							Dim CheckMarkFont As Font = Nothing
							Dim XCell As Single = X
							For iCol As Integer = 0 To AuxPageChartParams.ColNames.Count - 1
								Dim CellHeading As ModRtz.StructCell = ModRtz.CellInit
								CellHeading.X = ModRtz.PrintGutterLeft + XCell
								CellHeading.BorderWidth = 1.5
								CellHeading.Width = AuxPageChartParams.ColWidths(iCol)
								' Column names that begin with "#" are placeholders. "#CheckMark#"
								' shows the character "ü" in the font from SettingsFonts(0, 15),
								' one point larger than the chart font; any other placeholder
								' shows a blank.
								If AuxPageChartParams.ColNames(iCol) = "#CheckMark#" Then
									If CheckMarkFont Is Nothing Then CheckMarkFont = New Font(ModSettings.SettingsFonts(0, 15).Font.Name, AuxPageChartParams.Font.Size + 1)
									CellHeading.Font = CheckMarkFont
									CellHeading.Body.Text = "ü"
								ElseIf AuxPageChartParams.ColNames(iCol).StartsWith("#") Then
									CellHeading.Body.Text = " "
								Else
									CellHeading.Body.Text = AuxPageChartParams.ColNames(iCol)
								End If
								ClusterHeading.Cells.Add(CellHeading)
								XCell += CellHeading.Width
							Next
							ModRtz.ClusterDraw(g, ClusterHeading)
							' The check-mark font is created at most once per heading row and is
							' disposed right after that row is drawn.
							If CheckMarkFont IsNot Nothing Then CheckMarkFont.Dispose()
							Y += ClusterHeading.TotalHeightBody

							For iRow As Integer = 0 To AuxPageChartParams.RowMax - 1

								' Entries fill a group top to bottom. With Offset 40 and RowMax
								' 20, group 1 row 3 is entry 40 + 20 + 3 = 63.
								Dim IEntry As Integer = Offset + (iColGroup * AuxPageChartParams.RowMax + iRow)
								If IEntry < HoldEntrys.Length Then
									' When a CMA memory filter is set, non-matching entries are
									' skipped without advancing Y or Done, so they leave no gap
									' but still use up their row index.
									If Column3Filter <> 0 Then
										If ModSt.TextData.Verses(HoldEntrys(IEntry).Locations(0).Refx)._Memory <> Column3Filter Then Continue For
									End If
								Else
									Exit For
								End If

								Done += 1
								Dim ClusterChart As ModRtz.StructCluster = ModRtz.ClusterInit
								ClusterChart.Y = Y
								ClusterChart.Padding = 2
								ClusterChart.FontBody = AuxPageChartParams.Font
								ClusterChart.HeightFactor = AuxPageChartParams.RowHeightFactor
								If PackageResources(PackageCount) = Rsc.EnumResource.AuxPageChartVerses Then
									' Memory verses get a 12-pixel dot drawn just left of the
									' first column, at the top of the row.
									If InFilterClearedFlag = True And ModSt.TextData.Verses(HoldEntrys(IEntry).Locations(0).Refx)._Memory = ModSt.EnumRangeFilter.Memory Then
										Dim MemoryDotWidth As Integer = 12
										ModSt.MemoryDotDrawImage(g, New Point(CInt(ClusterHeading.Cells(0).X - MemoryDotWidth), CInt(Y)), MemoryDotWidth, 0, ModSt.TextData.Verses(HoldEntrys(IEntry).Locations(0).Refx)._Memory, "", Color.Black)
									End If
								End If
								For iCol As Integer = 0 To AuxPageChartParams.ColNames.Count - 1
									Dim CellChart As ModRtz.StructCell = ModRtz.CellInit
									CellChart.X = ClusterHeading.Cells(iCol).X
									CellChart.Width = ClusterHeading.Cells(iCol).Width
									CellChart.BorderWidth = 1.5
									Dim ColHeading As String = AuxPageChartParams.ColNames(iCol)
									' The column heading picks the cell text: "Chapter" and
									' "Verse" show the entry Text, "Verses" shows DisplayAlt, and
									' unlisted headings are blank.
									Select Case ColHeading
										Case "Chapter"
											CellChart.Body.Text = HoldEntrys(IEntry).Text
										Case "Verse"
											CellChart.Body.Text = HoldEntrys(IEntry).Text
										Case "#VerseCount#"
											Debugger.Break()
										Case "Verses"
											CellChart.Body.Text = HoldEntrys(IEntry).DisplayAlt
										Case Else
											CellChart.Body.Text = " "
									End Select
									ClusterChart.Cells.Add(CellChart)
								Next
								ModRtz.ClusterDraw(g, ClusterChart)
								Y += ClusterChart.TotalHeightBody
							Next
						End If
						' X moves on by one group width plus the gutter even when a group was not
						' started.
						X += XEntrysMax + XGutter
					Next
			End Select

			' On every repeat, org codes 1 and 2 also print the instruction verbiage for pages 2
			' and 3 after the chart.
			Select Case ModInfo.Orgcodex
				Case 1, 2
					For iPage As Integer = 2 To 3
						Dim PageVerb As List(Of Rsc.StructVerbiage) = VerbiageGetFromCsv(InResourceParams.Division, "", PackageResources(PackageCount).ToString, "Instructions", iPage, InResourceParams.PaperSize, Scale, InResourceParams.ColorFlag)
						If PageVerb.Count > 0 Then
							Dim PageLines As New List(Of String)
							PageLines.AddRange(VerbiagesPrint(g, Scale, PageVerb, LayoutOffsetX, DocSize.Width, 0))
							PrintLines(g, PageLines.ToArray)
						End If
					Next
			End Select

		Next

		Return Done
	End Function

	''' <summary>
	''' Sets IMax to the largest Sectionx among the image verbiage entries, which is the last memory
	''' page number; IMax stays 0 when there are none.
	''' </summary>
	Private Sub AuxPageMemories_Init()
		IMax = 0
		Dim Instructions As List(Of Rsc.StructVerbiage) = VerbiageGetFromCsv(InResourceParams.Division, "", Rsc.EnumResource.AuxPageMemories.ToString, Rsc.EnumSubTag.Image.ToString, 0, InResourceParams.PaperSize, 0, InResourceParams.ColorFlag)
		If Instructions.Count > 0 Then
			For Each VerbiageStruct As Rsc.StructVerbiage In Instructions
				If VerbiageStruct.Sectionx > IMax Then IMax = VerbiageStruct.Sectionx
			Next
		End If
	End Sub

	Private Sub AuxPageMemories_PrintPage(ByVal e As System.Drawing.Printing.PrintPageEventArgs)
		Dim DocSize As Size = New Size(LayoutMarginBounds.Width, CInt(LayoutMarginBounds.Height - ModCommon.TopOfPageY))
		Dim Scale As Single = CalcScale(InResourceParams.PaperSize)

		PrintGutterLeft = CalcGutter(PageCount)

		' When ResourcePageCount is 1 and the sheet number is even, an empty page is emitted
		' first. ResourcePageCount is stepped back by one, and another page is requested.
		If ResourcePageCount = 1 And ModCommon.IsEven(PageCount) Then
			ResourcePageCount -= 1
			e.HasMorePages = True
		Else
			Dim Instructions As List(Of Rsc.StructVerbiage) = VerbiageGetFromCsv(InResourceParams.Division, "", Rsc.EnumResource.AuxPageMemories.ToString, String.Empty, ResourcePageCount, InResourceParams.PaperSize, Scale, InResourceParams.ColorFlag)
			' The same instructions are printed once per layout tile. Each tile gets its X and Y
			' offsets as a fraction of the page bounds, and PrintY is reset to the tile's top.
			For iRow As Integer = 0 To LayoutRowMax - 1
				' With LayoutRowMax 2 and a page height of 1100, rows start at 0 and 550.
				LayoutOffsetY = CInt((iRow * PdocLocal.DefaultPageSettings.Bounds.Height) / LayoutRowMax)
				For iCol As Integer = 0 To LayoutColMax - 1
					LayoutOffsetX = CInt((iCol * PdocLocal.DefaultPageSettings.Bounds.Width) / LayoutColMax)
					PrintY = LayoutOffsetY
					If Instructions.Count > 0 Then
						For Each VerbiageStruct As Rsc.StructVerbiage In Instructions
							If VerbiageStruct.SubTag = "Image" Then
								VerbiageImagePrint(e.Graphics, DocSize, Scale, VerbiageStruct, True)
							Else
								Dim StructVerbiageColl As New List(Of Rsc.StructVerbiage)
								StructVerbiageColl.Add(VerbiageStruct)
								Dim InstructionPrint As List(Of String) = VerbiagesPrint(e.Graphics, Scale, StructVerbiageColl, LayoutOffsetX, DocSize.Width, 0)
								PrintLines(e.Graphics, InstructionPrint.ToArray)
							End If
						Next
					End If
				Next
			Next
			' More pages are requested only while the current resource page is below the highest
			' section found by AuxPageMemories_Init.
			e.HasMorePages = ResourcePageCount < IMax
		End If

	End Sub

	''' <summary>
	''' Resets the shared blank settings for a new resource. The Georg program builds its own
	''' ranges; NorvoVex works on the single given range.
	''' </summary>
	Private Sub Blanks_Init(ByVal Resource As Rsc.EnumResource, ByVal Range As ModSt.StructRange, ByVal TempConfig As Rsc.EnumBlanksConfig)
		BlanksConfig = TempConfig
		BlanksMax = Blanks_ConfigMax(BlanksConfig)
		BlanksAssigned = 0
		Select Case ModCommon.ProgInfo.Id
			Case ModCommon.EnumProgId.Georg
				BlanksRange = Blanks_RangeInit()
				' Two page slots are reserved per range, less one; 3 ranges give IMax = 5.
				IMax = BlanksRange.Length * 2 - 1
			Case ModCommon.EnumProgId.NorvoVex
				ReDim BlanksRange(0)
				BlanksRange(0) = Range
				' Blanks are filled only when Blanks_Pop returns some. The resource-specific
				' process then places them and updates BlanksAssigned.
				Blanks = Blanks_Pop(Resource, Range)
				If Blanks IsNot Nothing Then
					Select Case Resource
						Case Rsc.EnumResource.BubbleTest
							BubbleTest_Process(Range)
						Case Rsc.EnumResource.Crosswords
							Crosswords_Process(Range, True)
						Case Rsc.EnumResource.WordSearch
							WordSearch_Process(Range, True)
					End Select
					' Select Case True runs the first branch whose condition holds. When no blanks
					' were assigned, IMax is left unchanged here.
					Select Case True
						Case BlanksAssigned = 0
						Case Not (BlanksConfig = Rsc.EnumBlanksConfig.AllThatFit) And Not (BlanksAssigned = BlanksMax)
							' When the config is not AllThatFit and fewer or more blanks were
							' placed than BlanksMax, the user decides. Choosing No sets
							' ResourceInvalidMessage to an empty string and leaves IMax unchanged,
							' and Yes sets IMax to 1.
							If MessageBox.Show("Questions found: " & Blanks.Length.ToString & vbLf & "Answers fit: " & BlanksAssigned.ToString & vbLf & vbLf & "Continue?", ModCommon.ProgTitle(), MessageBoxButtons.YesNo, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button2) = DialogResult.No Then
								ResourceInvalidMessage = ""
							Else
								IMax = 1
							End If
						Case Else
							IMax = 1
					End Select
				End If
		End Select
	End Sub

	''' <summary>
	''' Builds blanks for the verses in Refxs from entries chosen by the filter list ids, keyword
	''' list ids and word-pattern filters in InResourceParams. It returns Nothing when Refxs is
	''' Nothing or no blank is built.
	''' </summary>
	Private Function Blanks_FromText(ByVal Resource As Rsc.EnumResource, ByVal Range As ModSt.StructRange, ByVal Refxs() As Integer) As ModTest.StructBlanks()
		Dim Category As ModQues.EnumQuesCategoryBBX
		Dim BlanksCount As Integer
		Dim BlanksOut() As ModTest.StructBlanks = Nothing
		If Refxs IsNot Nothing Then
			' Order is rearranged by sorting it against the keys from IntegerRandom. The verses
			' are then visited through Order instead of in Refxs order.
			Dim Order() As Integer = ModCommon.IntegerInit(Refxs.GetUpperBound(0), -99)
			Array.Sort(ModCommon.IntegerRandom(Refxs.GetUpperBound(0)), Order)
			Dim Entrys() As ModSt.StructEntry = Nothing
			If InResourceParams.FilterListids IsNot Nothing AndAlso InResourceParams.FilterListids.Count > 0 Then Entrys = ModSt.ManlistDbread(Range, InResourceParams.FilterListids.ToArray, ModCommon.EnumSortOrder.Chrono, 0, 0, 0, "", False, False, False, False, False)
			Dim KeywordListids As List(Of ModSt.EnumListid) = ModSt.ListidFilterKeywords(InResourceParams.FilterListids)
			If KeywordListids.Count > 0 Then
				For Each Listid As ModSt.EnumListid In KeywordListids
					Dim KeywordEntrys() As ModSt.StructEntry = ModSt.KeywordDbread(Range, Listid, 0, 0, False, ModCommon.EnumSortOrder.Chrono)
					If KeywordEntrys IsNot Nothing Then
						' The ArrayMax result serves as both the copy start index and the base of
						' the new upper bound, so the keyword entries are appended right after it.
						Dim EntryMax As Integer = ModCommon.ArrayMax(Entrys)
						ReDim Preserve Entrys(EntryMax + KeywordEntrys.Length - 1)
						KeywordEntrys.CopyTo(Entrys, EntryMax)
					End If
				Next
			End If
			If InResourceParams.FilterEntrys IsNot Nothing AndAlso InResourceParams.FilterEntrys.Count > 0 Then
				For Each FilterEntry As ModSt.StructEntry In InResourceParams.FilterEntrys
					Dim Pattern As String
					Dim Concords() As ModSt.StructConcord
					' The list ids WordsStartWith, WordsEndWith and WordsContain select words
					' that begin with, end with or contain the text.
					Select Case FilterEntry.Value
						' A filter value other than these three list ids keeps the Category of the
						' previous filter entry, or its default on the first one.
						Case ModSt.EnumListid.WordsStartWith
							Category = ModQues.EnumQuesCategoryBBX.BeginWith
						Case ModSt.EnumListid.WordsEndWith
							Category = ModQues.EnumQuesCategoryBBX.EndWith
						Case ModSt.EnumListid.WordsContain
							Category = ModQues.EnumQuesCategoryBBX.Contain
					End Select
					Pattern = ModQues.QuesSqlWordgamePattern(Category, FilterEntry.Text)
					Concords = ModSt.ConcordDbread(Range, ModSt.EnumSearchBy.WordxPattern, 0, Pattern, False)
					If Concords IsNot Nothing Then
						Dim ConcordCount As Integer = 0
						Dim ConcordEntrys() As ModSt.StructEntry = Nothing
						For Each Concord As ModSt.StructConcord In Concords
							' Common words are dropped; each kept match becomes an entry with the
							' word as its text and its single concordance location.
							If Not ModCommon.IsCommonWord(ModSt.TextData.Wordxs(Concord.WordxKey).Word) Then
								Dim Entry As New ModSt.StructEntry
								Entry.Text = ModSt.TextData.Wordxs(Concord.WordxKey).Word
								Entry.Locations = New ModSt.StructLocation(0) {}
								Entry.Locations(0) = Concord.Location
								ReDim Preserve ConcordEntrys(ConcordCount)
								ConcordEntrys(ConcordCount) = Entry
								ConcordCount += 1
							End If
						Next
						If ConcordCount > 0 Then
							Dim EntryMax As Integer = ModCommon.ArrayMax(Entrys)
							ReDim Preserve Entrys(EntryMax + ConcordEntrys.Length - 1)
							ConcordEntrys.CopyTo(Entrys, EntryMax)
						End If
					End If
				Next
			End If
			If Entrys IsNot Nothing Then
				Dim UsedQuestions As List(Of String)
				For iEntry As Integer = 0 To Entrys.Length - 1
					' Each entry gets a random key and the array is sorted by it, which shuffles
					' the order of the candidate entries.
					Entrys(iEntry).Random = ModCommon.RandomGet(0, -1)
				Next
				Array.Sort(Entrys, New ModSt.IComparerSortEntry(ModCommon.EnumSortOrder.Random))
				UsedQuestions = New List(Of String)
				For iRefx As Integer = 0 To Refxs.GetUpperBound(0)
					ModCommon.UpdateProgress(True, iRefx, Refxs.Length, "")
					' Keeps only the entries located in the current verse; a verse with none is
					' skipped.
					Dim RefxEntrys() As ModSt.StructEntry = ModSt.EntryFilter(Entrys, Refxs(Order(iRefx)), -1, -1, "")
					If RefxEntrys IsNot Nothing Then
						Dim NewBlanks() As ModTest.StructBlanks = Nothing
						Select Case Resource
							' Crosswords and WordSearch build blanks word by word. All others build
							' them per verse and are given the blanks collected so far.
							Case EnumResource.Crosswords, EnumResource.WordSearch
								NewBlanks = Blanks_FromTextDoWord(ModSt.TextData.Verses(Refxs(Order(iRefx))).Text, Refxs(Order(iRefx)), RefxEntrys)
							Case Else
								NewBlanks = Blanks_FromTextDoVerse(ModSt.TextData.Verses(Refxs(Order(iRefx))).Text, Refxs(Order(iRefx)), RefxEntrys, BlanksOut)
						End Select
						If NewBlanks IsNot Nothing Then
							For Each Blank As ModTest.StructBlanks In NewBlanks
								Dim QuestionKey As String = String.Empty
								' Blanks are deduplicated on the joined text of all their
								' questions, each followed by a space. A blank whose questions
								' repeat an earlier one is dropped.
								For iQa As Integer = 0 To Blank.Qa.Length - 1
									QuestionKey &= Blank.Qa(iQa).Question & " "
								Next
								If UsedQuestions.IndexOf(QuestionKey) = -1 Then
									UsedQuestions.Add(QuestionKey)
									ReDim Preserve BlanksOut(BlanksCount)
									BlanksOut(BlanksCount) = Blank
									' Each kept blank gets a random Sort value, which the final
									' IComparerBlanks sort can use.
									BlanksOut(BlanksCount).Sort = ModCommon.RandomGet(0, -1)
									BlanksCount += 1
								End If
							Next
						End If
					End If
				Next
				' Clears the progress display once all verses are done.
				ModCommon.UpdateProgress(True, 0, 0, "")
			End If
			If BlanksOut IsNot Nothing Then Array.Sort(BlanksOut, New Rsc.IComparerBlanks())
		End If
		Return BlanksOut
	End Function
End Module
