Namespace Initialization_Station
Partial Public Class frmMain

    ' Controls used by the rest of the form's code that are declared here rather than in
    ' frmMain.vb.
    Friend WithEvents lblStatus As System.Windows.Forms.Label
    Friend WithEvents lblInstructions As System.Windows.Forms.Label
    Friend WithEvents pnlEntry As System.Windows.Forms.Panel
    Friend WithEvents txtWorkOrder As System.Windows.Forms.TextBox
    Friend WithEvents btnStart As System.Windows.Forms.Button
    Friend WithEvents nudLabelDimensions As System.Windows.Forms.NumericUpDown
    Friend WithEvents tbSerialNumber As System.Windows.Forms.TextBox
    Friend WithEvents tbEPCID As System.Windows.Forms.TextBox
    Friend WithEvents lblLastBarcode As System.Windows.Forms.Label
    Friend WithEvents pnlPostSuccess As System.Windows.Forms.Panel
    Friend WithEvents lblPostSuccess As System.Windows.Forms.Label
    Friend WithEvents pnlHostError As System.Windows.Forms.Panel
    Friend WithEvents lblHostError As System.Windows.Forms.Label

    ' Layout-only controls (header strip and caption labels).
    Friend WithEvents pnlHeader As System.Windows.Forms.Panel
    Friend WithEvents lblWorkOrder As System.Windows.Forms.Label
    Friend WithEvents lblLabelDimensions As System.Windows.Forms.Label
    Friend WithEvents lblEPCIDCaption As System.Windows.Forms.Label
    Friend WithEvents lblSerialNumberCaption As System.Windows.Forms.Label

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me._components = New System.ComponentModel.Container()
        Me.pnlHeader = New System.Windows.Forms.Panel()
        Me.picOmega = New System.Windows.Forms.PictureBox()
        Me.lblStation = New System.Windows.Forms.Label()
        Me.btnMenu = New System.Windows.Forms.Button()
        Me.cmsMenu = New System.Windows.Forms.ContextMenuStrip(Me._components)
        Me.mnuOptions = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuSep1 = New System.Windows.Forms.ToolStripSeparator()
        Me.mnuExit = New System.Windows.Forms.ToolStripMenuItem()
        Me.TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel()
        Me.lblReaderStatus = New System.Windows.Forms.Label()
        Me.lblBarcodeStatus = New System.Windows.Forms.Label()
        Me.lblCoreStatus = New System.Windows.Forms.Label()
        Me.lblVersion = New System.Windows.Forms.Label()
        Me.pnlHostError = New System.Windows.Forms.Panel()
        Me.lblHostError = New System.Windows.Forms.Label()
        Me.TabControl = New DevExpress.XtraTab.XtraTabControl()
        Me.tabStationLogOn = New DevExpress.XtraTab.XtraTabPage()
        Me.lblEnterStationID = New System.Windows.Forms.Label()
        Me.txtStationId = New System.Windows.Forms.TextBox()
        Me.btnLogOn = New System.Windows.Forms.Button()
        Me.lblLogOnStatusMessage = New System.Windows.Forms.Label()
        Me.tabBarcode = New DevExpress.XtraTab.XtraTabPage()
        Me.lblInstructions = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.txtBarcode = New System.Windows.Forms.TextBox()
        Me.btnLookUp = New System.Windows.Forms.Button()
        Me.btnLogOut = New System.Windows.Forms.Button()
        Me.lblBarcodeStatusMessage = New System.Windows.Forms.Label()
        Me.lblWorkOrder = New System.Windows.Forms.Label()
        Me.lblLabelDimensions = New System.Windows.Forms.Label()
        Me.pnlEntry = New System.Windows.Forms.Panel()
        Me.txtWorkOrder = New System.Windows.Forms.TextBox()
        Me.btnStart = New System.Windows.Forms.Button()
        Me.nudLabelDimensions = New System.Windows.Forms.NumericUpDown()
        Me.tabDisplayRecord = New DevExpress.XtraTab.XtraTabPage()
        Me.lblLastBarcode = New System.Windows.Forms.Label()
        Me.dgvCartContents = New System.Windows.Forms.DataGridView()
        Me.colDisplayName = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colDisplayValue = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.lblEPCIDCaption = New System.Windows.Forms.Label()
        Me.tbEPCID = New System.Windows.Forms.TextBox()
        Me.lblSerialNumberCaption = New System.Windows.Forms.Label()
        Me.tbSerialNumber = New System.Windows.Forms.TextBox()
        Me.lblStatus = New System.Windows.Forms.Label()
        Me.btnRetryWrite = New System.Windows.Forms.Button()
        Me.btnStopScan = New System.Windows.Forms.Button()
        Me.pnlPostSuccess = New System.Windows.Forms.Panel()
        Me.lblPostSuccess = New System.Windows.Forms.Label()
        Me.lblTagDisplayStatusMsg = New System.Windows.Forms.Label()
        Me.tabError = New DevExpress.XtraTab.XtraTabPage()
        Me.tmrFlashCount = New System.Windows.Forms.Timer(Me._components)
        Me.pnlHeader.SuspendLayout()
        CType(Me.picOmega, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.cmsMenu.SuspendLayout()
        Me.TableLayoutPanel1.SuspendLayout()
        Me.pnlHostError.SuspendLayout()
        Me.TabControl.SuspendLayout()
        Me.tabStationLogOn.SuspendLayout()
        Me.tabBarcode.SuspendLayout()
        Me.pnlEntry.SuspendLayout()
        CType(Me.nudLabelDimensions, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.tabDisplayRecord.SuspendLayout()
        CType(Me.dgvCartContents, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlPostSuccess.SuspendLayout()
        Me.SuspendLayout()
        '
        'pnlHeader
        '
        Me.pnlHeader.BackColor = System.Drawing.Color.White
        Me.pnlHeader.Controls.Add(Me.picOmega)
        Me.pnlHeader.Controls.Add(Me.lblStation)
        Me.pnlHeader.Controls.Add(Me.btnMenu)
        Me.pnlHeader.Dock = System.Windows.Forms.DockStyle.Top
        Me.pnlHeader.Location = New System.Drawing.Point(0, 0)
        Me.pnlHeader.Name = "pnlHeader"
        Me.pnlHeader.Size = New System.Drawing.Size(1024, 70)
        Me.pnlHeader.TabIndex = 0
        '
        'picOmega
        '
        Me.picOmega.Location = New System.Drawing.Point(8, 8)
        Me.picOmega.Name = "picOmega"
        Me.picOmega.Size = New System.Drawing.Size(54, 54)
        Me.picOmega.SizeMode = System.Windows.Forms.PictureBoxSizeMode.Zoom
        Me.picOmega.TabIndex = 0
        Me.picOmega.TabStop = False
        '
        'lblStation
        '
        Me.lblStation.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblStation.Font = New System.Drawing.Font("Segoe UI", 20.0!, System.Drawing.FontStyle.Bold)
        Me.lblStation.Location = New System.Drawing.Point(72, 8)
        Me.lblStation.Name = "lblStation"
        Me.lblStation.Size = New System.Drawing.Size(820, 54)
        Me.lblStation.TabIndex = 1
        Me.lblStation.Text = "Initialization Station"
        Me.lblStation.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'btnMenu
        '
        Me.btnMenu.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnMenu.Font = New System.Drawing.Font("Segoe UI", 12.0!)
        Me.btnMenu.Location = New System.Drawing.Point(906, 14)
        Me.btnMenu.Name = "btnMenu"
        Me.btnMenu.Size = New System.Drawing.Size(106, 42)
        Me.btnMenu.TabIndex = 2
        Me.btnMenu.Text = "Menu"
        Me.btnMenu.UseVisualStyleBackColor = True
        '
        'cmsMenu
        '
        Me.cmsMenu.Font = New System.Drawing.Font("Segoe UI", 12.0!)
        Me.cmsMenu.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuOptions, Me.mnuSep1, Me.mnuExit})
        Me.cmsMenu.Name = "cmsMenu"
        Me.cmsMenu.Size = New System.Drawing.Size(160, 68)
        '
        'mnuOptions
        '
        Me.mnuOptions.Name = "mnuOptions"
        Me.mnuOptions.Size = New System.Drawing.Size(159, 28)
        Me.mnuOptions.Text = "Options..."
        '
        'mnuSep1
        '
        Me.mnuSep1.Name = "mnuSep1"
        Me.mnuSep1.Size = New System.Drawing.Size(156, 6)
        '
        'mnuExit
        '
        Me.mnuExit.Name = "mnuExit"
        Me.mnuExit.Size = New System.Drawing.Size(159, 28)
        Me.mnuExit.Text = "Exit"
        '
        'TableLayoutPanel1
        '
        Me.TableLayoutPanel1.ColumnCount = 4
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 25.0!))
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 25.0!))
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 25.0!))
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 25.0!))
        Me.TableLayoutPanel1.Controls.Add(Me.lblReaderStatus, 0, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.lblBarcodeStatus, 1, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.lblCoreStatus, 2, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.lblVersion, 3, 0)
        Me.TableLayoutPanel1.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.TableLayoutPanel1.Location = New System.Drawing.Point(0, 734)
        Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
        Me.TableLayoutPanel1.RowCount = 1
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel1.Size = New System.Drawing.Size(1024, 34)
        Me.TableLayoutPanel1.TabIndex = 3
        '
        'lblReaderStatus
        '
        Me.lblReaderStatus.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblReaderStatus.Font = New System.Drawing.Font("Segoe UI", 10.0!)
        Me.lblReaderStatus.Location = New System.Drawing.Point(3, 0)
        Me.lblReaderStatus.Name = "lblReaderStatus"
        Me.lblReaderStatus.Size = New System.Drawing.Size(250, 34)
        Me.lblReaderStatus.TabIndex = 0
        Me.lblReaderStatus.Text = "Reader"
        Me.lblReaderStatus.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblBarcodeStatus
        '
        Me.lblBarcodeStatus.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblBarcodeStatus.Font = New System.Drawing.Font("Segoe UI", 10.0!)
        Me.lblBarcodeStatus.Location = New System.Drawing.Point(259, 0)
        Me.lblBarcodeStatus.Name = "lblBarcodeStatus"
        Me.lblBarcodeStatus.Size = New System.Drawing.Size(250, 34)
        Me.lblBarcodeStatus.TabIndex = 1
        Me.lblBarcodeStatus.Text = "Barcode"
        Me.lblBarcodeStatus.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblCoreStatus
        '
        Me.lblCoreStatus.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblCoreStatus.Font = New System.Drawing.Font("Segoe UI", 10.0!)
        Me.lblCoreStatus.Location = New System.Drawing.Point(515, 0)
        Me.lblCoreStatus.Name = "lblCoreStatus"
        Me.lblCoreStatus.Size = New System.Drawing.Size(250, 34)
        Me.lblCoreStatus.TabIndex = 2
        Me.lblCoreStatus.Text = "Host"
        Me.lblCoreStatus.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblVersion
        '
        Me.lblVersion.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblVersion.Font = New System.Drawing.Font("Segoe UI", 10.0!)
        Me.lblVersion.Location = New System.Drawing.Point(771, 0)
        Me.lblVersion.Name = "lblVersion"
        Me.lblVersion.Size = New System.Drawing.Size(250, 34)
        Me.lblVersion.TabIndex = 3
        Me.lblVersion.Text = "Version"
        Me.lblVersion.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'pnlHostError
        '
        Me.pnlHostError.BackColor = System.Drawing.Color.DarkRed
        Me.pnlHostError.Controls.Add(Me.lblHostError)
        Me.pnlHostError.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.pnlHostError.Location = New System.Drawing.Point(0, 684)
        Me.pnlHostError.Name = "pnlHostError"
        Me.pnlHostError.Size = New System.Drawing.Size(1024, 50)
        Me.pnlHostError.TabIndex = 2
        Me.pnlHostError.Visible = False
        '
        'lblHostError
        '
        Me.lblHostError.BackColor = System.Drawing.Color.DarkRed
        Me.lblHostError.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblHostError.Font = New System.Drawing.Font("Segoe UI", 12.0!, System.Drawing.FontStyle.Bold)
        Me.lblHostError.ForeColor = System.Drawing.Color.White
        Me.lblHostError.Location = New System.Drawing.Point(0, 0)
        Me.lblHostError.Name = "lblHostError"
        Me.lblHostError.Size = New System.Drawing.Size(1024, 50)
        Me.lblHostError.TabIndex = 0
        Me.lblHostError.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'TabControl
        '
        Me.TabControl.TabPages.Add(Me.tabStationLogOn)
        Me.TabControl.TabPages.Add(Me.tabBarcode)
        Me.TabControl.TabPages.Add(Me.tabDisplayRecord)
        Me.TabControl.TabPages.Add(Me.tabError)
        Me.TabControl.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TabControl.Font = New System.Drawing.Font("Segoe UI", 12.0!)
        Me.TabControl.Location = New System.Drawing.Point(0, 70)
        Me.TabControl.Name = "TabControl"
        Me.TabControl.SelectedIndex = 0
        Me.TabControl.Size = New System.Drawing.Size(1024, 664)
        Me.TabControl.TabIndex = 1
        '
        'tabStationLogOn
        '
        Me.tabStationLogOn.Controls.Add(Me.lblEnterStationID)
        Me.tabStationLogOn.Controls.Add(Me.txtStationId)
        Me.tabStationLogOn.Controls.Add(Me.btnLogOn)
        Me.tabStationLogOn.Controls.Add(Me.lblLogOnStatusMessage)
        Me.tabStationLogOn.Location = New System.Drawing.Point(4, 30)
        Me.tabStationLogOn.Name = "tabStationLogOn"
        Me.tabStationLogOn.Padding = New System.Windows.Forms.Padding(3)
        Me.tabStationLogOn.Size = New System.Drawing.Size(1016, 630)
        Me.tabStationLogOn.TabIndex = 0
        Me.tabStationLogOn.Text = "Station"
        Me.tabStationLogOn.UseVisualStyleBackColor = True
        '
        'lblEnterStationID
        '
        Me.lblEnterStationID.Font = New System.Drawing.Font("Segoe UI", 14.0!)
        Me.lblEnterStationID.Location = New System.Drawing.Point(40, 60)
        Me.lblEnterStationID.Name = "lblEnterStationID"
        Me.lblEnterStationID.Size = New System.Drawing.Size(200, 34)
        Me.lblEnterStationID.TabIndex = 0
        Me.lblEnterStationID.Text = "Station number:"
        Me.lblEnterStationID.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtStationId
        '
        Me.txtStationId.Font = New System.Drawing.Font("Segoe UI", 14.0!)
        Me.txtStationId.Location = New System.Drawing.Point(250, 60)
        Me.txtStationId.Name = "txtStationId"
        Me.txtStationId.Size = New System.Drawing.Size(200, 34)
        Me.txtStationId.TabIndex = 1
        '
        'btnLogOn
        '
        Me.btnLogOn.Font = New System.Drawing.Font("Segoe UI", 14.0!)
        Me.btnLogOn.Location = New System.Drawing.Point(470, 54)
        Me.btnLogOn.Name = "btnLogOn"
        Me.btnLogOn.Size = New System.Drawing.Size(150, 46)
        Me.btnLogOn.TabIndex = 2
        Me.btnLogOn.Text = "Log On"
        Me.btnLogOn.UseVisualStyleBackColor = True
        '
        'lblLogOnStatusMessage
        '
        Me.lblLogOnStatusMessage.Font = New System.Drawing.Font("Segoe UI", 14.0!)
        Me.lblLogOnStatusMessage.Location = New System.Drawing.Point(40, 130)
        Me.lblLogOnStatusMessage.Name = "lblLogOnStatusMessage"
        Me.lblLogOnStatusMessage.Size = New System.Drawing.Size(936, 90)
        Me.lblLogOnStatusMessage.TabIndex = 3
        Me.lblLogOnStatusMessage.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'tabBarcode
        '
        Me.tabBarcode.Controls.Add(Me.lblInstructions)
        Me.tabBarcode.Controls.Add(Me.Label1)
        Me.tabBarcode.Controls.Add(Me.txtBarcode)
        Me.tabBarcode.Controls.Add(Me.btnLookUp)
        Me.tabBarcode.Controls.Add(Me.btnLogOut)
        Me.tabBarcode.Controls.Add(Me.lblBarcodeStatusMessage)
        Me.tabBarcode.Controls.Add(Me.lblWorkOrder)
        Me.tabBarcode.Controls.Add(Me.lblLabelDimensions)
        Me.tabBarcode.Controls.Add(Me.pnlEntry)
        Me.tabBarcode.Location = New System.Drawing.Point(4, 30)
        Me.tabBarcode.Name = "tabBarcode"
        Me.tabBarcode.Padding = New System.Windows.Forms.Padding(3)
        Me.tabBarcode.Size = New System.Drawing.Size(1016, 630)
        Me.tabBarcode.TabIndex = 1
        Me.tabBarcode.Text = "Barcode"
        Me.tabBarcode.UseVisualStyleBackColor = True
        '
        'lblInstructions
        '
        Me.lblInstructions.Font = New System.Drawing.Font("Segoe UI", 14.0!)
        Me.lblInstructions.Location = New System.Drawing.Point(40, 16)
        Me.lblInstructions.Name = "lblInstructions"
        Me.lblInstructions.Size = New System.Drawing.Size(936, 40)
        Me.lblInstructions.TabIndex = 0
        Me.lblInstructions.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label1
        '
        Me.Label1.Font = New System.Drawing.Font("Segoe UI", 14.0!)
        Me.Label1.Location = New System.Drawing.Point(40, 80)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(150, 34)
        Me.Label1.TabIndex = 1
        Me.Label1.Text = "Barcode:"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtBarcode
        '
        Me.txtBarcode.Font = New System.Drawing.Font("Segoe UI", 14.0!)
        Me.txtBarcode.Location = New System.Drawing.Point(200, 80)
        Me.txtBarcode.Name = "txtBarcode"
        Me.txtBarcode.Size = New System.Drawing.Size(400, 34)
        Me.txtBarcode.TabIndex = 2
        '
        'btnLookUp
        '
        Me.btnLookUp.Font = New System.Drawing.Font("Segoe UI", 14.0!)
        Me.btnLookUp.Location = New System.Drawing.Point(620, 74)
        Me.btnLookUp.Name = "btnLookUp"
        Me.btnLookUp.Size = New System.Drawing.Size(150, 46)
        Me.btnLookUp.TabIndex = 3
        Me.btnLookUp.Text = "Look Up"
        Me.btnLookUp.UseVisualStyleBackColor = True
        '
        'btnLogOut
        '
        Me.btnLogOut.Font = New System.Drawing.Font("Segoe UI", 14.0!)
        Me.btnLogOut.Location = New System.Drawing.Point(826, 74)
        Me.btnLogOut.Name = "btnLogOut"
        Me.btnLogOut.Size = New System.Drawing.Size(150, 46)
        Me.btnLogOut.TabIndex = 4
        Me.btnLogOut.Text = "Log Out"
        Me.btnLogOut.UseVisualStyleBackColor = True
        '
        'lblBarcodeStatusMessage
        '
        Me.lblBarcodeStatusMessage.Font = New System.Drawing.Font("Segoe UI", 14.0!)
        Me.lblBarcodeStatusMessage.Location = New System.Drawing.Point(40, 140)
        Me.lblBarcodeStatusMessage.Name = "lblBarcodeStatusMessage"
        Me.lblBarcodeStatusMessage.Size = New System.Drawing.Size(936, 90)
        Me.lblBarcodeStatusMessage.TabIndex = 5
        Me.lblBarcodeStatusMessage.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblWorkOrder
        '
        Me.lblWorkOrder.Font = New System.Drawing.Font("Segoe UI", 14.0!)
        Me.lblWorkOrder.Location = New System.Drawing.Point(40, 260)
        Me.lblWorkOrder.Name = "lblWorkOrder"
        Me.lblWorkOrder.Size = New System.Drawing.Size(150, 34)
        Me.lblWorkOrder.TabIndex = 6
        Me.lblWorkOrder.Text = "Work order:"
        Me.lblWorkOrder.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'lblLabelDimensions
        '
        Me.lblLabelDimensions.Font = New System.Drawing.Font("Segoe UI", 14.0!)
        Me.lblLabelDimensions.Location = New System.Drawing.Point(40, 316)
        Me.lblLabelDimensions.Name = "lblLabelDimensions"
        Me.lblLabelDimensions.Size = New System.Drawing.Size(150, 34)
        Me.lblLabelDimensions.TabIndex = 7
        Me.lblLabelDimensions.Text = "Label size:"
        Me.lblLabelDimensions.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'pnlEntry
        '
        Me.pnlEntry.Controls.Add(Me.txtWorkOrder)
        Me.pnlEntry.Controls.Add(Me.btnStart)
        Me.pnlEntry.Controls.Add(Me.nudLabelDimensions)
        Me.pnlEntry.Location = New System.Drawing.Point(200, 254)
        Me.pnlEntry.Name = "pnlEntry"
        Me.pnlEntry.Size = New System.Drawing.Size(776, 104)
        Me.pnlEntry.TabIndex = 8
        '
        'txtWorkOrder
        '
        Me.txtWorkOrder.Font = New System.Drawing.Font("Segoe UI", 14.0!)
        Me.txtWorkOrder.Location = New System.Drawing.Point(0, 6)
        Me.txtWorkOrder.Name = "txtWorkOrder"
        Me.txtWorkOrder.Size = New System.Drawing.Size(400, 34)
        Me.txtWorkOrder.TabIndex = 0
        '
        'btnStart
        '
        Me.btnStart.Font = New System.Drawing.Font("Segoe UI", 14.0!)
        Me.btnStart.Location = New System.Drawing.Point(420, 0)
        Me.btnStart.Name = "btnStart"
        Me.btnStart.Size = New System.Drawing.Size(150, 46)
        Me.btnStart.TabIndex = 2
        Me.btnStart.Text = "Start"
        Me.btnStart.UseVisualStyleBackColor = True
        '
        'nudLabelDimensions
        '
        Me.nudLabelDimensions.Font = New System.Drawing.Font("Segoe UI", 14.0!)
        Me.nudLabelDimensions.Location = New System.Drawing.Point(0, 62)
        Me.nudLabelDimensions.Maximum = New Decimal(New Integer() {10000, 0, 0, 0})
        Me.nudLabelDimensions.Minimum = New Decimal(New Integer() {0, 0, 0, 0})
        Me.nudLabelDimensions.Name = "nudLabelDimensions"
        Me.nudLabelDimensions.Size = New System.Drawing.Size(160, 34)
        Me.nudLabelDimensions.TabIndex = 1
        '
        'tabDisplayRecord
        '
        Me.tabDisplayRecord.Controls.Add(Me.lblLastBarcode)
        Me.tabDisplayRecord.Controls.Add(Me.dgvCartContents)
        Me.tabDisplayRecord.Controls.Add(Me.lblEPCIDCaption)
        Me.tabDisplayRecord.Controls.Add(Me.tbEPCID)
        Me.tabDisplayRecord.Controls.Add(Me.lblSerialNumberCaption)
        Me.tabDisplayRecord.Controls.Add(Me.tbSerialNumber)
        Me.tabDisplayRecord.Controls.Add(Me.lblStatus)
        Me.tabDisplayRecord.Controls.Add(Me.btnRetryWrite)
        Me.tabDisplayRecord.Controls.Add(Me.btnStopScan)
        Me.tabDisplayRecord.Controls.Add(Me.pnlPostSuccess)
        Me.tabDisplayRecord.Controls.Add(Me.lblTagDisplayStatusMsg)
        Me.tabDisplayRecord.Location = New System.Drawing.Point(4, 30)
        Me.tabDisplayRecord.Name = "tabDisplayRecord"
        Me.tabDisplayRecord.Padding = New System.Windows.Forms.Padding(3)
        Me.tabDisplayRecord.Size = New System.Drawing.Size(1016, 630)
        Me.tabDisplayRecord.TabIndex = 2
        Me.tabDisplayRecord.Text = "Door"
        Me.tabDisplayRecord.UseVisualStyleBackColor = True
        '
        'lblLastBarcode
        '
        Me.lblLastBarcode.Font = New System.Drawing.Font("Segoe UI", 14.0!, System.Drawing.FontStyle.Bold)
        Me.lblLastBarcode.Location = New System.Drawing.Point(20, 10)
        Me.lblLastBarcode.Name = "lblLastBarcode"
        Me.lblLastBarcode.Size = New System.Drawing.Size(600, 34)
        Me.lblLastBarcode.TabIndex = 0
        Me.lblLastBarcode.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'dgvCartContents
        '
        Me.dgvCartContents.AllowUserToAddRows = False
        Me.dgvCartContents.AllowUserToDeleteRows = False
        Me.dgvCartContents.AutoGenerateColumns = False
        Me.dgvCartContents.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.Fill
        Me.dgvCartContents.BackgroundColor = System.Drawing.Color.White
        Me.dgvCartContents.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dgvCartContents.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.colDisplayName, Me.colDisplayValue})
        Me.dgvCartContents.Font = New System.Drawing.Font("Segoe UI", 12.0!)
        Me.dgvCartContents.Location = New System.Drawing.Point(20, 50)
        Me.dgvCartContents.Name = "dgvCartContents"
        Me.dgvCartContents.ReadOnly = True
        Me.dgvCartContents.RowHeadersVisible = False
        Me.dgvCartContents.Size = New System.Drawing.Size(600, 430)
        Me.dgvCartContents.TabIndex = 1
        '
        'colDisplayName
        '
        Me.colDisplayName.DataPropertyName = "DisplayName"
        Me.colDisplayName.FillWeight = 40.0!
        Me.colDisplayName.HeaderText = "Field"
        Me.colDisplayName.Name = "colDisplayName"
        Me.colDisplayName.ReadOnly = True
        '
        'colDisplayValue
        '
        Me.colDisplayValue.DataPropertyName = "DisplayValue"
        Me.colDisplayValue.FillWeight = 60.0!
        Me.colDisplayValue.HeaderText = "Value"
        Me.colDisplayValue.Name = "colDisplayValue"
        Me.colDisplayValue.ReadOnly = True
        '
        'lblEPCIDCaption
        '
        Me.lblEPCIDCaption.Font = New System.Drawing.Font("Segoe UI", 12.0!)
        Me.lblEPCIDCaption.Location = New System.Drawing.Point(640, 50)
        Me.lblEPCIDCaption.Name = "lblEPCIDCaption"
        Me.lblEPCIDCaption.Size = New System.Drawing.Size(356, 26)
        Me.lblEPCIDCaption.TabIndex = 2
        Me.lblEPCIDCaption.Text = "EPC ID:"
        '
        'tbEPCID
        '
        Me.tbEPCID.Font = New System.Drawing.Font("Segoe UI", 12.0!)
        Me.tbEPCID.Location = New System.Drawing.Point(640, 78)
        Me.tbEPCID.Name = "tbEPCID"
        Me.tbEPCID.ReadOnly = True
        Me.tbEPCID.Size = New System.Drawing.Size(356, 29)
        Me.tbEPCID.TabIndex = 3
        '
        'lblSerialNumberCaption
        '
        Me.lblSerialNumberCaption.Font = New System.Drawing.Font("Segoe UI", 12.0!)
        Me.lblSerialNumberCaption.Location = New System.Drawing.Point(640, 118)
        Me.lblSerialNumberCaption.Name = "lblSerialNumberCaption"
        Me.lblSerialNumberCaption.Size = New System.Drawing.Size(356, 26)
        Me.lblSerialNumberCaption.TabIndex = 4
        Me.lblSerialNumberCaption.Text = "Serial number:"
        '
        'tbSerialNumber
        '
        Me.tbSerialNumber.Font = New System.Drawing.Font("Segoe UI", 12.0!)
        Me.tbSerialNumber.Location = New System.Drawing.Point(640, 146)
        Me.tbSerialNumber.Name = "tbSerialNumber"
        Me.tbSerialNumber.Size = New System.Drawing.Size(356, 29)
        Me.tbSerialNumber.TabIndex = 5
        '
        'lblStatus
        '
        Me.lblStatus.BackColor = System.Drawing.Color.SpringGreen
        Me.lblStatus.Font = New System.Drawing.Font("Segoe UI", 14.0!, System.Drawing.FontStyle.Bold)
        Me.lblStatus.ForeColor = System.Drawing.Color.DarkGreen
        Me.lblStatus.Location = New System.Drawing.Point(640, 190)
        Me.lblStatus.Name = "lblStatus"
        Me.lblStatus.Size = New System.Drawing.Size(356, 70)
        Me.lblStatus.TabIndex = 6
        Me.lblStatus.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'btnRetryWrite
        '
        Me.btnRetryWrite.Enabled = False
        Me.btnRetryWrite.Font = New System.Drawing.Font("Segoe UI", 14.0!)
        Me.btnRetryWrite.Location = New System.Drawing.Point(640, 276)
        Me.btnRetryWrite.Name = "btnRetryWrite"
        Me.btnRetryWrite.Size = New System.Drawing.Size(170, 50)
        Me.btnRetryWrite.TabIndex = 7
        Me.btnRetryWrite.Text = "Retry"
        Me.btnRetryWrite.UseVisualStyleBackColor = True
        '
        'btnStopScan
        '
        Me.btnStopScan.Font = New System.Drawing.Font("Segoe UI", 14.0!)
        Me.btnStopScan.Location = New System.Drawing.Point(826, 276)
        Me.btnStopScan.Name = "btnStopScan"
        Me.btnStopScan.Size = New System.Drawing.Size(170, 50)
        Me.btnStopScan.TabIndex = 8
        Me.btnStopScan.Text = "Stop"
        Me.btnStopScan.UseVisualStyleBackColor = True
        '
        'pnlPostSuccess
        '
        Me.pnlPostSuccess.BackColor = System.Drawing.Color.Green
        Me.pnlPostSuccess.Controls.Add(Me.lblPostSuccess)
        Me.pnlPostSuccess.Location = New System.Drawing.Point(640, 344)
        Me.pnlPostSuccess.Name = "pnlPostSuccess"
        Me.pnlPostSuccess.Size = New System.Drawing.Size(356, 80)
        Me.pnlPostSuccess.TabIndex = 9
        Me.pnlPostSuccess.Visible = False
        '
        'lblPostSuccess
        '
        Me.lblPostSuccess.BackColor = System.Drawing.Color.Green
        Me.lblPostSuccess.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblPostSuccess.Font = New System.Drawing.Font("Segoe UI", 16.0!, System.Drawing.FontStyle.Bold)
        Me.lblPostSuccess.ForeColor = System.Drawing.Color.White
        Me.lblPostSuccess.Location = New System.Drawing.Point(0, 0)
        Me.lblPostSuccess.Name = "lblPostSuccess"
        Me.lblPostSuccess.Size = New System.Drawing.Size(356, 80)
        Me.lblPostSuccess.TabIndex = 0
        Me.lblPostSuccess.Text = "Tag posted."
        Me.lblPostSuccess.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblTagDisplayStatusMsg
        '
        Me.lblTagDisplayStatusMsg.Font = New System.Drawing.Font("Segoe UI", 14.0!)
        Me.lblTagDisplayStatusMsg.Location = New System.Drawing.Point(20, 496)
        Me.lblTagDisplayStatusMsg.Name = "lblTagDisplayStatusMsg"
        Me.lblTagDisplayStatusMsg.Size = New System.Drawing.Size(976, 80)
        Me.lblTagDisplayStatusMsg.TabIndex = 10
        Me.lblTagDisplayStatusMsg.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'tabError
        '
        Me.tabError.Location = New System.Drawing.Point(4, 30)
        Me.tabError.Name = "tabError"
        Me.tabError.Padding = New System.Windows.Forms.Padding(3)
        Me.tabError.Size = New System.Drawing.Size(1016, 630)
        Me.tabError.TabIndex = 3
        Me.tabError.Text = "Error"
        Me.tabError.UseVisualStyleBackColor = True
        '
        'frmMain
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.ClientSize = New System.Drawing.Size(1024, 768)
        Me.Controls.Add(Me.TabControl)
        Me.Controls.Add(Me.pnlHostError)
        Me.Controls.Add(Me.TableLayoutPanel1)
        Me.Controls.Add(Me.pnlHeader)
        Me.Name = "frmMain"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Initialization Station"
        Me.pnlHeader.ResumeLayout(False)
        CType(Me.picOmega, System.ComponentModel.ISupportInitialize).EndInit()
        Me.cmsMenu.ResumeLayout(False)
        Me.TableLayoutPanel1.ResumeLayout(False)
        Me.pnlHostError.ResumeLayout(False)
        Me.TabControl.ResumeLayout(False)
        Me.tabStationLogOn.ResumeLayout(False)
        Me.tabStationLogOn.PerformLayout()
        Me.tabBarcode.ResumeLayout(False)
        Me.tabBarcode.PerformLayout()
        Me.pnlEntry.ResumeLayout(False)
        Me.pnlEntry.PerformLayout()
        CType(Me.nudLabelDimensions, System.ComponentModel.ISupportInitialize).EndInit()
        Me.tabDisplayRecord.ResumeLayout(False)
        Me.tabDisplayRecord.PerformLayout()
        CType(Me.dgvCartContents, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlPostSuccess.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

End Class
End Namespace
