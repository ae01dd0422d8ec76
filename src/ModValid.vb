''' <summary>
''' Declares a public module named ModValid that has no members.
''' </summary>
Public Module ModValid
End Module
