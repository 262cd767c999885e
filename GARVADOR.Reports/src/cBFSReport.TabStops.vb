Option Strict Off

Partial Public Class cBFSReport
    Inherits cReportBase

    ''' <summary>
    ''' Sets up the tabs for the report listing
    '''  </summary>
    Private Sub SetTabs(style As Integer)

        ' Any style not listed here leaves the selection's existing tab stops unchanged. Tab stops
        ' apply only to paragraphs in the current selection, so the caller must place the
        ' selection before calling.
        Select Case style
            Case ReportListingType.CatLoss
                'clear existing tabs
                WordApp.Selection.ParagraphFormat.Tabstops.ClearAll()
                ' Leader 0 is spaces and 1 dots; Alignment 0 is left and 1 centre.
                ' Word measures tab positions in points: 0.75 in = 54 pt, 4 in = 288 pt, 5.25 in =
                ' 378 pt. Clearing first keeps stops from an earlier listing from mixing in.
                WordApp.Selection.ParagraphFormat.Tabstops.Add(Position:=WordApp.InchesToPoints(0.75), Leader:=0, Alignment:=0)
                WordApp.Selection.ParagraphFormat.Tabstops.Add(Position:=WordApp.InchesToPoints(4), Leader:=1, Alignment:=1)
                WordApp.Selection.ParagraphFormat.Tabstops.Add(Position:=WordApp.InchesToPoints(5.25), Leader:=0, Alignment:=1)
            Case ReportListingType.DeclineClass
                'clear existing tabs
                WordApp.Selection.ParagraphFormat.Tabstops.ClearAll()
                ' Only the first stop differs from CatLoss: it sits at 2.5 in (180 pt), so the
                ' first column is wider.
                WordApp.Selection.ParagraphFormat.Tabstops.Add(Position:=WordApp.InchesToPoints(2.5), Leader:=0, Alignment:=0)
                WordApp.Selection.ParagraphFormat.Tabstops.Add(Position:=WordApp.InchesToPoints(4), Leader:=1, Alignment:=1)
                WordApp.Selection.ParagraphFormat.Tabstops.Add(Position:=WordApp.InchesToPoints(5.25), Leader:=0, Alignment:=1)

            Case ReportListingType.SeverityDecliner
                'clear existing tabs
                WordApp.Selection.ParagraphFormat.Tabstops.ClearAll()
                WordApp.Selection.ParagraphFormat.Tabstops.Add(Position:=WordApp.InchesToPoints(0.75), Leader:=0, Alignment:=0)
                ' Same positions as CatLoss, but the middle stop uses a space leader instead of
                ' dots.
                WordApp.Selection.ParagraphFormat.Tabstops.Add(Position:=WordApp.InchesToPoints(4), Leader:=0, Alignment:=1)
                WordApp.Selection.ParagraphFormat.Tabstops.Add(Position:=WordApp.InchesToPoints(5.25), Leader:=0, Alignment:=1)

        End Select

    End Sub

End Class
