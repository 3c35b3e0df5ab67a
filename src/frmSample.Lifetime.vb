Option Strict Off
Option Explicit On
Imports Microsoft.VisualBasic
Imports System
Imports Infragistics.Win.UltraWinListView
Imports Infragistics.Win.UltraWinTabControl
Imports Infragistics.Win.UltraWinGrid
Imports Infragistics.Win.UltraWinGrid.ExcelExport
Imports Infragistics.Win.UltraWinTabbedMdi
Imports Infragistics.Win.Printing
Imports Infragistics.Win.UltraWinSchedule
Imports System.Runtime.InteropServices
Imports ADODB
Partial Public Class frmSample
	Inherits System.Windows.Forms.Form

#Region "Windows Form Designer generated code "
	Public Sub New()
		MyBase.New()
		'This call is required by the Windows Form Designer.
		InitializeComponent()
	End Sub
	'Form overrides dispose to clean up the component list.
	<System.Diagnostics.DebuggerNonUserCode()> Protected Overrides Sub Dispose(ByVal disposing As Boolean)
		Try
			' components stays Nothing when the designer added no components.
			If disposing AndAlso components IsNot Nothing Then
				components.Dispose()
			End If
		Finally
			' In Finally so the base form is still disposed even if disposing components throws.
			MyBase.Dispose(disposing)
		End Try
	End Sub
	'Required by the Windows Form Designer

#End Region

	''' <summary>
	''' Bounds are inclusive, so this holds indices 0 to 5000, which is 5001 entries.
	''' </summary>
	Dim sGroupSummary(5000) As String
	Private m_searchInfo As New clsSearchInfo
	''' <summary>
	''' With no type given, each element is Object; indices run 0 to 1000.
	''' </summary>
	Dim Total(1000) ' For Storing Grand Total
	Dim counting(100, 100) 'For Storing Break Index Values with respect to Grouping Columns.
	Dim Report1st2nd As String = "" ' For printing (1 of 15) pages
	Dim m_DenomValue As Long = 0  ' For UltraGrid Pagination Settings
	Dim m_Str As String = "" ' For UltraGrid Pagination Settings
	Dim m_StartingIndx As Long = 0 ' For UltraGrid Pagination Settings
	Dim m_PageSize As Long = 100 ' For UltraGrid Pagination Settings
	Dim FilterQry As String = "" ' Used in Find Records 


End Class
