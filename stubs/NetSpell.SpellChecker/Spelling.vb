' Small stand-in for the NetSpell.SpellChecker library, written for NorvoVex from the program's
' call sites: only the members the program calls. The dictionary is a plain word list (one word a
' line) plus the user's own word list; words are looked up without regard to case.
Imports System.IO

Namespace NetSpell.SpellChecker

    Public Class Spelling
        Public Property Dictionary As Dictionary.WordDictionary

        ''' <summary>True when the word is in the dictionary or the user file.</summary>
        Public Function TestWord(Word As String) As Boolean
            Return Dictionary.Contains(Word)
        End Function
    End Class

End Namespace

Namespace NetSpell.SpellChecker.Dictionary

    Public Class WordDictionary
        Public Property DictionaryFolder As String
        Public Property DictionaryFile As String
        Public Property UserFile As String
        Private Words As HashSet(Of String)

        ''' <summary>Reads the word list (DictionaryFolder\DictionaryFile) and the user file, when present.</summary>
        Public Sub Initialize()
            Words = New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
            For Each FileName In {Path.Combine(DictionaryFolder, DictionaryFile), UserFile}
                If File.Exists(FileName) Then
                    For Each Line In File.ReadAllLines(FileName)
                        If Line.Trim <> "" Then Words.Add(Line.Trim)
                    Next
                End If
            Next
        End Sub

        Friend Function Contains(Word As String) As Boolean
            If Words Is Nothing Then Initialize()
            Return Words.Contains(Word.Trim)
        End Function

        ''' <summary>Adds the word and appends it to the user file.</summary>
        Public Sub Add(Word As String)
            If Words Is Nothing Then Initialize()
            Words.Add(Word.Trim)
            File.AppendAllText(UserFile, Word.Trim & Environment.NewLine)
        End Sub
    End Class

End Namespace
