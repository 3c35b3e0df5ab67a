<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmSearchInfo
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

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.lblSearch = New System.Windows.Forms.Label
        Me.txtSearch = New System.Windows.Forms.TextBox
        Me.lblLookIn = New System.Windows.Forms.Label
        Me.cmbLookIn = New System.Windows.Forms.ComboBox
        Me.lblDirection = New System.Windows.Forms.Label
        Me.cmbDirection = New System.Windows.Forms.ComboBox
        Me.lblContent = New System.Windows.Forms.Label
        Me.cmbContent = New System.Windows.Forms.ComboBox
        Me.chkMatchCase = New System.Windows.Forms.CheckBox
        Me.btnFind = New System.Windows.Forms.Button
        Me.btnClose = New System.Windows.Forms.Button
        Me.SuspendLayout()
        '
        'lblSearch
        '
        Me.lblSearch.AutoSize = True
        Me.lblSearch.Location = New System.Drawing.Point(12, 15)
        Me.lblSearch.Name = "lblSearch"
        Me.lblSearch.Text = "Find what"
        '
        'txtSearch
        '
        Me.txtSearch.Location = New System.Drawing.Point(90, 12)
        Me.txtSearch.Name = "txtSearch"
        Me.txtSearch.Size = New System.Drawing.Size(200, 20)
        Me.txtSearch.TabIndex = 0
        '
        'lblLookIn
        '
        Me.lblLookIn.AutoSize = True
        Me.lblLookIn.Location = New System.Drawing.Point(12, 42)
        Me.lblLookIn.Name = "lblLookIn"
        Me.lblLookIn.Text = "Look in"
        '
        'cmbLookIn
        '
        Me.cmbLookIn.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbLookIn.Location = New System.Drawing.Point(90, 39)
        Me.cmbLookIn.Name = "cmbLookIn"
        Me.cmbLookIn.Size = New System.Drawing.Size(200, 21)
        Me.cmbLookIn.TabIndex = 1
        '
        'lblDirection
        '
        Me.lblDirection.AutoSize = True
        Me.lblDirection.Location = New System.Drawing.Point(12, 69)
        Me.lblDirection.Name = "lblDirection"
        Me.lblDirection.Text = "Search"
        '
        'cmbDirection
        '
        Me.cmbDirection.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbDirection.Items.AddRange(New Object() {"Down", "Up", "All"})
        Me.cmbDirection.Location = New System.Drawing.Point(90, 66)
        Me.cmbDirection.Name = "cmbDirection"
        Me.cmbDirection.Size = New System.Drawing.Size(200, 21)
        Me.cmbDirection.TabIndex = 2
        '
        'lblContent
        '
        Me.lblContent.AutoSize = True
        Me.lblContent.Location = New System.Drawing.Point(12, 96)
        Me.lblContent.Name = "lblContent"
        Me.lblContent.Text = "Match"
        '
        'cmbContent
        '
        Me.cmbContent.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbContent.Items.AddRange(New Object() {"Any Part of Field", "Whole Field", "Start of Field"})
        Me.cmbContent.Location = New System.Drawing.Point(90, 93)
        Me.cmbContent.Name = "cmbContent"
        Me.cmbContent.Size = New System.Drawing.Size(200, 21)
        Me.cmbContent.TabIndex = 3
        '
        'chkMatchCase
        '
        Me.chkMatchCase.AutoSize = True
        Me.chkMatchCase.Location = New System.Drawing.Point(90, 120)
        Me.chkMatchCase.Name = "chkMatchCase"
        Me.chkMatchCase.TabIndex = 4
        Me.chkMatchCase.Text = "Match Case"
        '
        'btnFind
        '
        Me.btnFind.Location = New System.Drawing.Point(134, 146)
        Me.btnFind.Name = "btnFind"
        Me.btnFind.Size = New System.Drawing.Size(75, 25)
        Me.btnFind.TabIndex = 5
        Me.btnFind.Text = "&Find Next"
        '
        'btnClose
        '
        Me.btnClose.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnClose.Location = New System.Drawing.Point(215, 146)
        Me.btnClose.Name = "btnClose"
        Me.btnClose.Size = New System.Drawing.Size(75, 25)
        Me.btnClose.TabIndex = 6
        Me.btnClose.Text = "&Close"
        '
        'frmSearchInfo
        '
        Me.AcceptButton = Me.btnFind
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.btnClose
        Me.ClientSize = New System.Drawing.Size(304, 183)
        Me.Controls.Add(Me.lblSearch)
        Me.Controls.Add(Me.txtSearch)
        Me.Controls.Add(Me.lblLookIn)
        Me.Controls.Add(Me.cmbLookIn)
        Me.Controls.Add(Me.lblDirection)
        Me.Controls.Add(Me.cmbDirection)
        Me.Controls.Add(Me.lblContent)
        Me.Controls.Add(Me.cmbContent)
        Me.Controls.Add(Me.chkMatchCase)
        Me.Controls.Add(Me.btnFind)
        Me.Controls.Add(Me.btnClose)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmSearchInfo"
        Me.ShowInTaskbar = False
        Me.Text = "Find"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents lblSearch As System.Windows.Forms.Label
    Friend WithEvents txtSearch As System.Windows.Forms.TextBox
    Friend WithEvents lblLookIn As System.Windows.Forms.Label
    Friend WithEvents cmbLookIn As System.Windows.Forms.ComboBox
    Friend WithEvents lblDirection As System.Windows.Forms.Label
    Friend WithEvents cmbDirection As System.Windows.Forms.ComboBox
    Friend WithEvents lblContent As System.Windows.Forms.Label
    Friend WithEvents cmbContent As System.Windows.Forms.ComboBox
    Friend WithEvents chkMatchCase As System.Windows.Forms.CheckBox
    Friend WithEvents btnFind As System.Windows.Forms.Button
    Friend WithEvents btnClose As System.Windows.Forms.Button
End Class
