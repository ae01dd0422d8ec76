''' <summary>
''' An empty public module that declares no fields, types or methods.
''' </summary>
Public Module ModShare
End Module
