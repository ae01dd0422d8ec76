' Declares plain data records kept inside the Rsc module: units split into parts that hold square
' lists and rapid-fire text lines, verbiage entries carrying text, font, alignment, page, price
' and placement values, and two private records for word-game grid cells and word notes.
Partial Module Rsc
#Region "Structures"
	Public Structure StructUnit
		Public Blockx As Integer
		Public Id As Integer
		Public Memoryx As Integer
		Public MemoryRefx As Integer
		''' <summary>
		''' Parts is Nothing in a new StructUnit until assigned, and copying the structure copies
		''' only the list reference, so copies share one list.
		''' </summary>
		Public Parts As List(Of StructUnitPart)
		Public RefxLow As Integer
		Public RefxHigh As Integer
	End Structure

	Public Structure StructUnitPart
		Public Partx As Integer
		Public RefxLow As Integer
		Public RefxHigh As Integer
		''' <summary>
		''' Sqs and RapidFireLines likewise start as Nothing and are shared by reference between
		''' copies of a part.
		''' </summary>
		Public Sqs As List(Of ModSt.StructSq)
		Public RapidFireLines As List(Of String)
		Public RapidFireY As Single
		Public RapidFireHeight As Single
	End Structure

	Public Structure StructVerbiage
		Public Division As ModCommon.EnumDivision
		Public Package As String
		Public Tag As String
		Public SubTag As String
		Public Sectionx As Integer
		''' <summary>
		''' The brackets are needed because Option is a Visual Basic keyword.
		''' </summary>
		Public [Option] As String
		Public Fontname As String
		Public Fontx As ModSettings.EnumSettingsFonts
		Public FontSize As Single
		Public FontBold As Boolean
		Public FontItalic As Boolean
		Public PageTarget As Integer
		Public Price As Single
		Public Align As ModCommon.EnumAlign
		Public SkipLines As Single
		Public YstartVert As Single
		Public YstartHorz As Single
		Public Heading As String
		Public ResizeFactor As Single
		''' <summary>
		''' Tabxs and Texts are Nothing until assigned, and copies of the structure share the same
		''' arrays.
		''' </summary>
		Public Tabxs() As Integer
		Public Texts() As String
	End Structure

	Private Structure StructWordGameGrid
		Public Letter As String
		Public Compass As EnumCompass
		Public Clue As String
		Public Answer As String
		Public Cellx As Integer
	End Structure

	Private Structure StructWordNote
		Public Letter As String
		Public Notex As Integer
		Public Word As String
	End Structure
#End Region
End Module
