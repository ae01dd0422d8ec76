' Fills a one-column ListViewEx with the paper sizes offered for a resource and checks the first
' row. The public routine resets the list, picks an array of EnumPaperSize values from the program
' edition, the organization code and the resource, and passes it to the private helper. The helper
' adds one row per size, in array order, with the enum value in Tag and its name as text.
' Initialized is cleared before the rebuild and set again only after every row is added, just
' before the first row is checked.
Partial Module Rsc

#Region "Rsc"

  ''' <summary>
  ''' Resource matters only in the Georg branch. ShowImage only controls whether Iml is assigned;
  ''' when it is False the list's existing SmallImageList stays as it was.
  ''' </summary>
  Public Sub ResourceLsvExPageSizePop(LsvEx As ListViewEx,
                                      Iml As ImageList,
                                      Resource As EnumResource,
                                      ShowImage As Boolean)

    '---------------------------------------------------------------------------------------------------- set listview
    With LsvEx
      ' This is cleared before any item or column change and is not set True until all rows exist,
      ' so the whole rebuild happens while the flag is False.
      .Initialized = False
      If ShowImage Then .SmallImageList = Iml
      .Items.Clear()
      .Columns.Clear()
      ' A single column with an empty header; each row's text goes into subitem 0 of this column.
      .Columns.Add("")
    End With
    LsvColWidth(LsvEx, 0, True)

    '---------------------------------------------------------------------------------------------------- add items
    Dim PaperSizes() As EnumPaperSize

    ' Only NorvoVex and Georg add rows. Any other edition leaves the list empty, so nothing gets
    ' checked.
    Select Case ProgInfo.Id

      ' NorvoVex ignores both Resource and the organization code and always gets exactly one
      ' Letter row.
      Case EnumProgId.NorvoVex
        '------------------------------------------------------------------------------------------ NorvoVex
        ResourceLsvExPageSizePopAdd(LsvEx, {EnumPaperSize.Letter})

      Case EnumProgId.Georg
        '------------------------------------------------------------------------------------------ Georg

        Dim Delux() As EnumPaperSize = {EnumPaperSize.DELUXE, EnumPaperSize.DELUXE_VIRTUAL}
        ' These shared arrays fix row order as well as content. The first entry becomes the
        ' checked row, so DeluxLtr checks DELUXE.
        Dim Basic() As EnumPaperSize = {EnumPaperSize.BASIC, EnumPaperSize.BASIC_VIRTUAL}
        Dim Letter() As EnumPaperSize = {EnumPaperSize.Letter}
        Dim Strip() As EnumPaperSize = {EnumPaperSize.HORZ}
        Dim DeluxBasic() As EnumPaperSize = {EnumPaperSize.DELUXE, EnumPaperSize.BASIC,
                                             EnumPaperSize.DELUXE_VIRTUAL, EnumPaperSize.BASIC_VIRTUAL}
        Dim DeluxLtr() As EnumPaperSize = {EnumPaperSize.DELUXE, EnumPaperSize.Letter,
                                           EnumPaperSize.DELUXE_VIRTUAL}
        Dim DeluxBasicLtr() As EnumPaperSize = {EnumPaperSize.DELUXE, EnumPaperSize.BASIC, EnumPaperSize.Letter,
                                                EnumPaperSize.DELUXE_VIRTUAL, EnumPaperSize.BASIC_VIRTUAL}

        ' Nothing acts as a "no match" marker. Any organization or resource that no inner case
        ' matches leaves it Nothing, and the fallback below then applies.
        PaperSizes = Nothing

        Select Case ModInfo.Orgcodex

          Case EnumOrgcodex.BBT
            Select Case Resource
              Case EnumResource.ScoreBook, EnumResource.ScorePad : PaperSizes = Letter
              Case EnumResource.PackageStudyGuide, EnumResource.PackageFitb :
                ' The inline order differs from DeluxLtr. Here Letter is the last row rather than
                ' the second, though DELUXE is still the one checked.
                PaperSizes = {EnumPaperSize.DELUXE, EnumPaperSize.DELUXE_VIRTUAL, EnumPaperSize.Letter}
              Case EnumResource.Flashcards : PaperSizes = Strip
              Case EnumResource.MemoryVerseChart : PaperSizes = Letter
            End Select

          Case EnumOrgcodex.BBB
            Select Case Resource
              Case EnumResource.PackageStudyGuide, EnumResource.PackageFitb :
                PaperSizes = {EnumPaperSize.DELUXE, EnumPaperSize.DELUXE_VIRTUAL, EnumPaperSize.Letter}
              Case EnumResource.LeaderGuide, EnumResource.LeaderGuideSampler,
                 EnumResource.PackageLeaderGuide, EnumResource.PackageLeaderGuideSampler :
                PaperSizes = {EnumPaperSize.DELUXE, EnumPaperSize.DELUXE_VIRTUAL, EnumPaperSize.Letter,
                              EnumPaperSize.HORZ, EnumPaperSize.HORZ_VIRTUAL}
              Case EnumResource.Flashcards : PaperSizes = Strip
              Case EnumResource.MemoryVerseChart : PaperSizes = Letter
            End Select

          Case EnumOrgcodex.AG
            Select Case Resource
              Case EnumResource.StudyText, EnumResource.SectionList, EnumResource.Concordance,
                 EnumResource.PackageAuxPages, EnumResource.OfficialLists : PaperSizes = DeluxBasicLtr
              Case EnumResource.PackageQuizBookDeluxe, EnumResource.PackageQuizBookScripture : PaperSizes = DeluxLtr
              Case EnumResource.PackageQuizBookBasic : PaperSizes = Basic
            End Select

          Case EnumOrgcodex.PH
            ' PH ignores Resource, and its list has the same contents as the Delux fallback.
            PaperSizes = {EnumPaperSize.DELUXE, EnumPaperSize.DELUXE_VIRTUAL}

          Case EnumOrgcodex.UPCJR, EnumOrgcodex.UPCSR
            Select Case Resource
              Case EnumResource.Jump, EnumResource.FenvavoUniqueVerses, EnumResource.OfficialLists :
                PaperSizes = DeluxLtr
              ' The only list that starts with a virtual size, so DELUXE_VIRTUAL is the row that
              ' gets checked.
              Case EnumResource.PackageQuizBookDeluxe : PaperSizes = {EnumPaperSize.DELUXE_VIRTUAL}
              Case EnumResource.FenvavoColorCodedPages, EnumResource.FenvavoConcordance, EnumResource.FenvavoStudyScriptures,
                 EnumResource.FenvavoStudyPkg, EnumResource.FENVAVOWorkbook, EnumResource.FenvavoFlashcards,
                 EnumResource.PackageConcordanceLists, EnumResource.PackageFenvavoWorkBook, EnumResource.PackageFenvavoStudyPkg :
                PaperSizes = Letter
            End Select

          Case EnumOrgcodex.AACS
            Select Case Resource
              Case EnumResource.StudyText, EnumResource.PackageAuxPages :
                PaperSizes = DeluxBasic
              Case EnumResource.PackageQuizBookBasic : PaperSizes = Basic
              Case EnumResource.Flashcards : PaperSizes = Strip
            End Select

          Case EnumOrgcodex.MACSA, EnumOrgcodex.OVBQ
            Select Case Resource
              Case EnumResource.Flashcards : PaperSizes = Strip
            End Select

          Case EnumOrgcodex.FM
            Select Case Resource
              Case EnumResource.StudyText, EnumResource.PackageAuxPages : PaperSizes = DeluxBasic
              Case EnumResource.OfficialLists : PaperSizes = DeluxBasic
              Case EnumResource.PackageQuizBookBasic : PaperSizes = Basic
            End Select

          ' No assignment is made here or for SA and WBB, so these organizations always get the
          ' Delux fallback.
          Case EnumOrgcodex.BQF, EnumOrgcodex.SIM
            '-------------------------------------------------------------------------------------- BQF, SIM

          Case EnumOrgcodex.CMA

            ' Stapled appears only in these two CMA arrays, so no other organization offers it.
            Dim DeluxBasicStapLtr() As EnumPaperSize = {EnumPaperSize.DELUXE, EnumPaperSize.BASIC, EnumPaperSize.Stapled, EnumPaperSize.Letter,
                                                        EnumPaperSize.DELUXE_VIRTUAL, EnumPaperSize.BASIC_VIRTUAL}
            Dim BasicStap() As EnumPaperSize = {EnumPaperSize.BASIC, EnumPaperSize.Stapled,
                                                EnumPaperSize.BASIC_VIRTUAL}
            Select Case Resource
              Case EnumResource.StudyText : PaperSizes = DeluxBasicStapLtr
              Case EnumResource.Concordance : PaperSizes = DeluxBasicLtr
              Case EnumResource.OfficialLists : PaperSizes = DeluxBasicStapLtr
              Case EnumResource.PackageQuizBookBasic : PaperSizes = BasicStap
              Case EnumResource.Flashcards : PaperSizes = Strip
              Case EnumResource.PackageAuxPages : PaperSizes = DeluxBasic
            End Select

          Case EnumOrgcodex.NAZ
            Select Case Resource
              Case EnumResource.Flashcards : PaperSizes = Strip
            End Select

          Case EnumOrgcodex.SA

          Case EnumOrgcodex.WBB

        End Select
        ' For example, AG with Flashcards matches no inner case, so PaperSizes stays Nothing. It
        ' becomes Delux, giving two rows, DELUXE then DELUXE_VIRTUAL, and DELUXE is checked.
        If PaperSizes Is Nothing Then PaperSizes = Delux
        ResourceLsvExPageSizePopAdd(LsvEx, PaperSizes)

    End Select

    With LsvEx
      .Initialized = True
      ' The list was cleared above, so only this row ends up checked. The count test keeps an
      ' empty list from failing on Item(0).
      If .Items.Count > 0 Then .Items.Item(0).Checked = True
    End With

  End Sub

  ''' <summary>
  ''' Appends rows without clearing, so the caller must clear the list first. An empty array adds
  ''' nothing.
  ''' </summary>
  Private Sub ResourceLsvExPageSizePopAdd(LsvEx As ListViewEx,
                                          PaperSizes() As EnumPaperSize)
    For Each PaperSize In PaperSizes
      Dim LsvItem As ListViewItem = LsvItemAdd(LsvEx, False, "")
      ' Tag keeps the enum value itself, while the visible text is its ToString name. For example,
      ' EnumPaperSize.DELUXE_VIRTUAL displays as "DELUXE_VIRTUAL".
      LsvItem.Tag = PaperSize
      LsvSubitem(LsvItem, 0, PaperSize.ToString(), -1)
    Next
  End Sub

#End Region
End Module
