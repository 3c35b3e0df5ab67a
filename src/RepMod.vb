''' <summary>
''' Writes fixed-width text reports from ADODB recordsets to file number 1. Columns are laid out
''' from "Title_Width;Title_Width" strings. Generate_Textfilename must open that file before
''' anything prints. TotalAnalysis must set up the total columns before a row writer runs, and a
''' header (through Heading) must set Ncols and ColumnWidth. Each row writer turns one record into
''' cell text and records where the total columns fall on the line. It then passes the row to a
''' content writer, which wraps over-long cells onto continuation lines and counts lines in lineNo.
''' Past the page limit, a content writer prints page totals, a footer, a form feed and a fresh
''' header before going on. GrandTotPrint and ClosePrint are separate calls, and Fontset or
''' FontReset decide whether printer control strings prefix the lines.
''' </summary>
Public Class RepMod
    ''' <summary>
    ''' Only compared with "daybook" by GrandTotPrint80col, where that value widens each grand-total
    ''' field from 13 to 18 characters.
    ''' </summary>
    Public ReportName As String
    ''' <summary>
    ''' Set to 1 by Generate_Textfilename and Generate_ExcelTextfilename, raised by one at each page
    ''' break in the content writers, and printed by the footers.
    ''' </summary>
    Public pageNo As Integer
    ''' <summary>
    ''' Lines used on the current page. The content writers break the page once it exceeds 55, or 53
    ''' before a wrapped row's continuation line. The footers pad with blank lines until the count
    ''' passes 58, so the footer lands at the same place on each page.
    ''' </summary>
    Public lineNo As Double
    Public Tpageno As Integer
    ''' <summary>
    ''' A name relative to the application folder; Generate_Textfilename opens it there as file
    ''' number 1, the number every writer in this class prints to.
    ''' </summary>
    Public TextFileName As String
    ''' <summary>
    ''' Opened as file number 2 by Generate_ExcelTextfilename; no writer in this class prints to
    ''' that number.
    ''' </summary>
    Public ExcelTextFileName As String
    ''' <summary>
    ''' Printed centred at the top of each page by RepPageHead132Col and RepPageHead80Col;
    ''' CompanyAddress2 is skipped when empty.
    ''' </summary>
    Public CompanyName, CompanyAddress1, CompanyAddress2 As String
    ''' <summary>
    ''' Column widths kept as text, one per column, filled by Heading or MultiHeadingColWidth and
    ''' converted to numbers wherever they are used. Each parse rebuilds it, so after a header with
    ''' several heading lines it holds the widths of the last one parsed.
    ''' </summary>
    Dim ColumnWidth() As String
    ''' <summary>
    ''' Column count from the last parsed heading string. Every row loop reads fields 0 to Ncols - 1
    ''' by position, so the recordset needs at least this many fields, in heading order.
    ''' </summary>
    Public Ncols As Integer
    ''' <summary>
    ''' Counts of page-total and grand-total columns set by TotalAnalysis; zero makes the total
    ''' loops and the total printers do nothing.
    ''' </summary>
    Dim Totpgcols, TotGrncols As Integer
    ''' <summary>
    ''' Serial text for the row being written. The content writers pad it with StrDup(6 - Len(SNo)),
    ''' which throws on a negative count, so it must fit six characters.
    ''' </summary>
    Dim SNo As String
    ''' <summary>
    ''' Tells the row writers whether the previous call left wrapped text behind. False
    ''' means the next line starts a new row and carries the serial number. True means a
    ''' continuation line with a blank serial slot. Each writer clears it after its last line, so it
    ''' is False between rows.
    ''' </summary>
    Dim HasMoreContent As Boolean
    ''' <summary>
    ''' Row buffer of cell text, re-dimensioned to Ncols by each row writer and refilled for every
    ''' record before it goes to a content writer.
    ''' </summary>
    Dim ColumnContent() As String
    ''' <summary>
    ''' "Right" pads a cell that fits on the left, anything else pads on the right. Each row writer
    ''' sets it once per recordset from the field types.
    ''' </summary>
    Dim ColumnAlign() As String
    Public FilePath As String
    ''' <summary>
    ''' Heading titles with their "_width" part removed, passed to PrintHeadingContent, which
    ''' empties the entries as it prints them.
    ''' </summary>
    Dim colhead() As String
    ''' <summary>
    ''' Sums for the current page, one slot per PagetotCol name; the page-total printers zero each
    ''' slot after printing it.
    ''' </summary>
    Dim PageTotVal() As Double
    ''' <summary>
    ''' The page-total columns of the row being written. They join PageTotVal when the row's first
    ''' line is placed, after any page break, so a row counts on the page that shows its values.
    ''' </summary>
    Dim RowTotVal() As Double
    ''' <summary>
    ''' Running sums for the whole report. Only TotalAnalysis zeroes them; the grand-total printers
    ''' leave them unchanged.
    ''' </summary>
    Dim GrandTotVal() As Double
    ''' <summary>
    ''' Recordset field names whose values are totalled, matched against each field's Name in the
    ''' row writers.
    ''' </summary>
    Dim PagetotCol(), GrandTotcol() As String
    ''' <summary>
    ''' Character offset of each page-total column on a detail line, stored as text. The printers
    ''' use Tab(offset + 1) because Tab counts from 1. Rewritten on every row, so the last row's
    ''' layout wins.
    ''' </summary>
    Dim PageTotPos() As String
    ''' <summary>
    ''' Offsets of the grand-total columns, kept the same way as PageTotPos and read by the
    ''' grand-total printers.
    ''' </summary>
    Dim GrandTotPos() As String
    ''' <summary>
    ''' Optional page-head lines; each is printed centred only when it is not empty.
    ''' </summary>
    Public RptTitle, SubTitle, SubTitle1 As String
    ''' <summary>
    ''' Column specs in the form "Title_Width;Title_Width". The full headers always parse
    ''' ColHeadings; ColHeadings1 and ColHeadings2 add heading lines only when not empty.
    ''' </summary>
    Public ColHeadings, ColHeadings1, ColHeadings2 As String
    ''' <summary>
    ''' Printed unchanged above the column headings when not empty.
    ''' </summary>
    Public ColHeadMark As String
    Public period As String
    ''' <summary>
    ''' Semicolon lists of field names to total per page and for the whole report. TotalAnalysis
    ''' consumes both, leaving them empty.
    ''' </summary>
    Public TotPagewise As String
    Public TotGrand As String
    ''' <summary>
    ''' In the suppress writers, how many leading columns are blanked on rows that repeat the
    ''' previous row's first-field value; 0 blanks none.
    ''' </summary>
    Public ColSupress As Integer
    ''' <summary>
    ''' True drops the serial slot, so lines start with 4 spaces instead of 12 and total offsets
    ''' start at 4. PrintGroup80Col and PrintGroupContent80Col do not read it.
    ''' </summary>
    Public SNoSuppFlag As Boolean
    'font setting vars
    Public s_init As String
    ''' <summary>
    ''' Control strings put in front of printed lines. They start as Nothing, which adds nothing
    ''' when concatenated, until Fontset fills them or FontReset empties them.
    ''' </summary>
    Public s_dw As String
    Public s_ds As String
    Public e_ds As String
    Public s_em As String
    Public e_em As String
    Public cpi_dw
    Public cpi_dwc
    Public cpi_10
    Public cpi_12
    Public cpi_15
    Public m_sCurrPrinterDevName As String
    Dim CompEccRange As String


    ''' <summary>
    ''' Written by the loops of most methods in this class. The row loops of the detail and group
    ''' writers, StrFormat and FormatText declare their own i instead.
    ''' </summary>
    Dim i As Integer
    ''' <summary>
    ''' Column 0 text in the group writers: the first field's value on the first row of a run, a
    ''' space on the run's later rows.
    ''' </summary>
    Dim GroupVal As String
    ''' <summary>
    ''' Scratch buffer holding the slice of a too-long cell that goes on the current line.
    ''' </summary>
    Dim content As String

    ''' <summary>
    ''' Parses a column spec and prints its heading line. Each ';'-separated entry is split at its
    ''' first '_': the text before it is the title, the text after it the width. For
    ''' "Date_10;Narration_30" this gives Ncols 2, widths 10 and 30, and titles "Date" and
    ''' "Narration". Each entry needs a '_' followed by a number for the width conversion to
    ''' succeed. Ncols restarts at 0, so only the last spec parsed decides the layout.
    ''' </summary>
    Public Function Heading(ByVal ColHeadings As String)
        Ncols = 0
        Dim CWidth As Integer
        Dim tempcolhead = ColHeadings
        Dim Colheadleng As String
        ' Each pass cuts one entry off the front: Mid from Len(entry) + 2 skips the entry and its
        ' ';', so a trailing ';' just ends the loop.
        Do While Len(tempcolhead) > 0
            Ncols = Ncols + 1
            ReDim Preserve colhead(Ncols - 1)
            If InStr(tempcolhead, ";") > 0 Then
                colhead(Ncols - 1) = Left(tempcolhead, InStr(tempcolhead, ";") - 1)
            Else : colhead(Ncols - 1) = tempcolhead
            End If
            tempcolhead = Mid(tempcolhead, Len(colhead(Ncols - 1)) + 2)
            ' To get the column width from the ColHeadings
            Colheadleng = Mid(colhead(Ncols - 1), InStr(colhead(Ncols - 1), "_") + 1)
            CWidth = Colheadleng
            ReDim Preserve ColumnWidth(Ncols - 1)
            ColumnWidth(Ncols - 1) = CWidth

            colhead(Ncols - 1) = Left(colhead(Ncols - 1), InStr(colhead(Ncols - 1), "_") - 1)
        Loop
        ' Printing comes after parsing so the heading line uses the widths just set.
        PrintHeadingContent(colhead)
    End Function

    ''' <summary>
    ''' Opens the current printer through SetPrinter and appends one space to the report file. It
    ''' then reopens the file from the application folder only to read its length and test EOF, and
    ''' closes the printer.
    ''' </summary>
    Public Sub PrintFile()
        Dim m_prn As SetPrinter = New SetPrinter
        Dim lnFile As Long
        Dim lnFsize As Long
        Dim retVal As Long
        m_prn.OpenPrn(retVal, m_prn.m_sCurrPrinterDevName, "")

        ' FreeFile hands out an unused number, so these opens do not touch files 1 and 2 held by
        ' the report.
        lnFile = FreeFile

        ' This open resolves TextFileName against the current directory, while the next one
        ' prefixes the application folder.
        FileOpen(lnFile, TextFileName, OpenMode.Append)
        Print(lnFile, " ")
        FileClose(lnFile)

        lnFile = FreeFile
        FileOpen(lnFile, My.Application.Info.DirectoryPath & "\" & TextFileName, OpenMode.Input)
        lnFsize = FileLen(My.Application.Info.DirectoryPath & "\" & TextFileName)
        EOF(lnFile)
        FileClose(lnFile)
        m_prn.ClosePrn(m_prn.m_sCurrPrinterDevName, retVal, "")
    End Sub
    ''' <summary>
    ''' Starts the WORDPAD.EXE in the application folder on the report file, maximised with focus;
    ''' both paths are quoted so folders with spaces still work.
    ''' </summary>
    Public Sub ViewFile()
        Shell("""" & My.Application.Info.DirectoryPath & "\WORDPAD.EXE"" """ & My.Application.Info.DirectoryPath & "\" & TextFileName & """", vbMaximizedFocus)
    End Sub
    ''' <summary>
    ''' Closes file number 1, which Generate_Textfilename opened and every writer prints to.
    ''' </summary>
    Public Sub ClosePrint()
        FileClose(1)
    End Sub
    ''' <summary>
    ''' Prints the wide page head and restarts lineNo at 0. Each line is centred on column 110 by
    ''' tabbing to 110 minus half its length, so a 20-character name starts at tab 100. The half is
    ''' a Double, and storing it in the Integer rounds halves to even: 21 characters give 99.5,
    ''' stored as 100.
    ''' </summary>
    Public Sub RepPageHead132Col()
        Dim Tabpos As Integer
        lineNo = 0

        Tabpos = 110 - (Len(CompanyName) / 2)
        PrintLine(1, cpi_12 & s_init, Tab(TabPos), s_ds & CompanyName & e_ds)


        ' StrFormat turns CR and LF into spaces so a multi-line address prints on one line; the
        ' centring uses the length after that change.
        Tabpos = 110 - (Len(StrFormat(CompanyAddress1)) / 2)
        PrintLine(1, s_init, Tab(TabPos), s_ds & StrFormat(CompanyAddress1) & e_ds)
        ' Company name and first address are counted together here as two lines.
        lineNo = lineNo + 2
        If Len(StrFormat(CompanyAddress2)) > 0 Then
            Tabpos = 110 - (Len(StrFormat(CompanyAddress2)) / 2)
            PrintLine(1, s_init, Tab(TabPos), s_ds & StrFormat(CompanyAddress2) & e_ds)
            lineNo = lineNo + 1

        End If

        If Len(CompEccRange) > 0 Then
            Tabpos = 110 - (Len(CompEccRange) / 2)
            PrintLine(1, s_init, Tab(TabPos), s_ds & CompEccRange & e_ds)
            lineNo = lineNo + 1
        End If


        If Len(RptTitle) > 0 Then
            Tabpos = 110 - (Len(RptTitle) / 2)
            PrintLine(1, s_init, Tab(TabPos), s_ds & RptTitle)
            lineNo = lineNo + 1

        End If

        If Len(SubTitle) > 0 Then
            Tabpos = 110 - (Len(SubTitle) / 2)
            PrintLine(1, s_init, Tab(TabPos), s_ds & SubTitle & e_ds)
            lineNo = lineNo + 1
        End If

        If Len(SubTitle1) > 0 Then
            Tabpos = 110 - (Len(SubTitle1) / 2)
            PrintLine(1, s_init, Tab(TabPos), s_ds & SubTitle1 & e_ds)
            lineNo = lineNo + 1
        End If

        If Len(period) > 0 Then
            Tabpos = 110 - (Len(period) / 2)
            PrintLine(1, s_init, Tab(TabPos), s_ds & period & e_ds)
            lineNo = lineNo + 1
        End If

    End Sub

    ''' <summary>
    ''' Prints the 80-column page head, centred on column 70 the same way but without StrFormat on
    ''' the addresses. The title and the period are each printed between two blank lines, and each
    ''' of those blocks adds 2 to lineNo.
    ''' </summary>
    Public Sub RepPageHead80Col()
        Dim Tabpos As Integer
        lineNo = 0
        Tabpos = 70 - (Len(CompanyName) / 2)
        PrintLine(1, cpi_12 & s_init, Tab(TabPos), s_ds & CompanyName & e_ds)
        Tabpos = 70 - (Len(CompanyAddress1) / 2)
        PrintLine(1, s_init, Tab(TabPos), s_ds & CompanyAddress1 & e_ds)
        lineNo = lineNo + 2
        If Len(CompanyAddress2) > 0 Then
            Tabpos = 70 - (Len(CompanyAddress2) / 2)
            PrintLine(1, s_init, Tab(TabPos), s_ds & CompanyAddress2 & e_ds)
            lineNo = lineNo + 1
        End If
        If Len(CompEccRange) > 0 Then
            Tabpos = 70 - (Len(CompEccRange) / 2)
            PrintLine(1, s_init, Tab(TabPos), s_ds & CompEccRange & e_ds)
            lineNo = lineNo + 1
        End If

        If Len(RptTitle) > 0 Then
            Tabpos = 70 - (Len(RptTitle) / 2)
            PrintLine(1)
            PrintLine(1, s_init, Tab(TabPos), s_ds & RptTitle)
            PrintLine(1)
            lineNo = lineNo + 2
        End If
        If Len(SubTitle) > 0 Then
            Tabpos = 70 - (Len(SubTitle) / 2)
            PrintLine(1, s_init, Tab(TabPos), s_ds & SubTitle & e_ds)
            lineNo = lineNo + 1
        End If

        If Len(SubTitle1) > 0 Then
            Tabpos = 70 - (Len(SubTitle1) / 2)
            PrintLine(1, s_init, Tab(TabPos), s_ds & SubTitle1 & e_ds)
            lineNo = lineNo + 1
        End If

        If Len(period) > 0 Then
            Tabpos = 70 - (Len(period) / 2)
            PrintLine(1)
            PrintLine(1, s_init, Tab(TabPos), s_ds & period & e_ds)
            PrintLine(1)
            lineNo = lineNo + 2
        End If


    End Sub
    ''' <summary>
    ''' Fills the control strings with the escape character Chr(27) followed by a command character.
    ''' Call it before output meant for a printer that reads these strings; FontReset gives plain
    ''' text instead.
    ''' </summary>
    Public Sub Fontset()
        Dim esc As String
        esc = Chr(27)
        s_init = esc & "@"
        s_dw = esc & Chr(14) 'double wide font, char only 1/2 size, doubled string print
        s_ds = esc & "E" 'double strike
        e_ds = esc & "F"
        s_em = esc & "G"
        e_em = esc & "H"
        cpi_dw = esc & "W" & Chr(1)
        cpi_dwc = esc & "W" & Chr(0)
        cpi_10 = esc & "P"  '10 cpi
        cpi_12 = esc & "M" '12 cpi
        cpi_15 = esc & Chr(15)
    End Sub

    ''' <summary>
    ''' Empties every control string, so prefixes such as cpi_15 in the writers add nothing to the
    ''' lines.
    ''' </summary>
    Public Sub FontReset()
        s_init = ""
        s_dw = "" ' double wide font, char only 1/2 size, doubled string print
        s_ds = ""  'double strike
        e_ds = ""
        s_em = ""
        e_em = ""
        cpi_dw = ""
        cpi_dwc = ""
        cpi_10 = "" '10 cpi
        cpi_12 = "" '12 cpi
        cpi_15 = "" '15 cpi
    End Sub
    ''' <summary>
    ''' Rule of 200 dashes from column 5 for wide pages, prefixed with cpi_15, counted as one line.
    ''' </summary>
    Public Sub Line132Col()
        PrintLine(1, cpi_15, TAB(5), StrDup(200, "-"))
        lineNo = lineNo + 1
    End Sub
    ''' <summary>
    ''' Rule of 130 dashes from column 5 for 80-column pages, counted as one line.
    ''' </summary>
    Public Sub Line80Col()
        PrintLine(1, cpi_15, TAB(5), StrDup(130, "-"))
        lineNo = lineNo + 1
    End Sub
    ''' <summary>
    ''' Prints the full 80-column header: page head, rule, optional mark, heading lines and a
    ''' closing rule. WithColhead False skips only the page head; the column headings still print.
    ''' Heading runs for each non-empty spec, so Ncols and ColumnWidth come from the last one.
    ''' </summary>
    Public Sub ReportHeader80Col(Optional ByVal WithColhead As Boolean = True)
        If WithColhead = True Then
            RepPageHead80Col()
        End If
        Line80Col()
        If Len(ColHeadMark) > 0 Then
            PrintLine(1, ColHeadMark)
            lineNo = lineNo + 1
        End If
        ' When ColHeadings is empty, Heading sets Ncols to 0 and prints only the serial slot.
        Heading(ColHeadings)
        If Len(ColHeadings1) > 0 Then
            Heading(ColHeadings1)
        End If
        If Len(ColHeadings2) > 0 Then
            Heading(ColHeadings2)
        End If
        Line80Col()
    End Sub
    ''' <summary>
    ''' Prints the page head, optional mark and the ColHeadings1 and ColHeadings2 lines, with no
    ''' rules and without ColHeadings. If both are empty, Ncols and ColumnWidth keep their earlier
    ''' values.
    ''' </summary>
    Public Sub RptHeaderWithOutLn()
        RepPageHead80Col()

        If Len(ColHeadMark) > 0 Then
            PrintLine(1, ColHeadMark)
            lineNo = lineNo + 1
        End If
        If Len(ColHeadings1) > 0 Then
            Heading(ColHeadings1)
        End If
        If Len(ColHeadings2) > 0 Then
            Heading(ColHeadings2)
        End If

    End Sub
    ''' <summary>
    ''' Wide counterpart of ReportHeader80Col that always prints the page head; the wide content
    ''' writers call it after each form feed.
    ''' </summary>
    Public Sub ReportHeader132Col()
        RepPageHead132Col()
        Line132Col()
        If Len(ColHeadMark) > 0 Then
            PrintLine(1, ColHeadMark)
            lineNo = lineNo + 1
        End If
        Heading(ColHeadings)
        If Len(ColHeadings1) > 0 Then
            Heading(ColHeadings1)
        End If
        If Len(ColHeadings2) > 0 Then
            Heading(ColHeadings2)
        End If
        Line132Col()
    End Sub

    ''' <summary>
    ''' Writes a recordset in the wide layout, numbering runs of rows that share the first field's
    ''' value and blanking the first ColSupress columns on repeats. Totals come from the cell text
    ''' after blanking, so a total column inside the blanked range counts only on a run's first row.
    ''' It reads RecordCount rows from the first, so a count of -1 writes nothing.
    ''' </summary>
    Public Sub PrintDetailSupp132Col(ByVal temp_rs As ADODB.Recordset)
        Dim prevVal As String
        Dim Tempstr2, Tempstr3 As String
        Dim tabcnt, tabcnt1, i As Integer
        Dim Compval As Boolean
        Tempstr2 = 0
        Tempstr3 = 0
        Dim OrgHead1 As String

        Dim tempstr4 As String
        Dim HeadText As String

        OrgHead1 = RptTitle
        HeadText = ColHeadings
        'Compval to compare previous value
        ReDim ColumnContent(Ncols - 1)
        ReDim ColumnAlign(Ncols - 1)
        Dim type As Integer

        ' The codes that PrintGroup80Col names adSmallInt, adInteger, adDouble, adCurrency,
        ' adBigInt, adTinyInt, adDecimal and adVarNumeric align right; every other type aligns
        ' left.
        For type = 0 To Ncols - 1
            If temp_rs(type).type = 2 Or temp_rs(type).type = 3 Or temp_rs(type).type = 5 Or _
                temp_rs(type).type = 6 Or temp_rs(type).type = 20 Or _
                temp_rs(type).type = 16 Or temp_rs(type).type = 14 Or temp_rs(type).type = 139 Then
                ColumnAlign(type) = "Right"
            Else
                ColumnAlign(type) = "Left"
            End If
        Next type
        temp_rs.MoveFirst()

        For i = 1 To temp_rs.RecordCount
            ' Offsets restart on each row at the first column's start: 4 without a serial slot, 12
            ' with one.
            If SNoSuppFlag = True Then
                Tempstr2 = 4
                Tempstr3 = 4
            Else
                Tempstr2 = 12
                Tempstr3 = 12
            End If
            ' With first-field values A, A, B, row 1 gets SNo 1. Row 2 matches, so the number
            ' moves to tempstr4, SNo is blanked and Compval set. Row 3 differs and gets
            ' Val(tempstr4) + 1 = 2. A third A would find SNo already empty, so tempstr4 keeps its
            ' 1.
            If i = 1 Then
                prevVal = temp_rs(0).Value
                SNo = 1
                tempstr4 = 1
            ElseIf prevVal = temp_rs(0).Value Then
                If Len(SNo) > 0 Then
                    tempstr4 = SNo
                End If
                SNo = ""
                Compval = True
            Else
                Compval = False
                SNo = Val(tempstr4) + 1
                tempstr4 = SNo
                prevVal = temp_rs(0).Value
            End If
            ' Fields of type adDouble, adCurrency, adDecimal, adVarNumeric or adNumeric (as
            ' PrintGroup80Col names them) become text with two decimals through FormatText, a null
            ' counting as 0. Field 0 keeps its raw value when its NumericScale is 0, so a
            ' whole-number key prints without decimals.
            For type = 0 To Ncols - 1
                If temp_rs(type).type = 5 Or temp_rs(type).type = 6 Or temp_rs(type).type = 14 Or _
                    temp_rs(type).type = 139 Or temp_rs(type).type = 131 Then
                    If type > 0 Then
                        ColumnContent(type) = FormatText(IIf(IsDBNull(temp_rs(type).Value), 0, temp_rs(type)), 11, 2)
                    Else
                        If temp_rs(type).NumericScale > 0 Then
                            ColumnContent(type) = FormatText(IIf(IsDBNull(temp_rs(type).Value), 0, temp_rs(type)), 11, 2)
                        Else
                            ColumnContent(type) = IIf(IsDBNull(temp_rs(type).Value), 0, temp_rs(type))
                        End If
                    End If
                ElseIf temp_rs(type).type = 7 Or temp_rs(type).type = 133 Or _
                    temp_rs(type).type = 134 Or temp_rs(type).type = 135 Then
                    If Not IsDBNull(temp_rs(type).Value) Then
                        ColumnContent(type) = FormatDate(CDate(temp_rs(type).Value))
                    Else
                        ColumnContent(type) = temp_rs(type).Value & ""
                    End If
                Else : ColumnContent(type) = IIf(IsDBNull(temp_rs(type).Value), "", temp_rs(type)) & ""
                End If
                ' Only the repeat branch sets Compval, so the first row and the first row of each
                ' new run keep all their columns.
                If Compval = True Then
                    If type <= ColSupress - 1 Then
                        ColumnContent(type) = ""
                    End If
                End If


                ' Running offset: the previous column's width plus the 2-space gap. With the
                ' serial slot and widths 10 and 20, column 1 starts at 12 + 10 + 2 = 24 and column
                ' 2 at 24 + 20 + 2 = 46.
                If type > 0 Then
                    Tempstr2 = CInt(Tempstr2) + CInt(ColumnWidth(type - 1)) + 2
                End If

                For tabcnt = 0 To Totpgcols - 1
                    If IsDBNull(ColumnContent(type)) Then
                        ColumnContent(type) = ""
                    End If
                    ' Val reads the FormatText output, which has no group separators, so "1234.50"
                    ' adds 1234.5 and an empty cell adds 0.
                    If temp_rs(type).Name = PagetotCol(tabcnt) Then
                        RowTotVal(tabcnt) = RowTotVal(tabcnt) + Val(IIf(String.IsNullOrEmpty(ColumnContent(type)), 0, ColumnContent(type)))
                        PageTotPos(tabcnt) = Tempstr2
                    End If
                Next tabcnt


                ' Tempstr3 repeats the same offsets for the grand-total columns.
                If type > 0 Then
                    Tempstr3 = CInt(Tempstr3) + CInt(ColumnWidth(type - 1)) + 2
                End If

                For tabcnt1 = 0 To TotGrncols - 1
                    If IsDBNull(ColumnContent(type)) Then
                        ColumnContent(type) = ""
                    End If
                    If temp_rs(type).Name = GrandTotcol(tabcnt1) Then
                        GrandTotVal(tabcnt1) = GrandTotVal(tabcnt1) + Val(IIf(String.IsNullOrEmpty(ColumnContent(type)), 0, ColumnContent(type)))
                        GrandTotPos(tabcnt1) = Tempstr3
                    End If

                Next tabcnt1


            Next type


            ' The content writer may print several lines, break the page and move RowTotVal into
            ' the page sums.
            PrintdetailContent132Col(ColumnContent, OrgHead1, HeadText)
            temp_rs.MoveNext()

        Next i


    End Sub
    ''' <summary>
    ''' Writes every record as a numbered 80-column row, SNo being the row's position. It loops
    ''' until EOF instead of relying on RecordCount. Totals add the raw field values, a null
    ''' counting as 0.
    ''' </summary>
    Public Sub PrintDetail80Col(ByVal temp_rs As ADODB.Recordset)
        'OrgHead1 is finally equal to RptTitle;
        Dim Tempstr2, Tempstr3 As String
        Tempstr2 = 0
        Tempstr3 = 0
        Dim tabcnt, tabcnt1, i As Integer

        Dim OrgHead1 As String
        Dim Type As Integer
        Dim HeadText As String
        OrgHead1 = RptTitle
        HeadText = ColHeadings

        ReDim ColumnContent(Ncols - 1)
        ReDim ColumnAlign(Ncols - 1)
        i = 1
        'when the cursor is at end of file it will not set column alignment.
        'it will throw runtime error.
        For type = 0 To Ncols - 1
            If temp_rs(type).type = 2 Or temp_rs(type).type = 3 Or temp_rs(type).type = 5 Or _
                temp_rs(type).type = 6 Or temp_rs(type).type = 20 Or _
                temp_rs(type).type = 16 Or temp_rs(type).type = 14 Or temp_rs(type).type = 139 _
                Or temp_rs(type).type = 131 Then

                ColumnAlign(type) = "Right"
            Else
                ColumnAlign(type) = "Left"
            End If
        Next type
        ' An empty recordset prints no rows and adds nothing to any total.
        If temp_rs.EOF Then Exit Sub
        temp_rs.MoveFirst()
        Do While Not temp_rs.EOF

            'Initialised because in between line contains only char.
            'No numeric values not equal to zero.

            If SNoSuppFlag = True Then
                Tempstr2 = 4
                Tempstr3 = 4
            Else
                Tempstr2 = 12
                Tempstr3 = 12
            End If

            SNo = i

            For type = 0 To Ncols - 1
                If temp_rs(type).type = 5 Or temp_rs(type).type = 6 Or temp_rs(type).type = 14 Or _
                    temp_rs(type).type = 139 Or temp_rs(type).type = 131 Then
                    If type > 0 Then
                        ColumnContent(type) = FormatText(IIf(IsDBNull(temp_rs(type).Value), 0, temp_rs(type)), 11, 2)
                    Else
                        If temp_rs(type).NumericScale > 0 Then
                            ColumnContent(type) = FormatText(IIf(IsDBNull(temp_rs(type).Value), 0, temp_rs(type)), 11, 2)
                        Else
                            ColumnContent(type) = IIf(IsDBNull(temp_rs(type).Value), 0, temp_rs(type))
                        End If
                    End If
                ElseIf temp_rs(type).type = 7 Or temp_rs(type).type = 133 Or _
                    temp_rs(type).type = 134 Or temp_rs(type).type = 135 Then
                    If Not IsDBNull(temp_rs(type).Value) Then
                        ColumnContent(type) = FormatDate(CDate(temp_rs(type).Value))
                    Else
                        ColumnContent(type) = temp_rs(type).Value & ""
                    End If
                Else : ColumnContent(type) = IIf(IsDBNull(temp_rs(type).Value), "", temp_rs(type)) & ""
                End If

                ' Column 0 sets the offset to 4 or 12 by SNoSuppFlag; each later column adds the
                ' previous width plus 2.
                If type > 0 Then
                    Tempstr2 = CInt(Tempstr2) + CInt(ColumnWidth(type - 1)) + 2
                ElseIf (SNoSuppFlag = True) Then
                    Tempstr2 = 4
                Else : Tempstr2 = 12
                End If

                For tabcnt = 0 To Totpgcols - 1
                    If temp_rs(type).Name = PagetotCol(tabcnt) Then
                        ' Adds the field's raw value, not its formatted text, so a total column
                        ' must hold numbers.
                        RowTotVal(tabcnt) = RowTotVal(tabcnt) + IIf(IsDBNull(temp_rs(type).Value), 0, temp_rs(type))
                        PageTotPos(tabcnt) = Tempstr2
                    End If

                Next tabcnt ' Page Total Variable Initialiser

                If type > 0 Then
                    Tempstr3 = CInt(Tempstr3) + CInt(ColumnWidth(type - 1)) + 2
                ElseIf (SNoSuppFlag = True) Then
                    Tempstr3 = 4
                Else : Tempstr3 = 12
                End If
                For tabcnt1 = 0 To TotGrncols - 1
                    If temp_rs(type).Name = GrandTotcol(tabcnt1) Then
                        GrandTotVal(tabcnt1) = GrandTotVal(tabcnt1) + IIf(IsDBNull(temp_rs(type).Value), 0, temp_rs(type))
                        GrandTotPos(tabcnt1) = Tempstr3
                    End If

                Next tabcnt1 'Grand Total Variable Initialiser
            Next 'itrating each column values

            PrintdetailContent80Col(ColumnContent, OrgHead1, HeadText)
            temp_rs.MoveNext()
            i = i + 1

        Loop

    End Sub
    ''' <summary>
    ''' 80-column counterpart of PrintDetailSupp132Col. Runs of equal first-field values share one
    ''' serial number, and the first ColSupress columns are blanked on repeats. Totals are read back
    ''' from the cell text.
    ''' </summary>
    Public Sub PrintDetailSupp80Col(ByVal temp_rs As ADODB.Recordset)
        Dim prevVal As String
        Dim Tempstr2, Tempstr3 As String
        Dim tabcnt, tabcnt1, i As Integer
        Dim Compval As Boolean
        Tempstr2 = 0
        Tempstr3 = 0
        Dim OrgHead1, HeadText As String
        Dim tempstr4 As String
        OrgHead1 = RptTitle
        HeadText = ColHeadings
        'Compval to compare previous value
        ReDim ColumnContent(Ncols - 1)
        ReDim ColumnAlign(Ncols - 1)
        Dim type As Integer

        For type = 0 To Ncols - 1
            If temp_rs(type).type = 2 Or temp_rs(type).type = 3 Or temp_rs(type).type = 5 Or _
                temp_rs(type).type = 6 Or temp_rs(type).type = 20 Or _
                temp_rs(type).type = 16 Or temp_rs(type).type = 14 Or _
                temp_rs(type).type = 139 Then
                ColumnAlign(type) = "Right"
            Else
                ColumnAlign(type) = "Left"
            End If
        Next type
        temp_rs.MoveFirst()

        For i = 1 To temp_rs.RecordCount
            ' Set to 4 for every row, then column 0 below resets both offsets to 4 or 12 by
            ' SNoSuppFlag.
            Tempstr2 = 4
            Tempstr3 = 4

            If i = 1 Then
                GroupVal = temp_rs(0).Value
                prevVal = temp_rs(0).Value
                SNo = 1
                tempstr4 = 1
            ElseIf prevVal = temp_rs(0).Value Then
                GroupVal = ""
                If Len(SNo) > 0 Then
                    tempstr4 = SNo
                End If
                SNo = ""
                Compval = True
            Else
                Compval = False
                SNo = Val(tempstr4) + 1
                tempstr4 = SNo
                prevVal = temp_rs(0).Value
                GroupVal = temp_rs(0).Value
            End If
            For type = 0 To Ncols - 1
                If temp_rs(type).type = 5 Or temp_rs(type).type = 6 Or temp_rs(type).type = 14 Or _
                    temp_rs(type).type = 139 Or temp_rs(type).type = 131 Then
                    If type > 0 Then
                        ColumnContent(type) = FormatText(IIf(IsDBNull(temp_rs(type).Value), 0, temp_rs(type)), 11, 2)
                    Else
                        If temp_rs(type).NumericScale > 0 Then
                            ColumnContent(type) = FormatText(IIf(IsDBNull(temp_rs(type).Value), 0, temp_rs(type)), 11, 2)
                        Else
                            ColumnContent(type) = IIf(IsDBNull(temp_rs(type).Value), 0, temp_rs(type))
                        End If
                    End If
                ElseIf temp_rs(type).type = 7 Or temp_rs(type).type = 133 Or _
                    temp_rs(type).type = 134 Or temp_rs(type).type = 135 Then
                    If Not IsDBNull(temp_rs(type).Value) Then
                        ColumnContent(type) = FormatDate(CDate(temp_rs(type).Value))
                    Else
                        ColumnContent(type) = temp_rs(type).Value & ""
                    End If
                Else : ColumnContent(type) = IIf(IsDBNull(temp_rs(type).Value), "", temp_rs(type)) & ""
                End If
                If Compval = True Then
                    If type <= ColSupress - 1 Then
                        ColumnContent(type) = ""
                    End If
                End If


                If type > 0 Then
                    Tempstr2 = CInt(Tempstr2) + CInt(ColumnWidth(type - 1)) + 2
                Else
                    Tempstr2 = IIf(SNoSuppFlag, 4, 12)
                End If

                For tabcnt = 0 To Totpgcols - 1
                    If IsDBNull(ColumnContent(type)) Then
                        ColumnContent(type) = ""
                    End If
                    If temp_rs(type).Name = PagetotCol(tabcnt) Then

                        RowTotVal(tabcnt) = RowTotVal(tabcnt) + Val(IIf(String.IsNullOrEmpty(ColumnContent(type)), 0, ColumnContent(type)))
                        PageTotPos(tabcnt) = Tempstr2
                    End If

                Next tabcnt ' Page Total Variable Initialiser

                If type > 0 Then
                    Tempstr3 = CInt(Tempstr3) + CInt(ColumnWidth(type - 1)) + 2
                Else
                    Tempstr3 = IIf(SNoSuppFlag, 4, 12)
                End If

                For tabcnt1 = 0 To TotGrncols - 1
                    If IsDBNull(ColumnContent(type)) Then
                        ColumnContent(type) = ""
                    End If
                    If temp_rs(type).Name = GrandTotcol(tabcnt1) Then
                        GrandTotVal(tabcnt1) = GrandTotVal(tabcnt1) + Val(IIf(String.IsNullOrEmpty(ColumnContent(type)), 0, ColumnContent(type)))
                        GrandTotPos(tabcnt1) = Tempstr3
                    End If
                Next tabcnt1 'Grand Total Variable Initialise
            Next type

            PrintdetailContent80Col(ColumnContent, OrgHead1, HeadText)
            temp_rs.MoveNext()

        Next i
    End Sub
    ''' <summary>
    ''' Lays out one row as fixed-width cells and calls itself for each continuation line until
    ''' every cell is used up. A cell longer than its width is cut at the last space in the right
    ''' half of the width, or hard at the width if there is none. The rest stays in ColArray for the
    ''' next line. The row's totals join the page sums just before its first line prints.
    ''' </summary>
    Public Sub PrintdetailContent80Col(ByVal ColArray() As String, ByVal RepTitle As String, ByVal RepHeading As String)
        Dim TempStr, TempContents As String
        Dim index As Object
        If SNoSuppFlag = False Then
            If HasMoreContent = True Then
                TempStr = Space(12)
            Else : TempStr = Space(4) & SNo & StrDup(6 - Len(SNo), " ") & Space(2)
            End If
        Else : TempStr = Space(4)
        End If


        ' The length test uses the StrFormat text, which keeps the length, so positions found in
        ' it also slice the raw ColArray entry correctly.
        For i = 0 To Ncols - 1
            TempContents = ColArray(i)
            TempContents = StrFormat(TempContents)

            If Len(TempContents) > ColumnWidth(i) Then
                content = Left(TempContents, ColumnWidth(i))

                index = 0
                ' Example with width 10 and "Paid in advance now": the first 10 characters are
                ' "Paid in ad", and positions 9 down to 6 are searched. The space at 8 puts "Paid
                ' in" on this line and leaves "advance now", which the next line cuts to
                ' "advance", leaving "now".
                For index1 = Len(content) - 1 To ColumnWidth(i) / 2 + 1 Step -1
                    If Mid(content, index1, 1) = " " Then
                        index = index1
                        Exit For
                    End If
                Next index1
                ' When a space is found, the shorter slice is padded to the width. A hard cut is
                ' already exactly the width, so only the 2-space gap is added.
                If index > 0 Then
                    content = Left(content, index - 1)
                    TempContents = Mid(TempContents, Len(content) + 2)
                    ColArray(i) = Mid(ColArray(i), Len(content) + 2)
                    content = content & Space(ColumnWidth(i) - Len(content)) & Space(2)
                Else
                    content = content & Space(2)
                    TempContents = Mid(TempContents, ColumnWidth(i) + 1)
                    ColArray(i) = Mid(ColArray(i), ColumnWidth(i) + 1)
                End If
                TempStr = TempStr & content
            Else

                ' A cell that fits is padded on the side ColumnAlign sets and then cleared, so
                ' continuation lines leave the column blank.
                If ColumnAlign(i) = "Right" Then
                    TempStr = TempStr & Space(ColumnWidth(i) - Len(TempContents)) & TempContents & Space(2)
                Else : TempStr = TempStr & TempContents & Space(ColumnWidth(i) - Len(TempContents)) & Space(2)
                End If

                TempContents = ""
                ColArray(i) = ""
            End If


        Next i

        ' Decided from what is left in ColArray; the next call reads it to print a blank serial
        ' slot instead of SNo.
        HasMoreContent = False

        For i = 0 To Ncols - 1
            If ColArray(i) <> "" Then
                HasMoreContent = True
                Exit For
            End If
        Next i
        ' Page break before printing: page totals, footer, form feed (Chr(12)) and a fresh header.
        ' The row then starts on the new page and its totals count there.
        If lineNo > 55 Then
            lineNo = lineNo + 1
            PageTotPrint80col()
            ReportFooter80Col()
            Print(1, Chr(12))
            lineNo = 0
            pageNo = pageNo + 1
            ReportHeader80Col()
        End If

        ' A row that continues needs room for another line, so it breaks earlier, once past 53.
        If HasMoreContent = True Then

            If lineNo > 53 Then
                lineNo = lineNo + 1
                PageTotPrint80col()
                ReportFooter80Col()
                Print(1, Chr(12))
                lineNo = 0
                pageNo = pageNo + 1
                ReportHeader80Col()
            End If
            AddRowTotals()
            PrintLine(1, cpi_15 & tempstr)
            lineNo = lineNo + 1
            ' Each level prints one line; the recursion stops at the call that finds no text left.
            PrintdetailContent80Col(ColArray, RepTitle, RepHeading)
        Else
            AddRowTotals()
            PrintLine(1, cpi_15 & tempstr)
            lineNo = lineNo + 1
            Exit Sub
        End If

    End Sub
    ''' <summary>
    ''' Wide counterpart of PrintDetail80Col, reading RecordCount rows from the first. An empty
    ''' recordset returns before MoveFirst, and a count of -1 writes nothing.
    ''' </summary>
    Public Sub PrintDetail132Col(ByVal temp_rs As ADODB.Recordset)
        'OrgHead1 is finally equal to RptTitle;
        Dim Tempstr2, Tempstr3 As String
        Tempstr2 = 0
        Tempstr3 = 0
        Dim tabcnt, tabcnt1, i As Integer

        Dim OrgHead1 As String
        Dim Type As Integer
        Dim HeadText As String
        OrgHead1 = RptTitle

        HeadText = ColHeadings
        ReDim ColumnContent(Ncols - 1)
        ReDim ColumnAlign(Ncols - 1)
        'when the cursor is at end of file it will not set column alignment.
        'it will throw runtime error.
        For Type = 0 To Ncols - 1
            If temp_rs(Type).type = 2 Or temp_rs(Type).type = 3 Or temp_rs(Type).type = 5 Or _
                temp_rs(Type).type = 6 Or temp_rs(Type).type = 20 Or _
                temp_rs(Type).type = 16 Or temp_rs(Type).type = 14 Or temp_rs(Type).type = 139 _
                Or temp_rs(Type).type = 131 Then

                ColumnAlign(Type) = "Right"
            Else
                ColumnAlign(Type) = "Left"
            End If
        Next Type
        If temp_rs.EOF Then Exit Sub
        temp_rs.MoveFirst()

        For i = 1 To temp_rs.RecordCount
            'Initialised because in between line contains only char.
            'No numeric values not equal to zero.
            If SNoSuppFlag = True Then
                Tempstr2 = 4
                Tempstr3 = 4
            Else
                Tempstr2 = 12
                Tempstr3 = 12
            End If
            SNo = i


            For Type = 0 To Ncols - 1
                If temp_rs(Type).type = 5 Or temp_rs(Type).type = 6 Or temp_rs(Type).type = 14 Or temp_rs(Type).type = 139 Or temp_rs(Type).type = 131 Then
                    If Type > 0 Then
                        ColumnContent(Type) = FormatText(IIf(IsDBNull(temp_rs(Type).Value), 0, temp_rs(Type)), 11, 2)
                    Else
                        If temp_rs(Type).NumericScale > 0 Then
                            ColumnContent(Type) = FormatText(IIf(IsDBNull(temp_rs(Type).Value), 0, temp_rs(Type)), 11, 2)
                        Else
                            ColumnContent(Type) = IIf(IsDBNull(temp_rs(Type).Value), 0, temp_rs(Type))
                        End If
                    End If
                ElseIf temp_rs(Type).type = 7 Or temp_rs(Type).type = 133 Or temp_rs(Type).type = 134 Or temp_rs(Type).type = 135 Then
                    If Not IsDBNull(temp_rs(Type).Value) Then
                        ColumnContent(Type) = FormatDate(CDate(temp_rs(Type).Value))
                    Else
                        ColumnContent(Type) = temp_rs(Type).Value & ""
                    End If
                Else : ColumnContent(Type) = IIf(IsDBNull(temp_rs(Type).Value), "", temp_rs(Type))
                End If


                If Type > 0 Then
                    Tempstr2 = CInt(Tempstr2) + CInt(ColumnWidth(Type - 1)) + 2
                ElseIf (SNoSuppFlag = True) Then
                    Tempstr2 = 4
                Else : Tempstr2 = 12
                End If

                For tabcnt = 0 To Totpgcols - 1
                    If temp_rs(Type).Name = PagetotCol(tabcnt) Then
                        RowTotVal(tabcnt) = RowTotVal(tabcnt) + IIf(IsDBNull(temp_rs(Type).Value), 0, temp_rs(Type))
                        PageTotPos(tabcnt) = Tempstr2
                    End If

                Next tabcnt ' Page Total Variable Initialiser
                If Type > 0 Then
                    Tempstr3 = CInt(Tempstr3) + CInt(ColumnWidth(Type - 1)) + 2
                ElseIf (SNoSuppFlag = True) Then
                    Tempstr3 = 4
                Else : Tempstr3 = 12
                End If
                For tabcnt1 = 0 To TotGrncols - 1
                    If temp_rs(Type).Name = GrandTotcol(tabcnt1) Then
                        GrandTotVal(tabcnt1) = GrandTotVal(tabcnt1) + IIf(IsDBNull(temp_rs(Type).Value), 0, temp_rs(Type))
                        GrandTotPos(tabcnt1) = Tempstr3
                    End If

                Next tabcnt1 'Grand Total Variable Initialiser
            Next 'itrating each column values

            PrintdetailContent132Col(ColumnContent, OrgHead1, HeadText)
            temp_rs.MoveNext()

        Next i


    End Sub
    ''' <summary>
    ''' Wraps and breaks pages the same way as PrintdetailContent80Col, for wide pages. Here the
    ''' page totals print before lineNo is raised, and a row's last line adds 2 to lineNo.
    ''' </summary>
    Public Sub PrintdetailContent132Col(ByVal ColArray() As String, ByVal RepTitle As String, ByVal RepHeading As String)
        Dim TempStr, TempContents As String
        Dim index As Object

        If SNoSuppFlag = False Then
            If HasMoreContent = False Then
                TempStr = Space(4) & SNo & StrDup(6 - Len(SNo), " ") & Space(2)
            Else
                TempStr = Space(12)
            End If
        Else : TempStr = Space(4)
        End If


        For i = 0 To Ncols - 1
            TempContents = ColArray(i)
            TempContents = StrFormat(TempContents)

            If Len(TempContents) > ColumnWidth(i) Then
                content = Left(TempContents, ColumnWidth(i))

                index = 0
                For index1 = Len(content) - 1 To ColumnWidth(i) / 2 + 1 Step -1
                    If Mid(content, index1, 1) = " " Then
                        index = index1
                        Exit For

                    End If
                Next index1
                If index > 0 Then
                    content = Left(content, index - 1)
                    TempContents = Mid(TempContents, Len(content) + 2)
                    ColArray(i) = Mid(ColArray(i), Len(content) + 2)
                    content = content & Space(ColumnWidth(i) - Len(content)) & Space(2)
                Else
                    content = content & Space(2)
                    TempContents = Mid(TempContents, ColumnWidth(i) + 1)
                    ColArray(i) = Mid(ColArray(i), ColumnWidth(i) + 1)
                End If
                TempStr = TempStr & content
            Else

                If ColumnAlign(i) = "Right" Then
                    TempStr = TempStr & Space(ColumnWidth(i) - Len(TempContents)) & TempContents & Space(2)
                Else : TempStr = TempStr & TempContents & Space(ColumnWidth(i) - Len(TempContents)) & Space(2)
                End If

                TempContents = ""
                ColArray(i) = ""
            End If

        Next i
        HasMoreContent = False

        For i = 0 To Ncols - 1
            If ColArray(i) <> "" Then
                HasMoreContent = True
                Exit For
            End If
        Next i
        If lineNo > 55 Then
            PageTotPrint132col()
            lineNo = lineNo + 1
            ReportFooter132Col()
            Print(1, Chr(12))
            lineNo = 0
            pageNo = pageNo + 1
            ReportHeader132Col()
        End If
        If HasMoreContent = True Then

            If lineNo > 53 Then
                PageTotPrint132col()
                lineNo = lineNo + 1
                ReportFooter132Col()
                Print(1, Chr(12))
                lineNo = 0
                pageNo = pageNo + 1
                ReportHeader132Col()
            End If
            AddRowTotals()
            PrintLine(1, cpi_15 & tempstr)
            lineNo = lineNo + 1
            PrintdetailContent132Col(ColArray, RepTitle, RepHeading)
        Else
            AddRowTotals()
            PrintLine(1, cpi_15 & tempstr)
            lineNo = lineNo + 2
            Exit Sub
        End If

    End Sub
    ''' <summary>
    ''' Heading rows wrap the same way as detail rows. "Debit" and "Credit" are right-aligned over
    ''' their amounts and every other heading is left-aligned. "Sno." appears in the serial slot on
    ''' the first heading line only. The heading's HasMoreContent is its own parameter, not the row
    ''' writers' field, so a heading printed at a page break inside a wrapped row leaves that row's
    ''' continuation state alone.
    ''' </summary>
    Public Sub PrintHeadingContent(ByVal Colshead() As String, Optional ByVal HasMoreContent As Boolean = False)
        Dim TempStr, TempContents As String
        Dim index As Object

        If SNoSuppFlag = True Then
            TempStr = Space(4)
        ElseIf HasMoreContent = False Then
            TempStr = Space(4) & "Sno.  " & Space(2)
        Else
            TempStr = Space(12)
        End If

        For i = 0 To Ncols - 1
            ' Titles wrap by the same rule as cells. At width 8, "Total Amount" becomes "Total"
            ' over "Amount", but "Net Amount" has its space at 4, below the searched range of 7 to
            ' 5, so it is cut hard into "Net Amou" and "nt".
            If Len(Colshead(i)) > ColumnWidth(i) Then
                TempContents = Left(Colshead(i), ColumnWidth(i))

                index = 0
                For index1 = Len(TempContents) - 1 To ColumnWidth(i) / 2 + 1 Step -1
                    If Mid(TempContents, index1, 1) = " " Then
                        index = index1
                        Exit For
                    End If
                Next index1
                If index > 0 Then
                    TempContents = Left(TempContents, index - 1)
                    Colshead(i) = Mid(Colshead(i), Len(TempContents) + 2)
                    TempContents = TempContents & Space(ColumnWidth(i) - Len(TempContents)) & Space(2)
                Else
                    TempContents = TempContents & Space(2)
                    Colshead(i) = Mid(Colshead(i), ColumnWidth(i) + 1)
                End If
                TempStr = TempStr & TempContents
            ElseIf (Colshead(i) = "Debit") Or (Colshead(i) = "Credit") Then
                TempStr = TempStr & Space(ColumnWidth(i) - Len(Colshead(i))) & Colshead(i) & Space(2)
                Colshead(i) = ""
            Else
                TempStr = TempStr & Colshead(i) & Space(ColumnWidth(i) - Len(Colshead(i))) & Space(2)
                Colshead(i) = ""
            End If

        Next i
        HasMoreContent = False
        For i = 0 To Ncols - 1
            If Colshead(i) <> "" Then
                HasMoreContent = True
                Exit For
            End If
        Next i

        If HasMoreContent = True Then
            PrintLine(1, TempStr)
            lineNo = lineNo + 1
            PrintHeadingContent(Colshead, HasMoreContent)
        Else
            PrintLine(1, TempStr)
            lineNo = lineNo + 2
            Exit Sub
        End If


    End Sub
    ''' <summary>
    ''' Pads with blank lines until the counter passes 58, then prints the run date at column 10 and
    ''' the page number at column 110. From lineNo 56 it prints three blank lines, for 56, 57 and
    ''' 58; from 60 it prints none. It drives the shared i field.
    ''' </summary>
    Public Sub ReportFooter132Col()
        i = lineNo
        Do While i <= 58
            PrintLine(1, Tab(0), "")
            lineNo = lineNo + 1
            i = i + 1
        Loop
        PrintLine(1, Tab(10), "Report run on :" & Today, Tab(110), "Page No : " & pageNo & "")
    End Sub
    ''' <summary>
    ''' Same footer for 80 columns, with the page number at column 70.
    ''' </summary>
    Public Sub ReportFooter80Col()
        i = lineNo
        Do While i <= 58
            PrintLine(1, Tab(0), "")
            lineNo = lineNo + 1
            i = i + 1
        Loop
        PrintLine(1, Tab(10), "Report run on :" & Today, Tab(70), "Page No : " & pageNo & "")
    End Sub
    ''' <summary>
    ''' Splits TotPagewise and TotGrand at ';' into total column names and resets the sums; for
    ''' "Debit;Credit" Totpgcols becomes 2. It must run before any row writer, since they index
    ''' PagetotCol, RowTotVal and the offset arrays. Both strings are consumed, so a second call
    ''' without setting them again gives no total columns.
    ''' </summary>
    Public Sub TotalAnalysis()
        Totpgcols = 0
        While Len(TotPagewise) > 0
            Totpgcols = Totpgcols + 1
            ReDim Preserve PagetotCol(Totpgcols - 1)

            If InStr(TotPagewise, ";") > 0 Then
                PagetotCol(Totpgcols - 1) = Left(TotPagewise, InStr(TotPagewise, ";") - 1)
            Else : PagetotCol(Totpgcols - 1) = TotPagewise
            End If
            TotPagewise = Mid(TotPagewise, Len(PagetotCol(Totpgcols - 1)) + 2)
        End While

        TotGrncols = 0
        While Len(TotGrand) > 0
            TotGrncols = TotGrncols + 1
            ReDim Preserve GrandTotcol(TotGrncols - 1)

            If InStr(TotGrand, ";") > 0 Then
                GrandTotcol(TotGrncols - 1) = Left(TotGrand, InStr(TotGrand, ";") - 1)
            Else : GrandTotcol(TotGrncols - 1) = TotGrand
            End If

            TotGrand = Mid(TotGrand, Len(GrandTotcol(TotGrncols - 1)) + 2)
        End While
        ' The value and offset arrays get one slot more than there are names, and only 0 to count
        ' - 1 are used. RowTotVal is re-dimensioned without Preserve, so it starts at zero.
        ReDim Preserve PageTotVal(Totpgcols)
        ReDim RowTotVal(Totpgcols)
        ReDim Preserve GrandTotVal(TotGrncols)
        ReDim Preserve PageTotPos(Totpgcols)
        ReDim Preserve GrandTotPos(TotGrncols)
        ' Page and grand sums are zeroed only here, so each new report needs this call again.
        For i = 0 To Totpgcols - 1
            PageTotVal(i) = 0
        Next i
        For i = 0 To TotGrncols - 1
            GrandTotVal(i) = 0
        Next i

    End Sub
    ''' <summary>
    ''' Returns the text with each CR and each LF replaced by one space, so a CR-LF pair becomes two
    ''' spaces and the length never changes. The content writers rely on that equal length. An empty
    ''' string returns empty.
    ''' </summary>
    Public Function StrFormat(ByVal st As String) As String
        Dim i
        Dim MainString As Object = ""
        For i = 1 To Len(st)
            If Asc(Mid(st, i, 1)) = 13 Then
                MainString = MainString & " "
            ElseIf Asc(Mid(st, i, 1)) = 10 Then
                MainString = MainString & " "
            Else : MainString = MainString & Mid(st, i, 1)
            End If
        Next i
        Return MainString
    End Function

    ''' <summary>
    ''' When any page-total column exists, prints the page sums between two rules. Label and values
    ''' go out with Print, so they share one line. Each value comes from FormatText(..., 12, 2) and
    ''' is right-justified in 13 characters starting at Tab(offset + 1), then its sum is zeroed.
    ''' </summary>
    Public Sub PageTotPrint132col()
        Dim value As String
        If Totpgcols > 0 Then
            Line132Col()
            Print(1, Tab(5), "Page Total :")
            For i = 0 To Totpgcols - 1
                value = FormatText(PageTotVal(i), 12, 2)

                ' For "1234.50" (7 characters) six spaces come first; with an offset of 24 the
                ' field fills columns 25 to 37.
                Print(1, Tab(PageTotPos(i) + 1), strdup(13 - Len(value), " ") & value & Space(2))
                PageTotVal(i) = 0

            Next i
            Line132Col()
        End If
    End Sub

    ''' <summary>
    ''' Same as PageTotPrint132col with the 130-dash rule, printed before the totals only.
    ''' </summary>
    Public Sub PageTotPrint80col()
        Dim value As String
        If Totpgcols > 0 Then
            Line80Col()
            Print(1, Tab(5), "Page Total :")
            For i = 0 To Totpgcols - 1
                value = FormatText(PageTotVal(i), 12, 2)

                Print(1, Tab(PageTotPos(i) + 1), strdup(13 - Len(value), " ") & value & Space(2))
                PageTotVal(i) = 0

            Next i
        End If

    End Sub
    ''' <summary>
    ''' Moves the row's amounts into the page sums and clears them, so a call on a continuation line
    ''' adds nothing.
    ''' </summary>
    Private Sub AddRowTotals()
        For i = 0 To Totpgcols - 1
            PageTotVal(i) = PageTotVal(i) + RowTotVal(i)
            RowTotVal(i) = 0
        Next i
    End Sub
    ''' <summary>
    ''' Prints the grand sums between two rules, with the label only when grand-total columns exist.
    ''' The sums are not reset, so a second call prints the same figures.
    ''' </summary>
    Public Sub GrandTotPrint132col()
        Dim value As String

        Line132Col()
        If TotGrncols > 0 Then

            Print(1, Tab(5), "Grand Total :")

        End If
        For i = 0 To TotGrncols - 1
            value = FormatText(GrandTotVal(i), 12, 2)
            Print(1, Tab(GrandTotPos(i) + 1), strdup(13 - Len(value), " ") & value & Space(2))
        Next i
        Line132Col()
    End Sub
    ''' <summary>
    ''' 80-column grand totals. When ReportName is "daybook", each value is right-justified in 18
    ''' characters instead of 13, so it ends five columns further right.
    ''' </summary>
    Public Sub GrandTotPrint80col()
        Dim value As String
        Line80Col()
        If TotGrncols > 0 Then
            Print(1, Tab(5), "Grand Total :")
        End If
        For i = 0 To TotGrncols - 1
            value = FormatText(GrandTotVal(i), 12, 2)
            If ReportName = "daybook" Then
                Print(1, Tab(GrandTotPos(i) + 1), strdup(18 - Len(value), " ") & value & Space(2))
            Else : Print(1, Tab(GrandTotPos(i) + 1), strdup(13 - Len(value), " ") & value & Space(2))
            End If

        Next i
        Line80Col()
    End Sub
    ''' <summary>
    ''' Writes rows grouped by the first field. A run's first row shows the value and the next
    ''' serial number; its later rows show a single space in both, so values X, X, Y get serials 1,
    ''' blank, 2. Offsets here start at 12 whatever SNoSuppFlag says. Totals add the raw field
    ''' values.
    ''' </summary>
    Public Sub PrintGroup80Col(ByVal temp_rs As ADODB.Recordset)
        ' Local names for the field type codes that decide right alignment and number formatting
        ' in this method.
        Const adBigInt = 20, adCurrency = 6, adDecimal = 14, adDouble = 5, adInteger = 3, adNumeric = 131, adSmallInt = 2, adTinyInt = 16, adVarNumeric = 139
        Dim Tempstr2, Tempstr3 As String
        Dim tabcnt, tabcnt1, i As Integer
        Dim OrgHead1 As String
        Dim Type As Integer
        Dim HeadText As String

        OrgHead1 = RptTitle
        HeadText = ColHeadings
        ReDim ColumnContent(Ncols - 1)
        ReDim ColumnAlign(Ncols - 1)
        For Type = 0 To Ncols - 1
            If temp_rs(Type).type = adSmallInt Or temp_rs(Type).type = adInteger Or temp_rs(Type).type = adDouble Or _
                temp_rs(Type).type = adCurrency Or temp_rs(Type).type = adBigInt Or _
                temp_rs(Type).type = adTinyInt Or temp_rs(Type).type = adDecimal Or temp_rs(Type).type = adVarNumeric Then
                ColumnAlign(Type) = "Right"
            Else
                ColumnAlign(Type) = "Left"
            End If
        Next Type
        temp_rs.MoveFirst()

        GroupVal = ""
        Dim prevVal As String
        Dim Tempstr4 As String
        For i = 1 To temp_rs.RecordCount
            Tempstr2 = 12
            Tempstr3 = 12

            If i = 1 Then
                GroupVal = temp_rs(0)
                prevVal = temp_rs(0)
                SNo = 1
                Tempstr4 = 1
            ElseIf prevVal = temp_rs(0) Then
                GroupVal = " "
                SNo = " "
            Else
                Tempstr4 = Val(Tempstr4) + 1
                SNo = Tempstr4
                prevVal = temp_rs(0)
                GroupVal = temp_rs(0)

            End If
            For Type = 0 To Ncols - 1
                ' Numeric fields with a NumericScale above 0 get two decimals. Other fields print
                ' their value, a null as empty. Column 0 always shows GroupVal instead.
                If temp_rs(Type).type = adDouble Or temp_rs(Type).type = adCurrency Or _
                    temp_rs(Type).type = adDecimal Or temp_rs(Type).type = adVarNumeric Or temp_rs(Type).type = adNumeric Then
                    If temp_rs(Type).NumericScale > 0 Then
                        ColumnContent(Type) = IIf((Type > 0), FormatText(temp_rs(Type), 11, 2), GroupVal)
                    Else : ColumnContent(Type) = IIf((Type > 0), IIf(IsDBNull(temp_rs(Type).Value), "", temp_rs(Type)), GroupVal)
                    End If
                Else
                    ColumnContent(Type) = IIf((Type > 0), IIf(IsDBNull(temp_rs(Type).Value), "", temp_rs(Type)), GroupVal)
                End If


                If Type > 0 Then
                    Tempstr2 = CInt(Tempstr2) + CInt(ColumnWidth(Type - 1)) + 2
                End If

                For tabcnt = 0 To Totpgcols - 1
                    If temp_rs(Type).Name = PagetotCol(tabcnt) Then
                        RowTotVal(tabcnt) = RowTotVal(tabcnt) + IIf(IsDBNull(temp_rs(Type).Value), 0, temp_rs(Type))
                        PageTotPos(tabcnt) = Tempstr2
                    End If
                Next tabcnt ' Page Total Variable Initialiser

                If (Type > 0) Then
                    Tempstr3 = CInt(Tempstr3) + CInt(ColumnWidth(Type - 1)) + 2
                End If
                For tabcnt1 = 0 To TotGrncols - 1
                    If temp_rs(Type).Name = GrandTotcol(tabcnt1) Then
                        GrandTotVal(tabcnt1) = GrandTotVal(tabcnt1) + IIf(IsDBNull(temp_rs(Type).Value), 0, temp_rs(Type))
                        GrandTotPos(tabcnt1) = Tempstr3
                    End If

                Next tabcnt1 'Grand Total Variable Initialiser
            Next 'itrating each column values
            PrintGroupContent80Col(ColumnContent, OrgHead1, HeadText)
            temp_rs.MoveNext()

        Next i


    End Sub
    ''' <summary>
    ''' Prints a group row's first line with the same cell wrapping as PrintdetailContent80Col. Any
    ''' continuation goes to PrintdetailContent80Col, which finds HasMoreContent set and leaves the
    ''' serial slot blank. The serial slot is printed whatever SNoSuppFlag says, and only the
    ''' 55-line limit is checked here, before the row totals move into the page sums.
    ''' </summary>
    Public Sub PrintGroupContent80Col(ByVal ColArray() As String, ByVal RepTitle As String, ByVal RepHeading As String)
        Dim TempStr, TempContents, Tempstr2 As String
        Dim index As Object

        If HasMoreContent = False Then
            TempStr = Space(4) & SNo & StrDup(6 - Len(SNo), " ") & Space(2)
        Else : TempStr = Space(12)
        End If

        For i = 0 To Ncols - 1

            Tempstr2 = ColArray(i)
            Tempstr2 = StrFormat(Tempstr2)

            If Len(Tempstr2) > ColumnWidth(i) Then
                TempContents = Left(ColArray(i), ColumnWidth(i))
                index = 0
                For index1 = Len(TempContents) - 1 To ColumnWidth(i) / 2 + 1 Step -1
                    If Mid(TempContents, index1, 1) = " " Then
                        index = index1
                        Exit For
                    End If
                Next index1

                If index > 0 Then
                    TempContents = Left(TempContents, index - 1)
                    Tempstr2 = Mid(Tempstr2, Len(TempContents) + 2)
                    ColArray(i) = Mid(ColArray(i), Len(TempContents) + 2)
                    TempContents = TempContents & Space(ColumnWidth(i) - Len(TempContents)) & Space(2)
                Else
                    TempContents = TempContents & Space(2)
                    Tempstr2 = Mid(Tempstr2, ColumnWidth(i) + 1)
                    ColArray(i) = Mid(ColArray(i), ColumnWidth(i) + 1)
                End If
                TempStr = TempStr & TempContents
            Else

                If ColumnAlign(i) = "Right" Then
                    TempStr = TempStr & Space(ColumnWidth(i) - Len(Tempstr2)) & Tempstr2 & Space(2)
                Else : TempStr = TempStr & Tempstr2 & Space(ColumnWidth(i) - Len(Tempstr2)) & Space(2)
                End If
                Tempstr2 = ""
                ColArray(i) = ""
            End If

        Next i
        HasMoreContent = False

        For i = 0 To Ncols - 1
            If ColArray(i) <> "" Then
                HasMoreContent = True
                Exit For
            End If
        Next i
        If lineNo > 55 Then
            lineNo = lineNo + 1
            PageTotPrint80col()
            ReportFooter80Col()
            Print(1, Chr(12))
            lineNo = 0
            pageNo = pageNo + 1
            ReportHeader80Col()
        End If
        AddRowTotals()
        If HasMoreContent = True Then
            PrintLine(1, cpi_15 & tempstr)
            lineNo = lineNo + 1
            PrintdetailContent80Col(ColArray, RepTitle, RepHeading)
        Else
            PrintLine(1, cpi_15 & tempstr)
            lineNo = lineNo + 1
            Exit Sub
        End If

    End Sub
    ''' <summary>
    ''' Wide counterpart of PrintGroup80Col; here the first offset follows SNoSuppFlag, 4 or 12,
    ''' matching PrintGroupContent132Col.
    ''' </summary>
    Public Sub PrintGroup132Col(ByVal temp_rs As ADODB.Recordset)
        Const adBigInt = 20, adCurrency = 6, adDecimal = 14, adDouble = 5, adInteger = 3, adNumeric = 131, adSmallInt = 2, adTinyInt = 16, adVarNumeric = 139
        Dim Tempstr2, Tempstr3 As String
        Dim tabcnt, tabcnt1, i As Integer
        Dim OrgHead1 As String
        Dim Type As Integer
        Dim HeadText As String

        OrgHead1 = RptTitle
        HeadText = ColHeadings

        ReDim ColumnContent(Ncols - 1)
        ReDim ColumnAlign(Ncols - 1)
        For Type = 0 To Ncols - 1
            If temp_rs(Type).type = adSmallInt Or temp_rs(Type).type = adInteger Or temp_rs(Type).type = adDouble Or _
                temp_rs(Type).type = adCurrency Or temp_rs(Type).type = adBigInt Or _
                temp_rs(Type).type = adTinyInt Or temp_rs(Type).type = adDecimal Or temp_rs(Type).type = adVarNumeric Then
                ColumnAlign(Type) = "Right"
            Else
                ColumnAlign(Type) = "Left"
            End If
        Next Type
        temp_rs.MoveFirst()

        GroupVal = ""
        Dim prevVal As String
        Dim Tempstr4 As String
        For i = 1 To temp_rs.RecordCount
            Tempstr2 = IIf(SNoSuppFlag, 4, 12)
            Tempstr3 = IIf(SNoSuppFlag, 4, 12)

            If i = 1 Then
                GroupVal = temp_rs(0)
                prevVal = temp_rs(0)
                SNo = 1
                Tempstr4 = 1
            ElseIf prevVal = temp_rs(0) Then
                GroupVal = " "
                SNo = " "
            Else
                Tempstr4 = Val(Tempstr4) + 1
                SNo = Tempstr4
                prevVal = temp_rs(0)
                GroupVal = temp_rs(0)

            End If
            For Type = 0 To Ncols - 1
                If temp_rs(Type).type = adDouble Or temp_rs(Type).type = adCurrency Or _
                    temp_rs(Type).type = adDecimal Or temp_rs(Type).type = adVarNumeric Or temp_rs(Type).type = adNumeric Then
                    If temp_rs(Type).NumericScale > 0 Then
                        ColumnContent(Type) = IIf((Type > 0), FormatText(temp_rs(Type), 11, 2), GroupVal)
                    Else : ColumnContent(Type) = IIf((Type > 0), IIf(IsDBNull(temp_rs(Type).Value), "", temp_rs(Type)), GroupVal)
                    End If
                Else
                    ColumnContent(Type) = IIf((Type > 0), IIf(IsDBNull(temp_rs(Type).Value), "", temp_rs(Type)), GroupVal)
                End If


                If Type > 0 Then
                    Tempstr2 = CInt(Tempstr2) + CInt(ColumnWidth(Type - 1)) + 2
                End If

                For tabcnt = 0 To Totpgcols - 1
                    If temp_rs(Type).Name = PagetotCol(tabcnt) Then
                        RowTotVal(tabcnt) = RowTotVal(tabcnt) + IIf(IsDBNull(temp_rs(Type).Value), 0, temp_rs(Type))
                        PageTotPos(tabcnt) = Tempstr2
                    End If
                Next tabcnt ' Page Total Variable Initialiser

                If (Type > 0) Then
                    Tempstr3 = CInt(Tempstr3) + CInt(ColumnWidth(Type - 1)) + 2
                End If
                For tabcnt1 = 0 To TotGrncols - 1
                    If temp_rs(Type).Name = GrandTotcol(tabcnt1) Then
                        GrandTotVal(tabcnt1) = GrandTotVal(tabcnt1) + IIf(IsDBNull(temp_rs(Type).Value), 0, temp_rs(Type))
                        GrandTotPos(tabcnt1) = Tempstr3
                    End If

                Next tabcnt1 'Grand Total Variable Initialiser
            Next 'itrating each column values
            PrintGroupContent132Col(ColumnContent, OrgHead1, HeadText)
            temp_rs.MoveNext()

        Next i


    End Sub
    ''' <summary>
    ''' Wide counterpart of PrintGroupContent80Col that respects SNoSuppFlag for the serial slot and
    ''' hands continuation lines to PrintdetailContent132Col.
    ''' </summary>
    Public Sub PrintGroupContent132Col(ByVal ColArray() As String, ByVal RepTitle As String, ByVal RepHeading As String)
        Dim TempStr, TempContents, Tempstr3 As String
        Dim index As Object

        If SNoSuppFlag = False Then
            If HasMoreContent = False Then
                TempStr = Space(4) & SNo & StrDup(6 - Len(SNo), " ") & Space(2)
            Else : TempStr = Space(12)
            End If
        Else
            TempStr = Space(4)
        End If

        For i = 0 To Ncols - 1

            Tempstr3 = ColArray(i)
            Tempstr3 = StrFormat(Tempstr3)

            If Len(Tempstr3) > ColumnWidth(i) Then
                TempContents = Left(ColArray(i), ColumnWidth(i))
                index = 0
                For index1 = Len(TempContents) - 1 To ColumnWidth(i) / 2 + 1 Step -1
                    If Mid(TempContents, index1, 1) = " " Then
                        index = index1
                        Exit For
                    End If
                Next index1

                If index > 0 Then
                    TempContents = Left(TempContents, index - 1)
                    Tempstr3 = Mid(Tempstr3, Len(TempContents) + 2)
                    ColArray(i) = Mid(ColArray(i), Len(TempContents) + 2)
                    TempContents = TempContents & Space(ColumnWidth(i) - Len(TempContents)) & Space(2)
                Else
                    TempContents = TempContents & Space(2)
                    Tempstr3 = Mid(Tempstr3, ColumnWidth(i) + 1)
                    ColArray(i) = Mid(ColArray(i), ColumnWidth(i) + 1)
                End If
                TempStr = TempStr & TempContents
            Else

                If ColumnAlign(i) = "Right" Then
                    TempStr = TempStr & Space(ColumnWidth(i) - Len(Tempstr3)) & Tempstr3 & Space(2)
                Else : TempStr = TempStr & Tempstr3 & Space(ColumnWidth(i) - Len(Tempstr3)) & Space(2)
                End If
                Tempstr3 = ""
                ColArray(i) = ""
            End If

        Next i
        HasMoreContent = False

        For i = 0 To Ncols - 1
            If ColArray(i) <> "" Then
                HasMoreContent = True
                Exit For
            End If
        Next i
        If lineNo > 55 Then
            lineNo = lineNo + 1
            PageTotPrint132col()
            ReportFooter132Col()
            Print(1, Chr(12))
            lineNo = 0
            pageNo = pageNo + 1
            ReportHeader132Col()
        End If
        AddRowTotals()
        If HasMoreContent = True Then
            PrintLine(1, cpi_15 & tempstr)
            lineNo = lineNo + 1
            PrintdetailContent132Col(ColArray, RepTitle, RepHeading)
        Else
            PrintLine(1, cpi_15 & tempstr)
            lineNo = lineNo + 1
            Exit Sub
        End If

    End Sub
    ''' <summary>
    ''' Returns the date as day/month/year with '/' separators whatever the culture's separator is.
    ''' Format replaces the '/' in the pattern with the current date separator. The character at
    ''' position 3, plus positions 4 and 5 when they are not digits, is taken as that separator and
    ''' replaced with '/'. A culture using '-' gives dd-MM-yyyy, which becomes dd/MM/yyyy.
    ''' </summary>
    Public Function FormatDate(ByVal InputDate As Date) As String
        Dim myDatesep As String
        Dim Tempstr1 As String
        If Not IsDBNull(InputDate) Then
            Tempstr1 = Format(InputDate, "dd/MM/yyyy")
            myDatesep = Mid(Tempstr1, 3, 1)
            If Not IsNumeric(Mid(Tempstr1, 4, 1)) Then
                myDatesep = myDatesep & Mid(Tempstr1, 4, 1)
            End If
            If Not IsNumeric(Mid(Tempstr1, 5, 1)) Then
                myDatesep = myDatesep & Mid(Tempstr1, 5, 1)
            End If
            Tempstr1 = Replace(Tempstr1, myDatesep, "/")
            Tempstr1 = Replace(Tempstr1, myDatesep, "/")
            FormatDate = Tempstr1
        End If
    End Function
    ''' <summary>
    ''' Parses a column spec exactly as Heading does, setting Ncols, ColumnWidth and colhead, but
    ''' prints nothing, so a layout can be set without a heading line.
    ''' </summary>
    Public Function MultiHeadingColWidth(ByVal ColHeadings As String)
        Ncols = 0
        Dim CWidth As Integer
        Dim tempcolhead = ColHeadings
        Dim Colheadleng As String
        Do While Len(tempcolhead) > 0
            Ncols = Ncols + 1
            ReDim Preserve colhead(Ncols - 1)
            If InStr(tempcolhead, ";") > 0 Then
                colhead(Ncols - 1) = Left(tempcolhead, InStr(tempcolhead, ";") - 1)
            Else : colhead(Ncols - 1) = tempcolhead
            End If
            tempcolhead = Mid(tempcolhead, Len(colhead(Ncols - 1)) + 2)
            ' getting the column width from the ColHeadings
            Colheadleng = Mid(colhead(Ncols - 1), InStr(colhead(Ncols - 1), "_") + 1)

            CWidth = Colheadleng

            ReDim Preserve ColumnWidth(Ncols - 1)
            ColumnWidth(Ncols - 1) = CWidth

            colhead(Ncols - 1) = Left(colhead(Ncols - 1), InStr(colhead(Ncols - 1), "_") - 1)
        Loop

    End Function
    ''' <summary>
    ''' Prints a row whose cells the caller has already formatted, with alignment from ColAlign, and
    ''' adds nothing to any total. Column 1 is cut at its first '/': the part before goes in the
    ''' cell. When this call ends the row, the part after is printed on its own line, indented by 4
    ''' + ColumnWidth(0) + 2 spaces. Each row ends with a blank line.
    ''' </summary>
    Public Sub PrintContent132Col(ByVal ColArray() As String, ByVal ColAlign() As String, ByVal RepTitle As String, ByVal RepHeading As String)
        Dim TempStr As String
        Dim index As Object
        Dim SplitColContent As String
        Dim FirstColContent As String
        If SNoSuppFlag = False Then
            If HasMoreContent = False Then
                TempStr = Space(4) & SNo & StrDup(6 - Len(SNo), " ") & Space(2)
            Else
                TempStr = Space(12)
            End If
        Else : TempStr = Space(4)
        End If


        For i = 0 To Ncols - 1
            ' For "Cash/Opening balance" in column 1, the cell shows "Cash" and "Opening balance"
            ' follows on the next line; with width 10 in column 0 that line is indented 16 spaces.
            If i = 1 Then
                If InStr(1, ColArray(i), "/") > 0 Then
                    FirstColContent = Left(ColArray(i), InStr(1, ColArray(i), "/") - 1)
                    SplitColContent = Mid(ColArray(i), InStr(1, ColArray(i), "/") + 1)
                Else
                    FirstColContent = ColArray(i)

                End If

            Else
                FirstColContent = ColArray(i)
            End If
            FirstColContent = StrFormat(FirstColContent)

            If Len(FirstColContent) > ColumnWidth(i) Then
                content = Left(FirstColContent, ColumnWidth(i))

                index = 0
                For index1 = Len(content) - 1 To ColumnWidth(i) / 2 + 1 Step -1
                    If Mid(content, index1, 1) = " " Then
                        index = index1
                        Exit For

                    End If
                Next index1
                If index > 0 Then
                    content = Left(content, index - 1)
                    FirstColContent = Mid(FirstColContent, Len(content) + 2)
                    ColArray(i) = Mid(ColArray(i), Len(content) + 2)
                    content = content & Space(ColumnWidth(i) - Len(content)) & Space(2)
                Else
                    content = content & Space(2)
                    FirstColContent = Mid(FirstColContent, ColumnWidth(i) + 1)
                    ColArray(i) = Mid(ColArray(i), ColumnWidth(i) + 1)
                End If
                TempStr = TempStr & content
            Else

                If ColAlign(i) = "Right" Then
                    TempStr = TempStr & Space(ColumnWidth(i) - Len(FirstColContent)) & FirstColContent & Space(2)
                Else : TempStr = TempStr & FirstColContent & Space(ColumnWidth(i) - Len(FirstColContent)) & Space(2)
                End If
                FirstColContent = ""
                ColArray(i) = ""
            End If

        Next i
        HasMoreContent = False

        For i = 0 To Ncols - 1
            If ColArray(i) <> "" Then
                HasMoreContent = True
                Exit For
            End If
        Next i

        If lineNo > 55 Then
            PageTotPrint132col()
            lineNo = lineNo + 1
            ReportFooter132Col()
            Print(1, Chr(12))
            lineNo = 0
            pageNo = pageNo + 1
            ReportHeader132Col()
        End If

        If HasMoreContent = True Then
            If lineNo > 53 Then
                PageTotPrint132col()
                lineNo = lineNo + 1
                ReportFooter132Col()
                Print(1, Chr(12))
                lineNo = 0
                pageNo = pageNo + 1
                ReportHeader132Col()
            End If
            PrintLine(1, cpi_15 & tempstr)
            lineNo = lineNo + 1
            PrintContent132Col(ColArray, ColAlign, RepTitle, RepHeading)
        Else

            PrintLine(1, cpi_15 & tempstr)
            lineNo = lineNo + 1
            If SplitColContent <> "" Then
                PrintLine(1, cpi_15 & Space(4) & Space(ColumnWidth(0)) & Space(2) & SplitColContent)
                lineNo = lineNo + 1
            End If
            PrintLine(1)
            lineNo = lineNo + 1

            Exit Sub
        End If

    End Sub

    ''' <summary>
    ''' 80-column form of PrintContent132Col without the '/' split: cells come preformatted,
    ''' alignment comes from ColAlign, and no totals are touched. Each continuation line adds 2 to
    ''' lineNo, and the last line and its blank line add 2 together.
    ''' </summary>
    Public Sub PrintContent80Col(ByVal ColArray() As String, ByVal ColAlign() As String, ByVal RepTitle As String, ByVal RepHeading As String)
        Dim TempStr, TempContents As String
        Dim index As Object
        If SNoSuppFlag = False Then
            If HasMoreContent = False Then
                TempStr = Space(4) & SNo & StrDup(6 - Len(SNo), " ") & Space(2)
            Else : TempStr = Space(12)
            End If
        Else
            TempStr = Space(4)
        End If
        For i = 0 To Ncols - 1
            TempContents = ColArray(i)
            TempContents = StrFormat(TempContents)
            If Len(TempContents) > ColumnWidth(i) Then
                content = Left(TempContents, ColumnWidth(i))
                index = 0
                For index1 = Len(content) - 1 To ColumnWidth(i) / 2 + 1 Step -1
                    If Mid(content, index1, 1) = " " Then
                        index = index1
                        Exit For
                    End If
                Next index1
                If index > 0 Then
                    content = Left(content, index - 1)
                    TempContents = Mid(TempContents, Len(content) + 2)
                    ColArray(i) = Mid(ColArray(i), Len(content) + 2)
                    content = content & Space(ColumnWidth(i) - Len(content)) & Space(2)
                Else
                    content = content & Space(2)
                    TempContents = Mid(TempContents, ColumnWidth(i) + 1)
                    ColArray(i) = Mid(ColArray(i), ColumnWidth(i) + 1)
                End If
                TempStr = TempStr & content
            Else

                If ColAlign(i) = "Right" Then
                    TempStr = TempStr & Space(ColumnWidth(i) - Len(TempContents)) & TempContents & Space(2)
                Else
                    TempStr = TempStr & TempContents & Space(ColumnWidth(i) - Len(TempContents)) & Space(2)
                End If

                TempContents = ""
                ColArray(i) = ""
            End If

        Next i
        HasMoreContent = False

        For i = 0 To Ncols - 1
            If ColArray(i) <> "" Then
                HasMoreContent = True
                Exit For
            End If
        Next i
        If lineNo > 55 Then
            PageTotPrint80col()
            lineNo = lineNo + 1
            ReportFooter80Col()
            Print(1, Chr(12))
            lineNo = 0
            pageNo = pageNo + 1
            ReportHeader80Col()
        End If
        If HasMoreContent = True Then

            If lineNo > 53 Then
                PageTotPrint80col()
                lineNo = lineNo + 1
                ReportFooter80Col()
                Print(1, Chr(12))
                lineNo = 0
                pageNo = pageNo + 1
                ReportHeader80Col()
            End If
            PrintLine(1, cpi_15 & tempstr)
            lineNo = lineNo + 2
            PrintContent80Col(ColArray, ColAlign, RepTitle, RepHeading)
        Else

            PrintLine(1, cpi_15 & tempstr)
            PrintLine(1)
            lineNo = lineNo + 2

            Exit Sub
        End If

    End Sub

    ''' <summary>
    ''' Formats a number with DeciDigit decimals in a pattern of MaxDigit digit places. For 11 and 2
    ''' the pattern is "########0.00": eight optional digits, one forced digit, a point and two
    ''' decimals. So 5 gives "5.00" and 1234.5 gives "1234.50". Val reads the input with '.' as its
    ''' decimal point in any culture. Blank input or a MaxDigit not above 0 returns Nothing.
    ''' </summary>
    Public Function FormatText(ByVal Inputval As Object, ByVal MaxDigit As Integer, _
                        ByVal DeciDigit As Integer) As String
        Dim myFormat As String
        Dim decisep As String
        Dim Tempstr1 As String
        Dim i As Integer
        If Len(Trim(Inputval)) > 0 AndAlso MaxDigit > 0 Then
            For i = 1 To MaxDigit - DeciDigit - 1
                myFormat = myFormat & "#"
            Next i
            myFormat = myFormat & "0"

            If DeciDigit > 0 Then
                myFormat = myFormat & "."
                For i = 1 To DeciDigit
                    myFormat = myFormat & "0"
                Next i
            End If
            Tempstr1 = Format(Val(Inputval), myFormat)
            ' The character DeciDigit + 1 places from the end is taken as the culture's decimal
            ' separator. Under a ',' culture 1234.5 formats as "1234,50"; position 7 - 2 = 5 holds
            ' ',', and every ',' becomes '.'.
            decisep = Mid(Tempstr1, Len(Tempstr1) - DeciDigit, 1)
            Tempstr1 = Replace(Tempstr1, decisep, ".")
            FormatText = Tempstr1
        End If

    End Function

    ''' <summary>
    ''' Wide header like ReportHeader132Col without the rule above the headings; the rule below them
    ''' is kept.
    ''' </summary>
    Public Sub ReportSubHeader132Col()
        RepPageHead132Col()
        If Len(ColHeadMark) > 0 Then
            PrintLine(1, ColHeadMark)
            lineNo = lineNo + 1
        End If
        Heading(ColHeadings)
        If Len(ColHeadings1) > 0 Then
            Heading(ColHeadings1)
        End If
        If Len(ColHeadings2) > 0 Then
            Heading(ColHeadings2)
        End If
        Line132Col()
    End Sub

    ''' <summary>
    ''' Blank line of ten spaces, counted in lineNo so page breaks stay in step.
    ''' </summary>
    Public Sub SkipLine()
        PrintLine(1, Space(10))
        lineNo = lineNo + 1

    End Sub
    ''' <summary>
    ''' Centres the text across 130 columns plus a 4-space margin and prints fnrepeat(130) below it,
    ''' indented 4, counting two lines. Math.Round rounds halves to even. For 20 characters, (130 -
    ''' 20) / 2 = 55, so 59 spaces; for 21, 54.5 rounds to 54, so 58.
    ''' </summary>
    Public Sub PrintStr(ByVal sStr As String)
        Dim nTab As Integer
        nTab = Math.Round((130 - Len(sStr)) / 2) 'center align title
        nTab = nTab + 4
        PrintLine(1, Space(nTab) & sStr)
        PrintLine(1, Space(4) & fnrepeat(130))
        lineNo = lineNo + 2

    End Sub
    ''' <summary>
    ''' Opens ExcelTextFileName in the application folder for output as file number 2, emptying it,
    ''' and resets lineNo and pageNo to 0 and 1. On error number 55 it closes file 2 and opens once
    ''' more. Any other error returns with the file unopened. It returns no value.
    ''' </summary>
    Public Function Generate_ExcelTextfilename(ByVal TxtFileName As String)
        On Error GoTo L0
        lineNo = 0
        pageNo = 1
        ExcelTextFileName = TxtFileName
        FileOpen(2, My.Application.Info.DirectoryPath & "\" & ExcelTextFileName, OpenMode.Output)
        Exit Function
L0:
        If Err.Number = 55 Then
            FileClose(2)
            FileOpen(2, My.Application.Info.DirectoryPath & "\" & ExcelTextFileName, OpenMode.Output)
        End If
    End Function
    ''' <summary>
    ''' Does the same for TextFileName as file number 1, the number every writer in this class
    ''' prints to, so it must run before any header or row writer.
    ''' </summary>
    Public Sub Generate_Textfilename(ByVal TxtFileName As String)
        On Error GoTo L0
        lineNo = 0
        pageNo = 1
        TextFileName = TxtFileName
        FileOpen(1, My.Application.Info.DirectoryPath & "\" & TextFileName, OpenMode.Output)
        Exit Sub
L0:
        If Err.Number = 55 Then
            FileClose(1)
            FileOpen(1, My.Application.Info.DirectoryPath & "\" & TextFileName, OpenMode.Output)
        End If
    End Sub
End Class
