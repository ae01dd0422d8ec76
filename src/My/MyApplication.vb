' Application startup: sets the program id and its org code list, runs the common start, then
' initialises and reads the exception, question and local settings before settings start. It then
' shows the splash, checks the user, runs org-code-dependent database and question steps, starts
' text handling, closes the splash and shows the ad. Unhandled exceptions go to ExceptionHandler
' and end the program.
Imports NorvoVex.ModCommon
Imports NorvoVex.ModSettingsFile
Imports NetSpell.SpellChecker
Imports DevComponents.DotNetBar
Imports NorvoVex.ModSettings
Namespace My
Partial Friend Class MyApplication
    Private Sub MyapplicationStartup(ByVal sender As Object, ByVal e As Microsoft.VisualBasic.ApplicationServices.StartupEventArgs) Handles Me.Startup
        '5/5/2023, 11/12/2023, 4/5/2024, 1/15/2025, 1/2/2026
        '//Set up the global variables that should be set up before progrm code starts running
        ProgInfo.Id = EnumProgId.NorvoVex
        '2/3/2026
        ProgInfo.Orgcodes = "/BBT/BBB/AG/PH/UPCJR/UPCSR/AACS/MACSA/OVBQ/FM/BQF/CMA/NAZ/"
        '2/15/2024
        CommonStart(False, 0, "", "", "")
        'Set up settings for program and show settings file if necessary
        ModException.SettingsExceptionInit()
        ' Each settings group is initialised just before its file is read, and all three are read
        ' before SettingsStart, so keep each init/read pair in this order.
        SettingsRead(0, ModException.SettingsExceptionFile, ModException.SettingsException)
        ModQues.SettingsQuesInit()
        SettingsRead(0, ModQues.SettingsQuesFile, ModQues.SettingsQues)
        ModMain.SettingsLocalInit()
        SettingsRead(0, ModMain.SettingsLocalFile, ModMain.SettingsLocal)
        ModSettings.SettingsStart()

        '12/16/2023
        ModSplash.SplashShow()

        '2/24/2025
        ModUser.UserCheck(My.Forms.FrmUser, False)

        ' These values are cleared and passed to the SQLite check only for the BBB and BBT org
        ' codes.
        Dim SqlControl As ModSql.StructSqlControl
        Dim SqlMsg As String
        Dim SqlInfo As String

        Select Case ModInfo.Orgcodex
            Case EnumOrgcodex.BBB, EnumOrgcodex.BBT
                SqlControl = Nothing
                SqlMsg = ""
                SqlInfo = ""
                ModSql.SQLiteDbControlCheck(ModSt.FileDriver("", False), "", PathProgFiles & "\" & FileWithOrgcode("Sq") & ExtWithDot(EnumExt.datadb), False, True, True, SqlControl, SqlMsg, SqlInfo)
        End Select

        'this relies on color settings, so do it after settings are read
        ModSt.TextStart()

        ' Only the BBB, BBT, BQF and PH org codes run QuesStart; any other org code skips it.
        Select Case ModInfo.Orgcodex
            Case EnumOrgcodex.BBB, EnumOrgcodex.BBT, EnumOrgcodex.BQF, EnumOrgcodex.PH
                QuesStart()
        End Select

        SplashClose()

        '11/2/2023
        AdShow()

    End Sub

    Private Sub MyApplication_UnhandledException(ByVal sender As Object, ByVal e As Microsoft.VisualBasic.ApplicationServices.UnhandledExceptionEventArgs) Handles Me.UnhandledException
        '2/28/2024
        ExceptionHandler(e.Exception)
        ' Setting ExitApplication to True makes the program close after the handler instead of
        ' continuing.
        e.ExitApplication = True
    End Sub


End Class
End Namespace
