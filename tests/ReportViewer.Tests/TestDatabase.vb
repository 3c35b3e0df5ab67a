<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' The test database on the SQL Server stand-in (schema loaded by .ci/run, as README says). The
''' server and database come from RV_TEST_SERVER and RV_TEST_DATABASE, by default this machine and
''' rvtest. Load sets ConStr as the login form does, reloads TestData.sql and connects the program.
''' It also holds the user's actions the test classes share: opening a report, menu clicks, keys, mouse.
''' </summary>
Public Module TestDatabase

    Public ReadOnly Server As String = If(Environment.GetEnvironmentVariable("RV_TEST_SERVER"), "127.0.0.1")
    Public ReadOnly DatabaseName As String = If(Environment.GetEnvironmentVariable("RV_TEST_DATABASE"), "rvtest")

    Public Sub Load()
        ConStr = "data source=" & Server & ";Initial Catalog=" & DatabaseName & ";User Id=sa;Password=YOUR_PASSWORD;MultipleActiveResultSets=True"
        Dim sScript As String = File.ReadAllText(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "TestData.sql"))
        Using oCon As New SqlClient.SqlConnection(ConStr)
            oCon.Open()
            For Each sBatch As String In Text.RegularExpressions.Regex.Split(sScript, "^GO\s*$", Text.RegularExpressions.RegexOptions.Multiline)
                If sBatch.Trim <> "" Then
                    Using oCmd As New SqlClient.SqlCommand(sBatch, oCon)
                        oCmd.ExecuteNonQuery()
                    End Using
                End If
            Next
        End Using
        Assert.True(ConnectDB())
    End Sub

    ''' <summary>
    ''' Opens a report in the main window the way its menu item does (MdiFrm.OnMenuClick with the
    ''' report id as the item's tag) and returns the new report window.
    ''' </summary>
    Public Function OpenReport(ByVal iReportId As Integer) As frmSample
        Dim oMdi As MdiFrm = Global.ReportViewer.My.MyProject.Forms.MdiFrm
        If Not oMdi.Visible Then oMdi.Show()
        oMdi.OnMenuClick(New ToolStripMenuItem With {.Tag = CStr(iReportId)}, EventArgs.Empty)
        Application.DoEvents()
        Return oMdi.MdiChildren.Last()
    End Function

    ''' <summary>Clicks a menu item and returns the window of type T it opened.</summary>
    Public Function Opened(Of T As Form)(ByVal oItem As ToolStripItem) As T
        oItem.PerformClick()
        Application.DoEvents()
        Return Application.OpenForms.OfType(Of T)().Last()
    End Function

    ''' <summary>Raises a control's event as a user's key or mouse does; sOn names its On method (OnKeyDown, OnMouseDown, ...).</summary>
    Public Sub Raise(ByVal oControl As Control, ByVal sOn As String, ByVal e As EventArgs)
        GetType(Control).GetMethod(sOn, Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(oControl, {e})
    End Sub

    ''' <summary>A key pressed on the control (keys for a form's KeyDown handler are pressed on the form).</summary>
    Public Sub Press(ByVal oControl As Control, ByVal eKey As Keys)
        Raise(oControl, "OnKeyDown", New KeyEventArgs(eKey))
    End Sub

    ''' <summary>In the lookup (frmLOV), ticks the rows named in their first cell (Space) and returns them (Enter).</summary>
    Public Sub Tick(ByVal oLov As frmLOV, ByVal ParamArray sNames() As String)
        For Each oRow As Infragistics.Win.UltraWinGrid.UltraGridRow In oLov.grdLOV.Rows
            oLov.grdLOV.ActiveRow = oRow
            If sNames.Contains(oRow.Cells(0).Text) Then Press(oLov.grdLOV, Keys.Space)
        Next
        Press(oLov.grdLOV, Keys.Enter)
    End Sub

    ''' <summary>Closes every open form, so the next test starts with none.</summary>
    Public Sub CloseForms()
        For Each oForm As Form In Application.OpenForms.Cast(Of Form)().ToList()
            oForm.Dispose()
        Next
    End Sub

    ''' <summary>First column of the first row of a query on the test database.</summary>
    Public Function Scalar(ByVal sSql As String) As Object
        Using oCon As New SqlClient.SqlConnection(ConStr)
            oCon.Open()
            Using oCmd As New SqlClient.SqlCommand(sSql, oCon)
                Return oCmd.ExecuteScalar()
            End Using
        End Using
    End Function

End Module

''' <summary>
''' Drives the modal windows a job opens: a timer looks at the open forms, records and closes each
''' message box, and hands any other modal form to the test's handler.
''' </summary>
Public Class Modals
    Implements IDisposable

    Public ReadOnly Messages As New List(Of String)
    Private WithEvents tmrWatch As New Timer With {.Interval = 50}
    Private ReadOnly m_Handler As Action(Of Form)

    Public Sub New(Optional ByVal handler As Action(Of Form) = Nothing)
        m_Handler = handler
        tmrWatch.Start()
    End Sub

    Private Sub tmrWatch_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles tmrWatch.Tick
        For Each oForm As Form In Application.OpenForms.Cast(Of Form)().ToList()
            If Not oForm.Modal Then Continue For
            If oForm.GetType().Name = "MessageBoxForm" Then
                Messages.Add(oForm.GetType().GetField("msgbox_text", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(oForm))
                oForm.Close()
            ElseIf m_Handler IsNot Nothing Then
                m_Handler(oForm)
            End If
        Next
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        tmrWatch.Dispose()
    End Sub

End Class

''' <summary>
''' A test class over the test database: each test starts with the data reloaded and the program
''' connected, and ends with every form closed.
''' </summary>
Public MustInherit Class DatabaseTest
    Implements IDisposable

    Protected Sub New()
        TestDatabase.Load()
    End Sub

    Public Overridable Sub Dispose() Implements IDisposable.Dispose
        CloseForms()
    End Sub

End Class
