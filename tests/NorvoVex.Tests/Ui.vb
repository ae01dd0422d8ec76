Imports System.Reflection
Imports System.Drawing.Printing
Imports DevComponents.DotNetBar
Imports DevComponents.DotNetBar.Metro

''' <summary>Drives the program's windows as a user does: clicks, and the modal dialogs a click opens.</summary>
Friend Module Ui
    ''' <summary>Title and message of each modal dialog closed by RunClosingDialogs.</summary>
    Friend Dialogs As New List(Of String)
    ''' <summary>The pages of the last print preview closed by RunClosingDialogs.</summary>
    Friend PreviewPages As New List(Of Image)

    ''' <summary>
    ''' Runs Action; each modal dialog it opens is recorded and closed, unless Handle (the test's
    ''' own answer to it) returns True. A print preview's pages are rendered again to be read.
    ''' </summary>
    Friend Sub RunClosingDialogs(Action As Action, Optional Handle As Func(Of Form, Boolean) = Nothing)
        Dialogs.Clear()
        PreviewPages.Clear()
        Dim Known As New HashSet(Of Form)(Application.OpenForms.Cast(Of Form))
        Using T As New Timer With {.Interval = 200}
            AddHandler T.Tick, Sub()
                                   For Each F As Form In Application.OpenForms.Cast(Of Form).ToList
                                       If Known.Contains(F) OrElse Not F.Modal Then Continue For
                                       Known.Add(F)
                                       If Handle IsNot Nothing AndAlso Handle(F) Then Continue For
                                       Dim Preview = TryCast(F, PrintPreviewDialog)
                                       If Preview IsNot Nothing Then
                                           Dim Controller As New PreviewPrintController
                                           Preview.Document.PrintController = Controller
                                           Preview.Document.Print()
                                           PreviewPages.AddRange(Controller.GetPreviewPageInfo.Select(Function(P) P.Image))
                                       End If
                                       Dim Message = F.GetType.GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance)
                                       Dialogs.Add(F.Text & ": " & If(Message IsNot Nothing, CStr(Message.GetValue(F)), ""))
                                       F.Close()
                                   Next
                               End Sub
            T.Start()
            Action()
        End Using
    End Sub

    ''' <summary>Calls Item's protected method Name (OnClick, OnLinkClicked, ...), as the user's action does.</summary>
    Friend Sub Raise(Item As Object, Name As String, ParamArray Args() As Object)
        Item.GetType.GetMethod(Name, BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(Item, Args)
    End Sub

    Friend Function Tiles(Main As NamespaceMain.FrmMain) As ItemPanel
        Return CType(Main.Controls.Find("itemPanel1", True)(0), ItemPanel)
    End Function

    ''' <summary>Clicks the tile of Resource and returns the options panel it opens (Nothing for none).</summary>
    Friend Function ClickTile(Main As NamespaceMain.FrmMain, Resource As Rsc.EnumResource) As NamespaceMain.CntOptions
        Raise(Tiles(Main).Items.Cast(Of MetroTileItem).First(Function(I) CType(I.Tag, Rsc.EnumResource) = Resource), "OnClick")
        Application.DoEvents()
        Return Main.Controls.OfType(Of NamespaceMain.CntOptions).FirstOrDefault
    End Function

    ''' <summary>The chapters Text (e.g. "1,2") as a range.</summary>
    Friend Function Chapters(Text As String) As ModSt.StructRange
        Return New ModSt.StructRange With {.Type = ModSt.EnumRangeType.Chapters, .Chapters = Text}
    End Function

    ''' <summary>
    ''' Clicks the tile of Resource, checks the configuration item whose Tag is Config, sets Range and
    ''' what Setup sets on the panel, and clicks Go; a print preview shows.
    ''' </summary>
    Friend Sub Go(Main As NamespaceMain.FrmMain, Resource As Rsc.EnumResource, Config As Integer, Range As ModSt.StructRange, Optional Setup As Action(Of NamespaceMain.CntOptions) = Nothing)
        Dim Options = ClickTile(Main, Resource)
        For Each Item As ListViewItem In Options.LsvExConfig.Items
            Item.Checked = (CInt(Val(Item.Tag)) = Config)
        Next
        Options.RangeControl1.SelectedRange = Range
        If Setup IsNot Nothing Then Setup(Options)
        RunClosingDialogs(Sub() Options.ButXGo.PerformClick())
        Assert.NotEmpty(PreviewPages)
    End Sub

    ''' <summary>A private field of the Rsc module, as the last print left it.</summary>
    Friend Function RscField(Name As String) As Object
        Return GetType(Rsc).GetField(Name, BindingFlags.NonPublic Or BindingFlags.Static).GetValue(Nothing)
    End Function

    ''' <summary>The words of the verses of Range, upper case.</summary>
    Friend Function RangeWords(Range As ModSt.StructRange) As HashSet(Of String)
        Dim Words As New HashSet(Of String)
        For Each Refx In ModSt.RangeRefxs(Range, False)
            For Each W In ModSt.TextData.Verses(Refx).Text.ToUpper.Split(" ,.;:?!()'""".ToCharArray, StringSplitOptions.RemoveEmptyEntries)
                Words.Add(W)
            Next
        Next
        Return Words
    End Function
End Module
