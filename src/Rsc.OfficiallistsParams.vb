' Computes the column layout for one official list page and returns it in a
' StructOfficiallistsParams: the font sizes, how many columns fit across DocSize.Width, and the
' widths of the number, entry and reference parts of each column. The inputs are the list id, a
' shrinkage step, and the module-level OfficiallistsConfig, InResourceParams.PaperSize and
' ModInfo.Orgcodex. Nested Select Case tables first choose column counts, gaps, separator space
' and sample template strings. The template strings are then measured with the passed Graphics in
' the first settings font, so widths follow the real font. What is left of the page width is
' shared evenly among the columns. A width of -1 marks a part still to be sized: for the number
' part it means measure a sample string, and for the reference part it means take 40 percent of
' each column.
Partial Module Rsc


   ''' <summary>
   ''' Only reads g and DocSize. ShrinkageCount is a step from 0 up, and steps from 3 upward give
   ''' the same column additions; it also lowers the font below. The result is built fresh on each
   ''' call, so nothing carries over between calls.
   ''' </summary>
   Private Function Officiallists_AssignParams(ByRef g As Graphics, ByRef DocSize As Size, Listid As EnumListid, ShrinkageCount As Integer) As StructOfficiallistsParams
      Dim Keywords1ColAdd As Integer                  'additional columns for the Keywords1 list due to ShrinkageCount
      Dim Keywords2ColAdd As Integer                  'additional columns for the Keywords2 list due to ShrinkageCount
      Dim Keywords3ColAdd As Integer                  'additional columns for the Keywords3 list due to ShrinkageCount
      Dim NumbersColAdd As Integer                    'additional columns for the Numbers lists due to ShrinkageCount

      Dim EntryMax As Integer                         'the maximum number of Entries on each line
      ' Held as a Single although it is a column count; it divides the free width and multiplies
      ' the per-column widths, so it must stay at least 1.
      Dim RefMax As Single                            'the maximum number of columns on each line
      Dim ExtraRefMax As Integer                      'the number of extra references at the beginning of each entry

      Dim DeluxeFontsize As Single                    'the fontsize shown on the hard copy;
      Dim FontsizeRef As Single                       'the fontsize used to measure the nbrs and refs;

      Dim SeparatorSpaceMax As Single                 'the max separator space between the columns.
      ' NbrWidth and RefWidth stay 0 for a part the list does not show, are set to -1 as a marker
      ' to be sized later, or hold a measured width in pixels from the Graphics.
      Dim NbrWidth As Single
      Dim RefWidth As Single
      Dim NbrGap As Single
      Dim RefGap As Single

      ' Totals across all columns, subtracted from the page width before it is shared out; they
      ' stay 0 when the matching part is unused or still marked -1.
      Dim NbrOfficiallistsWidth As Single
      Dim RefOfficiallistsWidth As Single
      Dim SeparatorOfficiallistsWidth As Single

      Dim NbrText As String
      Dim FontsizeString As String

      Dim StructOfficiallistsParams As New StructOfficiallistsParams
      '-----------------------------------------------------------------------------------------------------------------------------
      'declare the layout;
      If ShrinkageCount >= 1 Then
         ' The additions apply only under ChapterLists. For example, ShrinkageCount 2 gives
         ' Keywords1 two extra columns and Keywords2 and the number lists one each; Keywords3
         ' first widens at step 3.
         Keywords1ColAdd = 1
         If ShrinkageCount >= 2 Then
            Keywords1ColAdd = 2
            Keywords2ColAdd = 1
            NumbersColAdd = 1
            If ShrinkageCount >= 3 Then
               Keywords1ColAdd = 2
               Keywords2ColAdd = 2
               NumbersColAdd = 2
               Keywords3ColAdd = 1
            End If
         End If
      End If

      '---------------------------------------------------------------------------------------------------------
      'Adjust as necessary; set to most common values, set defaults for all;
      Dim EntryWidth1 As Single
      EntryMax = 1
      ' A list or paper size that no case below names keeps one column.
      RefMax = 1
      ExtraRefMax = 0
      ' A gap is dropped again further down if its part ends with zero width.
      NbrGap = 5.0!
      RefGap = 4.0
      NbrText = String.Empty
      FontsizeString = String.Empty
      ' A paper size that no case names leaves DeluxeFontsize at 0, and FontsizeRef then becomes 0
      ' as well.
      Select Case InResourceParams.PaperSize
         Case EnumPaperSize.Letter
            DeluxeFontsize = 9
            If OfficiallistsConfig = EnumOfficialListsConfig.ChapterLists Then DeluxeFontsize = 10
         Case EnumPaperSize.DELUXE_VIRTUAL, EnumPaperSize.DELUXE
            DeluxeFontsize = 7.5                'min font for Deluxe size, otherwise the fontsize is too small;
            If OfficiallistsConfig = EnumOfficialListsConfig.ChapterLists Then DeluxeFontsize = 8
         Case EnumPaperSize.BASIC_VIRTUAL, EnumPaperSize.BASIC, EnumPaperSize.Stapled
            DeluxeFontsize = 7.5                'corresponds to the Deluxe value;
            If OfficiallistsConfig = EnumOfficialListsConfig.ChapterLists Then DeluxeFontsize = 8
      End Select
      ' Step 1 only adds columns and keeps the font; each further step removes half a point. For
      ' example, Letter under Lists at step 3 gives 9 - (3 - 1) * 0.5 = 8.
      If ShrinkageCount > 0 Then DeluxeFontsize -= (ShrinkageCount - 1) * 0.5

      '---------------------------------------------------------------------------------------------------------
      'determine the widest nbrs and refs within all lists;
      Dim WorkColWidth As Integer
      ' The default template for the reference text of an entry; it counts only when ExtraRefMax
      ' ends above 0, and several list cases below replace it.
      Select Case ModInfo.Orgcodex
         Case EnumOrgcodex.AG, EnumOrgcodex.SB
            NbrText = "ZZZ 9999"
         Case Else
            NbrText = "ZZ 99:99"
      End Select

      ' The outer branch picks the set of tables. Any other config keeps only the defaults: one
      ' column, no separator space and no extra references.
      Select Case OfficiallistsConfig
         Case EnumOfficialListsConfig.ChapterLists
            Select Case InResourceParams.PaperSize
               Case EnumPaperSize.Letter
                  SeparatorSpaceMax = 25
               Case EnumPaperSize.DELUXE_VIRTUAL, EnumPaperSize.DELUXE
                  SeparatorSpaceMax = 20
               Case EnumPaperSize.BASIC_VIRTUAL, EnumPaperSize.BASIC
                  SeparatorSpaceMax = 15
            End Select

            ' ChapterLists tables. Stapled paper has no entry in these nested tables, so it keeps
            ' the single-column default and a zero separator.
            Select Case Listid
               Case EnumListid.Details
                  NbrText = "ZZZZZZZZZ:"       'do not want the chpNbrs repeated
                  ExtraRefMax = 1
                  RefMax = 1
               Case EnumListid.Sections
                  NbrText = "99:99-99:99  "
                  ExtraRefMax = 1
                  RefMax = 1
               Case EnumListid.Keywords
                  Select Case InResourceParams.PaperSize
                     Case EnumPaperSize.Letter
                        RefMax = 3
                     Case EnumPaperSize.DELUXE_VIRTUAL, EnumPaperSize.DELUXE
                        RefMax = 2
                     Case EnumPaperSize.BASIC_VIRTUAL, EnumPaperSize.BASIC
                        RefMax = 1
                  End Select
                  ExtraRefMax = 1
               Case EnumListid.Keywords1
                  Select Case InResourceParams.PaperSize
                     Case EnumPaperSize.Letter
                        RefMax = 4
                     Case EnumPaperSize.DELUXE_VIRTUAL, EnumPaperSize.DELUXE
                        RefMax = 3
                     Case EnumPaperSize.BASIC_VIRTUAL, EnumPaperSize.BASIC
                        RefMax = 2
                  End Select
                  ' The -1 marker has the number area sized later from the template "99", since no
                  ' template string is set here.
                  NbrWidth = -1
                  ExtraRefMax = 0
                  ' The shrinkage column additions are applied after the paper-size count, e.g.
                  ' Letter at step 2 gives 4 + 2 = 6 columns.
                  RefMax += Keywords1ColAdd
               Case EnumListid.Keywords2
                  Select Case InResourceParams.PaperSize
                     Case EnumPaperSize.Letter
                        RefMax = 3
                     Case EnumPaperSize.DELUXE_VIRTUAL, EnumPaperSize.DELUXE
                        RefMax = 2
                     Case EnumPaperSize.BASIC_VIRTUAL, EnumPaperSize.BASIC
                        RefMax = 1
                  End Select
                  NbrWidth = -1
                  ExtraRefMax = 1
                  RefMax += Keywords2ColAdd
               Case EnumListid.Keywords3
                  Select Case InResourceParams.PaperSize
                     Case EnumPaperSize.Letter
                        RefMax = 2
                     Case EnumPaperSize.DELUXE_VIRTUAL, EnumPaperSize.DELUXE
                        RefMax = 2
                     Case EnumPaperSize.BASIC_VIRTUAL, EnumPaperSize.BASIC
                        RefMax = 1
                  End Select
                  NbrWidth = -1
                  ExtraRefMax = 2
                  RefMax += Keywords3ColAdd
               Case EnumListid.BackToBacks, EnumListid.Alliterations, EnumListid.Possessives, EnumListid.OldTestamentsByBook  'no ExtraRefs, but Refs such as ref1-ref2;
                  Select Case InResourceParams.PaperSize
                     Case EnumPaperSize.Letter
                        RefMax = 3
                     Case EnumPaperSize.DELUXE_VIRTUAL, EnumPaperSize.DELUXE
                        RefMax = 2
                     Case EnumPaperSize.BASIC_VIRTUAL, EnumPaperSize.BASIC
                        RefMax = 1
                  End Select
                  NbrWidth = -1
                  ExtraRefMax = 0
               ' Number lists clear NbrText, so RefWidth keeps its -1 marker and is later taken as
               ' 40 percent of each column.
               Case EnumListid.NumbersAll, EnumListid.Numbers, EnumListid.Ordinals, EnumListid.Nbrs1 To EnumListid.Nbrs6
                  Select Case InResourceParams.PaperSize
                     Case EnumPaperSize.Letter
                        RefMax = 3
                     Case EnumPaperSize.DELUXE_VIRTUAL, EnumPaperSize.DELUXE
                        RefMax = 2
                     Case EnumPaperSize.BASIC_VIRTUAL, EnumPaperSize.BASIC
                        RefMax = 2
                  End Select
                  RefWidth = -1
                  NbrText = ""
                  RefMax += NumbersColAdd
               ' The number area is measured from "99-99"; with NbrText cleared and RefWidth left
               ' at 0, the whole rest of the column goes to the entry.
               Case EnumListid.Parentheticals, EnumListid.Questions, EnumListid.Exclamations, EnumListid.OldTestaments
                  RefMax = 1
                  NbrWidth = -1
                  FontsizeString = "99-99"
                  NbrText = ""
            End Select

         ' Lists tables. The separator space here is wider than under ChapterLists for the same
         ' paper size.
         Case EnumOfficialListsConfig.Lists

            Select Case InResourceParams.PaperSize
               Case EnumPaperSize.Letter
                  SeparatorSpaceMax = 30
               Case EnumPaperSize.DELUXE_VIRTUAL, EnumPaperSize.DELUXE
                  SeparatorSpaceMax = 25
               Case EnumPaperSize.BASIC_VIRTUAL, EnumPaperSize.BASIC, EnumPaperSize.Stapled
                  SeparatorSpaceMax = 20
            End Select

            Select Case Listid
               Case EnumListid.Keywords
                  Select Case InResourceParams.PaperSize
                     Case EnumPaperSize.Letter
                        RefMax = 3
                     Case EnumPaperSize.DELUXE_VIRTUAL, EnumPaperSize.DELUXE
                        RefMax = 2
                     Case EnumPaperSize.BASIC_VIRTUAL, EnumPaperSize.BASIC, EnumPaperSize.Stapled
                        RefMax = 2
                  End Select
                  RefWidth = -1
                  ' The count of extra references comes from ModSt. When it is above 0 and NbrText
                  ' is not empty, the measured reference width replaces this -1 marker further
                  ' down, so the 60/40 split applies only when that count is 0.
                  ExtraRefMax = ModSt.KeywordOccursLimitForLists

                  Select Case ModInfo.Orgcodex
                     ' These org codes always reserve room for three extra references, whatever
                     ' the ModSt limit.
                     Case EnumOrgcodex.RUN, EnumOrgcodex.AF, EnumOrgcodex.AHF
                        ExtraRefMax = 3
                  End Select

               Case EnumListid.Keywords1
                  Select Case InResourceParams.PaperSize
                     Case EnumPaperSize.Letter
                        RefMax = 3
                     Case EnumPaperSize.DELUXE_VIRTUAL, EnumPaperSize.DELUXE
                        RefMax = 3
                     Case EnumPaperSize.BASIC_VIRTUAL, EnumPaperSize.BASIC, EnumPaperSize.Stapled
                        RefMax = 3
                  End Select
                  RefWidth = -1
                  ExtraRefMax = 1

               Case EnumListid.Keywords2
                  Select Case InResourceParams.PaperSize
                     Case EnumPaperSize.Letter
                        RefMax = 3
                     Case EnumPaperSize.DELUXE_VIRTUAL, EnumPaperSize.DELUXE
                        RefMax = 2
                     Case EnumPaperSize.BASIC_VIRTUAL, EnumPaperSize.BASIC, EnumPaperSize.Stapled
                        RefMax = 2
                  End Select
                  RefWidth = -1
                  ExtraRefMax = 2

               Case EnumListid.Keywords3
                  Select Case InResourceParams.PaperSize
                     Case EnumPaperSize.Letter
                        RefMax = 3
                     Case EnumPaperSize.DELUXE_VIRTUAL, EnumPaperSize.DELUXE
                        RefMax = 2
                     Case EnumPaperSize.BASIC_VIRTUAL, EnumPaperSize.BASIC, EnumPaperSize.Stapled
                        RefMax = 2
                  End Select
                  RefWidth = -1
                  ExtraRefMax = 3

               Case EnumListid.Keywords1Heading, EnumListid.KeywordsChapter
                  Select Case InResourceParams.PaperSize
                     Case EnumPaperSize.Letter
                        RefMax = 5
                     Case EnumPaperSize.DELUXE_VIRTUAL, EnumPaperSize.DELUXE
                        RefMax = 4
                     Case EnumPaperSize.BASIC_VIRTUAL, EnumPaperSize.BASIC, EnumPaperSize.Stapled
                        RefMax = 3
                  End Select
                  ExtraRefMax = 1

               ' Basic and Stapled paper are absent here, so those sizes keep one column, but they
               ' still get the narrower 10-point separator.
               Case EnumListid.KeywordsAndPhrases           'Official list
                  Select Case InResourceParams.PaperSize
                     Case EnumPaperSize.Letter
                        RefMax = 4
                     Case EnumPaperSize.DELUXE_VIRTUAL, EnumPaperSize.DELUXE
                        RefMax = 3
                  End Select
                  ExtraRefMax = 1
                  SeparatorSpaceMax = 10

               Case EnumListid.WordPhrase2
                  Select Case InResourceParams.PaperSize
                     Case EnumPaperSize.Letter
                        RefMax = 4
                     Case EnumPaperSize.DELUXE_VIRTUAL, EnumPaperSize.DELUXE
                        RefMax = 3
                        ' Deluxe paper takes one more column than the base of 3, and pays for it
                        ' with a font one point smaller and the smallest separator that the check
                        ' further down accepts.
                        RefMax += 1
                        DeluxeFontsize -= 1
                        SeparatorSpaceMax = 5
                  End Select
                  ExtraRefMax = 0
                  NbrWidth = -1
               Case EnumListid.WordPhrase3
                  Select Case InResourceParams.PaperSize
                     Case EnumPaperSize.Letter
                        RefMax = 4
                     Case EnumPaperSize.DELUXE_VIRTUAL, EnumPaperSize.DELUXE
                        RefMax = 3
                        RefMax += 1
                        DeluxeFontsize -= 1
                        SeparatorSpaceMax = 5
                  End Select
                  ExtraRefMax = 0
                  NbrWidth = -1
               ' The reference template is chosen per org code so that it matches the longest
               ' verse reference that code prints; ExtraRefMax 1 means the measured template
               ' replaces the -1 marker.
               Case EnumListid.Verse, EnumListid.VerseMemorySingle, EnumListid.VerseMemoryMultiple, EnumListid.Verse1, EnumListid.Verse2
                  Select Case InResourceParams.PaperSize
                     Case EnumPaperSize.Letter
                        RefMax = 3
                     Case EnumPaperSize.DELUXE_VIRTUAL, EnumPaperSize.DELUXE
                        RefMax = 2
                     Case EnumPaperSize.BASIC_VIRTUAL, EnumPaperSize.BASIC, EnumPaperSize.Stapled
                        RefMax = 2
                  End Select
                  ExtraRefMax = 1
                  RefWidth = -1

                  Select Case ModInfo.Orgcodex
                     Case EnumOrgcodex.AG, EnumOrgcodex.SB
                        NbrText = "ZZZ 9999-99"
                     Case EnumOrgcodex.FM, EnumOrgcodex.RUN, EnumOrgcodex.AF, EnumOrgcodex.AHF    'FM VerseListByVerse prints subject list in bold, then verses indented 2 lines below, and lastly the book (not listed);
                        NbrText = "ZZ 99:99-99"
                     Case Else
                        NbrText = "ZZ 99:99"
                  End Select

               ' Uses its own font sizes, ignoring shrinkage, and a one-pixel reference gap. The
               ' number area is sized from "99: ", and all the free width goes to the entry.
               Case EnumListid.MemoryDots
                  RefGap = 1
                  Select Case InResourceParams.PaperSize
                     Case EnumPaperSize.Letter
                        DeluxeFontsize = 11
                     Case EnumPaperSize.DELUXE_VIRTUAL, EnumPaperSize.DELUXE
                        DeluxeFontsize = 10
                     Case EnumPaperSize.BASIC_VIRTUAL, EnumPaperSize.BASIC, EnumPaperSize.Stapled
                        DeluxeFontsize = 7.5
                  End Select
                  RefMax = 1
                  FontsizeString = "99: "

               ' Numbers within text always use the 60/40 split between entry and reference; only
               ' the column count depends on org code and paper size.
               Case EnumListid.Nbrs1 To EnumListid.Nbrs6    'numbers within text;
                  Select Case ModInfo.Orgcodex
                     Case EnumOrgcodex.AG
                        Select Case InResourceParams.PaperSize
                           Case EnumPaperSize.Letter
                              RefMax = 2
                           Case EnumPaperSize.DELUXE_VIRTUAL, EnumPaperSize.DELUXE
                              RefMax = 2
                           Case EnumPaperSize.BASIC_VIRTUAL, EnumPaperSize.BASIC, EnumPaperSize.Stapled
                              RefMax = 2
                        End Select
                        RefWidth = -1
                     Case Else
                        Select Case InResourceParams.PaperSize
                           Case EnumPaperSize.Letter
                              RefMax = 3
                           Case EnumPaperSize.DELUXE_VIRTUAL, EnumPaperSize.DELUXE
                              RefMax = 3
                           Case EnumPaperSize.BASIC_VIRTUAL, EnumPaperSize.BASIC, EnumPaperSize.Stapled
                              RefMax = 2
                        End Select
                        RefWidth = -1
                  End Select

               ' Basic and Stapled paper keep one column. With one extra reference, the reference
               ' width is measured from the default template.
               Case EnumListid.BackToBacks, EnumListid.Alliterations, EnumListid.Possessives, EnumListid.OldTestamentsByBook
                  Select Case InResourceParams.PaperSize
                     Case EnumPaperSize.Letter
                        RefMax = 2
                     Case EnumPaperSize.DELUXE_VIRTUAL, EnumPaperSize.DELUXE
                        RefMax = 2
                  End Select
                  ExtraRefMax = 1

               Case EnumListid.NumbersAll, EnumListid.Numbers, EnumListid.Ordinals
                  Select Case InResourceParams.PaperSize
                     Case EnumPaperSize.Letter
                        RefMax = 3
                     Case EnumPaperSize.DELUXE_VIRTUAL, EnumPaperSize.DELUXE
                        RefMax = 2
                  End Select
                  RefWidth = -1
               ' Two entries share each column. The entry area is split evenly between them at the
               ' end, e.g. 136 pixels give each entry 68.
               Case EnumListid.WordWithinWord, EnumListid.WordsOneLetterDifferent, EnumListid.Anagrams
                  Select Case InResourceParams.PaperSize
                     Case EnumPaperSize.Letter
                        RefMax = 3
                     Case EnumPaperSize.DELUXE_VIRTUAL, EnumPaperSize.DELUXE
                        RefMax = 3
                  End Select
                  EntryMax = 2
                  ExtraRefMax = 0
                  SeparatorSpaceMax = 10
               Case EnumListid.Parentheticals, EnumListid.Questions, EnumListid.Exclamations, EnumListid.OldTestaments
                  RefMax = 1
                  ' A longer template than the default, so ranges with three-digit verses fit;
                  ' breakdown mode widens it again.
                  NbrText = "ZZZ 99:99-999"
                  ExtraRefMax = 1
                  If ModSt.ForceBreakdownMode Then NbrText = "XXX ZZZ 999:999"
            End Select


      End Select

      '-----------------------------------------------------------------------------------------------------------------------------
      'set a few more defaults, if necessary;
      If FontsizeRef = 0 Then FontsizeRef = DeluxeFontsize * 0.9

      ' A number width still marked -1 with no template of its own is sized from "99", which turns
      ' every -1 number width into a measured value.
      If FontsizeString = "" And NbrWidth = -1 Then FontsizeString = "99"

      ' Measured with the reduced font FontsizeRef, which is 90 percent of the page font, e.g. 9
      ' gives 8.1.
      If FontsizeString <> "" Then
         Using MeasureFont As New Font(SettingsFonts(0, 0).Font.Name, FontsizeRef)
            NbrWidth = ModCommon.MeasureTextWidth(g, FontsizeString, MeasureFont)
         End Using
      End If
      ' One template width is reserved for each extra reference, e.g. a 40-pixel template with
      ' ExtraRefMax 3 reserves 120. This overrides a -1 marker set earlier.
      If ExtraRefMax > 0 And NbrText <> "" Then
         Using MeasureFont As New Font(SettingsFonts(0, 0).Font.Name, FontsizeRef)
            RefWidth = ModCommon.MeasureTextWidth(g, NbrText, MeasureFont)
         End Using
         RefWidth *= ExtraRefMax      'the original RefWidth per each ExtraRef
      End If

      ' A part that is not shown gets no gap, so it adds nothing to the column width.
      If NbrWidth = 0 Then NbrGap = 0
      If RefWidth = 0 Then RefGap = 0

      '-----------------------------------------------------------------------------------------------------------------------------
      'get the Right Margin separation from the form page maxwidth (less the SelectionMargin)
      '-----------------------------------------------------------------------------------------------------------------------------
      If NbrWidth > 0 Then NbrOfficiallistsWidth = (NbrWidth + NbrGap) * RefMax
      If RefWidth > 0 Then RefOfficiallistsWidth = (RefWidth + RefGap) * RefMax

      ' n columns have n - 1 separators between them, so a single column reserves no separator
      ' space.
      If SeparatorSpaceMax > 0 Then SeparatorOfficiallistsWidth = SeparatorSpaceMax * (RefMax - 1)

      ' WorkColWidth is an Integer, so each assignment rounds the Single result to a whole number.
      ' For example, 600 - 0 - 132 - 60 = 408, and 408 / 3 = 136 pixels for each column's entry.
      WorkColWidth = DocSize.Width - NbrOfficiallistsWidth - RefOfficiallistsWidth - SeparatorOfficiallistsWidth
      WorkColWidth = WorkColWidth / RefMax

      '-----------------------------------------------------------------------------------------------------------------------------
      'declare the EntryWidth = WorkColWidthMax; measurements for the EntryWidth (and midnumber: between Ref and Entry)
      'this Entry width will be the same for all entries
      '-----------------------------------------------------------------------------------------------------------------------------
      If RefWidth = -1 Then
         ' The reference part takes what is left after the entry's 60 percent, e.g. 200 gives an
         ' entry of 120 and a reference of 80. RefGap is not subtracted from this free width.
         EntryWidth1 = WorkColWidth * 0.6
         RefWidth = WorkColWidth - EntryWidth1
      Else
         EntryWidth1 = WorkColWidth
      End If
      ' A negative entry width means the fixed parts already exceed the page width; Stop breaks
      ' into the debugger instead of returning a broken layout.
      If EntryWidth1 < 0 Then Stop

      'check a few things;
      If SeparatorSpaceMax <> 0 And SeparatorSpaceMax < 5 Then
         ' Any separator space between 0 and 5 also stops here, so the 5 used for Deluxe word
         ' phrases is the smallest allowed value.
         Stop
      End If

      '-----------------------------------------------------------------------------------------------------------------------------
      'load up the StructOfficiallistsParams;
      '-----------------------------------------------------------------------------------------------------------------------------
      StructOfficiallistsParams.Fontsize = DeluxeFontsize
      StructOfficiallistsParams.FontsizeRef = FontsizeRef
      ' One column's full width is its number, entry, reference and gaps plus one separator, e.g.
      ' 0 + 0 + 136 + 40 + 4 + 30 = 210.
      StructOfficiallistsParams.ColWidth = NbrWidth + NbrGap + EntryWidth1 + RefWidth + RefGap + SeparatorSpaceMax
      StructOfficiallistsParams.ColMax = RefMax
      StructOfficiallistsParams.EntryMax = EntryMax

      ' Each entry gets an equal share of the column's entry area, so EntryMax must be at least 1;
      ' every path above sets it to 1 or 2.
      StructOfficiallistsParams.EntryWidth = EntryWidth1 / EntryMax          'this is the EntryWidth within the Entry area; do not validate against maxwidth at this time
      StructOfficiallistsParams.RefWidth = RefWidth
      StructOfficiallistsParams.RefGap = RefGap
      StructOfficiallistsParams.NbrWidth = NbrWidth
      StructOfficiallistsParams.NbrGap = NbrGap
      Return StructOfficiallistsParams

   End Function


End Module
