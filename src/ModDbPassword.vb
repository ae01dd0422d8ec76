''' <summary>
''' Asks for a database password at most once per file per run, remembering accepted files and
''' showing FrmDbPassword only when needed.
''' </summary>
Public Module ModDbPassword
    ''' <summary>
    ''' Holds lowercased paths, so lookups ignore case.
    ''' </summary>
    Public DbPasswordsOk As New List(Of String)

    Public Function DbPasswordCheck(File As String, Password As String, ShowRemove As Boolean, ByRef RemovePassword As Boolean) As Boolean
        Dim ResultOk As Boolean

        ' An empty path returns False without prompting; RemovePassword is written only after an
        ' OK dialog.
        If File <> "" Then
            If DbPasswordsOk.IndexOf(File.ToLower) >= 0 Then
                ResultOk = True
            ElseIf Password = String.Empty Then
                ResultOk = True
            Else
                With FrmDbPassword
                    .PublicFile = File
                    .PublicPassword = Password
                    .PublicShowRemove = ShowRemove
                    If .ShowDialog() = DialogResult.OK Then
                        RemovePassword = .ChkRemove.Checked
                        DbPasswordsOk.Add(File.ToLower)
                        ResultOk = True
                    End If
                    .Dispose()
                End With
            End If
        End If

        Return ResultOk
    End Function
End Module
