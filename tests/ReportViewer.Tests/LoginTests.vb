''' <summary>
''' The login form and the main window: the database list, Connect with its menus, opening a report
''' from a menu item.
''' </summary>
Public Class LoginTests
    Implements IDisposable

    Public Sub New()
        TestDatabase.Load()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        For Each oForm As Form In Application.OpenForms.Cast(Of Form)().ToList()
            oForm.Dispose()
        Next
    End Sub

    Private Function LoginForm(ByVal sDatabase As String) As frmDBConnections
        ' As the user does it: type the server, leave the box (the databases are listed), pick one.
        Dim frm As New frmDBConnections
        frm.txtServer.Text = Server
        frm.Show()
        frm.txtServer.Focus()
        frm.cmbDatabase.Focus()
        Application.DoEvents()
        If Not frm.cmbDatabase.Items.Contains(sDatabase) Then frm.cmbDatabase.Items.Add(sDatabase)
        frm.cmbDatabase.SelectedItem = sDatabase
        Return frm
    End Function

    <Fact>
    Public Sub LeavingTheServerBox_ListsItsDatabases()
        Dim frm As frmDBConnections = LoginForm("master")
        Dim sNames = frm.cmbDatabase.Items.Cast(Of Object)().Select(Function(o) o.ToString()).ToList()
        Assert.Contains(DatabaseName, sNames)
        Assert.Contains("master", sNames)
    End Sub

    <Fact>
    Public Sub Connect_ShowsTheMenusOfTheDatabase()
        LoginForm(DatabaseName).btnConnect.PerformClick()
        Dim oMdi As MdiFrm = Global.ReportViewer.My.MyProject.Forms.MdiFrm
        Assert.True(oMdi.Visible)
        Assert.Equal({"Sales", "&Exit"}, oMdi.mnuStrip.Items.Cast(Of ToolStripItem)().Select(Function(o) o.Text))
        Dim oSales As ToolStripMenuItem = oMdi.mnuStrip.Items(0)
        Assert.Equal({"Sales Register", "", "Item Summary"}, oSales.DropDownItems.Cast(Of ToolStripItem)().Select(Function(o) o.Text))
        Assert.IsType(Of ToolStripSeparator)(oSales.DropDownItems(1))
        Assert.Equal("101", oSales.DropDownItems(0).Tag)
    End Sub

    <Fact>
    Public Sub Connect_ToAMissingDatabase_SaysSo()
        Using oModals As New Modals
            LoginForm("no_such_database").btnConnect.PerformClick()
            Assert.Equal({"Database connection problem"}, oModals.Messages)
        End Using
        Assert.Empty(Application.OpenForms.OfType(Of MdiFrm)())
    End Sub

    <Fact>
    Public Sub MenuItem_OpensItsReportAsAChildWindow()
        LoginForm(DatabaseName).btnConnect.PerformClick()
        Dim oMdi As MdiFrm = Global.ReportViewer.My.MyProject.Forms.MdiFrm
        Dim oItem As ToolStripItem = CType(oMdi.mnuStrip.Items(0), ToolStripMenuItem).DropDownItems(0)
        oMdi.OnMenuClick(oItem, EventArgs.Empty)
        Dim oReport As frmSample = Assert.IsType(Of frmSample)(Assert.Single(oMdi.MdiChildren))
        Assert.Equal(101, oReport.ReportID)
    End Sub

    <Fact>
    Public Sub ExitMenu_EndsTheProgram()
        Dim oInfo As New ProcessStartInfo("mono", """" & Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "ExitProbe.exe") & """") With {.UseShellExecute = False}
        Using oProbe As Process = Process.Start(oInfo)
            Assert.True(oProbe.WaitForExit(60000))
            Assert.Equal(0, oProbe.ExitCode)
        End Using
    End Sub

    <Fact>
    Public Sub ExitOnTheLoginForm_ClosesIt()
        Dim frm As frmDBConnections = LoginForm(DatabaseName)
        frm.btnCancel.PerformClick()
        Assert.True(frm.IsDisposed)
    End Sub

End Class
