Partial Class frmSample
    Inherits System.Windows.Forms.Form

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim Appearance1 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Dim UltraGridBand1 As Infragistics.Win.UltraWinGrid.UltraGridBand = New Infragistics.Win.UltraWinGrid.UltraGridBand("", -1)
        Dim Appearance9 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Dim Appearance10 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Dim Appearance11 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Dim Appearance12 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Dim Appearance13 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Dim Appearance2 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Dim Appearance3 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Dim Appearance14 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Dim Appearance4 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Dim Appearance15 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Dim Appearance16 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Dim Appearance17 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Dim Appearance18 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmSample))
        Me.grdFilter = New Infragistics.Win.UltraWinGrid.UltraGrid
        Me.UltraCalcManager1 = New Infragistics.Win.UltraWinCalcManager.UltraCalcManager(Me.components)
        Me.grdReport = New Infragistics.Win.UltraWinGrid.UltraGrid
        Me.btnApply = New System.Windows.Forms.Button
        Me.lblTitle = New System.Windows.Forms.Label
        Me.UltraPopupControlContainer1 = New Infragistics.Win.Misc.UltraPopupControlContainer(Me.components)
        Me.frmSample_Fill_Panel = New System.Windows.Forms.Panel
        Me.grpQuery = New System.Windows.Forms.GroupBox
        Me.lblQuery = New System.Windows.Forms.Label
        Me.txtQuery = New System.Windows.Forms.RichTextBox
        Me.lblTime1 = New System.Windows.Forms.Label
        Me.lblTime = New System.Windows.Forms.Label
        Me.pnlApplyFilter = New System.Windows.Forms.Panel
        Me.rbtnDontApply = New System.Windows.Forms.RadioButton
        Me.rbtnApply = New System.Windows.Forms.RadioButton
        Me.grpDate = New System.Windows.Forms.Panel
        Me.Label5 = New System.Windows.Forms.Label
        Me.cmbCustom = New System.Windows.Forms.ComboBox
        Me.Label4 = New System.Windows.Forms.Label
        Me.Label3 = New System.Windows.Forms.Label
        Me.chkondt = New System.Windows.Forms.CheckBox
        Me.ToDTPicker = New System.Windows.Forms.DateTimePicker
        Me.FromDTPicker = New System.Windows.Forms.DateTimePicker
        Me.Label2 = New System.Windows.Forms.Label
        Me.Label1 = New System.Windows.Forms.Label
        Me.CmbMonth = New System.Windows.Forms.ComboBox
        Me.txtNumbDays = New System.Windows.Forms.TextBox
        Me.ToolStrip1 = New System.Windows.Forms.ToolStrip
        Me.tbrReportSettings = New System.Windows.Forms.ToolStripDropDownButton
        Me.mnuColumnFilter = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuRowFilter = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolStripSeparator7 = New System.Windows.Forms.ToolStripSeparator
        Me.mnuGroupby = New System.Windows.Forms.ToolStripMenuItem
        Me.FieldFormattersToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.AverageColumnsToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.CashDenominationsToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.ShowTotalToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.ShowGroupTotalToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.ChangeColumnNameToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.HideGroupTotalToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.HideSerialNoToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.FreezeOptionsToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.LOVCustomizerToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.ContributionPercentageToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.CustomFilterToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuRelatedReports = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuEnableFullScreen = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuAuthorize = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuUserNote = New System.Windows.Forms.ToolStripMenuItem
        Me.ShowOnlyGroupTotalToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.ShowReportQueryToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.tbrPrintPreview = New System.Windows.Forms.ToolStripButton
        Me.tbrHide = New System.Windows.Forms.ToolStripButton
        Me.tbrRemove = New System.Windows.Forms.ToolStripButton
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator
        Me.tbrPrinterSettings = New System.Windows.Forms.ToolStripButton
        Me.tbrPrint = New System.Windows.Forms.ToolStripButton
        Me.ToolStripSeparator2 = New System.Windows.Forms.ToolStripSeparator
        Me.tbrRelateReports = New System.Windows.Forms.ToolStripButton
        Me.tbrSaveSettings = New System.Windows.Forms.ToolStripButton
        Me.toolStripSeparator = New System.Windows.Forms.ToolStripSeparator
        Me.tbrMailSettings = New System.Windows.Forms.ToolStripButton
        Me.tbrMail = New System.Windows.Forms.ToolStripButton
        Me.ToolStripSeparator4 = New System.Windows.Forms.ToolStripSeparator
        Me.tbrChart = New System.Windows.Forms.ToolStripButton
        Me.tbrNotepad = New System.Windows.Forms.ToolStripButton
        Me.tbrExcel = New System.Windows.Forms.ToolStripButton
        Me.tbrPdf = New System.Windows.Forms.ToolStripButton
        Me.ToolStripSeparator3 = New System.Windows.Forms.ToolStripSeparator
        Me.tbrUserNote = New System.Windows.Forms.ToolStripButton
        Me.tbrFooter = New System.Windows.Forms.ToolStripButton
        Me.ToolStripSeparator5 = New System.Windows.Forms.ToolStripSeparator
        Me.tbrClearFilter = New System.Windows.Forms.ToolStripButton
        Me.ToolStripSeparator6 = New System.Windows.Forms.ToolStripSeparator
        Me.tbrExit = New System.Windows.Forms.ToolStripButton
        Me.ToolStripButton1 = New System.Windows.Forms.ToolStripButton
        Me.ToolStripButton2 = New System.Windows.Forms.ToolStripButton
        Me.StatusStrip1 = New System.Windows.Forms.StatusStrip
        Me.stsbarRecords = New System.Windows.Forms.ToolStripStatusLabel
        Me.stsbarAccRecords = New System.Windows.Forms.ToolStripStatusLabel
        Me.stsbarProcess = New System.Windows.Forms.ToolStripStatusLabel
        Me.stsbarUser = New System.Windows.Forms.ToolStripStatusLabel
        Me.stsbarDateTime = New System.Windows.Forms.ToolStripStatusLabel
        Me.Button6 = New System.Windows.Forms.Button
        Me.Button5 = New System.Windows.Forms.Button
        Me.Button4 = New System.Windows.Forms.Button
        Me.Button3 = New System.Windows.Forms.Button
        Me.Button2 = New System.Windows.Forms.Button
        Me.exp = New Infragistics.Win.UltraWinGrid.ExcelExport.UltraGridExcelExporter(Me.components)
        Me.doc = New Infragistics.Win.UltraWinGrid.DocumentExport.UltraGridDocumentExporter(Me.components)
        Me.DynamicFilter = New Infragistics.Win.SupportDialogs.FilterUIProvider.UltraGridFilterUIProvider(Me.components)
        Me.mnuContext = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.mnuSortAsc = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuSortDesc = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuRemoveSort = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuFind = New System.Windows.Forms.ToolStripMenuItem
        Me.Uds = New Infragistics.Win.UltraWinDataSource.UltraDataSource(Me.components)
        Me.UltraPrintPreviewDialog1 = New Infragistics.Win.Printing.UltraPrintPreviewDialog(Me.components)
        Me.UltraPrintDocument1 = New Infragistics.Win.Printing.UltraPrintDocument(Me.components)
        CType(Me.grdFilter, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.UltraCalcManager1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.grdReport, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.frmSample_Fill_Panel.SuspendLayout()
        Me.grpQuery.SuspendLayout()
        Me.pnlApplyFilter.SuspendLayout()
        Me.grpDate.SuspendLayout()
        Me.ToolStrip1.SuspendLayout()
        Me.StatusStrip1.SuspendLayout()
        Me.mnuContext.SuspendLayout()
        CType(Me.Uds, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'grdFilter
        '
        Me.grdFilter.CalcManager = Me.UltraCalcManager1
        Appearance1.BackColor = System.Drawing.Color.White
        Appearance1.BackColor2 = System.Drawing.Color.FromArgb(CType(CType(233, Byte), Integer), CType(CType(242, Byte), Integer), CType(CType(199, Byte), Integer))
        Appearance1.BackGradientStyle = Infragistics.Win.GradientStyle.ForwardDiagonal
        Me.grdFilter.DisplayLayout.Appearance = Appearance1
        Appearance9.FontData.BoldAsString = "True"
        Appearance9.TextHAlignAsString = "Center"
        Appearance9.TextVAlignAsString = "Middle"
        UltraGridBand1.Header.Appearance = Appearance9
        Me.grdFilter.DisplayLayout.BandsSerializer.Add(UltraGridBand1)
        Me.grdFilter.DisplayLayout.BorderStyle = CType(12, Infragistics.Win.UIElementBorderStyle)
        Me.grdFilter.DisplayLayout.InterBandSpacing = 10
        Me.grdFilter.DisplayLayout.MaxColScrollRegions = 1
        Me.grdFilter.DisplayLayout.MaxRowScrollRegions = 1
        Me.grdFilter.DisplayLayout.Override.AllowColMoving = Infragistics.Win.UltraWinGrid.AllowColMoving.NotAllowed
        Me.grdFilter.DisplayLayout.Override.AllowColSizing = Infragistics.Win.UltraWinGrid.AllowColSizing.None
        Me.grdFilter.DisplayLayout.Override.AllowColSwapping = Infragistics.Win.UltraWinGrid.AllowColSwapping.NotAllowed
        Me.grdFilter.DisplayLayout.Override.AllowRowFiltering = Infragistics.Win.DefaultableBoolean.False
        Appearance10.BackColor = System.Drawing.Color.Transparent
        Me.grdFilter.DisplayLayout.Override.CardAreaAppearance = Appearance10
        Me.grdFilter.DisplayLayout.Override.CellClickAction = Infragistics.Win.UltraWinGrid.CellClickAction.CellSelect
        Appearance11.BackColor = System.Drawing.Color.FromArgb(CType(CType(233, Byte), Integer), CType(CType(242, Byte), Integer), CType(CType(199, Byte), Integer))
        Appearance11.BackColor2 = System.Drawing.Color.FromArgb(CType(CType(170, Byte), Integer), CType(CType(184, Byte), Integer), CType(CType(131, Byte), Integer))
        Appearance11.BackGradientStyle = Infragistics.Win.GradientStyle.Vertical
        Appearance11.ForeColor = System.Drawing.Color.Black
        Appearance11.TextHAlignAsString = "Left"
        Appearance11.ThemedElementAlpha = Infragistics.Win.Alpha.Transparent
        Me.grdFilter.DisplayLayout.Override.HeaderAppearance = Appearance11
        Me.grdFilter.DisplayLayout.Override.HeaderClickAction = Infragistics.Win.UltraWinGrid.HeaderClickAction.SortMulti
        Appearance12.BorderColor = System.Drawing.Color.FromArgb(CType(CType(170, Byte), Integer), CType(CType(184, Byte), Integer), CType(CType(131, Byte), Integer))
        Me.grdFilter.DisplayLayout.Override.RowAppearance = Appearance12
        Appearance13.BackColor = System.Drawing.Color.FromArgb(CType(CType(233, Byte), Integer), CType(CType(242, Byte), Integer), CType(CType(199, Byte), Integer))
        Appearance13.BackColor2 = System.Drawing.Color.FromArgb(CType(CType(170, Byte), Integer), CType(CType(184, Byte), Integer), CType(CType(131, Byte), Integer))
        Appearance13.BackGradientStyle = Infragistics.Win.GradientStyle.Vertical
        Me.grdFilter.DisplayLayout.Override.RowSelectorAppearance = Appearance13
        Me.grdFilter.DisplayLayout.Override.RowSelectorWidth = 12
        Me.grdFilter.DisplayLayout.Override.RowSpacingBefore = 2
        Appearance2.BackColor = System.Drawing.Color.FromArgb(CType(CType(170, Byte), Integer), CType(CType(184, Byte), Integer), CType(CType(131, Byte), Integer))
        Appearance2.BackColor2 = System.Drawing.Color.FromArgb(CType(CType(233, Byte), Integer), CType(CType(242, Byte), Integer), CType(CType(199, Byte), Integer))
        Appearance2.BackGradientStyle = Infragistics.Win.GradientStyle.Vertical
        Appearance2.ForeColor = System.Drawing.Color.Black
        Me.grdFilter.DisplayLayout.Override.SelectedRowAppearance = Appearance2
        Me.grdFilter.DisplayLayout.Override.SelectTypeCol = Infragistics.Win.UltraWinGrid.SelectType.None
        Me.grdFilter.DisplayLayout.RowConnectorColor = System.Drawing.Color.FromArgb(CType(CType(170, Byte), Integer), CType(CType(184, Byte), Integer), CType(CType(131, Byte), Integer))
        Me.grdFilter.DisplayLayout.RowConnectorStyle = Infragistics.Win.UltraWinGrid.RowConnectorStyle.Solid
        Me.grdFilter.DisplayLayout.ScrollBounds = Infragistics.Win.UltraWinGrid.ScrollBounds.ScrollToFill
        Me.grdFilter.DisplayLayout.ScrollStyle = Infragistics.Win.UltraWinGrid.ScrollStyle.Immediate
        Me.grdFilter.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.grdFilter.Location = New System.Drawing.Point(-4, 25)
        Me.grdFilter.Name = "grdFilter"
        Me.grdFilter.Size = New System.Drawing.Size(252, 164)
        Me.grdFilter.TabIndex = 0
        '
        'UltraCalcManager1
        '
        Me.UltraCalcManager1.ContainingControl = Me
        '
        'grdReport
        '
        Me.grdReport.CalcManager = Me.UltraCalcManager1
        Appearance3.BackColor = System.Drawing.Color.White
        Appearance3.BackColor2 = System.Drawing.Color.FromArgb(CType(CType(233, Byte), Integer), CType(CType(242, Byte), Integer), CType(CType(199, Byte), Integer))
        Appearance3.BackGradientStyle = Infragistics.Win.GradientStyle.ForwardDiagonal
        Me.grdReport.DisplayLayout.Appearance = Appearance3
        Me.grdReport.DisplayLayout.BorderStyle = CType(12, Infragistics.Win.UIElementBorderStyle)
        Appearance14.BackColor = System.Drawing.Color.FromArgb(CType(CType(170, Byte), Integer), CType(CType(184, Byte), Integer), CType(CType(131, Byte), Integer))
        Me.grdReport.DisplayLayout.GroupByBox.Appearance = Appearance14
        Me.grdReport.DisplayLayout.GroupByBox.Hidden = True
        Me.grdReport.DisplayLayout.InterBandSpacing = 10
        Me.grdReport.DisplayLayout.Override.AllowAddNew = Infragistics.Win.UltraWinGrid.AllowAddNew.No
        Me.grdReport.DisplayLayout.Override.AllowDelete = Infragistics.Win.DefaultableBoolean.False
        Me.grdReport.DisplayLayout.Override.AllowRowFiltering = Infragistics.Win.DefaultableBoolean.False
        Me.grdReport.DisplayLayout.Override.AllowUpdate = Infragistics.Win.DefaultableBoolean.False
        Appearance4.BackColor = System.Drawing.Color.Transparent
        Me.grdReport.DisplayLayout.Override.CardAreaAppearance = Appearance4
        Me.grdReport.DisplayLayout.Override.FilterUIType = Infragistics.Win.UltraWinGrid.FilterUIType.FilterRow
        Appearance15.BackColor = System.Drawing.Color.FromArgb(CType(CType(233, Byte), Integer), CType(CType(242, Byte), Integer), CType(CType(199, Byte), Integer))
        Appearance15.BackColor2 = System.Drawing.Color.FromArgb(CType(CType(170, Byte), Integer), CType(CType(184, Byte), Integer), CType(CType(131, Byte), Integer))
        Appearance15.BackGradientStyle = Infragistics.Win.GradientStyle.Vertical
        Appearance15.ForeColor = System.Drawing.Color.Black
        Appearance15.TextHAlignAsString = "Left"
        Appearance15.ThemedElementAlpha = Infragistics.Win.Alpha.Transparent
        Me.grdReport.DisplayLayout.Override.HeaderAppearance = Appearance15
        Me.grdReport.DisplayLayout.Override.HeaderClickAction = Infragistics.Win.UltraWinGrid.HeaderClickAction.SortMulti
        Appearance16.BorderColor = System.Drawing.Color.FromArgb(CType(CType(170, Byte), Integer), CType(CType(184, Byte), Integer), CType(CType(131, Byte), Integer))
        Me.grdReport.DisplayLayout.Override.RowAppearance = Appearance16
        Me.grdReport.DisplayLayout.Override.RowFilterAction = Infragistics.Win.UltraWinGrid.RowFilterAction.AppearancesOnly
        Appearance17.BackColor = System.Drawing.Color.FromArgb(CType(CType(233, Byte), Integer), CType(CType(242, Byte), Integer), CType(CType(199, Byte), Integer))
        Appearance17.BackColor2 = System.Drawing.Color.FromArgb(CType(CType(170, Byte), Integer), CType(CType(184, Byte), Integer), CType(CType(131, Byte), Integer))
        Appearance17.BackGradientStyle = Infragistics.Win.GradientStyle.Vertical
        Me.grdReport.DisplayLayout.Override.RowSelectorAppearance = Appearance17
        Me.grdReport.DisplayLayout.Override.RowSelectorWidth = 12
        Me.grdReport.DisplayLayout.Override.RowSpacingBefore = 2
        Appearance18.BackColor = System.Drawing.Color.FromArgb(CType(CType(170, Byte), Integer), CType(CType(184, Byte), Integer), CType(CType(131, Byte), Integer))
        Appearance18.BackColor2 = System.Drawing.Color.FromArgb(CType(CType(233, Byte), Integer), CType(CType(242, Byte), Integer), CType(CType(199, Byte), Integer))
        Appearance18.BackGradientStyle = Infragistics.Win.GradientStyle.Vertical
        Appearance18.ForeColor = System.Drawing.Color.Black
        Me.grdReport.DisplayLayout.Override.SelectedRowAppearance = Appearance18
        Me.grdReport.DisplayLayout.Override.SelectTypeCol = Infragistics.Win.UltraWinGrid.SelectType.None
        Me.grdReport.DisplayLayout.Override.SelectTypeRow = Infragistics.Win.UltraWinGrid.SelectType.Extended
        Me.grdReport.DisplayLayout.RowConnectorColor = System.Drawing.Color.FromArgb(CType(CType(170, Byte), Integer), CType(CType(184, Byte), Integer), CType(CType(131, Byte), Integer))
        Me.grdReport.DisplayLayout.RowConnectorStyle = Infragistics.Win.UltraWinGrid.RowConnectorStyle.Solid
        Me.grdReport.DisplayLayout.ViewStyleBand = Infragistics.Win.UltraWinGrid.ViewStyleBand.OutlookGroupBy
        Me.grdReport.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.grdReport.Location = New System.Drawing.Point(94, 231)
        Me.grdReport.Name = "grdReport"
        Me.grdReport.Size = New System.Drawing.Size(252, 164)
        Me.grdReport.TabIndex = 10
        '
        'btnApply
        '
        Me.btnApply.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnApply.Location = New System.Drawing.Point(302, 102)
        Me.btnApply.Name = "btnApply"
        Me.btnApply.Size = New System.Drawing.Size(58, 31)
        Me.btnApply.TabIndex = 9
        Me.btnApply.Text = "&Apply"
        Me.btnApply.UseVisualStyleBackColor = True
        '
        'OleDbConnection1
        '
        '
        'lblTitle
        '
        Me.lblTitle.BackColor = System.Drawing.Color.FromArgb(CType(CType(191, Byte), Integer), CType(CType(202, Byte), Integer), CType(CType(162, Byte), Integer))
        Me.lblTitle.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lblTitle.Font = New System.Drawing.Font("Verdana", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblTitle.Location = New System.Drawing.Point(299, 25)
        Me.lblTitle.Name = "lblTitle"
        Me.lblTitle.Size = New System.Drawing.Size(119, 34)
        Me.lblTitle.TabIndex = 4
        Me.lblTitle.Text = "Report Title"
        '
        'UltraPopupControlContainer1
        '
        '
        'frmSample_Fill_Panel
        '
        Me.frmSample_Fill_Panel.Controls.Add(Me.grpQuery)
        Me.frmSample_Fill_Panel.Controls.Add(Me.lblTime1)
        Me.frmSample_Fill_Panel.Controls.Add(Me.lblTime)
        Me.frmSample_Fill_Panel.Controls.Add(Me.pnlApplyFilter)
        Me.frmSample_Fill_Panel.Controls.Add(Me.grpDate)
        Me.frmSample_Fill_Panel.Controls.Add(Me.ToolStrip1)
        Me.frmSample_Fill_Panel.Controls.Add(Me.StatusStrip1)
        Me.frmSample_Fill_Panel.Controls.Add(Me.Button6)
        Me.frmSample_Fill_Panel.Controls.Add(Me.Button5)
        Me.frmSample_Fill_Panel.Controls.Add(Me.Button4)
        Me.frmSample_Fill_Panel.Controls.Add(Me.Button3)
        Me.frmSample_Fill_Panel.Controls.Add(Me.Button2)
        Me.frmSample_Fill_Panel.Controls.Add(Me.lblTitle)
        Me.frmSample_Fill_Panel.Controls.Add(Me.btnApply)
        Me.frmSample_Fill_Panel.Controls.Add(Me.grdReport)
        Me.frmSample_Fill_Panel.Controls.Add(Me.grdFilter)
        Me.frmSample_Fill_Panel.Cursor = System.Windows.Forms.Cursors.Default
        Me.frmSample_Fill_Panel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.frmSample_Fill_Panel.Location = New System.Drawing.Point(0, 0)
        Me.frmSample_Fill_Panel.Name = "frmSample_Fill_Panel"
        Me.frmSample_Fill_Panel.Size = New System.Drawing.Size(806, 588)
        Me.frmSample_Fill_Panel.TabIndex = 0
        '
        'grpQuery
        '
        Me.grpQuery.Controls.Add(Me.lblQuery)
        Me.grpQuery.Controls.Add(Me.txtQuery)
        Me.grpQuery.Location = New System.Drawing.Point(462, 320)
        Me.grpQuery.Name = "grpQuery"
        Me.grpQuery.Size = New System.Drawing.Size(464, 345)
        Me.grpQuery.TabIndex = 24
        Me.grpQuery.TabStop = False
        Me.grpQuery.Visible = False
        '
        'lblQuery
        '
        Me.lblQuery.BackColor = System.Drawing.Color.FromArgb(CType(CType(191, Byte), Integer), CType(CType(202, Byte), Integer), CType(CType(162, Byte), Integer))
        Me.lblQuery.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lblQuery.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.lblQuery.Font = New System.Drawing.Font("Verdana", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblQuery.Location = New System.Drawing.Point(6, 10)
        Me.lblQuery.Name = "lblQuery"
        Me.lblQuery.Size = New System.Drawing.Size(452, 27)
        Me.lblQuery.TabIndex = 5
        Me.lblQuery.Text = "Report Query"
        Me.lblQuery.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'txtQuery
        '
        Me.txtQuery.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtQuery.Location = New System.Drawing.Point(6, 40)
        Me.txtQuery.Name = "txtQuery"
        Me.txtQuery.Size = New System.Drawing.Size(452, 299)
        Me.txtQuery.TabIndex = 0
        Me.txtQuery.Text = ""
        '
        'lblTime1
        '
        Me.lblTime1.AutoSize = True
        Me.lblTime1.Location = New System.Drawing.Point(705, 3)
        Me.lblTime1.Name = "lblTime1"
        Me.lblTime1.Size = New System.Drawing.Size(39, 13)
        Me.lblTime1.TabIndex = 23
        Me.lblTime1.Text = "Label7"
        Me.lblTime1.Visible = False
        '
        'lblTime
        '
        Me.lblTime.AutoSize = True
        Me.lblTime.Location = New System.Drawing.Point(565, 3)
        Me.lblTime.Name = "lblTime"
        Me.lblTime.Size = New System.Drawing.Size(39, 13)
        Me.lblTime.TabIndex = 22
        Me.lblTime.Text = "Label7"
        Me.lblTime.Visible = False
        '
        'pnlApplyFilter
        '
        Me.pnlApplyFilter.BackColor = System.Drawing.Color.FromArgb(CType(CType(191, Byte), Integer), CType(CType(202, Byte), Integer), CType(CType(162, Byte), Integer))
        Me.pnlApplyFilter.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.pnlApplyFilter.Controls.Add(Me.rbtnDontApply)
        Me.pnlApplyFilter.Controls.Add(Me.rbtnApply)
        Me.pnlApplyFilter.Location = New System.Drawing.Point(409, 203)
        Me.pnlApplyFilter.Name = "pnlApplyFilter"
        Me.pnlApplyFilter.Padding = New System.Windows.Forms.Padding(10)
        Me.pnlApplyFilter.Size = New System.Drawing.Size(246, 22)
        Me.pnlApplyFilter.TabIndex = 19
        '
        'rbtnDontApply
        '
        Me.rbtnDontApply.AutoSize = True
        Me.rbtnDontApply.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.rbtnDontApply.Location = New System.Drawing.Point(119, -1)
        Me.rbtnDontApply.Margin = New System.Windows.Forms.Padding(3, 15, 3, 3)
        Me.rbtnDontApply.Name = "rbtnDontApply"
        Me.rbtnDontApply.Size = New System.Drawing.Size(112, 19)
        Me.rbtnDontApply.TabIndex = 1
        Me.rbtnDontApply.Text = "Dont Apply Date"
        Me.rbtnDontApply.UseVisualStyleBackColor = True
        '
        'rbtnApply
        '
        Me.rbtnApply.AutoSize = True
        Me.rbtnApply.Checked = True
        Me.rbtnApply.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.rbtnApply.Location = New System.Drawing.Point(24, -1)
        Me.rbtnApply.Margin = New System.Windows.Forms.Padding(10, 150, 3, 3)
        Me.rbtnApply.Name = "rbtnApply"
        Me.rbtnApply.Size = New System.Drawing.Size(83, 19)
        Me.rbtnApply.TabIndex = 0
        Me.rbtnApply.TabStop = True
        Me.rbtnApply.Text = "Apply Date"
        Me.rbtnApply.UseVisualStyleBackColor = True
        '
        'grpDate
        '
        Me.grpDate.BackColor = System.Drawing.Color.FromArgb(CType(CType(191, Byte), Integer), CType(CType(202, Byte), Integer), CType(CType(162, Byte), Integer))
        Me.grpDate.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.grpDate.Controls.Add(Me.Label5)
        Me.grpDate.Controls.Add(Me.cmbCustom)
        Me.grpDate.Controls.Add(Me.Label4)
        Me.grpDate.Controls.Add(Me.Label3)
        Me.grpDate.Controls.Add(Me.chkondt)
        Me.grpDate.Controls.Add(Me.ToDTPicker)
        Me.grpDate.Controls.Add(Me.FromDTPicker)
        Me.grpDate.Controls.Add(Me.Label2)
        Me.grpDate.Controls.Add(Me.Label1)
        Me.grpDate.Controls.Add(Me.CmbMonth)
        Me.grpDate.Controls.Add(Me.txtNumbDays)
        Me.grpDate.Location = New System.Drawing.Point(409, 102)
        Me.grpDate.Name = "grpDate"
        Me.grpDate.Padding = New System.Windows.Forms.Padding(10)
        Me.grpDate.Size = New System.Drawing.Size(246, 98)
        Me.grpDate.TabIndex = 1
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label5.Location = New System.Drawing.Point(3, 28)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(49, 15)
        Me.Label5.TabIndex = 17
        Me.Label5.Text = "Custom"
        '
        'cmbCustom
        '
        Me.cmbCustom.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbCustom.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmbCustom.FormattingEnabled = True
        Me.cmbCustom.Location = New System.Drawing.Point(52, 27)
        Me.cmbCustom.Name = "cmbCustom"
        Me.cmbCustom.Size = New System.Drawing.Size(111, 23)
        Me.cmbCustom.TabIndex = 16
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label4.Location = New System.Drawing.Point(3, 73)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(21, 15)
        Me.Label4.TabIndex = 15
        Me.Label4.Text = "To"
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label3.Location = New System.Drawing.Point(3, 51)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(36, 15)
        Me.Label3.TabIndex = 14
        Me.Label3.Text = "From"
        '
        'chkondt
        '
        Me.chkondt.AutoSize = True
        Me.chkondt.Checked = True
        Me.chkondt.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkondt.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkondt.Location = New System.Drawing.Point(169, 28)
        Me.chkondt.Name = "chkondt"
        Me.chkondt.Size = New System.Drawing.Size(79, 19)
        Me.chkondt.TabIndex = 4
        Me.chkondt.Text = "Only Date"
        Me.chkondt.UseVisualStyleBackColor = True
        '
        'ToDTPicker
        '
        Me.ToDTPicker.CustomFormat = "dd/MM/yyyy"
        Me.ToDTPicker.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ToDTPicker.Format = System.Windows.Forms.DateTimePickerFormat.Custom
        Me.ToDTPicker.Location = New System.Drawing.Point(52, 73)
        Me.ToDTPicker.MaxDate = New Date(4999, 5, 29, 0, 0, 0, 0)
        Me.ToDTPicker.MinDate = New Date(1801, 1, 1, 0, 0, 0, 0)
        Me.ToDTPicker.Name = "ToDTPicker"
        Me.ToDTPicker.Size = New System.Drawing.Size(111, 21)
        Me.ToDTPicker.TabIndex = 6
        Me.ToDTPicker.Value = New Date(1999, 12, 31, 0, 0, 0, 0)
        '
        'FromDTPicker
        '
        Me.FromDTPicker.CustomFormat = "dd/MM/yyyy"
        Me.FromDTPicker.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FromDTPicker.Format = System.Windows.Forms.DateTimePickerFormat.Custom
        Me.FromDTPicker.Location = New System.Drawing.Point(52, 51)
        Me.FromDTPicker.MinDate = New Date(1801, 1, 1, 0, 0, 0, 0)
        Me.FromDTPicker.Name = "FromDTPicker"
        Me.FromDTPicker.Size = New System.Drawing.Size(111, 21)
        Me.FromDTPicker.TabIndex = 5
        Me.FromDTPicker.Value = New Date(1998, 12, 31, 0, 0, 0, 0)
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.Location = New System.Drawing.Point(96, 6)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(42, 15)
        Me.Label2.TabIndex = 10
        Me.Label2.Text = "Month"
        '
        'Label1
        '
        Me.Label1.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.Location = New System.Drawing.Point(3, 6)
        Me.Label1.Margin = New System.Windows.Forms.Padding(10)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(36, 22)
        Me.Label1.TabIndex = 9
        Me.Label1.Text = "Days"
        '
        'CmbMonth
        '
        Me.CmbMonth.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CmbMonth.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CmbMonth.FormattingEnabled = True
        Me.CmbMonth.Location = New System.Drawing.Point(138, 3)
        Me.CmbMonth.Name = "CmbMonth"
        Me.CmbMonth.Size = New System.Drawing.Size(103, 23)
        Me.CmbMonth.TabIndex = 3
        '
        'txtNumbDays
        '
        Me.txtNumbDays.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtNumbDays.Location = New System.Drawing.Point(52, 5)
        Me.txtNumbDays.Name = "txtNumbDays"
        Me.txtNumbDays.Size = New System.Drawing.Size(44, 21)
        Me.txtNumbDays.TabIndex = 2
        '
        'ToolStrip1
        '
        Me.ToolStrip1.BackColor = System.Drawing.SystemColors.Control
        Me.ToolStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tbrReportSettings, Me.tbrPrintPreview, Me.tbrHide, Me.tbrRemove, Me.ToolStripSeparator1, Me.tbrPrinterSettings, Me.tbrPrint, Me.ToolStripSeparator2, Me.tbrRelateReports, Me.tbrSaveSettings, Me.toolStripSeparator, Me.tbrMailSettings, Me.tbrMail, Me.ToolStripSeparator4, Me.tbrChart, Me.tbrNotepad, Me.tbrExcel, Me.tbrPdf, Me.ToolStripSeparator3, Me.tbrUserNote, Me.tbrFooter, Me.ToolStripSeparator5, Me.tbrClearFilter, Me.ToolStripSeparator6, Me.tbrExit, Me.ToolStripButton1, Me.ToolStripButton2})
        Me.ToolStrip1.Location = New System.Drawing.Point(0, 0)
        Me.ToolStrip1.Name = "ToolStrip1"
        Me.ToolStrip1.Size = New System.Drawing.Size(806, 25)
        Me.ToolStrip1.TabIndex = 18
        Me.ToolStrip1.Text = "ToolStrip1"
        '
        'tbrReportSettings
        '
        Me.tbrReportSettings.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tbrReportSettings.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuColumnFilter, Me.mnuRowFilter, Me.ToolStripSeparator7, Me.mnuGroupby, Me.FieldFormattersToolStripMenuItem, Me.AverageColumnsToolStripMenuItem, Me.CashDenominationsToolStripMenuItem, Me.ShowTotalToolStripMenuItem, Me.ShowGroupTotalToolStripMenuItem, Me.ChangeColumnNameToolStripMenuItem, Me.HideGroupTotalToolStripMenuItem, Me.HideSerialNoToolStripMenuItem, Me.FreezeOptionsToolStripMenuItem, Me.LOVCustomizerToolStripMenuItem, Me.ContributionPercentageToolStripMenuItem, Me.CustomFilterToolStripMenuItem, Me.mnuRelatedReports, Me.mnuEnableFullScreen, Me.mnuAuthorize, Me.mnuUserNote, Me.ShowOnlyGroupTotalToolStripMenuItem, Me.ShowReportQueryToolStripMenuItem})
        Me.tbrReportSettings.Image = CType(resources.GetObject("tbrReportSettings.Image"), System.Drawing.Image)
        Me.tbrReportSettings.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tbrReportSettings.Name = "tbrReportSettings"
        Me.tbrReportSettings.Size = New System.Drawing.Size(29, 22)
        Me.tbrReportSettings.Text = "ToolStripDropDownButton1"
        Me.tbrReportSettings.ToolTipText = "Report Settings"
        '
        'mnuColumnFilter
        '
        Me.mnuColumnFilter.CheckOnClick = True
        Me.mnuColumnFilter.Name = "mnuColumnFilter"
        Me.mnuColumnFilter.Size = New System.Drawing.Size(208, 22)
        Me.mnuColumnFilter.Text = "Allow Column Filters"
        '
        'mnuRowFilter
        '
        Me.mnuRowFilter.CheckOnClick = True
        Me.mnuRowFilter.Name = "mnuRowFilter"
        Me.mnuRowFilter.Size = New System.Drawing.Size(208, 22)
        Me.mnuRowFilter.Text = "Allow Row Filters"
        '
        'ToolStripSeparator7
        '
        Me.ToolStripSeparator7.Name = "ToolStripSeparator7"
        Me.ToolStripSeparator7.Size = New System.Drawing.Size(205, 6)
        '
        'mnuGroupby
        '
        Me.mnuGroupby.CheckOnClick = True
        Me.mnuGroupby.Name = "mnuGroupby"
        Me.mnuGroupby.Size = New System.Drawing.Size(208, 22)
        Me.mnuGroupby.Text = "Hide Groups"
        '
        'FieldFormattersToolStripMenuItem
        '
        Me.FieldFormattersToolStripMenuItem.Name = "FieldFormattersToolStripMenuItem"
        Me.FieldFormattersToolStripMenuItem.Size = New System.Drawing.Size(208, 22)
        Me.FieldFormattersToolStripMenuItem.Text = "Field Formatters"
        '
        'AverageColumnsToolStripMenuItem
        '
        Me.AverageColumnsToolStripMenuItem.Name = "AverageColumnsToolStripMenuItem"
        Me.AverageColumnsToolStripMenuItem.Size = New System.Drawing.Size(208, 22)
        Me.AverageColumnsToolStripMenuItem.Text = "Average Columns"
        '
        'CashDenominationsToolStripMenuItem
        '
        Me.CashDenominationsToolStripMenuItem.Name = "CashDenominationsToolStripMenuItem"
        Me.CashDenominationsToolStripMenuItem.Size = New System.Drawing.Size(208, 22)
        Me.CashDenominationsToolStripMenuItem.Text = "Cash Denominations"
        '
        'ShowTotalToolStripMenuItem
        '
        Me.ShowTotalToolStripMenuItem.Name = "ShowTotalToolStripMenuItem"
        Me.ShowTotalToolStripMenuItem.Size = New System.Drawing.Size(208, 22)
        Me.ShowTotalToolStripMenuItem.Text = "Show Total"
        '
        'ShowGroupTotalToolStripMenuItem
        '
        Me.ShowGroupTotalToolStripMenuItem.Name = "ShowGroupTotalToolStripMenuItem"
        Me.ShowGroupTotalToolStripMenuItem.Size = New System.Drawing.Size(208, 22)
        Me.ShowGroupTotalToolStripMenuItem.Text = "Show Group Total"
        '
        'ChangeColumnNameToolStripMenuItem
        '
        Me.ChangeColumnNameToolStripMenuItem.Name = "ChangeColumnNameToolStripMenuItem"
        Me.ChangeColumnNameToolStripMenuItem.Size = New System.Drawing.Size(208, 22)
        Me.ChangeColumnNameToolStripMenuItem.Text = "Change Column Name"
        '
        'HideGroupTotalToolStripMenuItem
        '
        Me.HideGroupTotalToolStripMenuItem.Name = "HideGroupTotalToolStripMenuItem"
        Me.HideGroupTotalToolStripMenuItem.Size = New System.Drawing.Size(208, 22)
        Me.HideGroupTotalToolStripMenuItem.Text = "Hide Group Total"
        '
        'HideSerialNoToolStripMenuItem
        '
        Me.HideSerialNoToolStripMenuItem.Checked = True
        Me.HideSerialNoToolStripMenuItem.CheckOnClick = True
        Me.HideSerialNoToolStripMenuItem.CheckState = System.Windows.Forms.CheckState.Checked
        Me.HideSerialNoToolStripMenuItem.Name = "HideSerialNoToolStripMenuItem"
        Me.HideSerialNoToolStripMenuItem.Size = New System.Drawing.Size(208, 22)
        Me.HideSerialNoToolStripMenuItem.Text = "Hide Serial No"
        '
        'FreezeOptionsToolStripMenuItem
        '
        Me.FreezeOptionsToolStripMenuItem.CheckOnClick = True
        Me.FreezeOptionsToolStripMenuItem.Name = "FreezeOptionsToolStripMenuItem"
        Me.FreezeOptionsToolStripMenuItem.Size = New System.Drawing.Size(208, 22)
        Me.FreezeOptionsToolStripMenuItem.Text = "Freeze Options"
        '
        'LOVCustomizerToolStripMenuItem
        '
        Me.LOVCustomizerToolStripMenuItem.Name = "LOVCustomizerToolStripMenuItem"
        Me.LOVCustomizerToolStripMenuItem.Size = New System.Drawing.Size(208, 22)
        Me.LOVCustomizerToolStripMenuItem.Text = "LOV Customizer"
        '
        'ContributionPercentageToolStripMenuItem
        '
        Me.ContributionPercentageToolStripMenuItem.Name = "ContributionPercentageToolStripMenuItem"
        Me.ContributionPercentageToolStripMenuItem.Size = New System.Drawing.Size(208, 22)
        Me.ContributionPercentageToolStripMenuItem.Text = "Contribution Percentage"
        '
        'CustomFilterToolStripMenuItem
        '
        Me.CustomFilterToolStripMenuItem.Name = "CustomFilterToolStripMenuItem"
        Me.CustomFilterToolStripMenuItem.Size = New System.Drawing.Size(208, 22)
        Me.CustomFilterToolStripMenuItem.Text = "Custom Filter"
        '
        'mnuRelatedReports
        '
        Me.mnuRelatedReports.Name = "mnuRelatedReports"
        Me.mnuRelatedReports.Size = New System.Drawing.Size(208, 22)
        Me.mnuRelatedReports.Text = "Show Related Reports"
        '
        'mnuEnableFullScreen
        '
        Me.mnuEnableFullScreen.CheckOnClick = True
        Me.mnuEnableFullScreen.Name = "mnuEnableFullScreen"
        Me.mnuEnableFullScreen.Size = New System.Drawing.Size(208, 22)
        Me.mnuEnableFullScreen.Text = "Enable Full Screen Report"
        '
        'mnuAuthorize
        '
        Me.mnuAuthorize.Name = "mnuAuthorize"
        Me.mnuAuthorize.Size = New System.Drawing.Size(208, 22)
        Me.mnuAuthorize.Text = "Add Authorize"
        '
        'mnuUserNote
        '
        Me.mnuUserNote.Name = "mnuUserNote"
        Me.mnuUserNote.Size = New System.Drawing.Size(208, 22)
        Me.mnuUserNote.Text = "User Notes"
        '
        'ShowOnlyGroupTotalToolStripMenuItem
        '
        Me.ShowOnlyGroupTotalToolStripMenuItem.Checked = True
        Me.ShowOnlyGroupTotalToolStripMenuItem.CheckOnClick = True
        Me.ShowOnlyGroupTotalToolStripMenuItem.CheckState = System.Windows.Forms.CheckState.Checked
        Me.ShowOnlyGroupTotalToolStripMenuItem.Name = "ShowOnlyGroupTotalToolStripMenuItem"
        Me.ShowOnlyGroupTotalToolStripMenuItem.Size = New System.Drawing.Size(208, 22)
        Me.ShowOnlyGroupTotalToolStripMenuItem.Text = "Show Only Group Total"
        '
        'ShowReportQueryToolStripMenuItem
        '
        Me.ShowReportQueryToolStripMenuItem.Name = "ShowReportQueryToolStripMenuItem"
        Me.ShowReportQueryToolStripMenuItem.Size = New System.Drawing.Size(208, 22)
        Me.ShowReportQueryToolStripMenuItem.Text = "Show Report Query"
        '
        'tbrPrintPreview
        '
        Me.tbrPrintPreview.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tbrPrintPreview.Image = CType(resources.GetObject("tbrPrintPreview.Image"), System.Drawing.Image)
        Me.tbrPrintPreview.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tbrPrintPreview.Name = "tbrPrintPreview"
        Me.tbrPrintPreview.Size = New System.Drawing.Size(23, 22)
        Me.tbrPrintPreview.Text = "Print Preview"
        '
        'tbrHide
        '
        Me.tbrHide.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tbrHide.Image = CType(resources.GetObject("tbrHide.Image"), System.Drawing.Image)
        Me.tbrHide.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tbrHide.Name = "tbrHide"
        Me.tbrHide.Size = New System.Drawing.Size(23, 22)
        Me.tbrHide.Text = "Hide Fields"
        Me.tbrHide.Visible = False
        '
        'tbrRemove
        '
        Me.tbrRemove.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tbrRemove.Image = CType(resources.GetObject("tbrRemove.Image"), System.Drawing.Image)
        Me.tbrRemove.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tbrRemove.Name = "tbrRemove"
        Me.tbrRemove.Size = New System.Drawing.Size(23, 22)
        Me.tbrRemove.Text = "Remove Fields"
        Me.tbrRemove.Visible = False
        '
        'ToolStripSeparator1
        '
        Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
        Me.ToolStripSeparator1.Size = New System.Drawing.Size(6, 25)
        Me.ToolStripSeparator1.Visible = False
        '
        'tbrPrinterSettings
        '
        Me.tbrPrinterSettings.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tbrPrinterSettings.Image = CType(resources.GetObject("tbrPrinterSettings.Image"), System.Drawing.Image)
        Me.tbrPrinterSettings.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tbrPrinterSettings.Name = "tbrPrinterSettings"
        Me.tbrPrinterSettings.Size = New System.Drawing.Size(23, 22)
        Me.tbrPrinterSettings.Text = "Printer Settings"
        Me.tbrPrinterSettings.Visible = False
        '
        'tbrPrint
        '
        Me.tbrPrint.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tbrPrint.Image = CType(resources.GetObject("tbrPrint.Image"), System.Drawing.Image)
        Me.tbrPrint.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tbrPrint.Name = "tbrPrint"
        Me.tbrPrint.Size = New System.Drawing.Size(23, 22)
        Me.tbrPrint.Text = "Print"
        Me.tbrPrint.Visible = False
        '
        'ToolStripSeparator2
        '
        Me.ToolStripSeparator2.Name = "ToolStripSeparator2"
        Me.ToolStripSeparator2.Size = New System.Drawing.Size(6, 25)
        Me.ToolStripSeparator2.Visible = False
        '
        'tbrRelateReports
        '
        Me.tbrRelateReports.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tbrRelateReports.Image = CType(resources.GetObject("tbrRelateReports.Image"), System.Drawing.Image)
        Me.tbrRelateReports.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tbrRelateReports.Name = "tbrRelateReports"
        Me.tbrRelateReports.Size = New System.Drawing.Size(23, 22)
        Me.tbrRelateReports.Text = "Open Related Reports"
        Me.tbrRelateReports.Visible = False
        '
        'tbrSaveSettings
        '
        Me.tbrSaveSettings.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tbrSaveSettings.Image = CType(resources.GetObject("tbrSaveSettings.Image"), System.Drawing.Image)
        Me.tbrSaveSettings.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tbrSaveSettings.Name = "tbrSaveSettings"
        Me.tbrSaveSettings.Size = New System.Drawing.Size(23, 22)
        Me.tbrSaveSettings.Text = "Save Current Settings"
        Me.tbrSaveSettings.Visible = False
        '
        'toolStripSeparator
        '
        Me.toolStripSeparator.Name = "toolStripSeparator"
        Me.toolStripSeparator.Size = New System.Drawing.Size(6, 25)
        Me.toolStripSeparator.Visible = False
        '
        'tbrMailSettings
        '
        Me.tbrMailSettings.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tbrMailSettings.Image = CType(resources.GetObject("tbrMailSettings.Image"), System.Drawing.Image)
        Me.tbrMailSettings.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tbrMailSettings.Name = "tbrMailSettings"
        Me.tbrMailSettings.Size = New System.Drawing.Size(23, 22)
        Me.tbrMailSettings.Text = "ToolStripButton1"
        Me.tbrMailSettings.ToolTipText = "Mail Settings"
        Me.tbrMailSettings.Visible = False
        '
        'tbrMail
        '
        Me.tbrMail.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tbrMail.Image = CType(resources.GetObject("tbrMail.Image"), System.Drawing.Image)
        Me.tbrMail.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tbrMail.Name = "tbrMail"
        Me.tbrMail.Size = New System.Drawing.Size(23, 22)
        Me.tbrMail.Text = "Send Mail"
        Me.tbrMail.Visible = False
        '
        'ToolStripSeparator4
        '
        Me.ToolStripSeparator4.Name = "ToolStripSeparator4"
        Me.ToolStripSeparator4.Size = New System.Drawing.Size(6, 25)
        Me.ToolStripSeparator4.Visible = False
        '
        'tbrChart
        '
        Me.tbrChart.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tbrChart.Image = CType(resources.GetObject("tbrChart.Image"), System.Drawing.Image)
        Me.tbrChart.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tbrChart.Name = "tbrChart"
        Me.tbrChart.Size = New System.Drawing.Size(23, 22)
        Me.tbrChart.Text = "Generate Chart"
        Me.tbrChart.Visible = False
        '
        'tbrNotepad
        '
        Me.tbrNotepad.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tbrNotepad.Image = CType(resources.GetObject("tbrNotepad.Image"), System.Drawing.Image)
        Me.tbrNotepad.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tbrNotepad.Name = "tbrNotepad"
        Me.tbrNotepad.Size = New System.Drawing.Size(23, 22)
        Me.tbrNotepad.Text = "Export to Notepad"
        '
        'tbrExcel
        '
        Me.tbrExcel.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tbrExcel.Image = CType(resources.GetObject("tbrExcel.Image"), System.Drawing.Image)
        Me.tbrExcel.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tbrExcel.Name = "tbrExcel"
        Me.tbrExcel.Size = New System.Drawing.Size(23, 22)
        Me.tbrExcel.Text = "Export to Excel"
        '
        'tbrPdf
        '
        Me.tbrPdf.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tbrPdf.Image = CType(resources.GetObject("tbrPdf.Image"), System.Drawing.Image)
        Me.tbrPdf.ImageAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.tbrPdf.ImageTransparentColor = System.Drawing.Color.MediumOrchid
        Me.tbrPdf.Name = "tbrPdf"
        Me.tbrPdf.Size = New System.Drawing.Size(23, 22)
        Me.tbrPdf.Text = "Export to Pdf"
        '
        'ToolStripSeparator3
        '
        Me.ToolStripSeparator3.Name = "ToolStripSeparator3"
        Me.ToolStripSeparator3.Size = New System.Drawing.Size(6, 25)
        Me.ToolStripSeparator3.Visible = False
        '
        'tbrUserNote
        '
        Me.tbrUserNote.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tbrUserNote.Image = CType(resources.GetObject("tbrUserNote.Image"), System.Drawing.Image)
        Me.tbrUserNote.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tbrUserNote.Name = "tbrUserNote"
        Me.tbrUserNote.Size = New System.Drawing.Size(23, 22)
        Me.tbrUserNote.Text = "User Note"
        Me.tbrUserNote.Visible = False
        '
        'tbrFooter
        '
        Me.tbrFooter.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tbrFooter.Image = CType(resources.GetObject("tbrFooter.Image"), System.Drawing.Image)
        Me.tbrFooter.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tbrFooter.Name = "tbrFooter"
        Me.tbrFooter.Size = New System.Drawing.Size(23, 22)
        Me.tbrFooter.Text = "Footer Notes"
        Me.tbrFooter.Visible = False
        '
        'ToolStripSeparator5
        '
        Me.ToolStripSeparator5.Name = "ToolStripSeparator5"
        Me.ToolStripSeparator5.Size = New System.Drawing.Size(6, 25)
        Me.ToolStripSeparator5.Visible = False
        '
        'tbrClearFilter
        '
        Me.tbrClearFilter.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tbrClearFilter.Image = CType(resources.GetObject("tbrClearFilter.Image"), System.Drawing.Image)
        Me.tbrClearFilter.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tbrClearFilter.Name = "tbrClearFilter"
        Me.tbrClearFilter.Size = New System.Drawing.Size(23, 22)
        Me.tbrClearFilter.Text = "Clear all Filters"
        Me.tbrClearFilter.Visible = False
        '
        'ToolStripSeparator6
        '
        Me.ToolStripSeparator6.Name = "ToolStripSeparator6"
        Me.ToolStripSeparator6.Size = New System.Drawing.Size(6, 25)
        '
        'tbrExit
        '
        Me.tbrExit.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tbrExit.Image = CType(resources.GetObject("tbrExit.Image"), System.Drawing.Image)
        Me.tbrExit.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tbrExit.Name = "tbrExit"
        Me.tbrExit.Size = New System.Drawing.Size(23, 22)
        Me.tbrExit.Text = "Exit"
        '
        'ToolStripButton1
        '
        Me.ToolStripButton1.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ToolStripButton1.Image = CType(resources.GetObject("ToolStripButton1.Image"), System.Drawing.Image)
        Me.ToolStripButton1.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.ToolStripButton1.Name = "ToolStripButton1"
        Me.ToolStripButton1.Size = New System.Drawing.Size(23, 22)
        Me.ToolStripButton1.Text = "Navigate"
        Me.ToolStripButton1.Visible = False
        '
        'ToolStripButton2
        '
        Me.ToolStripButton2.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ToolStripButton2.Image = CType(resources.GetObject("ToolStripButton2.Image"), System.Drawing.Image)
        Me.ToolStripButton2.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.ToolStripButton2.Name = "ToolStripButton2"
        Me.ToolStripButton2.Size = New System.Drawing.Size(23, 22)
        Me.ToolStripButton2.Text = "ToolStripButton2"
        Me.ToolStripButton2.Visible = False
        '
        'StatusStrip1
        '
        Me.StatusStrip1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.StatusStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.stsbarRecords, Me.stsbarAccRecords, Me.stsbarProcess, Me.stsbarUser, Me.stsbarDateTime})
        Me.StatusStrip1.Location = New System.Drawing.Point(0, 566)
        Me.StatusStrip1.Name = "StatusStrip1"
        Me.StatusStrip1.Size = New System.Drawing.Size(806, 22)
        Me.StatusStrip1.TabIndex = 17
        Me.StatusStrip1.Text = "StatusStrip1"
        '
        'stsbarRecords
        '
        Me.stsbarRecords.AutoSize = False
        Me.stsbarRecords.Name = "stsbarRecords"
        Me.stsbarRecords.Size = New System.Drawing.Size(132, 17)
        '
        'stsbarAccRecords
        '
        Me.stsbarAccRecords.AutoSize = False
        Me.stsbarAccRecords.Name = "stsbarAccRecords"
        Me.stsbarAccRecords.Size = New System.Drawing.Size(132, 17)
        '
        'stsbarProcess
        '
        Me.stsbarProcess.AutoSize = False
        Me.stsbarProcess.Name = "stsbarProcess"
        Me.stsbarProcess.Size = New System.Drawing.Size(132, 17)
        '
        'stsbarUser
        '
        Me.stsbarUser.AutoSize = False
        Me.stsbarUser.Name = "stsbarUser"
        Me.stsbarUser.Size = New System.Drawing.Size(132, 17)
        '
        'stsbarDateTime
        '
        Me.stsbarDateTime.AutoSize = False
        Me.stsbarDateTime.Name = "stsbarDateTime"
        Me.stsbarDateTime.Size = New System.Drawing.Size(132, 17)
        '
        'Button6
        '
        Me.Button6.Location = New System.Drawing.Point(434, 185)
        Me.Button6.Name = "Button6"
        Me.Button6.Size = New System.Drawing.Size(105, 24)
        Me.Button6.TabIndex = 12
        Me.Button6.Text = "Export to notepad"
        Me.Button6.UseVisualStyleBackColor = True
        Me.Button6.Visible = False
        '
        'Button5
        '
        Me.Button5.Location = New System.Drawing.Point(434, 158)
        Me.Button5.Name = "Button5"
        Me.Button5.Size = New System.Drawing.Size(89, 21)
        Me.Button5.TabIndex = 11
        Me.Button5.Text = "Export to html"
        Me.Button5.UseVisualStyleBackColor = True
        Me.Button5.Visible = False
        '
        'Button4
        '
        Me.Button4.Location = New System.Drawing.Point(434, 129)
        Me.Button4.Name = "Button4"
        Me.Button4.Size = New System.Drawing.Size(89, 25)
        Me.Button4.TabIndex = 10
        Me.Button4.Text = "Export to pdf"
        Me.Button4.UseVisualStyleBackColor = True
        Me.Button4.Visible = False
        '
        'Button3
        '
        Me.Button3.Location = New System.Drawing.Point(434, 102)
        Me.Button3.Name = "Button3"
        Me.Button3.Size = New System.Drawing.Size(89, 21)
        Me.Button3.TabIndex = 9
        Me.Button3.Text = "Export to XL"
        Me.Button3.UseVisualStyleBackColor = True
        Me.Button3.Visible = False
        '
        'Button2
        '
        Me.Button2.Location = New System.Drawing.Point(434, 65)
        Me.Button2.Name = "Button2"
        Me.Button2.Size = New System.Drawing.Size(59, 31)
        Me.Button2.TabIndex = 8
        Me.Button2.Text = "Preview"
        Me.Button2.UseVisualStyleBackColor = True
        Me.Button2.Visible = False
        '
        'mnuContext
        '
        Me.mnuContext.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuSortAsc, Me.mnuSortDesc, Me.mnuRemoveSort, Me.mnuFind})
        Me.mnuContext.Name = "ContextMenuStrip1"
        Me.mnuContext.Size = New System.Drawing.Size(164, 92)
        '
        'mnuSortAsc
        '
        Me.mnuSortAsc.Name = "mnuSortAsc"
        Me.mnuSortAsc.Size = New System.Drawing.Size(163, 22)
        Me.mnuSortAsc.Text = "Sort Ascending"
        '
        'mnuSortDesc
        '
        Me.mnuSortDesc.Name = "mnuSortDesc"
        Me.mnuSortDesc.Size = New System.Drawing.Size(163, 22)
        Me.mnuSortDesc.Text = "Sort Descending"
        '
        'mnuRemoveSort
        '
        Me.mnuRemoveSort.Name = "mnuRemoveSort"
        Me.mnuRemoveSort.Size = New System.Drawing.Size(163, 22)
        Me.mnuRemoveSort.Text = "Remove Sort"
        '
        'mnuFind
        '
        Me.mnuFind.Name = "mnuFind"
        Me.mnuFind.Size = New System.Drawing.Size(163, 22)
        Me.mnuFind.Text = "Find"
        '
        'UltraPrintPreviewDialog1
        '
        Me.UltraPrintPreviewDialog1.Name = "UltraPrintPreviewDialog1"
        '
        'frmSample
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(806, 588)
        Me.ControlBox = False
        Me.Controls.Add(Me.frmSample_Fill_Panel)
        Me.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.KeyPreview = True
        Me.Name = "frmSample"
        Me.Text = "frmSample"
        Me.WindowState = System.Windows.Forms.FormWindowState.Maximized
        CType(Me.grdFilter, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.UltraCalcManager1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.grdReport, System.ComponentModel.ISupportInitialize).EndInit()
        Me.frmSample_Fill_Panel.ResumeLayout(False)
        Me.frmSample_Fill_Panel.PerformLayout()
        Me.grpQuery.ResumeLayout(False)
        Me.pnlApplyFilter.ResumeLayout(False)
        Me.pnlApplyFilter.PerformLayout()
        Me.grpDate.ResumeLayout(False)
        Me.grpDate.PerformLayout()
        Me.ToolStrip1.ResumeLayout(False)
        Me.ToolStrip1.PerformLayout()
        Me.StatusStrip1.ResumeLayout(False)
        Me.StatusStrip1.PerformLayout()
        Me.mnuContext.ResumeLayout(False)
        CType(Me.Uds, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

End Class
