''' <summary>
''' Colour and font settings for printing and display, and the settings enums.
''' </summary>
Public Module ModSettings
    ''' <summary>
    ''' Indexes of SettingsColors. The "no colour" values are -1 and have no entry.
    ''' </summary>
    Public Enum EnumSettingsColors
        _NA = -1
        None = -1
        NotSet = -1
        Null = -1
        Used0 = 0           'normal text (also the rich text colour)
        Used1               'word used once
        Used2               'word used twice
        Used12              'leader guide bubble background
        Used22              'leader guide bubble border
        MainText
        TextHeadings
        TextVerse
        Black
        White
        Used3               'word used three times
        Red
        Blue
        LightGray
        BoxBackgroundGray
        BoxBorderGray
        BoxDividerGray
        GrayFlashcardsHeading
        ListAlternatePrimary
        UPCJR_Beginner
        UPCJR_Junior
        UPCSR_Intermediate
        UPCSR_Experienced
        LeaderGuideBorder
        LeaderGuideBackground   'heading background (index 24)
        FENVAVO_Animals
        FENVAVO_BodyParts
        FENVAVO_People
        FENVAVO_Places
        FENVAVO_KeyBlue
        FENVAVO_GrayDivider
        FENVAVO_OutOfRangeGray
        FENVAVO_FlashcardsBottomUnique
        FENVAVO_FlashcardsBottomSimilar
        FENVAVO_FlashcardsBottomRepeated
        FENVAVO_FlashcardsBottom3Times
    End Enum

    ''' <summary>
    ''' Indexes of SettingsFonts. Text is the standard font; Standard (0) also names the profile
    ''' row where callers pass it as the first index.
    ''' </summary>
    Public Enum EnumSettingsFonts
        Standard = 0
        Text = 0
        Arial
        ArialBlack
        ArialBlackSmall
        BookAntiqua
        Forms
        PrintBoxHeading
        Printed
        ReadTheWordBubble
        ReportHead
        ScriptureReference
        SelectAKey_TEXT
        Tahoma
        TimesNewRoman
        Wingdings
        Wingdings3
    End Enum

    ''' <summary>Fonts that hold a special letter.</summary>
    Public Enum EnumSettingsLetter
        Checkbox = EnumSettingsFonts.Wingdings
    End Enum

    ''' <summary>Which saved range a settings file holds.</summary>
    Public Enum EnumSettingsRangeFileType
        Main
    End Enum

    ''' <summary>Rows of SettingsColors; division colours are in the profile row.</summary>
    Public Enum EnumSettingsTypes
        Divisions
    End Enum

    Public Structure StructSettingsColor
        Public Name As String
        Public Color As Color
    End Structure

    Public Structure StructSettingsFont
        Public Name As String
        Public Font As Font
    End Structure

    ''' <summary>(Profile, EnumSettingsColors); profile 0.</summary>
    Public SettingsColors(,) As StructSettingsColor
    ''' <summary>(Profile, EnumSettingsFonts); profile 0.</summary>
    Public SettingsFonts(,) As StructSettingsFont
    ''' <summary>The user's colour and font settings: PathAppData\&lt;Orgcode&gt; Display.txt.</summary>
    Private SettingsDisplayFile As String

    ''' <summary>
    ''' Fills the colours and fonts with their defaults, then reads the user's saved ones.
    ''' </summary>
    Public Sub SettingsStart()
        ' In the order of EnumSettingsColors from 0
        Dim Colors() As String = {"Black", "ForestGreen", "Blue", "Lavender", "SlateBlue", "Black", "Navy", "Black", "Black", "White",
            "Red", "Red", "Blue", "LightGray", "Gainsboro", "Gray", "DarkGray", "Silver", "WhiteSmoke",
            "PaleGreen", "LightSkyBlue", "Khaki", "LightPink", "DarkSlateGray", "LightSteelBlue",
            "SaddleBrown", "Crimson", "Blue", "DarkGreen", "RoyalBlue", "Gray", "LightGray", "ForestGreen", "DarkOrange", "Blue", "Red"}
        ' In the order of EnumSettingsFonts from 0: family;size in points;FontStyle
        Dim Fonts() As String = {"Times New Roman;11;0", "Arial;10;0", "Arial Black;12;0", "Arial Black;8;0", "Book Antiqua;11;0",
            "Tahoma;8.25;0", "Arial;10;1", "Times New Roman;10;0", "Arial;9;0", "Arial;12;1", "Arial;8;1",
            "Times New Roman;10;0", "Tahoma;10;0", "Times New Roman;10;0", "Wingdings;10;0", "Wingdings 3;10;0"}
        ReDim SettingsColors(0, Colors.Length - 1)
        ReDim SettingsFonts(0, Fonts.Length - 1)
        For Index As Integer = 0 To Colors.Length - 1
            SettingsColors(0, Index).Name = CType(Index, EnumSettingsColors).ToString
            SettingsColors(0, Index).Color = ColorTranslator.FromHtml(Colors(Index))
        Next
        For Index As Integer = 0 To Fonts.Length - 1
            SettingsFonts(0, Index).Name = If(Index = 0, "Standard", CType(Index, EnumSettingsFonts).ToString)
            SettingsFonts(0, Index).Font = FontFromSetting(Fonts(Index))
        Next

        SettingsDisplayFile = PathAppData & "\" & ModInfo.Orgcode & " Display.txt"
        Dim Display(,) As StructSetting = SettingsDisplay()
        SettingsRead(0, SettingsDisplayFile, Display)
        For Index As Integer = 0 To SettingsColors.GetUpperBound(1)
            SettingsColors(0, Index).Color = ColorTranslator.FromHtml(Display(0, Index).Value)
        Next
        For Index As Integer = 0 To SettingsFonts.GetUpperBound(1)
            SettingsFonts(0, Index).Font = FontFromSetting(Display(0, SettingsColors.GetLength(1) + Index).Value)
        Next
    End Sub

    ''' <summary>Saves the colours and fonts of profile 0 to the user's settings file.</summary>
    Public Sub SettingsDisplaySave()
        SettingsSave(0, SettingsDisplayFile, SettingsDisplay())
    End Sub

    ''' <summary>The colours ("Color.Name" = HTML colour) and fonts ("Font.Name" = family;size;style) as a settings group.</summary>
    Private Function SettingsDisplay() As StructSetting(,)
        Dim Colors As Integer = SettingsColors.GetLength(1)
        Dim Display(0, Colors + SettingsFonts.GetLength(1) - 1) As StructSetting
        For Index As Integer = 0 To Colors - 1
            Display(0, Index).Name = "Color." & SettingsColors(0, Index).Name
            Display(0, Index).Value = ColorTranslator.ToHtml(SettingsColors(0, Index).Color)
        Next
        For Index As Integer = 0 To SettingsFonts.GetUpperBound(1)
            With SettingsFonts(0, Index).Font
                Display(0, Colors + Index).Name = "Font." & SettingsFonts(0, Index).Name
                Display(0, Colors + Index).Value = If(.OriginalFontName, .Name) & ";" & .SizeInPoints.ToString(Globalization.CultureInfo.InvariantCulture) & ";" & CInt(.Style).ToString
            End With
        Next
        Return Display
    End Function

    Private Function FontFromSetting(Value As String) As Font
        Dim Parts() As String = Value.Split(";"c)
        Return New Font(Parts(0), Single.Parse(Parts(1), Globalization.CultureInfo.InvariantCulture), CType(CInt(Parts(2)), FontStyle))
    End Function
End Module
