''' <summary>
''' Settings groups: a 2-D array (Profile, Index) of Name/Value pairs kept in a plain text file
''' of "Name=Value" lines.
''' </summary>
Public Module ModSettingsFile
    Public Structure StructSetting
        Public Name As String
        Public Value As String

        ''' <summary>The value as "True"/"False".</summary>
        Public Property Bool As Boolean
            Get
                Return String.Equals(Value, "True", StringComparison.OrdinalIgnoreCase)
            End Get
            Set(NewValue As Boolean)
                Value = NewValue.ToString
            End Set
        End Property

        ''' <summary>The value as a whole number; 0 when it is not one.</summary>
        Public Property Int As Integer
            Get
                Dim Result As Integer
                Integer.TryParse(Value, Result)
                Return Result
            End Get
            Set(NewValue As Integer)
                Value = NewValue.ToString
            End Set
        End Property
    End Structure

    ''' <summary>
    ''' Sets the values of the profile's settings from the file's lines with the same names. A
    ''' missing file, unknown names and lines without "=" leave the values (defaults) as they are.
    ''' </summary>
    Public Sub SettingsRead(Profile As Integer, File As String, ByRef Settings(,) As StructSetting)
        If Not IO.File.Exists(File) Then Return
        For Each Line As String In IO.File.ReadAllLines(File)
            Dim Eq As Integer = Line.IndexOf("="c)
            If Eq < 1 Then Continue For
            Dim Name As String = Line.Substring(0, Eq)
            For Index As Integer = 0 To Settings.GetUpperBound(1)
                If Settings(Profile, Index).Name = Name Then
                    Settings(Profile, Index).Value = Line.Substring(Eq + 1)
                    Exit For
                End If
            Next
        Next
    End Sub

    ''' <summary>Writes the profile's settings to the file, one "Name=Value" line each.</summary>
    Public Sub SettingsSave(Profile As Integer, File As String, Settings(,) As StructSetting)
        Dim Lines As New List(Of String)
        For Index As Integer = 0 To Settings.GetUpperBound(1)
            Lines.Add(Settings(Profile, Index).Name & "=" & Settings(Profile, Index).Value)
        Next
        IO.File.WriteAllLines(File, Lines)
    End Sub
End Module
