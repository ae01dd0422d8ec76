Imports System.Net

''' <summary>
''' The FTP server of the question files ("/Question-Pro/&lt;SeasonAndSub&gt;/…") and the
''' announcements ("/announcements/…"). Its host, port, user and password are settings of the
''' questions group (SettingsQues); they point at this machine.
''' </summary>
Public Module ModFtp

    Public Enum EnumFtpConnectTo
        BrideRexCom
    End Enum

    Public Structure StructFtpConnectInfo
        ''' <summary>"ftp://host:port", the start of the server's addresses.</summary>
        Public Hostname As String
        Public User As String
        Public Password As String
    End Structure

    Public Function FtpConnectInfoGet(ConnectTo As EnumFtpConnectTo) As StructFtpConnectInfo
        Return New StructFtpConnectInfo With {
            .Hostname = "ftp://" & SettingsQues(0, 0).Value & ":" & SettingsQues(0, 1).Int,
            .User = SettingsQues(0, 2).Value,
            .Password = SettingsQues(0, 3).Value}
    End Function

    ''' <summary>The text of the server's file Path ("/folder/name"); "" when it cannot be read (said when ShowError).</summary>
    Public Function FtpRead(ConnectTo As EnumFtpConnectTo, Path As String, ShowError As Boolean) As String
        Try
            Using Response As WebResponse = FtpRequest(ConnectTo, Path, WebRequestMethods.Ftp.DownloadFile).GetResponse,
                  Reader As New IO.StreamReader(Response.GetResponseStream)
                Return Reader.ReadToEnd
            End Using
        Catch Ex As Exception When TypeOf Ex Is WebException OrElse TypeOf Ex Is IO.IOException
            If ShowError Then MessageBox.Show("Could not read " & Path & ":" & vbLf & Ex.Message, ProgTitle(), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Return ""
        End Try
    End Function

    ''' <summary>The names of the files in the server's Folder; none when it cannot be reached.</summary>
    Public Function FtpList(ConnectTo As EnumFtpConnectTo, Folder As String) As List(Of String)
        Dim Names As New List(Of String)
        Try
            Using Response As WebResponse = FtpRequest(ConnectTo, Folder & "/", WebRequestMethods.Ftp.ListDirectory).GetResponse,
                  Reader As New IO.StreamReader(Response.GetResponseStream)
                For Each Line As String In Reader.ReadToEnd.Split({vbCr, vbLf}, StringSplitOptions.RemoveEmptyEntries)
                    Names.Add(IO.Path.GetFileName(Line))
                Next
            End Using
        Catch Ex As Exception When TypeOf Ex Is WebException OrElse TypeOf Ex Is IO.IOException
        End Try
        Return Names
    End Function

    ''' <summary>Copies the server's file Path to LocalFile; False when it fails.</summary>
    Public Function FtpDownload(ConnectTo As EnumFtpConnectTo, Path As String, LocalFile As String) As Boolean
        Try
            Using Response As WebResponse = FtpRequest(ConnectTo, Path, WebRequestMethods.Ftp.DownloadFile).GetResponse,
                  Target As IO.FileStream = IO.File.Create(LocalFile)
                Response.GetResponseStream.CopyTo(Target)
            End Using
            Return True
        Catch Ex As Exception When TypeOf Ex Is WebException OrElse TypeOf Ex Is IO.IOException
            Return False
        End Try
    End Function

    ''' <summary>
    ''' At start (when Check, the local setting): says on the status bar when the server has newer
    ''' questions than those loaded. Nothing is said when the server cannot be reached.
    ''' </summary>
    Public Sub FtpVersionCheck(Check As Boolean)
        If Not Check OrElse QuesFileOfficial = "" Then Return
        Dim Version As Integer = QuesServerVersion()
        If Version > QuesQi.Version Then UpdateMessage(True, "Newer questions (version " & Version & ") are on the server: click the database label to download them.")
    End Sub

    Private Function FtpRequest(ConnectTo As EnumFtpConnectTo, Path As String, Method As String) As FtpWebRequest
        Dim Info As StructFtpConnectInfo = FtpConnectInfoGet(ConnectTo)
        Dim Request As FtpWebRequest = CType(WebRequest.Create(Info.Hostname & Path), FtpWebRequest)
        Request.Method = Method
        Request.Credentials = New NetworkCredential(Info.User, Info.Password)
        Request.Timeout = 10000
        Return Request
    End Function

End Module
