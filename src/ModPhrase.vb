''' <summary>Phrases built from the organization's wording.</summary>
Public Module ModPhrase

    ''' <summary>Heading for memory verses, e.g. "Memory Verses".</summary>
    Public Function VerbiageForMemoryVerse() As String
        Return OrgcodexVerbiage(EnumVerbiage.MemoryVerse) & "s"
    End Function

End Module
