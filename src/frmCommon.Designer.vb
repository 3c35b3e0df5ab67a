<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmCommon
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub
    Friend WithEvents grdRemove As Infragistics.Win.UltraWinGrid.UltraGrid
    Friend WithEvents cmdRemoveCancel As System.Windows.Forms.Button
    Friend WithEvents cmdRemoveApply As System.Windows.Forms.Button
    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim Appearance1 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Dim UltraGridBand1 As Infragistics.Win.UltraWinGrid.UltraGridBand = New Infragistics.Win.UltraWinGrid.UltraGridBand("", -1)
        Dim Appearance2 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Dim Appearance3 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Dim Appearance4 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Dim Appearance5 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Dim Appearance6 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmCommon))
        Me.grdRemove = New Infragistics.Win.UltraWinGrid.UltraGrid
        Me.cmdRemoveCancel = New System.Windows.Forms.Button
        Me.cmdRemoveApply = New System.Windows.Forms.Button
        CType(Me.grdRemove, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'grdRemove
        '
        Appearance1.BackColor = System.Drawing.SystemColors.Info
        Me.grdRemove.DisplayLayout.Appearance = Appearance1
        Appearance2.FontData.BoldAsString = "True"
        Appearance2.TextHAlignAsString = "Center"
        Appearance2.TextVAlignAsString = "Middle"
        UltraGridBand1.Header.Appearance = Appearance2
        Me.grdRemove.DisplayLayout.BandsSerializer.Add(UltraGridBand1)
        Me.grdRemove.DisplayLayout.BorderStyle = Infragistics.Win.UIElementBorderStyle.None
        Me.grdRemove.DisplayLayout.MaxColScrollRegions = 1
        Me.grdRemove.DisplayLayout.MaxRowScrollRegions = 1
        Me.grdRemove.DisplayLayout.Override.AllowAddNew = Infragistics.Win.UltraWinGrid.AllowAddNew.No
        Me.grdRemove.DisplayLayout.Override.AllowColMoving = Infragistics.Win.UltraWinGrid.AllowColMoving.NotAllowed
        Me.grdRemove.DisplayLayout.Override.AllowColSizing = Infragistics.Win.UltraWinGrid.AllowColSizing.None
        Me.grdRemove.DisplayLayout.Override.AllowColSwapping = Infragistics.Win.UltraWinGrid.AllowColSwapping.NotAllowed
        Me.grdRemove.DisplayLayout.Override.AllowRowFiltering = Infragistics.Win.DefaultableBoolean.False
        Appearance3.BackColor = System.Drawing.Color.Transparent
        Me.grdRemove.DisplayLayout.Override.CardAreaAppearance = Appearance3
        Me.grdRemove.DisplayLayout.Override.CellClickAction = Infragistics.Win.UltraWinGrid.CellClickAction.EditAndSelectText
        Appearance4.BackColor = System.Drawing.Color.FromArgb(CType(CType(175, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(130, Byte), Integer))
        Appearance4.BackColor2 = System.Drawing.Color.FromArgb(CType(CType(99, Byte), Integer), CType(CType(122, Byte), Integer), CType(CType(68, Byte), Integer))
        Appearance4.BackGradientStyle = Infragistics.Win.GradientStyle.Vertical
        Appearance4.FontData.BoldAsString = "True"
        Appearance4.FontData.Name = "Arial"
        Appearance4.FontData.SizeInPoints = 10.0!
        Appearance4.ForeColor = System.Drawing.Color.White
        Appearance4.ThemedElementAlpha = Infragistics.Win.Alpha.Transparent
        Me.grdRemove.DisplayLayout.Override.HeaderAppearance = Appearance4
        Me.grdRemove.DisplayLayout.Override.HeaderClickAction = Infragistics.Win.UltraWinGrid.HeaderClickAction.SortMulti
        Appearance5.BackColor = System.Drawing.Color.FromArgb(CType(CType(175, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(130, Byte), Integer))
        Appearance5.BackColor2 = System.Drawing.Color.FromArgb(CType(CType(99, Byte), Integer), CType(CType(122, Byte), Integer), CType(CType(68, Byte), Integer))
        Appearance5.BackGradientStyle = Infragistics.Win.GradientStyle.Vertical
        Me.grdRemove.DisplayLayout.Override.RowSelectorAppearance = Appearance5
        Appearance6.BackColor = System.Drawing.Color.FromArgb(CType(CType(251, Byte), Integer), CType(CType(230, Byte), Integer), CType(CType(148, Byte), Integer))
        Appearance6.BackColor2 = System.Drawing.Color.FromArgb(CType(CType(238, Byte), Integer), CType(CType(149, Byte), Integer), CType(CType(21, Byte), Integer))
        Appearance6.BackGradientStyle = Infragistics.Win.GradientStyle.Vertical
        Me.grdRemove.DisplayLayout.Override.SelectedRowAppearance = Appearance6
        Me.grdRemove.DisplayLayout.Override.SelectTypeCell = Infragistics.Win.UltraWinGrid.SelectType.None
        Me.grdRemove.DisplayLayout.Override.SelectTypeRow = Infragistics.Win.UltraWinGrid.SelectType.None
        Me.grdRemove.DisplayLayout.RowConnectorColor = System.Drawing.Color.FromArgb(CType(CType(170, Byte), Integer), CType(CType(184, Byte), Integer), CType(CType(131, Byte), Integer))
        Me.grdRemove.DisplayLayout.RowConnectorStyle = Infragistics.Win.UltraWinGrid.RowConnectorStyle.Solid
        Me.grdRemove.DisplayLayout.ScrollBounds = Infragistics.Win.UltraWinGrid.ScrollBounds.ScrollToFill
        Me.grdRemove.DisplayLayout.ScrollStyle = Infragistics.Win.UltraWinGrid.ScrollStyle.Immediate
        Me.grdRemove.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.grdRemove.Location = New System.Drawing.Point(2, 2)
        Me.grdRemove.Name = "grdRemove"
        Me.grdRemove.Size = New System.Drawing.Size(273, 271)
        Me.grdRemove.TabIndex = 0
        '
        'cmdRemoveCancel
        '
        Me.cmdRemoveCancel.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.cmdRemoveCancel.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdRemoveCancel.Location = New System.Drawing.Point(230, 279)
        Me.cmdRemoveCancel.Name = "cmdRemoveCancel"
        Me.cmdRemoveCancel.Size = New System.Drawing.Size(45, 25)
        Me.cmdRemoveCancel.TabIndex = 2
        Me.cmdRemoveCancel.Text = "Exit"
        Me.cmdRemoveCancel.UseVisualStyleBackColor = True
        '
        'cmdRemoveApply
        '
        Me.cmdRemoveApply.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.cmdRemoveApply.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdRemoveApply.Location = New System.Drawing.Point(179, 279)
        Me.cmdRemoveApply.Name = "cmdRemoveApply"
        Me.cmdRemoveApply.Size = New System.Drawing.Size(45, 25)
        Me.cmdRemoveApply.TabIndex = 1
        Me.cmdRemoveApply.Text = "&Ok"
        Me.cmdRemoveApply.UseVisualStyleBackColor = True
        '
        'frmCommon
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.SystemColors.Info
        Me.ClientSize = New System.Drawing.Size(277, 311)
        Me.Controls.Add(Me.grdRemove)
        Me.Controls.Add(Me.cmdRemoveCancel)
        Me.Controls.Add(Me.cmdRemoveApply)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.KeyPreview = True
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmCommon"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Common Settings"
        CType(Me.grdRemove, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

End Class
