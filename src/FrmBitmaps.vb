''' <summary>
''' Holds the program's image lists. The images are blank 16x16 placeholders under the keys the
''' code asks for.
''' </summary>
Public Class FrmBitmaps
    Inherits Form

    Public Iml16x16 As New ImageList With {.ImageSize = New Size(16, 16)}
    ''' <summary>One image per resource, keyed by the Rsc.EnumResource name.</summary>
    Public ImlResources16x16 As New ImageList With {.ImageSize = New Size(16, 16)}

    Public Sub New()
        Iml16x16.Images.Add("Lock1", New Bitmap(16, 16))
        For Each Resource As String In [Enum].GetNames(GetType(Rsc.EnumResource))
            ImlResources16x16.Images.Add(Resource, New Bitmap(16, 16))
        Next
    End Sub
End Class
