''' <summary>
''' Reports errors the program did not handle, and the settings group saying how.
''' </summary>
Public Module ModException
    ''' <summary>(0,0) show the full error details, (0,1) append errors to the log file.</summary>
    Public SettingsException(,) As StructSetting
    Public SettingsExceptionFile As String

    Public Sub SettingsExceptionInit()
        ReDim SettingsException(0, 1)
        SettingsException(0, 0).Name = "ShowDetails" : SettingsException(0, 0).Bool = False
        SettingsException(0, 1).Name = "LogErrors" : SettingsException(0, 1).Bool = True
        SettingsExceptionFile = PathAppData & "\" & ModInfo.Orgcode & " Exception.txt"
    End Sub

    ''' <summary>
    ''' Appends the error to "Exception.log" in PathAppData (when the setting says so) and shows it.
    ''' </summary>
    Public Sub ExceptionHandler(ex As Exception)
        ' An error can come before start-up has read the settings.
        If SettingsException Is Nothing Then SettingsExceptionInit()
        If SettingsException(0, 1).Bool Then
            IO.File.AppendAllText(PathAppData & "\Exception.log", Now.ToString("yyyy-MM-dd HH:mm:ss") & " " & ModInfo.Orgcode & vbCrLf & ex.ToString & vbCrLf & vbCrLf)
        End If
        MessageBox.Show(If(SettingsException(0, 0).Bool, ex.ToString, ex.Message), ProgTitle(), MessageBoxButtons.OK, MessageBoxIcon.Error)
    End Sub
End Module
