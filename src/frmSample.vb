' Declarations behind a report viewer form: native Windows calls for finding windows and sending
' them messages, for reading and writing the profile's printer settings, for opening files through
' the shell and for sending raw bytes to the print spooler, plus the fields that carry report
' state between the form's members. The query text is kept in separate string pieces (fields,
' tables, where, group, having, order by, filters) next to Boolean switches for printing and
' export, grid colour settings, and both ADO and ADO.NET data objects. The spooler calls must run
' as a bracket: open a printer, start a document, start a page, write, end the page, end the
' document and close the handle, in that order. These fields belong to the form instance, so a
' value one routine sets stays visible to every other routine until it is overwritten.
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class frmSample
    Inherits System.Windows.Forms.Form

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

#Region "Declaration Part"

#Region "API Function"
    ''' <summary>
    ''' Windows message that copies a block of data into another process. The receiving window must
    ''' handle it before SendMessage returns, because the copied data is only valid during that
    ''' call.
    ''' </summary>
    Public Const WM_COPYDATA = &H4A

    ''' <summary>
    ''' Returns the handle of a top-level window whose class and title match, or 0 when none does.
    ''' Passing Nothing for either argument matches any value.
    ''' </summary>
    Private Declare Function FindWindow Lib "user32" Alias "FindWindowA" (ByVal lpClassName As String, ByVal lpWindowName As String) As Int32
    ''' <summary>
    ''' SendMessage is declared twice and the two differ only in parameter types. Calls with Integer
    ''' arguments bind to this Int32 form; IntPtr handles bind to the form declared below.
    ''' </summary>
    Private Declare Function SendMessage Lib "user32" Alias "SendMessageA" (ByVal hwnd As Int32, ByVal wMsg As Int32, ByVal wParam As Int32, ByVal lParam As String) As Int32
    ''' <summary>
    ''' Searches the child windows of hWnd1, starting after hWnd2. A parent of 0 searches the
    ''' desktop's children, and an hWnd2 of 0 starts at the first child.
    ''' </summary>
    Private Declare Function FindWindowEx Lib "user32" Alias "FindWindowExA" (ByVal hWnd1 As Int32, ByVal hWnd2 As Int32, ByVal lpsz1 As String, ByVal lpsz2 As String) As Int32
    ''' <summary>
    ''' Writes a key into a section of the per-user profile that Windows maps from win.ini. The ANSI
    ''' entry point converts the .NET strings to the system code page.
    ''' </summary>
    Private Declare Function WriteProfileString Lib "kernel32" Alias "WriteProfileStringA" (ByVal lpszSection As String, ByVal lpszKeyName As String, ByVal lpszString As String) As Long
    ''' <summary>
    ''' Level selects which PRINTER_INFO structure pPrinter addresses. With Level 0, pPrinter is
    ''' unused and Command carries the control action applied to the printer.
    ''' </summary>
    Public Declare Auto Function SetPrinter Lib "winspool.drv" Alias "SetPrinterA" (ByVal hPrinter As IntPtr, ByVal Level As Integer, ByVal pPrinter As Integer, ByVal Command As Integer) As Integer
    ''' <summary>
    ''' Uses the usual two-call pattern: a first call with cbBuf 0 fails and reports the needed size
    ''' in pcbNeeded. The caller then allocates that many bytes and calls again.
    ''' </summary>
    Private Declare Function GetPrinter Lib "winspool.drv" Alias "GetPrinterA" (ByVal hPrinter As IntPtr, ByVal Level As Integer, ByVal pPrinter As IntPtr, ByVal cbBuf As Integer, ByRef pcbNeeded As Integer) As Integer

    ''' <summary>
    ''' Fills an OSVERSIONINFO structure. The structure's size field must be set before the call, or
    ''' the call fails and returns 0.
    ''' </summary>
    Private Declare Function GetVersionExA Lib "kernel32" (ByVal lpVersionInformation As OSVERSIONINFO) As Integer
    ''' <summary>
    ''' Copies a null-terminated ANSI string from the address in lpString2 into lpString1. lpString1
    ''' must already be long enough to hold the copy and its terminator.
    ''' </summary>
    Private Declare Function lstrcpy Lib "kernel32" Alias "lstrcpyA" (ByVal lpString1 As String, ByVal lpString2 As Integer) As Long
    Private Declare Function SendMessage Lib "user32" Alias "SendMessageA" (ByVal hWnd As IntPtr, ByVal wMsg As Integer, ByVal wParam As IntPtr, ByVal lParam As String) As IntPtr
    Private Declare Function GetDesktopWindow Lib "user32" () As Long
    ''' <summary>
    ''' Opens lpFile with the verb in lpOperation. A return value greater than 32 means success.
    ''' nShowCmd takes one of the SW_ constants declared further down.
    ''' </summary>
    Private Declare Function ShellExecute Lib "shell32.dll" Alias "ShellExecuteA" (ByVal hWnd As IntPtr, ByVal lpOperation As String, ByVal lpFile As String, ByVal lpParameters As String, ByVal lpDirectory As String, ByVal nShowCmd As Integer) As IntPtr
    ''' <summary>
    ''' Copies the value into lpReturnedString, which must be pre-filled to nSize characters. For
    ''' example, with Space(255) and nSize 255, a return of 12 means only the first 12 characters
    ''' are the value. Missing keys return lpDefault.
    ''' </summary>
    Public Declare Function GetProfileString Lib "kernel32" Alias "GetProfileStringA" (ByVal lpAppName As String, ByVal lpKeyName As String, ByVal lpDefault As String, ByVal lpReturnedString As String, ByVal nSize As Integer) As Integer
    ''' <summary>
    ''' Returns nonzero on success and passes the handle back through phPrn. That handle must later
    ''' be released with ClosePrinter even if a later spooler call fails.
    ''' </summary>
    Private Declare Function OpenPrinter Lib "winspool.drv" Alias "OpenPrinterA" (ByVal pPrinterName As String, ByRef phPrn As IntPtr, ByVal pDefault As IntPtr) As Integer
    ''' <summary>
    ''' At Level 1, DOC_INFO_1 names the document, an optional output file and the data type. The
    ''' return value is the job id, or 0 on failure, in which case no page should be started.
    ''' </summary>
    Private Declare Function StartDocPrinter Lib "winspool.drv" Alias "StartDocPrinterA" (ByVal hPrn As IntPtr, ByVal Level As Integer, ByRef pDocInfo As DOC_INFO_1) As Integer
    ''' <summary>
    ''' StartPagePrinter, WritePrinter and EndPagePrinter run in that order for each page, all
    ''' inside one StartDocPrinter/EndDocPrinter pair on the same handle.
    ''' </summary>
    Private Declare Function StartPagePrinter Lib "winspool.drv" Alias "StartPagePrinter" (ByVal hPrn As IntPtr) As Integer
    ''' <summary>
    ''' pcWritten reports how many bytes the spooler accepted. It can be less than cdBuf, so a
    ''' caller that needs every byte compares the two values.
    ''' </summary>
    Private Declare Function WritePrinter Lib "winspool.drv" Alias "WritePrinter" (ByVal hPrn As IntPtr, ByVal pBuf As Byte(), ByVal cdBuf As Integer, ByRef pcWritten As Integer) As Integer
    Private Declare Function EndPagePrinter Lib "winspool.drv" Alias "EndPagePrinter" (ByVal hPrn As IntPtr) As Integer
    ''' <summary>
    ''' Ends the job that StartDocPrinter began. It must run before ClosePrinter, or the job can be
    ''' left incomplete in the queue.
    ''' </summary>
    Private Declare Function EndDocPrinter Lib "winspool.drv" Alias "EndDocPrinter" (ByVal hPrn As IntPtr) As Integer
    Private Declare Function ClosePrinter Lib "winspool.drv" Alias "ClosePrinter" (ByVal hPrn As IntPtr) As Integer

    ''' <summary>
    ''' Milliseconds since the system started, wrapping to 0 after 2^32 ms, about 49.7 days.
    ''' Subtracting a start value taken before a wrap from an end value taken after it overflows
    ''' UInteger.
    ''' </summary>
    Private Declare Function GetTickCount Lib "kernel32" Alias "GetTickCount" () As UInteger

#End Region

#Region "Member Varible"
    Public WebPrd As String
    ''' <summary>
    ''' Index of the window procedure slot used with GetWindowLong and SetWindowLong.
    ''' </summary>
    Private Const GWL_WNDPROC As Integer = -4
    Public bPrint As Boolean
    Public sWhereCond As String     ' Var added For Gis Modulization
    Public bLinkRep As Boolean
    Public sLinkWhere As String     ' Var added For Gis Modulization
    Private PrintConfig As Object
    Public bNewPrintTool As Boolean
    Public sPrinterName As String
    Private SetDPrint As String
    ' Shared Variables
    Public cFormColor As ColorConverter
    ''' <summary>
    ''' These fields hold ColorConverter instances, which convert between Color and other types such
    ''' as strings. They are not colour values themselves.
    ''' </summary>
    Public cAlteronecolor As ColorConverter
    Public cAltertwocolor As ColorConverter
    Public cgridSelBackcolor As ColorConverter
    Public cgridSelForecolor As ColorConverter
    Public cgridBackcolor As ColorConverter
    Public cgridforecolor As ColorConverter
    Public cgridfixedBackcolor As ColorConverter
    Public cgridfixedForecolor As ColorConverter
    Public cGrpHeadColor As ColorConverter
    Public cGrpTotalColor As ColorConverter
    Public cGrpHeadSelBackColor As ColorConverter
    Public cGrpTotalSelBackColor As ColorConverter
    Public cLOVFormColor As ColorConverter
    Public bStatusBar As Boolean
    Public bSwitchcmp As Boolean
    Public bGenerateView As Boolean
    Public bgrdwordwrap As Boolean
    ' Next VAT
    Public slink As String
    Private FileContent() As String
    Private Temp_Filename As String
    Private bEFiling As Boolean
    Private PageCnt As Long
    ''' <summary>
    ''' Zero-based column positions in the grid these address. Changing one value moves which column
    ''' that field is read from or written to.
    ''' </summary>
    Private Const Grd_Serialno As Integer = 0
    Private Const Grd_Name As Integer = 1
    Private Const Grd_Vattin As Integer = 2
    Private Const Grd_CommCode As Integer = 3
    Private Const Grd_Value As Integer = 4
    Private Const Grd_TaxP As Integer = 5
    Private Const Grd_TaxA As Integer = 6
    Private Const Grd_Catg As Integer = 7

    Public ExcelColFormat As String     ' Var added for Excel format
    Public ExcelTin As String           ' Var added for Group Tin
    Public bDefKeyCol As Boolean


    Private Flag As Boolean
    ' Flexsta
    Private Const FlexSta_NofRecords As Integer = 0
    ''' <summary>
    ''' With FlexSta_NofRecords, these are positions 0 to 5, so Flexsta_Cols is 6, the number of
    ''' columns. Adding a position means raising Flexsta_Cols to match.
    ''' </summary>
    Private Const Flexsta_ProcessTime As Integer = 1
    Private Const Flexsta_AcctStatus As Integer = 2
    Private Const Flexsta_Date As Integer = 3
    Private Const Flexsta_Time As Integer = 4
    Private Const Flexsta_Footer As Integer = 5
    Private Const Flexsta_Cols As Integer = 6

    ' Added for Intimation
    ' Added for Intimation - ends
    'For Search
    Private m_searchForm As frmSearchInfo
    ''' <summary>
    ''' Show-window values for ShellExecute's nShowCmd: 1 normal, 3 maximised, 10 the application's
    ''' default.
    ''' </summary>
    Private Const SW_SHOWNORMAL As Long = 1
    Private Const SW_SHOWMAXIMIZED As Long = 3
    Private Const SW_SHOWDEFAULT As Long = 10
    'End search

    ' Added for Testing
    Private StartTime As Single
    ''' <summary>
    ''' Single keeps about seven significant digits. Whole millisecond counts are exact only up to
    ''' 2^24, which is 16,777,216 ms, or about 4.66 hours.
    ''' </summary>
    Private EndTime As Single
    Private ProcTime As Single
    Private ProcHrs As String
    Private ProcMin As String
    Private ProcSec As String
    Private ProcMil As String
    Public ReptTitle As String
    ' Testing ends

    Private completed As Boolean
    Private gridcolchange As Boolean
    Private searchtxthlpchange As Boolean
    Private findstring As Boolean
    Private changepos As Boolean
    Private startpost As Long
    Private endpost As Long
    ''' <summary>
    ''' ADO recordsets are COM objects and keep their cursor and connection resources until they are
    ''' closed.
    ''' </summary>
    Private ReportViewRs As ADODB.Recordset
    Private Rowno As Long
    Private prevrow As Long
    Private SortStr As String
    Private gridprevbcol As ColorConverter
    Private gridprevfcol As ColorConverter
    ' Declarations added for Grouping
    Private GroupTotal As Boolean
    Private OverallTotal As Boolean
    Private CountC As Boolean
    Private totC As Long
    Private Summary As Boolean
    Private GroupGridNo As Long
    Private moveup As Boolean
    Private pbardivi As Long
    Private ByKeyboard As Boolean
    ' Prev ProgressBar Decleration
    Private Prevpbar As Long

    ''' <summary>
    ''' These attribute positions start at 1, unlike the grid columns above, which start at 0.
    ''' </summary>
    Private Const Attr_Column As Integer = 1
    Private Const Attr_width As Integer = 2
    Private Const Attr_Group As Integer = 3
    Private Const Attr_total As Integer = 4
    Private Const Attr_Count As Integer = 5
    Private Const Attr_groupall As Integer = 6
    Private Const Attr_hide As Integer = 7

    Public ReGenQry As Boolean
    Public CurrRow As Integer
    Public NoRec As Boolean
    Public ItIsRpos7 As Boolean
    Public ItIsTrac As Boolean
    Public ItIsRpos6 As Boolean
    Public InvType As Boolean
    Public RptSql As String
    Private ReportSql As String
    Private ReportTitle As String
    Private Reportfield As String
    Private ReportTable As String
    Private ReportWhere As String
    Private ReportWhereVertical As String
    Private Reportfield1 As String
    Private ReportTable1 As String
    Private reportfilter1 As String
    Private ReportGroup1 As String
    Private ReportOrderby1 As String
    Private ReportFilterSql As String
    Public FlyFilter As Boolean
    Private WhatForRunning As String
    Public TmpReportSql As String
    Public FromCtrlD As Boolean
    Public DtPrint As Boolean
    Public PrntBold As Boolean
    Public bPrntHideTitle As Boolean
    Public bShowDashBoard As Boolean
    Public PrntGrdWidth As Boolean
    Private ColumnRemoved As Integer
    Public ColumnSort As Boolean
    Public PrntLands As Boolean
    Public HideSno As Boolean
    Public bexpgrdexcl As Boolean
    Public PrntUsrName As Boolean
    Public PrntMode As Boolean
    Public PrntEmpty As Boolean
    Public DateReplace As Boolean
    Public FreezePanes As Boolean
    Public bHideAddress As Boolean
    Public bPrntRollType As Boolean
    Public bPrntSide As Boolean
    Public bPrntww As Boolean
    Public bPrntSno As Boolean
    Public bPrntSideTotal As Boolean
    Public PrntGrpEmpty As Boolean
    Public bPrntSum As Boolean

    Public m_sCurrPrinterDevName As String
    Private m_sPrevPrinterDevName As String
    Private m_sPrevPrinterDriver As String
    Private m_sPrevPrinterPort As String

    Private catfldflg As Boolean
    Public S_CompanyName As String
    Public iFullScreenRpt As Integer
    Public sCompanyAddress As String
    Public iUserId As Integer
    Public iSecurityId As Integer
    Public iSecurityType As String
    Public sPrintFileName As String
    Private ShowRep As Boolean
    'To take print of ctrl+m in html header
    Public bPrintHtmlHead As Boolean
    Public bReportScheduler As Boolean
    ''' <summary>
    ''' In VB.NET an As clause covers every name in the list, so all three fields are Boolean and
    ''' start as False.
    ''' </summary>
    Public bToExcel, bToHtml, bToPrint As Boolean
    Public bAfterFilteration As Boolean

    Public bLOVDISPLAY As Boolean

    Private ColName As String 'for grid dateformat
    Private ColFieldName As String
    Private Formatstr As String
    Private TabSpace As Integer

    Public Mpros As Long    'Process credit denomination access

    Public sGenerate As String
    Public sFilePath As String

    ''' <summary>
    ''' All four date-format fields on these two lines are String, because the As clause applies to
    ''' each name before it.
    ''' </summary>
    Private DspDtFormt, RtDtFormt As String
    Private DspDtTimeFormt, RtDtTimeFormt As String
    Private StrOper As String
    ''' <summary>
    ''' Both ColType and ColValue are String, for the same reason.
    ''' </summary>
    Public ColType, ColValue As String
    Public ColNumber As Integer
    Public EmptyRowClick As Boolean

    Public FilterAscen As Boolean
    Public FilterDesc As Boolean
    Public FromSaveFilter As Boolean

    Private CDVSelected As Boolean
    Private CDLQry As String
    Private CompSp As Object

    Public IsTime As Boolean
    Public ReportDate As String
    Public FromDate As String
    Public ToDate As String
    Public ReportDateFltr As String

    Public TmpReportDateFltr As String
    Private FilterGridData As String
    Private LOVGridData As String
    Public TitleCompany As String
    Public TmpReportFilter As String
    Public strPreFilter As String
    Public ReportFilter As String
    Public ReportFilterHaving As String
    Public ReportHavingDtl As String
    Public strPreCon As String
    ''' <summary>
    ''' Long is 64-bit here. A value above Integer.MaxValue (2,147,483,647) cannot be stored in the
    ''' Integer m_ReportId without an overflow.
    ''' </summary>
    Public ReportID As Long
    Public ReportGroup As String
    Public ReportOrderby As String
    Public ReportHideAttrib As String
    Public ReportHaving As String
    Public Groupby As String
    Public NavigateFormControl As String
    Public NavigateMenuID As String
    Public NavigateCol As String
    Public TmpReportSql4ColRe As String
    Public TmpReportfield As String
    Public SkipForward As Integer
    Public LeftSkip As Integer 'GROUP FORMATTER
    Public PageLine As Integer
    Public HeaderSkip As Integer
    Public ReverseSkip As Integer
    Public PDFWidth As Double
    Public RemovedReportHideAttrib As String
    Public OldRptHideAttrib4mRemovescrn As String
    Public ComboOption As String
    Public TxtFrom As Long
    Public TxtTo As Long
    Public TxtPageNumber As String
    Public Pageprint As String
    Public sButtonPress As String
    Public bAddonParam As Boolean

    Public TmpReportHideAttrib As String
    Public RmvReportSql As String

    Public FromColumnReArrange As Boolean
    Public rptHeadings As String
    Public reportHeadingsLOV As String

    Public TmpColposStr As String
    Public OrderbyCustomizer As Boolean
    Public GroupbyCustomizer As Boolean
    Public UserNote As Boolean
    Public Authorize As Boolean
    Public PasswdChk As Boolean
    Public SelOperation As String

    'Module level variables 
    Private m_ReportId As Integer
    Private m_LookIn As Boolean
    Private m_HideSlno As Boolean
    Private m_DateFilter As String
    Private m_DateFilterStr As String
    Private m_TimeFilter As Integer
    Private m_FullScreen As Boolean
    Private m_DateReplac As Integer
    Private m_GridLine As Integer
    Private m_FixGridLine As Integer
    Private m_InvoiceType As String
    Private m_ReportName As String
    Private m_CategoryFieldFlag As Boolean
    Private m_DateAsOn As Integer
    Private m_NumericEnabled As Integer
    Private m_IsAscendingOrder As Integer
    Private m_PrintGridWidth As Integer
    Private m_BaseFormColor As Color
    Private m_GridForeColor As Color
    Private m_GridBackColor As Color
    Private m_GridFixForeColor As Color
    Private m_GridFixBackColor As Color
    Private m_GridSelForeColor As Color
    Private m_GridSelBackColor As Color
    Private m_AlternateColor1 As Color
    Private m_AlternateColor2 As Color
    Private m_GridColor As Color
    Private m_GroupHeadColor As Color
    Private m_GroupTotalColor As Color
    Private m_GroupHeadSelBackColor As Color
    Private m_GroupTotalSelBackColor As Color
    Private m_FormNewLoading As Boolean
    Private m_ContribExists As Boolean

    Private m_ColumnKey As String   'Process credit denomination access
    Private m_DenomExists As Boolean    'Process credit denomination access
    Private m_ContributionValue As Long

    Private m_RunInitializeLayout As Boolean
    Private m_I_Am_LinkedReport As Boolean
    Private m_myPageSize As Long
    Private m_myStartingIndex As Long
    Private m_TopReportQry As String
    Private m_LinkingCondition As String

    Public ShowReport As Boolean

    ''' <summary>
    ''' Each constant is the length of a fixed character array in the DEVMODE structure: 32
    ''' characters each for the device name and the form name.
    ''' </summary>
    Private Const CCHDEVICENAME As Integer = 32
    Private Const CCHFORMNAME As Integer = 32

    ''' <summary>
    ''' The adapter fills ds by opening and closing its connection itself. dr keeps its connection
    ''' busy until it is closed, and a connection allows only one open reader unless multiple active
    ''' result sets are enabled.
    ''' </summary>
    Private da As SqlClient.SqlDataAdapter
    Private ds As DataSet
    Private dsRep As DataSet
    Private rsRep As ADODB.Recordset
    Private dr As SqlClient.SqlDataReader
    Private dv As DataView
    Private dvMain As DataView
    Private Cmd As SqlClient.SqlCommand
    Private dtTable As DataTable

    Private StrQry As String
    Private Str As String
    ''' <summary>
    ''' Infragistics UltraGrid row and column references, shared by the form's routines. They point
    ''' at the grid's live objects, so reloading or rebuilding the grid can leave them pointing at
    ''' rows or columns no longer shown.
    ''' </summary>
    Private iRow As Infragistics.Win.UltraWinGrid.UltraGridRow
    Private iCol As Infragistics.Win.UltraWinGrid.UltraGridColumn

    ''' <summary>
    ''' Nothing until an array is assigned. Calling UBound or indexing before then throws.
    ''' </summary>
    Private Sp() As String

#End Region

#End Region

End Class
