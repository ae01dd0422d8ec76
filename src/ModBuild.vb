''' <summary>
''' An empty module, with no members.
''' </summary>
Public Module ModBuild
End Module
