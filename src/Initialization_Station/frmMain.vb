Imports Westwind.Utilities.Configuration
Imports NorthernApex
Imports NorthernApex.Zebra.BarcodeEngine
Imports NorthernApex.CabineTRACK.Omega

Imports Initialization_Station.Globals
Imports Initialization_Station.Globals.AppConfiguration

Imports DevExpress.XtraEditors
Imports DevExpress.XtraTab
Imports System.Threading
Imports System.ComponentModel
Imports System.Runtime.InteropServices

Namespace Initialization_Station
''' <summary> Main entry point for the Initialization Station application </summary>
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

#Region " controls "

    'Required by the Windows Form Designer
    Private _components As System.ComponentModel.IContainer

    ''' <summary>
    ''' WithEvents is what lets methods attach to these controls through Handles clauses. Dropping
    ''' it from a field breaks every handler that names that field.
    ''' </summary>
    Friend WithEvents picOmega As System.Windows.Forms.PictureBox
    Friend WithEvents lblStation As System.Windows.Forms.Label
    Friend WithEvents TabControl As DevExpress.XtraTab.XtraTabControl
    Friend WithEvents tabStationLogOn As DevExpress.XtraTab.XtraTabPage
    Friend WithEvents tabDisplayRecord As DevExpress.XtraTab.XtraTabPage
    Friend WithEvents dgvCartContents As System.Windows.Forms.DataGridView
    Friend WithEvents btnStopScan As System.Windows.Forms.Button
    Friend WithEvents tabError As DevExpress.XtraTab.XtraTabPage
    Friend WithEvents TableLayoutPanel1 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents lblBarcodeStatus As System.Windows.Forms.Label
    Friend WithEvents lblReaderStatus As System.Windows.Forms.Label
    Friend WithEvents lblCoreStatus As System.Windows.Forms.Label
    Friend WithEvents lblVersion As System.Windows.Forms.Label
    Friend WithEvents btnMenu As System.Windows.Forms.Button
    Friend WithEvents cmsMenu As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents mnuOptions As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuSep1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents mnuExit As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents btnLogOn As System.Windows.Forms.Button
    Friend WithEvents txtStationId As System.Windows.Forms.TextBox
    Friend WithEvents lblEnterStationID As System.Windows.Forms.Label
    Friend WithEvents colDisplayName As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colDisplayValue As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents lblLogOnStatusMessage As System.Windows.Forms.Label
    Friend WithEvents tabBarcode As DevExpress.XtraTab.XtraTabPage
    Friend WithEvents txtBarcode As System.Windows.Forms.TextBox
    Friend WithEvents lblBarcodeStatusMessage As System.Windows.Forms.Label
    Friend WithEvents btnLookUp As System.Windows.Forms.Button
    Friend WithEvents lblTagDisplayStatusMsg As System.Windows.Forms.Label
    Friend WithEvents btnLogOut As System.Windows.Forms.Button
    Friend WithEvents tmrFlashCount As System.Windows.Forms.Timer
    Friend WithEvents btnRetryWrite As System.Windows.Forms.Button
    Friend WithEvents Label1 As System.Windows.Forms.Label

#End Region

#Region " usercontrols and components "

    Private _barcodeEngine As BarcodeEngine

#End Region

#Region " member vars "

    ' ******* GENERIC
    Private _formValidator As NorthernApex.Windows.Forms.FormValidator

    ' ******* OMEGA EPC SCREEN
    Private _hostControl As HostControl
    ''' <summary>
    ''' Field initializers run before the constructor body, so this reader exists before
    ''' InitializeComponent and InitializeForm run.
    ''' </summary>
    Private _rfidReader As M5eControl = New M5eControl()
    Private _connectionSetting As String = String.Empty
    ''' <summary>
    ''' The reader state starts at ctrlInvalid, so no reader state is assumed before one is
    ''' assigned.
    ''' </summary>
    Private _readerState As M5eControl.CtrlState = M5eControl.CtrlState.ctrlInvalid
    Private _lastBarcode As String = Nothing
    Private _barcodeAutoScan As Boolean = False
    Private _antennaPort As Integer = 0
    Private _allowReassignment As Boolean = False

#End Region

    ''' <summary> Creates and initializes a new instance of the frmMain class. </summary>
    Public Sub New()
        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        Me.InitializeForm()
    End Sub

#Region " implementation "

#Region " Form control "

    ''' <summary> Disposes the form and all components and controls. </summary>
    ''' <param name="disposing"> true to release both managed and unmanaged
    ''' resources; false to release only unmanaged resources. </param>
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' MyBase.Dispose sits in Finally so the base form still releases its handle and child
        ' controls even if disposing _components throws.
        Try
            ' disposing is False when called from the finalizer, where other managed objects may
            ' already be finalized, so _components is only touched on an explicit Dispose. It is
            ' also Nothing when the designer created no components.
            If disposing AndAlso _components IsNot Nothing Then
                _components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

#End Region

#End Region
End Class
End Namespace
