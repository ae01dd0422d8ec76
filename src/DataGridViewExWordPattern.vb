' Supplies a DataGridView with a fixed flat look, plus column and cell types for it. The grid's
' handlers expect column 0 to hold a Boolean and column 1 to be a
' DataGridViewExWordPatternTextBoxColumn. Clicking column 1 while it is read-only flips the
' Boolean in column 0 of the same row. Edits to column 2, while it is editable, are forced to
' upper case. The column types keep selected cells white with black text so selection does not
' show, and the cell type draws a fixed raised border of its own.
Imports System.ComponentModel
Imports System.Drawing

Public Class DataGridViewExWordPattern
    Inherits DataGridView
    Public Sub New()
        ' RowTemplate is replaced before Height is set, so every row added afterwards is cloned
        ' from it at 19 pixels high.
        Me.RowTemplate = New DataGridViewRow
        Me.RowTemplate.Height = 19

        Me.EnableHeadersVisualStyles = False
        Me.AutoSize = False
        Me.BorderStyle = BorderStyle.Fixed3D
        Me.GridColor = Color.White
        Me.BackgroundColor = Color.White
        Me.ColumnHeadersVisible = False
        Me.RowHeadersVisible = False
        Me.AllowUserToAddRows = False
        Me.AllowUserToDeleteRows = False
        Me.AllowUserToOrderColumns = False
        Me.AllowUserToResizeColumns = False
        Me.AllowUserToResizeRows = False
        ' EditOnEnter starts editing as soon as a cell gets focus, so an editable column 2 cell
        ' takes typing without a double click.
        Me.EditMode = DataGridViewEditMode.EditOnEnter

    End Sub

    ''' <summary>
    ''' Column 1 acts as a clickable label for column 0 only while column 1 is read-only. The
    ''' DirectCast throws InvalidCastException if column 1 is any other column type.
    ''' </summary>
    Private Sub NewCellContentClick(sender As Object, e As DataGridViewCellEventArgs) Handles Me.CellContentClick
        If e.ColumnIndex = 1 Then
            With DirectCast(MyBase.Columns(e.ColumnIndex), DataGridViewExWordPatternTextBoxColumn)
                If .ReadOnly Then
                    ' A Nothing cell value counts as False, so the first click on an empty cell
                    ' sets it True.
                    Dim CheckedX As Boolean
                    If MyBase.Rows(e.RowIndex).Cells(0).Value IsNot Nothing Then
                        CheckedX = CType(MyBase.Rows(e.RowIndex).Cells(0).Value, Boolean)
                    End If
                    MyBase.Rows(e.RowIndex).Cells(0).Value = Not CheckedX
                End If
            End With

        End If
    End Sub

    Private Sub NewCellValueChanged(sender As Object, e As DataGridViewCellEventArgs) _
        Handles MyBase.CellValueChanged
        ' Writing the upper-case value raises CellValueChanged again. On that second pass the text
        ' is already upper case, so the comparison is what ends the recursion: "abc" becomes
        ' "ABC", then nothing changes.
        If e.ColumnIndex = 2 And Not MyBase.Columns(e.ColumnIndex).ReadOnly Then
            If MyBase.Rows(e.RowIndex).Cells(e.ColumnIndex).Value <> UCase(MyBase.Rows(e.RowIndex).Cells(e.ColumnIndex).Value) Then
                MyBase.Rows(e.RowIndex).Cells(e.ColumnIndex).Value =
                    MyBase.Rows(e.RowIndex).Cells(e.ColumnIndex).Value.ToString.ToUpper
            End If
        End If
    End Sub
End Class

Public Class DataGridViewExWordPatternCellBorder
    Inherits DataGridViewTextBoxCell
    Public Sub New()
    End Sub

    ''' <summary>
    ''' Ignores the input style and the layout flags and always returns the placeholder. Its left
    ''' and right are set to double outset, its top to double inset and its bottom to single outset,
    ''' so every cell of this type looks raised.
    ''' </summary>
    Public Overrides Function AdjustCellBorderStyle(dataGridViewAdvancedBorderStyleInput As DataGridViewAdvancedBorderStyle, dataGridViewAdvancedBorderStylePlaceHolder As DataGridViewAdvancedBorderStyle, singleVerticalBorderAdded As Boolean, singleHorizontalBorderAdded As Boolean, firstVisibleColumn As Boolean, firstVisibleRow As Boolean) As DataGridViewAdvancedBorderStyle
        With dataGridViewAdvancedBorderStylePlaceHolder
            .Left = DataGridViewAdvancedCellBorderStyle.OutsetDouble
            .Top = DataGridViewAdvancedCellBorderStyle.InsetDouble
            .Right = DataGridViewAdvancedCellBorderStyle.OutsetDouble
            .Bottom = DataGridViewAdvancedCellBorderStyle.Outset
        End With
        Return dataGridViewAdvancedBorderStylePlaceHolder
    End Function
End Class

Public Class DataGridViewExWordPatternCheckBoxColumn
    Inherits DataGridViewCheckBoxColumn
    Public Sub New()
        Me.CellTemplate = New DataGridViewCheckBoxCell
        With Me.CellTemplate
            ' Matching the selection colors to the normal white background and black text makes a
            ' selected check box cell look unselected.
            .Style.SelectionBackColor = Color.White
            .Style.SelectionForeColor = Color.Black
        End With
    End Sub
End Class

Public Class DataGridViewExWordPatternTextBoxColumn
    Inherits DataGridViewTextBoxColumn
    Public Sub New()
        Me.CellTemplate = New DataGridViewTextBoxCell
        With Me.CellTemplate
            ' Same as the check box column, so selected text cells also show no highlight.
            .Style.SelectionBackColor = Color.White
            .Style.SelectionForeColor = Color.Black
        End With
    End Sub
End Class
