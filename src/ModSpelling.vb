Imports NetSpell.SpellChecker

''' <summary>
''' Holds a shared NetSpell checker and its dictionaries. SpellingInit must run before the other
''' functions use them.
''' </summary>
Public Module ModSpelling

    Public NetSpellSpelling As Spelling
    Public NetSpellWordDictionary As NetSpell.SpellChecker.Dictionary.WordDictionary

    Public Sub SpellingInit()

        NetSpellWordDictionary = New NetSpell.SpellChecker.Dictionary.WordDictionary
        NetSpellWordDictionary.DictionaryFolder = PathProgFilesCommonInstallFiles
        NetSpellWordDictionary.DictionaryFile = "en-US.dic"
        ' Words added later go to a per-org user dictionary file in the app data folder.
        NetSpellWordDictionary.UserFile = PathAppData + "\" + FileWithOrgcode("User") + ".dic"

        NetSpellSpelling = New NetSpell.SpellChecker.Spelling
        NetSpellSpelling.Dictionary = NetSpellWordDictionary

    End Sub

    ''' <summary>
    ''' Splits the word on hyphens and adds, in proper case, each part the checker rejects. It
    ''' returns True if any part was added, and False for empty input.
    ''' </summary>
    Public Function SpellingAdd(Word As String) As Boolean
        If Word = "" Then Exit Function
        Dim Added As Boolean
        For Each Wordx In Word.Trim.Split("-")
            Wordx = StringCase(Wordx, EnumCase.Proper)
            If Not NetSpellSpelling.TestWord(Wordx) Then
                NetSpellWordDictionary.Add(Wordx)
                Added = True
            End If
        Next
        Return Added
    End Function

    ''' <summary>
    ''' Parses the text and returns one message per flagged word, with " in " and the suffix
    ''' appended when a suffix is given. The parse entry at index 0 is skipped, and positive numbers
    ''' are never flagged.
    ''' </summary>
    Public Function SpellingCheck(Tag As String, Arg As String, Suffix As String) As List(Of String)
        Dim SpellingCheckS As New List(Of String)
        If Arg <> "" Then
            If Suffix <> "" Then
                Suffix = " in " + Suffix
            End If
            Dim Parses() As StructParse = ParseGeneric(Arg, 0, False, "")
            For Ptr = 1 To Parses.GetUpperBound(0)
                If IsNumeric(Parses(Ptr).Word) And Val(Parses(Ptr).Word) > 0 Then Continue For
                If SpellingCheckWord(Parses(Ptr).Word) Then
                    SpellingCheckS.Add("Misspelling in " + Tag + ": " + Parses(Ptr).Word + Suffix)
                End If
            Next
        End If
        Return SpellingCheckS
    End Function

    ''' <summary>
    ''' A word known to WordWordx, either whole or as a hyphen part, counts as correct. Other parts
    ''' are tested in proper case. When a part fails and the argument contains an apostrophe, the
    ''' text returned by Truncate is checked recursively instead.
    ''' </summary>
    Public Function SpellingCheckWord(Arg As String) As Boolean
        Dim Misspelled As Boolean
        If Arg <> "" Then
            Dim Wordx As Integer = WordWordx(Arg.ToUpper)
            If Wordx = 0 Then
                For Each Word In Arg.Trim.Split("-")
                    Wordx = WordWordx(Word.ToUpper)
                    If Wordx = 0 Then
                        Word = StringCase(Word, EnumCase.Proper)
                        Try
                            If Not NetSpellSpelling.TestWord(Word) Then
                                If Arg.Contains("'") Then
                                    Dim Word1 As String = Truncate(Arg, "'", "")
                                    Misspelled = SpellingCheckWord(Word1)
                                Else
                                    Misspelled = True
                                End If
                            End If
                        Catch ex As Exception
                            Misspelled = True
                        End Try
                    End If
                Next
            End If
        End If
        Return Misspelled
    End Function

End Module
