''' <summary>
''' Changes which printer the system treats as its default, and can send raw bytes straight to a
''' printer. On construction it reads the current default from the "windows"/"Device" profile entry
''' and keeps its name, driver and port. SetPrinterAsDefault checks the OS version and picks one of
''' two routes: rewriting that profile entry and broadcasting the change, or setting the default
''' attribute through SetPrinter level 5. Finalization calls SetPrinterAsDefault with the saved
''' name. For raw output, call OpenPrn first, then SpoolFile as often as needed with the returned
''' handle, then ClosePrn.
''' </summary>
Public Class SetPrinter
    ''' <summary>
    ''' Filled only by GetPortName, from slot 3 of the level-2 buffer.
    ''' </summary>
    Private PortName As String
    ''' <summary>
    ''' Name this instance last made default. It starts equal to the previous default, so a request
    ''' for that same name returns True at once; GetPortName opens the printer by this name.
    ''' </summary>
    Public m_sCurrPrinterDevName As String
    Private m_sPrevPrinterDevName As String
    Private m_sPrevPrinterDriver As String
    Private m_sPrevPrinterPort As String


    ''' <summary>
    ''' dwOSVersionInfoSize must match this layout: five 4-byte integers plus 128 characters, which
    ''' is the 148 that SetPrinterAsDefault sets.
    ''' </summary>
    Private Structure OSVERSIONINFO
        Dim dwOSVersionInfoSize As Integer
        Dim dwMajorVersion As Integer
        Dim dwMinorVersion As Integer
        Dim dwBuildNumber As Integer
        Dim dwPlatformId As Integer
        <Runtime.InteropServices.MarshalAs(Runtime.InteropServices.UnmanagedType.ByValTStr, SizeConst:=128)> Dim szCSDVersion As String  '  Maintenance string for PSS usage
    End Structure

    Private Structure PRINTER_INFO_5
        Dim pPrinterName As String
        Dim pPortName As String
        Dim Attributes As Integer
        Dim DeviceNotSelectedTimeout As Integer '  / transmission retry timeout
        Dim TransmissionRetryTimeout As Integer
    End Structure

    Private Structure DEVMODE
        Dim dmDeviceName As String
        Dim dmSpecVersion As Integer
        Dim dmDriverVersion As Integer
        Dim dmSize As Integer
        Dim dmDriverExtra As Integer
        Dim dmFields As Long
        Dim dmOrientation As Integer
        Dim dmPaperSize As Integer
        Dim dmPaperLength As Integer
        Dim dmPaperWidth As Integer
        Dim dmScale As Integer
        Dim dmCopies As Integer
        Dim dmDefaultSource As Integer
        Dim dmPrintQuality As Integer
        Dim dmColor As Integer
        Dim dmDuplex As Integer
        Dim dmYResolution As Integer
        Dim dmTTOption As Integer
        Dim dmCollate As Integer
        Dim dmFormName As String
        Dim dmLogPixels As Integer
        Dim dmBitsPerPel As Long
        Dim dmPelsWidth As Long
        Dim dmPelsHeight As Long
        Dim dmDisplayFlags As Long
        Dim dmDisplayFrequency As Long
        Dim dmICMMethod As Long  '  / Windows NT only
        Dim dmICMIntent As Long   '  / Windows NT only
        Dim dmMediaType As Long   '  / Windows NT only
        Dim dmDitherType As Long  '  / Windows NT only
        Dim dmReserved1 As Long   '  / Windows NT only
        Dim dmReserved2 As Long   '  / Windows NT only
    End Structure

    Private Structure PRINTER_DEFAULTS
        Dim pDatatype As IntPtr
        Dim pDevMode As IntPtr
        Dim DesiredAccess As Integer
    End Structure

    Private Structure DOC_INFO_1
        Dim pDocName As String
        Dim pOutputFile As String
        Dim pDatatype As String
    End Structure

#Region "Win API"
    'API constants

    Private Const HWND_BROADCAST As Integer = 65535
    Private Const WM_WININICHANGE As Integer = 26
    Private Const PRINTER_STATUS_NOT_AVAILABLE As Integer = 4096
    Private Const PRINTER_STATUS_OFFLINE As Integer = 128

    Private Const CCHDEVICENAME As Integer = 32
    Private Const CCHFORMNAME As Integer = 32

    Private Declare Function GetProfileString Lib "kernel32" Alias "GetProfileStringA" (ByVal lpAppName As String, ByVal lpKeyName As String, ByVal lpDefault As String, ByVal lpReturnedString As String, ByVal nSize As Integer) As Integer

    Private Const STANDARD_RIGHTS_REQUIRED As Integer = 983040
    Private Const PRINTER_ACCESS_ADMINISTER As Integer = 4
    Private Const PRINTER_ACCESS_USE As Integer = 8
    ''' <summary>
    ''' Combined access mask: 983040 Or 4 Or 8 = 983052.
    ''' </summary>
    Private Const PRINTER_ALL_ACCESS As Integer = (STANDARD_RIGHTS_REQUIRED Or PRINTER_ACCESS_ADMINISTER Or PRINTER_ACCESS_USE)
    Private Const PRINTER_ATTRIBUTE_DEFAULT As Integer = 4

    ''' <summary>
    ''' This overload takes the defaults as a raw pointer, so OpenPrn can pass 0 for none; the next
    ''' overload passes a PRINTER_DEFAULTS by reference.
    ''' </summary>
    Private Declare Function OpenPrinter Lib "winspool.drv" Alias "OpenPrinterA" (ByVal pPrinterName As String, ByRef phPrn As IntPtr, ByVal pDefault As IntPtr) As Integer
    Private Declare Function OpenPrinter Lib "winspool.drv" Alias "OpenPrinterA" (ByVal pPrinterName As String, ByRef phPrn As IntPtr, ByRef pDefault As PRINTER_DEFAULTS) As Integer
    Private Declare Function StartDocPrinter Lib "winspool.drv" Alias "StartDocPrinterA" (ByVal hPrn As IntPtr, ByVal Level As Integer, ByRef pDocInfo As DOC_INFO_1) As Integer
    Private Declare Function StartPagePrinter Lib "winspool.drv" Alias "StartPagePrinter" (ByVal hPrn As IntPtr) As Integer
    Private Declare Function WritePrinter Lib "winspool.drv" Alias "WritePrinter" (ByVal hPrn As IntPtr, ByVal pBuf As Byte(), ByVal cdBuf As Integer, ByRef pcWritten As Integer) As Integer
    Private Declare Function EndPagePrinter Lib "winspool.drv" Alias "EndPagePrinter" (ByVal hPrn As IntPtr) As Integer
    Private Declare Function EndDocPrinter Lib "winspool.drv" Alias "EndDocPrinter" (ByVal hPrn As IntPtr) As Integer
    Private Declare Function ClosePrinter Lib "winspool.drv" Alias "ClosePrinter" (ByVal hPrn As IntPtr) As Integer
#End Region


    ''' <summary>
    ''' Raised by OpenPrn when no printer handle is obtained, with a message text and the number
    ''' 4500.
    ''' </summary>
    Public Event MessageNavigateTo(ByVal Msg As String, ByVal Length As Integer)
#Region "Win API"

    Private Declare Function WriteProfileString Lib "kernel32" Alias "WriteProfileStringA" (ByVal lpszSection As String, ByVal lpszKeyName As String, ByVal lpszString As String) As Integer
    Private Declare Function SendMessage Lib "user32" Alias "SendMessageA" (ByVal hWnd As IntPtr, ByVal wMsg As Integer, ByVal wParam As IntPtr, ByVal lParam As String) As IntPtr
    Private Declare Function GetVersionExA Lib "kernel32" Alias "GetVersionExA" (ByRef lpVersionInformation As OSVERSIONINFO) As Integer
    Private Declare Function SetPrinter Lib "winspool.drv" Alias "SetPrinterA" (ByVal hPrinter As IntPtr, ByVal Level As Integer, ByRef pPrinter As PRINTER_INFO_5, ByVal Command As Integer) As Integer
    Private Declare Function GetPrinter Lib "winspool.drv" Alias "GetPrinterA" (ByVal hPrinter As IntPtr, ByVal Level As Integer, ByVal pPrinter As IntPtr(), ByVal cbBuf As Integer, ByRef pcbNeeded As Integer) As Integer
    Private Declare Function lstrcpy Lib "kernel32" Alias "lstrcpyA" (ByVal lpString1 As String, ByVal lpString2 As IntPtr) As IntPtr
    Private Declare Function lstrlen Lib "kernel32" Alias "lstrlenA" (ByVal lpString As IntPtr) As Integer
    Private Declare Function GetLastError Lib "kernel32" () As Long
#End Region
    ''' <summary>
    ''' Copies a null-terminated ANSI string from unmanaged memory. The buffer has one extra
    ''' character so the terminator fits; everything from the first Chr(0) onward is cut. For
    ''' example, a pointer to "LPT1:" gives lstrlen 5, six spaces, then "LPT1:" plus Chr(0), and
    ''' returns "LPT1:". If no Chr(0) is found, it returns "".
    ''' </summary>
    Private Function PtrCtoVbString(ByVal Add As Long) As String
        Dim sTemp As String
        Dim Res As Long
        sTemp = Space(lstrlen(Add) + 1)
        Res = lstrcpy(sTemp, Add)
        If InStr(1, sTemp, Chr(0)) = 0 Then
            PtrCtoVbString = ""
            Exit Function
        End If
        PtrCtoVbString = Left(sTemp, InStr(1, sTemp, Chr(0)) - 1)
    End Function


    ''' <summary>
    ''' Writes "name,driver,port" to the Device key of the "windows" section. It then broadcasts
    ''' WM_WININICHANGE naming that section, so running programs re-read it. m_sCurrPrinterDevName
    ''' changes only when the write succeeds.
    ''' </summary>
    Private Function SetDefaultPrinter(ByVal DeviceName As String, ByVal DriverName As String, ByVal PrinterPort As String) As Boolean


        Dim sPrinter As String
        Dim Res As Long
        Dim Retval As Long

        sPrinter = DeviceName & "," & DriverName & "," & PrinterPort
        Res = WriteProfileString("windows", "Device", sPrinter)
        If Res Then

            Retval = SendMessage(HWND_BROADCAST, WM_WININICHANGE, 0, "windows")
            SetDefaultPrinter = True
            m_sCurrPrinterDevName = DeviceName
        Else

            SetDefaultPrinter = False
        End If

    End Function

    ''' <summary>
    ''' Marks the printer as default through its level-5 info instead of the profile. An empty name
    ''' returns False before any printer is opened. Every exit after a successful OpenPrinter closes
    ''' the handle.
    ''' </summary>
    Private Function Win95SetDefaultPrinter(ByRef DeviceName As String) As Boolean
        Dim hPrn As Long
        Dim pcbNeeded As Long
        Dim pDefault As PRINTER_DEFAULTS
        Dim Res As Long

        Dim pInfo As PRINTER_INFO_5
        Dim pPrinterInfo() As IntPtr


        If DeviceName = "" Then 'the default printer
            Win95SetDefaultPrinter = False
            Exit Function
        End If

        pDefault.pDatatype = 0
        pDefault.DesiredAccess = PRINTER_ALL_ACCESS

        Res = OpenPrinter(DeviceName, hPrn, pDefault)
        If Res = 0 Then
            Win95SetDefaultPrinter = False
            Exit Function
        End If

        ' The first call passes no buffer, only to learn the byte count in pcbNeeded. ReDim sizes
        ' the array in 4-byte slots and its upper bound adds one, so 40 bytes gives indices 0 to
        ' 10.
        Res = GetPrinter(hPrn, 5, Nothing, 0, pcbNeeded)
        ReDim pPrinterInfo(pcbNeeded \ 4)

        Res = GetPrinter(hPrn, 5, pPrinterInfo, pcbNeeded, pcbNeeded)
        If Res = 0 Then
            ClosePrinter(hPrn)
            Win95SetDefaultPrinter = False
            Exit Function
        End If

        ' Level-5 layout as read here: slot 0 is the name pointer, 1 the port pointer, 2 the
        ' attributes, 3 and 4 the two timeouts. The strings are copied out because the structure
        ' passed to SetPrinter holds managed strings, not pointers.
        pInfo.pPrinterName = PtrCtoVbString(pPrinterInfo(0))
        pInfo.pPortName = PtrCtoVbString(pPrinterInfo(1))
        pInfo.Attributes = pPrinterInfo(2)
        pInfo.DeviceNotSelectedTimeout = pPrinterInfo(3)
        pInfo.TransmissionRetryTimeout = pPrinterInfo(4)

        ' Replaces the attributes read above with the default flag alone, not OR-ed into them.
        pInfo.Attributes = PRINTER_ATTRIBUTE_DEFAULT

        Res = SetPrinter(hPrn, 5, pInfo, 0)
        If Res = 0 Then
            ClosePrinter(hPrn)
            Win95SetDefaultPrinter = False
            Exit Function
        End If

        ClosePrinter(hPrn)

        m_sCurrPrinterDevName = DeviceName
        Win95SetDefaultPrinter = True
        Exit Function

    End Function

    ''' <summary>
    ''' Splits a PrinterPorts value into its first two comma-separated fields. For "drv,LPT1:,15,45"
    ''' it gives DriverName "drv" and PrinterPort "LPT1:". With only one comma, the port stays "",
    ''' which WinNTSetDefaultPrinter treats as failure; with no comma, both stay "".
    ''' </summary>
    Private Sub GetDriverAndPort(ByVal Buffer As String, ByRef DriverName As String, ByRef PrinterPort As String)


        Dim iPos1 As Integer
        Dim iPos2 As Integer

        DriverName = ""
        PrinterPort = ""
        iPos1 = InStr(Buffer, ",")
        If iPos1 > 0 Then

            DriverName = Left(Buffer, iPos1 - 1)
            iPos2 = InStr(iPos1 + 1, Buffer, ",")
            If iPos2 > 0 Then

                PrinterPort = Mid(Buffer, iPos1 + 1, iPos2 - iPos1 - 1)
            End If
        End If

    End Sub

    ''' <summary>
    ''' Looks up the printer under "PrinterPorts" to find its driver and port, then delegates to
    ''' SetDefaultPrinter. An empty DeviceName skips everything and returns the Boolean default,
    ''' False.
    ''' </summary>
    Private Function WinNTSetDefaultPrinter(ByRef DeviceName As String) As Boolean
        Dim Buffer As String
        Dim Res As Long
        Dim DriverName As String
        Dim PrinterPort As String

        If DeviceName <> "" Then
            Buffer = Space(1024)

            Res = GetProfileString("PrinterPorts", DeviceName, "", Buffer, Len(Buffer))
            GetDriverAndPort(Buffer, DriverName, PrinterPort)
            If DriverName <> "" And PrinterPort <> "" Then

                WinNTSetDefaultPrinter = SetDefaultPrinter(DeviceName, DriverName, PrinterPort)
            Else

                WinNTSetDefaultPrinter = False
            End If
        End If

    End Function

    Public Function SetPrinterAsDefault(ByVal DeviceName As String) As Boolean
        Dim osinfo As OSVERSIONINFO
        Dim retvalue As Integer

        ' 5 × 4 bytes of integers plus 128 characters of szCSDVersion = 148; the string is padded
        ' to 128 so the fixed-length field is filled.
        osinfo.dwOSVersionInfoSize = 148
        osinfo.szCSDVersion = Space(128)

        retvalue = GetVersionExA(osinfo)

        ' The version is queried first, but a name equal to the current one returns True without
        ' changing anything.
        If m_sCurrPrinterDevName = DeviceName Then

            SetPrinterAsDefault = True
            Exit Function
        End If

        ' Exact matches on major, minor, build and platform id choose the route. Major 4 with
        ' platform id 1 uses the SetPrinter route; the other listed cases, and any major above 4,
        ' use the profile route. If no branch matches, the function returns False.
        If osinfo.dwMajorVersion = 3 And osinfo.dwMinorVersion = 51 And osinfo.dwBuildNumber = 1057 And osinfo.dwPlatformId = 2 Then

            SetPrinterAsDefault = WinNTSetDefaultPrinter(DeviceName)
        ElseIf osinfo.dwMajorVersion = 4 And osinfo.dwPlatformId = 1 Then

            SetPrinterAsDefault = Win95SetDefaultPrinter(DeviceName)
        ElseIf osinfo.dwMajorVersion = 4 And osinfo.dwMinorVersion = 0 And osinfo.dwBuildNumber = 1381 And osinfo.dwPlatformId = 2 Then

            SetPrinterAsDefault = WinNTSetDefaultPrinter(DeviceName)
        ElseIf osinfo.dwMajorVersion > 4 Then

            SetPrinterAsDefault = WinNTSetDefaultPrinter(DeviceName)
        End If


    End Function

    ''' <summary>
    ''' Saves the current default so it can be restored later. GetProfileString returns the count of
    ''' characters copied, and the buffer is cut to that count. The first and last commas split it,
    ''' so "P1,drv,LPT1:" gives name "P1", driver "drv" and port "LPT1:".
    ''' </summary>
    Private Sub Class_Initialize()
        Dim Buffer As String
        Dim Res As Long

        Buffer = Space(8192) 'should suffice for most pathological cases!
        'get currently default printer


        Res = GetProfileString("windows", "Device", "", Buffer, Len(Buffer))
        If Res Then
            Buffer = Mid(Buffer, 1, Res)
            m_sPrevPrinterDevName = Mid(Buffer, 1, InStr(Buffer, ",") - 1)
            m_sPrevPrinterDriver = Mid(Buffer, InStr(Buffer, ",") + 1, InStrRev(Buffer, ",") - InStr(Buffer, ",") - 1)
            m_sPrevPrinterPort = Mid(Buffer, InStrRev(Buffer, ",") + 1)
        Else
            m_sPrevPrinterDevName = ""
            m_sPrevPrinterDriver = ""
            m_sPrevPrinterDevName = ""
        End If

        ' The saved default is also the current one, so SetPrinterAsDefault with that name returns
        ' True at once.
        m_sCurrPrinterDevName = m_sPrevPrinterDevName

    End Sub

    ''' <summary>
    ''' Restores the default by name only; the saved driver and port are not passed on.
    ''' </summary>
    Private Sub Class_Terminate()
        SetPrinterAsDefault(m_sPrevPrinterDevName)
    End Sub

    Public Sub New()
        Class_Initialize()
    End Sub

    ''' <summary>
    ''' Runs at garbage collection, so the previous default comes back only when this object is
    ''' finalized, not at a fixed point in the program.
    ''' </summary>
    Protected Overrides Sub Finalize()
        Class_Terminate()
        MyBase.Finalize()
    End Sub


    ''' <summary>
    ''' Opens m_sCurrPrinterDevName, reads its level-2 info with the same two-call sizing as
    ''' Win95SetDefaultPrinter, and stores the port string in PortName. The handle is closed before
    ''' the result of the second read is checked, so no path leaves it open once OpenPrinter has
    ''' succeeded. It returns False if either the open or the read fails.
    ''' </summary>
    Public Function GetPortName() As Boolean
        Dim Res As Long
        Dim hPrn As Long
        Dim pcbNeeded As Long
        Dim pDefault As PRINTER_DEFAULTS
        Dim pPrinterInfo() As IntPtr
        pDefault.DesiredAccess = PRINTER_ALL_ACCESS
        Res = OpenPrinter(m_sCurrPrinterDevName, hPrn, pDefault)
        '(uses PRINTER_INFO_2 structure)

        If Res = 0 Then
            GetPortName = False
            Exit Function
        End If

        Res = GetPrinter(hPrn, 2, Nothing, 0, pcbNeeded)
        ReDim pPrinterInfo(pcbNeeded \ 4)
        Res = GetPrinter(hPrn, 2, pPrinterInfo, pcbNeeded, pcbNeeded)
        ClosePrinter(hPrn)

        If Res = 0 Then
            GetPortName = False
            Exit Function
        End If

        ' In the level-2 layout the fourth pointer, index 3, is the port name.
        PortName = PtrCtoVbString(pPrinterInfo(3))

        GetPortName = True

    End Function

    ''' <summary>
    ''' Sends BufferContent to an already open handle from OpenPrn. Each character becomes one byte
    ''' through Asc; for example "AB" gives an upper bound of 1 and bytes 65 and 66. The byte count
    ''' given is the string length, so the whole array is written. Any error is shown in a message
    ''' box instead of being raised.
    ''' </summary>
    Sub SpoolFile(ByVal hPrn As Long, ByVal PrnName As String, ByVal BufferContent As String, Optional ByVal AppName As String = "")
        On Error GoTo Error1
        Dim numBytes As Long
        Dim RetVal As Boolean
        Dim binVals() As Byte
        Dim count As Long
        Dim lngStreamLength As Long
        Dim strCurrBuf As String

        strCurrBuf = BufferContent
        lngStreamLength = Len(strCurrBuf) - 1

        ReDim binVals(lngStreamLength)

        For count = 1 To Len(strCurrBuf)
            binVals(count - 1) = Asc(Mid(strCurrBuf, count, 1))
        Next count

        WritePrinter(hPrn, binVals, Len(strCurrBuf), numBytes)
        Exit Sub
Error1:
        MsgBox(Err.Description)


    End Sub
    ''' <summary>
    ''' Opens the named printer with no defaults, hands the handle back through PHandle even when it
    ''' is 0, and on success starts a RAW document and its first page. SpoolFile and ClosePrn expect
    ''' this handle, so this call must come first.
    ''' </summary>
    Sub OpenPrn(ByRef PHandle As Long, ByVal PrnName As String, Optional ByVal AppName As String = "")
        On Error GoTo Error1
        Dim PInfo As DOC_INFO_1
        Dim hPrn As Long
        PInfo.pOutputFile = vbNullString
        PInfo.pDatatype = "RAW"
        OpenPrinter(PrnName, hPrn, 0)
        PHandle = hPrn
        If hPrn = 0 Then
            RaiseEvent MessageNavigateTo("Printer is not connected", 4500)
        Else
            StartDocPrinter(hPrn, 1, PInfo)
            StartPagePrinter(hPrn)
        End If

        Exit Sub
Error1:
        MsgBox(Err.Description)

    End Sub

    ''' <summary>
    ''' Ends the page, then the document, then closes the handle, in the reverse order that OpenPrn
    ''' started them.
    ''' </summary>
    Sub ClosePrn(ByVal PrnName As String, ByVal hPrn As Long, Optional ByVal AppName As String = "")
        On Error GoTo Error1

        EndPagePrinter(hPrn)
        EndDocPrinter(hPrn)
        ClosePrinter(hPrn)
        Exit Sub
Error1:
        MsgBox(Err.Description)
    End Sub

End Class

''' <summary>
''' Inside SetPrinter the name DEVMODE resolves to the nested private structure, so the class's
''' calls do not use this public layout.
''' </summary>
Public Structure DEVMODE
    Dim dmDeviceName As String
    Dim dmSpecVersion As Integer
    Dim dmDriverVersion As Integer
    Dim dmSize As Integer
    Dim dmDriverExtra As Integer
    Dim dmFields As Long
    Dim dmOrientation As Integer
    Dim dmPaperSize As Integer
    Dim dmPaperLength As Integer
    Dim dmPaperWidth As Integer
    Dim dmScale As Integer
    Dim dmCopies As Integer
    Dim dmDefaultSource As Integer
    Dim dmPrintQuality As Integer
    Dim dmColor As Integer
    Dim dmDuplex As Integer
    Dim dmYResolution As Integer
    Dim dmTTOption As Integer
    Dim dmCollate As Integer
    Dim dmFormName As String
    Dim dmLogPixels As Integer
    Dim dmBitsPerPel As Long
    Dim dmPelsWidth As Long
    Dim dmPelsHeight As Long
    Dim dmDisplayFlags As Long
    Dim dmDisplayFrequency As Long
    Dim dmICMMethod As Long
    Dim dmICMIntent As Long
    Dim dmMediaType As Long
    Dim dmDitherType As Long
    Dim dmReserved1 As Long
    Dim dmReserved2 As Long
End Structure

Public Structure DOC_INFO_1
    Dim pDocName As String
    Dim pOutputFile As String
    Dim pDatatype As String
End Structure

''' <summary>
''' Every field is Private, so code outside this structure cannot set any of them.
''' </summary>
Public Structure OSVERSIONINFO
    Private dwOSVersionInfoSize As Long
    Private dwMajorVersion As Long
    Private dwMinorVersion As Long
    Private dwBuildNumber As Long
    Private dwPlatformId As Long
    Private szCSDVersion As String
End Structure

''' <summary>
''' pDevMode holds a whole DEVMODE by value, where the nested PRINTER_DEFAULTS holds an IntPtr.
''' </summary>
Public Structure PRINTER_DEFAULTS
    Dim pDatatype As Long
    Dim pDevMode As DEVMODE
    Dim DesiredAccess As Long
End Structure

Public Structure PRINTER_INFO_5
    Dim pPrinterName As String
    Dim pPortName As String
    Dim Attributes As Long
    Dim DeviceNotSelectedTimeout As Long
    Dim TransmissionRetryTimeout As Long
End Structure
