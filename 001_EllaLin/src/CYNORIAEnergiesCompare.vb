' Holds the state and controls of a Windows Forms form that compares imported columns with asset
' and unit user-defined fields and sorts the results into three grids: changed data and two kinds
' of missing rows. The constructor builds the controls, Dispose releases the component container,
' and the fields keep data tables, per-grid formatting flags and fixed captions for later use.
Imports System.Data.OleDb
Imports System.Net.Mail
Imports CaldezoNetCommon
Imports PrivoNo
Imports PropertyFuze
Imports System.Data.SqlClient
Imports OfficeOpenXml
Imports OfficeOpenXml.Style
Imports System.ComponentModel
Imports System.Windows.Forms

<Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Public Class CYNORIAEnergiesCompare
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Declared without New, so this table stays Nothing until something assigns it, unlike the two
    ''' UDF tables below, which start out empty.
    ''' </summary>
    Private dtWEEnergies As DataTable
    Private dtAssetUDFs As New DataTable
    Private dtUnitUDFs As New DataTable

    ''' <summary>
    ''' One flag per result grid, each False by default, so each grid can be tracked separately as
    ''' formatted or not.
    ''' </summary>
    Private DataChangedGridFormatted As Boolean
    Private MissingInWEGridFormatted As Boolean
    Private MissingInRMGridFormatted As Boolean

    ''' <summary>
    ''' Since an Integer can never be Nothing, this constant of -1 can mark "no value" where an
    ''' Integer is required.
    ''' </summary>
    Private Const NullInteger As Integer = -1

    ''' <summary>
    ''' Caption strings kept as constants, one for each result category.
    ''' </summary>
    Private Const TabTextDataChanged As String = "Data Changed"
    Private Const TabTextMissingInWE As String = "Missing in WE Energies"
    Private Const TabTextMissingInRM As String = "Missing in Rent Manager"

    Private Const SuccessfulUpdateMessage As String = "Update Successful"

    ''' <summary>
    ''' Starts as False because it is a Boolean field with no initializer.
    ''' </summary>
    Private bUpdateFormSettings As Boolean

    ''' <summary>
    ''' InitializeComponent must run first so the WithEvents controls exist before any handler or
    ''' other member touches them.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
    End Sub

    'Form remplace la méthode Dispose pour nettoyer la liste des composants.
    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' The Finally block makes sure the base Dispose runs even if disposing the components
        ' throws.
        Try
            ' Managed components are released only on an explicit Dispose call; when disposing is
            ' False they are skipped.
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Requise par le Concepteur Windows Form
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' WithEvents lets Handles clauses attach to these controls, and assigning a new control to a
    ''' field moves its handlers to it automatically.
    ''' </summary>
    Friend WithEvents Label4 As Label
    Friend WithEvents CbSelectImportFile As Button
    Friend WithEvents TxImportFile As TextBox
    Friend WithEvents CbCompare As Button
    Friend WithEvents CboRentManagerAssetUDFPremiseID As System.Windows.Forms.ComboBox
    Friend WithEvents CboWEEnergiesColumnUnit As System.Windows.Forms.ComboBox
    Friend WithEvents CboWEEnergiesColumnProperty As System.Windows.Forms.ComboBox
    Friend WithEvents CboWEEnergiesColumnPremiseID As System.Windows.Forms.ComboBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents CboWEEnergiesColumnCompare As System.Windows.Forms.ComboBox
    Friend WithEvents CboRentManagerAssetUDFCompare As System.Windows.Forms.ComboBox
    Friend WithEvents Label10 As Label
    Friend WithEvents CboRentManagerUnitUDFCompare As ComboBox
    Friend WithEvents CboRentManagerUnitUDFPremiseID As ComboBox
    Friend WithEvents Label11 As Label
    Friend WithEvents DgvDataChanged As DataGridView
    Friend WithEvents TbWEEnergies As TabControl
    Friend WithEvents TpDataChanged As TabPage
    Friend WithEvents TpMissingInWE As TabPage
    Friend WithEvents TpMissingInRM As TabPage
    Friend WithEvents DgvMissingInWE As DataGridView
    Friend WithEvents DgvMissingInRM As DataGridView
    Friend WithEvents GbLinkFields As GroupBox
    Friend WithEvents Label9 As Label
    Friend WithEvents CmsDataChanged As ContextMenuStrip
    Friend WithEvents TsmiCopySelectedRowsToClipboardDataChanged As ToolStripMenuItem
    Friend WithEvents ToolStripSeparator1 As ToolStripSeparator
    Friend WithEvents TsmiUpdateSelectedUDVsInRentManager As ToolStripMenuItem
    Friend WithEvents CmsMissingInWE As ContextMenuStrip
    Friend WithEvents CmsMissingInRM As ContextMenuStrip
    Friend WithEvents TsmiCopySelectedRowsToClipboardMissingInWE As ToolStripMenuItem
    Friend WithEvents TsmiCopySelectedRowsToClipboardMissingInRM As ToolStripMenuItem
    Friend WithEvents DgvAssetTypes As DataGridView
    Friend WithEvents Label12 As Label
    Friend WithEvents TsmiEmailSelectedChanges As ToolStripMenuItem
    Friend WithEvents Label13 As Label
    Friend WithEvents CboWEEnergiesColumnAccountStatus As ComboBox

End Class
