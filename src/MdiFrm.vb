' Builds the MDI main window's menu bar from the rsm_menu_master table and opens report child
' forms from its items. On load the connection is checked, then a recursive SQL function MenuList
' is re-created on the server and used to collect the ancestor ids of menus that hold category 'R'
' items. That id list, kept in MenuIds, filters both the top-level query in MenuLoading and the
' recursive AddSubMenus queries, which all run on the shared connection Cn. Each item's Tag
' carries its code name, which OnMenuClick reads as a report id. A mouse press on the strip
' rebuilds a context menu for switching between open child windows.
Imports System.Data.SqlClient


Public Class MdiFrm

    Dim Mai
    ''' <summary>
    ''' Comma-separated menu ids spliced into the IN clauses; MenuLoading fills it before any
    ''' AddSubMenus call, and it is "0" when nothing was found.
    ''' </summary>
    Dim MenuIds As String
    Dim Str As String
    Private Sub MdiForm_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

        If Not ConnectDB() Then
            MsgBox("Database connection problem", vbCritical)
            Exit Sub
        End If
        MenuLoading()

    End Sub

    Private Sub CreateMenuListFn()
        'FUNCTION TO FORM SELECTED MENUIDS STRING........
        On Error Resume Next
        Dim sqlCmd As SqlCommand
        Dim fnstr As String = ""
        ' Cn is replaced by a newly opened connection here, and MenuLoading and AddSubMenus use it
        ' afterwards, so this must run before them.
        Cn = New SqlConnection(ConStr)
        Cn.Open()
        ' The drop fails when the function does not exist yet; On Error Resume Next lets the
        ' create below still run.
        sqlCmd = New SqlCommand("Drop Function MenuList", Cn)
        sqlCmd.ExecuteScalar()
        ' MenuList appends @id and a comma, then recurses on that row's parent. For example, menu
        ' 30 whose parent is 20, whose parent has no row, gives "30,20,", and the trailing comma
        ' is then trimmed to "30,20".
        fnstr = " Create FUNCTION [dbo].[MenuList] (@id int, @ParentList Varchar(4000))" & vbCrLf
        fnstr = fnstr & " RETURNS Varchar(4000)  AS  " & vbCrLf
        fnstr = fnstr & " BEGIN" & vbCrLf
        fnstr = fnstr & " Declare @mId as Numeric  " & vbCrLf
        fnstr = fnstr & " IF EXISTS (SELECT RSM_MENU_ID FROM Rsm_Menu_Master WHERE rsm_Menu_ID = @id)" & vbCrLf
        fnstr = fnstr & " BEGIN" & vbCrLf
        fnstr = fnstr & " SET @ParentList = @ParentList + (SELECT Convert(Varchar(10),rsm_Menu_id) FROM rsm_Menu_Master WHERE rsm_Menu_Id = @id )+','" & vbCrLf
        fnstr = fnstr & " SELECT  @ParentList = dbo.MenuList(rsm_Parent_id, @ParentList) FROM  rsm_Menu_master WHERE rsm_Menu_Id = @id" & vbCrLf
        fnstr = fnstr & " End" & vbCrLf
        fnstr = fnstr & " else" & vbCrLf
        fnstr = fnstr & " Begin" & vbCrLf
        ' Only trimmed when something was appended, so an id with no row and an empty list returns
        ' ''.
        fnstr = fnstr & " if @ParentList <> ''" & vbCrLf
        fnstr = fnstr & " Begin" & vbCrLf
        fnstr = fnstr & " set @ParentList = Substring(@ParentList,1,len(@ParentList)-1)" & vbCrLf ' To Trip-off the last ',' in the string
        fnstr = fnstr & " end" & vbCrLf
        fnstr = fnstr & " End" & vbCrLf
        fnstr = fnstr & " RETURN @ParentList" & vbCrLf
        fnstr = fnstr & " End" & vbCrLf
        sqlCmd = New SqlCommand(fnstr, Cn)
        sqlCmd.ExecuteScalar()
    End Sub

    Private Sub MenuLoading()
        'CREATING AND SHOWING THE MENUS
        Dim mnuItem As ToolStripMenuItem = Nothing
        CreateMenuListFn()
        Str = ""
        ' Selects the non-'R' menus that are parents of 'R' items and joins their MenuList chains
        ' with ", ", e.g. "30,20, 40,20". Repeated ids are harmless inside IN.
        Str = " Declare @Flds Varchar(8000)"
        Str = Str & " Select @Flds = COALESCE(@Flds + ', ', '') + DBO.MenuList(RSM_MENU_ID,'')  from Rsm_Menu_Master where rsm_menu_id in " & vbCrLf
        Str = Str & " (Select DISTINCT RSM_PARENT_ID from rsm_menu_master where rsm_category = 'R')" & vbCrLf
        Str = Str & " AND RSM_CATEGORY <> 'R'" & vbCrLf
        Str = Str & " Select isnull(@Flds,'')" & vbCrLf
        Dim sqlCmd As SqlCommand = New SqlCommand(Str, Cn)
        Dim sqldr As SqlDataReader = sqlCmd.ExecuteReader
        If sqldr.HasRows Then
            If sqldr.Read Then
                MenuIds = sqldr(0)
            End If
        End If
        ' "0" keeps "in (" & MenuIds & ")" valid SQL when the query returned an empty string.
        If MenuIds = "" Then
            MenuIds = 0
        End If
        Str = ""
        ' Only top-level rows (parent 0) are taken here; a menu is shown when it is category 'R'
        ' itself or lies on the ancestor chain of one.
        Str = "select a.rsm_menu_id,a.rsm_parent_id,a.rsm_menu_Caption from rsm_menu_master a where a.rsm_menu_id < 10101 and a.rsm_parent_id = 0 and (rsm_category = 'R' or rsm_menu_id in (" & MenuIds & "))" & vbCrLf
        Str = Str + " order by a.rsm_parent_id, rsm_sequence asc, rsm_menu_type desc "
        sqlCmd = New SqlCommand(Str, Cn)
        sqldr = sqlCmd.ExecuteReader
        Do
            While sqldr.Read
                If sqldr("rsm_parent_id") = 0 Then
                    mnuItem = mnuStrip.Items.Add(sqldr("rsm_menu_Caption"))
                    Call AddSubMenus(sqldr("rsm_menu_id"), mnuItem)
                End If
            End While
        Loop While sqldr.NextResult
        ' Exit is always added after all database menus.
        mnuStrip.Items.Add("&Exit", Nothing, AddressOf OnExitClick)
        Application.EnableVisualStyles()

    End Sub

    Private Function AddSubMenus(ByVal ParentId As Integer, ByVal ParentMenu As ToolStripMenuItem) As Boolean

        Dim mnuItem As ToolStripMenuItem = Nothing
        Dim sqldr As SqlDataReader
        Dim str As String = ""
        str = ""
        ' Same filter as the top level, plus rsm_screen_enabled = 1, limited to the children of
        ' ParentId and ordered by sequence, then type descending.
        str = "select a.rsm_menu_id,a.rsm_parent_id,a.rsm_menu_Caption,a.rsm_menu_code_name,a.rsm_menu_sep,a.rsm_menu_type " & _
              " from rsm_menu_master a " & _
              " WHERE rsm_screen_enabled=1 and " & _
              " a.rsm_menu_id < 10101 and (rsm_category = 'R' Or rsm_menu_id in (" & MenuIds & ")) and rsm_parent_id = " & Val(ParentId) & " "
        str = str & " order by rsm_parent_id, rsm_sequence asc, rsm_menu_type desc "
        Dim sqlCmd As SqlCommand = New SqlCommand(str, Cn)
        sqldr = sqlCmd.ExecuteReader
        Do
            While sqldr.Read
                ' rsm_menu_sep 0 makes a clickable item and 1 a separator line; rows with any
                ' other value are skipped.
                If sqldr("rsm_menu_sep") = 0 Then
                    mnuItem = ParentMenu.DropDownItems.Add(sqldr("rsm_menu_Caption"), Nothing, AddressOf OnMenuClick)
                    mnuItem.Tag = sqldr("rsm_menu_code_name")
                    ' Items of type "M" are submenus, so their own children are loaded beneath
                    ' them, to any depth.
                    If sqldr("rsm_menu_type") = "M" Then
                        'call same procedure recursively
                        Call AddSubMenus(sqldr("rsm_menu_id"), mnuItem)
                    End If
                ElseIf sqldr("rsm_menu_sep") = 1 Then
                    ParentMenu.DropDownItems.Add("-")
                End If
            End While
        Loop While sqldr.NextResult

    End Function

    Public Sub OnMenuClick(ByVal sender As Object, ByVal e As EventArgs)
        ' Val gives 0 for a code name that does not start with digits, and such items open
        ' nothing.
        my_ReportId = Val(sender.tag.ToString())

        If my_ReportId = 0 Then
            Exit Sub
        End If
        ' The form opens only when med_report_base has a row with this id.
        If GetValueFromTbl("select count(*) from med_report_base where mrb_id=" & my_ReportId) = 0 Then Exit Sub
        Dim frmReport As New frmSample
        If sender.tag <> 0 Then
            frmReport.MdiParent = Me
            frmReport.LayoutMdi(System.Windows.Forms.MdiLayout.TileVertical)
            frmReport.py_ReportID = sender.tag
            frmReport.Show()
            Me.MainMenuStrip = New MenuStrip
        End If
    End Sub


    ''' <summary>
    ''' End stops the process at once, without running form closing events.
    ''' </summary>
    Public Sub OnExitClick(ByVal sender As Object, ByVal e As EventArgs)
        End
    End Sub
    Private Sub mnuStrip_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles mnuStrip.MouseDown
        'TO ACTIVE THE SELECTED MENU OF THE MDI FORM
        Dim mnuActive As New ContextMenu

        ' Nothing is built when the application has no active form.
        If Form.ActiveForm Is Nothing Then
            Exit Sub
        End If
        ' Each entry's Tag is the child's index at the time of the press; the menu is rebuilt on
        ' every press, so the index matches MdiChildren unless children change before the click.
        For i = 0 To Me.MdiChildren.Count - 1
            mnuActive.MenuItems.Add(MdiChildren(i).Text, AddressOf OnContextMenuClick).Tag = i
        Next
        Me.ContextMenu = mnuActive
    End Sub
    Public Sub OnContextMenuClick(ByVal sender As Object, ByVal e As EventArgs)
        'ACTIVATE THE SELECTED MENU ITEM FROM THE ACTIVE FORM'S MENU
        MdiChildren(CInt(sender.tag)).Activate()
    End Sub
End Class
