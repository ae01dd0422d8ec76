''' <summary>
''' The user running the program and the check of the user's validation code. An unvalidated
''' user runs in demo mode.
''' </summary>
Public Module ModUser
    Public Enum EnumUserIs
        Belvabex
        Talsalio
    End Enum

    Public Structure StructUser
        Public Name As String
        Public ValCode As String
        Public Validated As Boolean
    End Structure

    Public UserCurrent As StructUser
    ''' <summary>(0,0) user name, (0,1) validation code; saved in PathAppData\User.txt.</summary>
    Private SettingsUser(,) As StructSetting

    ''' <summary>
    ''' Reads the saved user and validates the code. When not validated and Prompt is True, the
    ''' user is asked for a code.
    ''' </summary>
    Public Sub UserCheck(Frm As FrmUser, Prompt As Boolean)
        ReDim SettingsUser(0, 1)
        SettingsUser(0, 0).Name = "Name" : SettingsUser(0, 0).Value = ""
        SettingsUser(0, 1).Name = "ValCode" : SettingsUser(0, 1).Value = ""
        SettingsRead(0, PathAppData & "\User.txt", SettingsUser)
        UserValidate(SettingsUser(0, 0).Value, SettingsUser(0, 1).Value)
        If Prompt AndAlso Not UserCurrent.Validated Then UserCodeChange(Frm)
    End Sub

    ''' <summary>Shows the user's name and code for entering a new one.</summary>
    Public Sub UserCodeChange(Frm As FrmUser)
        Frm.ShowDialog()
        Frm.Dispose()
    End Sub

    ''' <summary>
    ''' Makes Name/ValCode the current user, validates them with the validation server, saves them
    ''' and sets DemoMode when not validated.
    ''' </summary>
    Public Function UserValidate(Name As String, ValCode As String) As Boolean
        UserCurrent.Name = Name.Trim
        UserCurrent.ValCode = ValCode.Trim
        UserCurrent.Validated = ValidationServer.Validate(UserCurrent.Name, UserCurrent.ValCode)
        DemoMode = Not UserCurrent.Validated
        If UserCurrent.Name <> SettingsUser(0, 0).Value OrElse UserCurrent.ValCode <> SettingsUser(0, 1).Value Then
            SettingsUser(0, 0).Value = UserCurrent.Name
            SettingsUser(0, 1).Value = UserCurrent.ValCode
            SettingsSave(0, PathAppData & "\User.txt", SettingsUser)
        End If
        Return UserCurrent.Validated
    End Function

    ''' <summary>True when the running, validated user is the one named.</summary>
    Public Function UserIsWho(Who As EnumUserIs) As Boolean
        Return UserCurrent.Validated AndAlso String.Equals(UserCurrent.Name, Who.ToString, StringComparison.OrdinalIgnoreCase)
    End Function
End Module
