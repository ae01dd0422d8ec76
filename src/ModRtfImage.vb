''' <summary>
''' A public module that declares no members, so it holds no state and runs no code.
''' </summary>
Public Module ModRtfImage
End Module
