Imports Microsoft.Office.Interop

''' <summary>Reading workbooks through the Excel host.</summary>
Public Module ModExcel

    ''' <summary>The text of the cell (1-based Row, Column), trimmed; Nothing for an empty cell.</summary>
    Public Function ExcelImportCell(Sheet As Excel.Worksheet, Row As Integer, Column As Integer) As String
        Dim Value As Object = Sheet.Cells(Row, Column).Value
        Return If(Value Is Nothing, Nothing, Value.ToString.Trim)
    End Function

    ''' <summary>Lets go of a host object; a COM object of the real host is released at once.</summary>
    Public Sub ExcelReleaseObject(Obj As Object)
        If Obj IsNot Nothing AndAlso Runtime.InteropServices.Marshal.IsComObject(Obj) Then Runtime.InteropServices.Marshal.FinalReleaseComObject(Obj)
    End Sub

End Module
