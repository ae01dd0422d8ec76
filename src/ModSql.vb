Imports System.Data.SQLite

''' <summary>
''' SQLite databases (System.Data.SQLite). The study-question database of BBB and BBT is
''' PathProgFiles\FileWithOrgcode("Sq").datadb (e.g. "2026 BBT\SqBBT.datadb"), with the tables
'''   Sq(SqKey INTEGER PRIMARY KEY, Refx INTEGER, Question TEXT, Answer TEXT): one row a study
'''     question; Refx is the verse (index of ModSt.TextData.Verses); each part of the answer starts
'''     with "=".
'''   Control(Driver TEXT, Season TEXT, Orgcode TEXT, Version INTEGER, Password TEXT): one row
'''     saying what the database is for. A database whose Control.Password is not empty asks for it
'''     before it is used (SQLiteConn). Databases without a Control table open as they are.
''' Read it with SQLiteConn, SQLiteDr and SqlGetValueInt/Str.
''' </summary>
Public Module ModSql

    Public Structure StructSqlControl
        Public Driver As String
        Public Season As String
        Public Orgcode As String
        Public Version As Integer
        Public Password As String
    End Structure

    ''' <summary>
    ''' Checks that the database File is there and is for this season (Season, "" for the current
    ''' one) and organization and, when both say one, for this Driver (CheckControl). Control gets
    ''' its Control row, Msg what is wrong ("" when nothing), Info what it is. Vacuum compacts it;
    ''' ShowMessage shows Msg.
    ''' </summary>
    Public Sub SQLiteDbControlCheck(Driver As String, Season As String, File As String, Vacuum As Boolean, CheckControl As Boolean, ShowMessage As Boolean,
                                    ByRef Control As StructSqlControl, ByRef Msg As String, ByRef Info As String)
        Dim Name As String = IO.Path.GetFileName(File.Replace("\", "/"))
        If Season = "" Then Season = ModInfo.SeasonAndSub
        Control = Nothing
        Msg = ""
        Info = ""
        If Not IO.File.Exists(File) Then
            Msg = "Database not found: " & File
        Else
            Using Cn As SQLiteConnection = SQLiteConn(File)
                If Cn Is Nothing Then
                    Msg = "Database not opened: " & Name
                Else
                    Control = SqlControlRead(Cn)
                    Info = Name & ": " & Control.Season & " " & Control.Orgcode & " " & Control.Driver & " version " & Control.Version
                    If CheckControl Then
                        If Control.Season <> Season OrElse Control.Orgcode <> ModInfo.Orgcode Then
                            Msg = Name & " is for " & Control.Season & " " & Control.Orgcode & ", not for " & Season & " " & ModInfo.Orgcode & "."
                        ElseIf Driver <> "" AndAlso Control.Driver <> "" AndAlso Not Driver.Equals(Control.Driver, StringComparison.OrdinalIgnoreCase) Then
                            Msg = Name & " is for the text " & Control.Driver & ", not for " & Driver & "."
                        End If
                    End If
                    If Vacuum Then SqlExecute(Cn, "VACUUM")
                End If
            End Using
        End If
        If ShowMessage AndAlso Msg <> "" Then MessageBox.Show(Msg, ProgTitle(), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
    End Sub

    ''' <summary>
    ''' Opens the database. One with a password asks for it (FrmDbPassword); a refused password
    ''' gives Nothing, and "remove password" clears it in the database.
    ''' </summary>
    Public Function SQLiteConn(File As String) As SQLiteConnection
        ' Native SQLite opens the path itself, so the program's "\" paths are made the system's.
        Dim Cn As New SQLiteConnection("Data Source=" & File.Replace("\"c, IO.Path.DirectorySeparatorChar) & ";FailIfMissing=True")
        Cn.Open()
        Dim RemovePassword As Boolean
        If Not DbPasswordCheck(File, SqlControlRead(Cn).Password, True, RemovePassword) Then
            Cn.Dispose()
            Return Nothing
        End If
        If RemovePassword Then SqlExecute(Cn, "UPDATE Control SET Password = ''")
        Return Cn
    End Function

    ''' <summary>Runs the query; RecordCount gets the number of rows it gives.</summary>
    Public Function SQLiteDr(Cn As SQLiteConnection, Sql As String, ByRef RecordCount As Integer) As SQLiteDataReader
        Using CountCmd As New SQLiteCommand("SELECT COUNT(*) FROM (" & Sql & ")", Cn)
            RecordCount = CInt(CountCmd.ExecuteScalar)
        End Using
        Return New SQLiteCommand(Sql, Cn).ExecuteReader
    End Function

    ''' <summary>The column's value; 0 when it is empty (NULL).</summary>
    Public Function SqlGetValueInt(Rdr As SQLiteDataReader, Column As String) As Integer
        Dim Value As Object = Rdr(Column)
        Return If(IsDBNull(Value), 0, CInt(Value))
    End Function

    ''' <summary>The column's value; "" when it is empty (NULL).</summary>
    Public Function SqlGetValueStr(Rdr As SQLiteDataReader, Column As String) As String
        Dim Value As Object = Rdr(Column)
        Return If(IsDBNull(Value), "", Value.ToString)
    End Function

    ''' <summary>
    ''' The SQL condition of a filter list: "column IN (…)" with the list's Tag as the column and the
    ''' Tags of its checked items as the values (the "Toggle All" row, Tag "-1", left out); "1=1"
    ''' when none is checked.
    ''' </summary>
    Public Function SqlLsv(Lsv As ListView) As String
        Dim Values() As Integer = QuesLsvToCategory(Lsv)
        Return If(Values.Length = 0, "1=1", CStr(Lsv.Tag) & " IN (" & String.Join(",", Values) & ")")
    End Function

    ''' <summary>The database's Control row; empty when it has none.</summary>
    Private Function SqlControlRead(Cn As SQLiteConnection) As StructSqlControl
        Dim Control As StructSqlControl = Nothing
        Control.Password = ""
        Dim Count As Integer
        SQLiteDr(Cn, "SELECT name FROM sqlite_master WHERE type = 'table' AND name = 'Control'", Count).Close()
        If Count = 0 Then Return Control
        Using Rdr As SQLiteDataReader = SQLiteDr(Cn, "SELECT * FROM Control LIMIT 1", Count)
            If Rdr.Read Then
                Control.Driver = SqlGetValueStr(Rdr, "Driver")
                Control.Season = SqlGetValueStr(Rdr, "Season")
                Control.Orgcode = SqlGetValueStr(Rdr, "Orgcode")
                Control.Version = SqlGetValueInt(Rdr, "Version")
                Control.Password = SqlGetValueStr(Rdr, "Password")
            End If
        End Using
        Return Control
    End Function

    Private Sub SqlExecute(Cn As SQLiteConnection, Sql As String)
        Using Cmd As New SQLiteCommand(Sql, Cn)
            Cmd.ExecuteNonQuery()
        End Using
    End Sub

End Module
