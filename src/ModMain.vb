''' <summary>
''' The user's local settings group.
''' </summary>
Public Module ModMain
    ''' <summary>
    ''' (0,0) check the version by ftp on start, (0,1) unique answers (Crosswords, WordSearch,
    ''' BubbleTest), (0,2) large blanks (Fitb).
    ''' </summary>
    Public SettingsLocal(,) As StructSetting
    Public SettingsLocalFile As String

    Public Sub SettingsLocalInit()
        ReDim SettingsLocal(0, 2)
        SettingsLocal(0, 0).Name = "VersionCheckOnStart" : SettingsLocal(0, 0).Bool = True
        SettingsLocal(0, 1).Name = "UniqueAnswers" : SettingsLocal(0, 1).Bool = False
        SettingsLocal(0, 2).Name = "LargeBlanks" : SettingsLocal(0, 2).Bool = False
        SettingsLocalFile = PathAppData & "\" & ModInfo.Orgcode & " Local.txt"
    End Sub
End Module
