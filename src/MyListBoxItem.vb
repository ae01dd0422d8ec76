''' <summary>A list or combo box item: the text shown and a number kept with it (a refx, chapterx, ...).</summary>
Public Class MyListBoxItem
    Public Text As String
    Public ItemData As Integer
    Public Tag As String

    Public Sub New(Text As String, ItemData As Integer, Optional Tag As String = "")
        Me.Text = Text
        Me.ItemData = ItemData
        Me.Tag = Tag
    End Sub

    Public Overrides Function ToString() As String
        Return Text
    End Function
End Class
