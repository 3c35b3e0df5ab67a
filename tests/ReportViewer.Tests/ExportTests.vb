''' <summary>
''' The report window's toolbar: Export to Excel, Export to Pdf and Print Preview on report 801 of
''' TestData.sql (today's stock moves grouped by store, values totalled per store). The exports
''' land in the current directory as 801.xls and 801.pdf. The preview needs a printer (README).
''' </summary>
Public Class ExportTests
    Inherits DatabaseTest

    ''' <summary>
    ''' xUnit builds a new instance for each test, so every test gets its own freshly opened window
    ''' of report 801.
    ''' </summary>
    Private ReadOnly m_Report As frmSample = OpenReport(801)

    ''' <summary>
    ''' Base cleanup runs first, then both export files go; File.Delete does nothing for a file that
    ''' is absent, so a test that wrote only one of them still cleans up.
    ''' </summary>
    Public Overrides Sub Dispose()
        MyBase.Dispose()
        File.Delete("801.xls")
        File.Delete("801.pdf")
    End Sub

    <Fact>
    Public Sub ExportToExcel_WritesTheCaptionsAndTheRowsAsShown()
        m_Report.tbrExcel.PerformClick()
        ' The Excel export is read back as SpreadsheetML XML, so its element and attribute names
        ' need this namespace.
        Dim ss As XNamespace = "urn:schemas-microsoft-com:office:spreadsheet"
        Dim oXls As XDocument = XDocument.Load("801.xls")
        ' Each row becomes its cells' values joined by "|"; the North Store total row gives
        ' "|||160.75", three empty cells before the sum.
        Dim oRows = oXls.Descendants(ss + "Row").Select(Function(r) String.Join("|", r.Elements(ss + "Cell").Select(Function(c) c.Value))).ToList()
        Assert.Equal({"STORE|MOVE NO|QTY|VALUE",
                      "STORE : North Store (2 items)", "North Store|3|2|40.25", "North Store|1|3|120.5", "Summaries for STORE: North Store", "|||160.75",
                      "STORE : South Store (1 item)", "South Store|2|5|80", "Summaries for STORE: South Store", "|||80.00"}, oRows)
        Dim oValue As XElement = oXls.Descendants(ss + "Data").First(Function(d) d.Value = "40.25")
        ' A Type of Number shows the value was written as a number, not as text.
        Assert.Equal("Number", oValue.Attribute(ss + "Type").Value)
    End Sub

    <Fact>
    Public Sub ExportToPdf_WritesTheCaptionsAndTheRowsAsShown()
        m_Report.tbrPdf.PerformClick()
        Using oPdf As UglyToad.PdfPig.PdfDocument = UglyToad.PdfPig.PdfDocument.Open("801.pdf")
            Dim oPage = Assert.Single(oPdf.GetPages())
            Dim sWords As String = String.Join(" ", oPage.GetWords().Select(Function(w) w.Text))
            ' Unlike the Excel values, the PDF words keep the two decimals shown in the grid, e.g.
            ' 120.50 and 80.00.
            Assert.Equal("STORE MOVE NO QTY VALUE STORE : North Store (2 items) North Store 3 2 40.25 North Store 1 3 120.50 Summaries for STORE: North Store 160.75 " &
                         "STORE : South Store (1 item) South Store 2 5 80.00 Summaries for STORE: South Store 80.00", sWords)
        End Using
    End Sub

    <Fact>
    Public Sub PrintPreview_ShowsThePagesOfTheReport()
        Dim iPages As Integer = 0
        Dim sCaption As String = Nothing
        ' Counts the pages the print document renders; the handler must be attached before the
        ' preview is opened.
        AddHandler m_Report.UltraPrintDocument1.PrintPage, Sub(s, e) iPages += 1
        ' The callback gets each modal form; it records the caption and closes the preview only
        ' once a page has been rendered, so the count is taken from a real render.
        Using oModals As New Modals(Sub(f)
                                        sCaption = f.Text
                                        If iPages > 0 Then f.Close()
                                    End Sub)
            m_Report.tbrPrintPreview.PerformClick()
            Assert.Empty(oModals.Messages)
        End Using
        Assert.Equal("Print Preview  -  STOCK MOVES", sCaption)
        Assert.Equal(1, iPages)
    End Sub

End Class
