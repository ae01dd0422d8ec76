' Small stand-in for the Excel host (Microsoft.Office.Interop.Excel), written for NorvoVex from the
' program's call sites: only the members the program calls. No Excel and no COM: a workbook
' "Book.xlsx" is read from the CSV file beside it ("Book.csv", as Excel saves one sheet); without one
' it is a single empty sheet.
Imports System.IO
Imports Microsoft.VisualBasic.FileIO

Namespace Microsoft.Office.Interop.Excel

    Public Class Application
        Public ReadOnly Workbooks As New Workbooks

        ''' <summary>Closes every workbook still open.</summary>
        Public Sub Quit()
            For Each Book In Workbooks.Opened.ToArray
                Book.Close(False)
            Next
        End Sub
    End Class

    Public Class Workbooks
        Friend ReadOnly Opened As New List(Of _Workbook)

        ''' <summary>Opens the workbook read-only (nothing is ever written back).</summary>
        Public Function Open(Filename As String, Optional UpdateLinks As Object = Nothing, Optional [ReadOnly] As Object = Nothing) As Workbook
            Dim Book As New Workbook(Me)
            Dim Sheet As New Worksheet
            Dim CsvFile = Path.ChangeExtension(Filename, ".csv")
            If File.Exists(CsvFile) Then
                Using Parser As New TextFieldParser(CsvFile)
                    Parser.SetDelimiters(",")
                    Do Until Parser.EndOfData
                        Sheet.Rows.Add(Parser.ReadFields)
                    Loop
                End Using
            End If
            Book.Worksheets.Add(Sheet)
            Opened.Add(Book)
            Return Book
        End Function
    End Class

    Public Class _Workbook
        Public ReadOnly Worksheets As New List(Of Worksheet)
        Private ReadOnly Owner As Workbooks

        Friend Sub New(Owner As Workbooks)
            Me.Owner = Owner
        End Sub

        ''' <summary>Closes the workbook; it is never changed, so SaveChanges has nothing to save.</summary>
        Public Sub Close(SaveChanges As Boolean)
            Owner.Opened.Remove(Me)
        End Sub
    End Class

    Public Class Workbook
        Inherits _Workbook

        Friend Sub New(Owner As Workbooks)
            MyBase.New(Owner)
        End Sub
    End Class

    Public Class Worksheet
        Friend ReadOnly Rows As New List(Of String())

        ''' <summary>The cell at 1-based Row and Column.</summary>
        Public ReadOnly Property Cells(Row As Integer, Column As Integer) As Range
            Get
                Return New Range(Me, Row, Column)
            End Get
        End Property
    End Class

    Public Class Range
        Private ReadOnly Sheet As Worksheet, Row, Column As Integer

        Friend Sub New(Sheet As Worksheet, Row As Integer, Column As Integer)
            Me.Sheet = Sheet : Me.Row = Row : Me.Column = Column
        End Sub

        ''' <summary>The cell's text, or Nothing for an empty cell.</summary>
        Public ReadOnly Property Value As Object
            Get
                If Row < 1 OrElse Row > Sheet.Rows.Count Then Return Nothing
                Dim Fields = Sheet.Rows(Row - 1)
                If Column < 1 OrElse Column > Fields.Length OrElse Fields(Column - 1) = "" Then Return Nothing
                Return Fields(Column - 1)
            End Get
        End Property
    End Class

End Namespace
