Imports System.Text.RegularExpressions

''' <summary>
''' Downloads files of the server folder PublicRoute into PublicPathTo; the user checks which.
''' PublicPattern ("" for all) narrows the list, PublicUseVersions lists only the newest version of
''' each file ("Name v2.txt"), PublicGetQuestions loads the questions again after the download.
''' </summary>
Public Class FrmFtp
    Public PublicConnectTo As EnumFtpConnectTo
    Public PublicRoute As String = ""
    Public PublicPattern As String = ""
    Public PublicPathTo As String = ""
    Public PublicUseVersions As Boolean
    Public PublicGetQuestions As Boolean

    Private Sub FrmFtp_Load(sender As Object, e As EventArgs) Handles Me.Load
        LabRoute.Text = "Files in " & PublicRoute & ":"
        Dim Names As List(Of String) = FtpList(PublicConnectTo, PublicRoute)
        If PublicPattern <> "" Then Names = Names.FindAll(Function(Name) Name Like PublicPattern)
        If PublicUseVersions Then
            Dim Newest As New Dictionary(Of String, String)
            For Each Name As String In Names
                Dim Base As String = Regex.Replace(Name, " v\d+(\.[^.]*)$", "$1")
                If Not Newest.ContainsKey(Base) OrElse FileVersion(Name) > FileVersion(Newest(Base)) Then Newest(Base) = Name
            Next
            Names = Newest.Values.ToList
        End If
        For Each Name As String In Names
            ClbFiles.Items.Add(Name, True)
        Next
        LabStatus.Text = If(Names.Count = 0, "No files found, or the server cannot be reached.", "Check the files to download.")
        ButOk.Enabled = Names.Count > 0
    End Sub

    Private Sub ButOk_Click(sender As Object, e As EventArgs) Handles ButOk.Click
        IO.Directory.CreateDirectory(PublicPathTo)
        Dim Failed As New List(Of String)
        For Each Name As String In ClbFiles.CheckedItems
            If Not FtpDownload(PublicConnectTo, PublicRoute & "/" & Name, PublicPathTo & "\" & Name) Then Failed.Add(Name)
        Next
        If Failed.Count > 0 Then
            LabStatus.Text = "Not downloaded: " & String.Join(", ", Failed)
            Return
        End If
        If PublicGetQuestions Then QuesStart()
        DialogResult = DialogResult.OK
    End Sub

    ''' <summary>The version in a file name: 2 for "Name v2.txt", 0 for none.</summary>
    Private Function FileVersion(Name As String) As Integer
        Return CInt(Val(Regex.Match(Name, " v(\d+)(\.[^.]*)$").Groups(1).Value))
    End Function
End Class
