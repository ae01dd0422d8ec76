''' <summary>
''' An empty public module with no fields, types or methods declared.
''' </summary>
Public Module ModSpellCheck
End Module
