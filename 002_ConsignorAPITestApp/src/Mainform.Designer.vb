<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Mainform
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
        Me.btnInitAPI = New System.Windows.Forms.Button()
        Me.pnlPV = New System.Windows.Forms.Panel()
        Me.btnExitAPI = New System.Windows.Forms.Button()
        Me.lvStatus = New System.Windows.Forms.ListBox()
        Me.btnLoadInPV = New System.Windows.Forms.Button()
        Me.txtShipmentID = New System.Windows.Forms.TextBox()
        Me.chkSharedPath = New System.Windows.Forms.CheckBox()
        Me.txtPath = New System.Windows.Forms.TextBox()
        Me.Button1 = New System.Windows.Forms.Button()
        Me.Button2 = New System.Windows.Forms.Button()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.chkDisableCodAmountChange = New System.Windows.Forms.CheckBox()
        Me.chkDisableProductSelection = New System.Windows.Forms.CheckBox()
        Me.txtLength = New System.Windows.Forms.TextBox()
        Me.chkAttachReturnShipment = New System.Windows.Forms.CheckBox()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.txtWidth = New System.Windows.Forms.TextBox()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.txtHeight = New System.Windows.Forms.TextBox()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.txtPackagesPerLine = New System.Windows.Forms.TextBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.txtNoOfLines = New System.Windows.Forms.TextBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.txtProductID = New System.Windows.Forms.TextBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.txtActorID = New System.Windows.Forms.TextBox()
        Me.Panel2 = New System.Windows.Forms.Panel()
        Me.txtDummyProductID = New System.Windows.Forms.TextBox()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.txtDummyActorID = New System.Windows.Forms.TextBox()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.btnClosePV = New System.Windows.Forms.Button()
        Me.btnShowPV = New System.Windows.Forms.Button()
        Me.btnSaveShipment = New System.Windows.Forms.Button()
        Me.btnPrintShipment = New System.Windows.Forms.Button()
        Me.btnCalculatePrices = New System.Windows.Forms.Button()
        Me.tc = New System.Windows.Forms.TabControl()
        Me.tpShipment = New System.Windows.Forms.TabPage()
        Me.gbShipment = New System.Windows.Forms.GroupBox()
        Me.tpPrices = New System.Windows.Forms.TabPage()
        Me.gbPrices = New System.Windows.Forms.GroupBox()
        Me.Panel3 = New System.Windows.Forms.Panel()
        Me.tlp = New System.Windows.Forms.TableLayoutPanel()
        Me.tbPrice1 = New System.Windows.Forms.TextBox()
        Me.chkCod = New System.Windows.Forms.CheckBox()
        Me.chkPrice2 = New System.Windows.Forms.CheckBox()
        Me.chkPrice1 = New System.Windows.Forms.CheckBox()
        Me.chkFixedPrice = New System.Windows.Forms.CheckBox()
        Me.tbPrice2 = New System.Windows.Forms.TextBox()
        Me.tbFixedPrice = New System.Windows.Forms.TextBox()
        Me.tbCod = New System.Windows.Forms.TextBox()
        Me.tbPrice1Currency = New System.Windows.Forms.TextBox()
        Me.tbPrice2Currency = New System.Windows.Forms.TextBox()
        Me.tbFixedPriceCurrency = New System.Windows.Forms.TextBox()
        Me.tbCodCurrency = New System.Windows.Forms.TextBox()
        Me.Panel1.SuspendLayout()
        Me.Panel2.SuspendLayout()
        Me.tc.SuspendLayout()
        Me.tpShipment.SuspendLayout()
        Me.gbShipment.SuspendLayout()
        Me.tpPrices.SuspendLayout()
        Me.gbPrices.SuspendLayout()
        Me.Panel3.SuspendLayout()
        Me.tlp.SuspendLayout()
        Me.SuspendLayout()
        '
        'btnInitAPI
        '
        Me.btnInitAPI.Location = New System.Drawing.Point(15, 58)
        Me.btnInitAPI.Name = "btnInitAPI"
        Me.btnInitAPI.Size = New System.Drawing.Size(75, 25)
        Me.btnInitAPI.TabIndex = 0
        Me.btnInitAPI.Text = "InitAPI"
        Me.btnInitAPI.UseVisualStyleBackColor = True
        '
        'pnlPV
        '
        Me.pnlPV.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.pnlPV.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.pnlPV.Location = New System.Drawing.Point(0, 340)
        Me.pnlPV.Name = "pnlPV"
        Me.pnlPV.Size = New System.Drawing.Size(1042, 705)
        Me.pnlPV.TabIndex = 5
        '
        'btnExitAPI
        '
        Me.btnExitAPI.Location = New System.Drawing.Point(96, 58)
        Me.btnExitAPI.Name = "btnExitAPI"
        Me.btnExitAPI.Size = New System.Drawing.Size(85, 25)
        Me.btnExitAPI.TabIndex = 12
        Me.btnExitAPI.Text = "Shutdown API"
        Me.btnExitAPI.UseVisualStyleBackColor = True
        '
        'lvStatus
        '
        Me.lvStatus.FormattingEnabled = True
        Me.lvStatus.Location = New System.Drawing.Point(217, 32)
        Me.lvStatus.Name = "lvStatus"
        Me.lvStatus.Size = New System.Drawing.Size(308, 134)
        Me.lvStatus.TabIndex = 20
        '
        'btnLoadInPV
        '
        Me.btnLoadInPV.Location = New System.Drawing.Point(15, 175)
        Me.btnLoadInPV.Name = "btnLoadInPV"
        Me.btnLoadInPV.Size = New System.Drawing.Size(75, 25)
        Me.btnLoadInPV.TabIndex = 21
        Me.btnLoadInPV.Text = "Load in PV"
        Me.btnLoadInPV.UseVisualStyleBackColor = True
        '
        'txtShipmentID
        '
        Me.txtShipmentID.AutoCompleteSource = System.Windows.Forms.AutoCompleteSource.FileSystem
        Me.txtShipmentID.Location = New System.Drawing.Point(96, 178)
        Me.txtShipmentID.MaxLength = 10
        Me.txtShipmentID.Name = "txtShipmentID"
        Me.txtShipmentID.Size = New System.Drawing.Size(75, 20)
        Me.txtShipmentID.TabIndex = 22
        '
        'chkSharedPath
        '
        Me.chkSharedPath.AutoSize = True
        Me.chkSharedPath.Checked = True
        Me.chkSharedPath.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkSharedPath.Location = New System.Drawing.Point(15, 10)
        Me.chkSharedPath.Margin = New System.Windows.Forms.Padding(2)
        Me.chkSharedPath.Name = "chkSharedPath"
        Me.chkSharedPath.Size = New System.Drawing.Size(197, 19)
        Me.chkSharedPath.TabIndex = 42
        Me.chkSharedPath.Text = "Use path (local or shared path)"
        Me.chkSharedPath.UseVisualStyleBackColor = True
        '
        'txtPath
        '
        Me.txtPath.Location = New System.Drawing.Point(15, 32)
        Me.txtPath.Name = "txtPath"
        Me.txtPath.Size = New System.Drawing.Size(196, 20)
        Me.txtPath.TabIndex = 43
        Me.txtPath.Text = "C:\Program Files (x86)\Consignor"
        '
        'Button1
        '
        Me.Button1.Location = New System.Drawing.Point(531, 5)
        Me.Button1.Name = "Button1"
        Me.Button1.Size = New System.Drawing.Size(95, 25)
        Me.Button1.TabIndex = 44
        Me.Button1.Text = "Create shipment"
        Me.Button1.UseVisualStyleBackColor = True
        '
        'Button2
        '
        Me.Button2.Location = New System.Drawing.Point(632, 5)
        Me.Button2.Name = "Button2"
        Me.Button2.Size = New System.Drawing.Size(95, 25)
        Me.Button2.TabIndex = 45
        Me.Button2.Text = "Get locations"
        Me.Button2.UseVisualStyleBackColor = True
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.chkDisableCodAmountChange)
        Me.Panel1.Controls.Add(Me.chkDisableProductSelection)
        Me.Panel1.Controls.Add(Me.txtLength)
        Me.Panel1.Controls.Add(Me.chkAttachReturnShipment)
        Me.Panel1.Controls.Add(Me.Label7)
        Me.Panel1.Controls.Add(Me.txtWidth)
        Me.Panel1.Controls.Add(Me.Label6)
        Me.Panel1.Controls.Add(Me.txtHeight)
        Me.Panel1.Controls.Add(Me.Label5)
        Me.Panel1.Controls.Add(Me.txtPackagesPerLine)
        Me.Panel1.Controls.Add(Me.Label4)
        Me.Panel1.Controls.Add(Me.txtNoOfLines)
        Me.Panel1.Controls.Add(Me.Label3)
        Me.Panel1.Controls.Add(Me.txtProductID)
        Me.Panel1.Controls.Add(Me.Label2)
        Me.Panel1.Controls.Add(Me.Label1)
        Me.Panel1.Controls.Add(Me.txtActorID)
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel1.Location = New System.Drawing.Point(3, 16)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(482, 131)
        Me.Panel1.TabIndex = 50
        '
        'chkDisableCodAmountChange
        '
        Me.chkDisableCodAmountChange.AutoSize = True
        Me.chkDisableCodAmountChange.Location = New System.Drawing.Point(157, 113)
        Me.chkDisableCodAmountChange.Name = "chkDisableCodAmountChange"
        Me.chkDisableCodAmountChange.Size = New System.Drawing.Size(189, 19)
        Me.chkDisableCodAmountChange.TabIndex = 65
        Me.chkDisableCodAmountChange.Text = "Disable COD amount change"
        Me.chkDisableCodAmountChange.UseVisualStyleBackColor = True
        '
        'chkDisableProductSelection
        '
        Me.chkDisableProductSelection.AutoSize = True
        Me.chkDisableProductSelection.Location = New System.Drawing.Point(6, 113)
        Me.chkDisableProductSelection.Name = "chkDisableProductSelection"
        Me.chkDisableProductSelection.Size = New System.Drawing.Size(167, 19)
        Me.chkDisableProductSelection.TabIndex = 64
        Me.chkDisableProductSelection.Text = "Disable product selection"
        Me.chkDisableProductSelection.UseVisualStyleBackColor = True
        '
        'txtLength
        '
        Me.txtLength.Location = New System.Drawing.Point(207, 63)
        Me.txtLength.Name = "txtLength"
        Me.txtLength.Size = New System.Drawing.Size(32, 20)
        Me.txtLength.TabIndex = 63
        Me.txtLength.Text = "0"
        '
        'chkAttachReturnShipment
        '
        Me.chkAttachReturnShipment.AutoSize = True
        Me.chkAttachReturnShipment.Location = New System.Drawing.Point(6, 92)
        Me.chkAttachReturnShipment.Name = "chkAttachReturnShipment"
        Me.chkAttachReturnShipment.Size = New System.Drawing.Size(151, 19)
        Me.chkAttachReturnShipment.TabIndex = 55
        Me.chkAttachReturnShipment.Text = "Attach return shipment"
        Me.chkAttachReturnShipment.UseVisualStyleBackColor = True
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Location = New System.Drawing.Point(163, 67)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(45, 15)
        Me.Label7.TabIndex = 62
        Me.Label7.Text = "Length"
        '
        'txtWidth
        '
        Me.txtWidth.Location = New System.Drawing.Point(120, 65)
        Me.txtWidth.Name = "txtWidth"
        Me.txtWidth.Size = New System.Drawing.Size(32, 20)
        Me.txtWidth.TabIndex = 61
        Me.txtWidth.Text = "0"
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(81, 69)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(38, 15)
        Me.Label6.TabIndex = 60
        Me.Label6.Text = "Width"
        '
        'txtHeight
        '
        Me.txtHeight.Location = New System.Drawing.Point(44, 66)
        Me.txtHeight.Name = "txtHeight"
        Me.txtHeight.Size = New System.Drawing.Size(31, 20)
        Me.txtHeight.TabIndex = 59
        Me.txtHeight.Text = "0"
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(4, 70)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(43, 15)
        Me.Label5.TabIndex = 58
        Me.Label5.Text = "Height"
        '
        'txtPackagesPerLine
        '
        Me.txtPackagesPerLine.Location = New System.Drawing.Point(207, 34)
        Me.txtPackagesPerLine.Name = "txtPackagesPerLine"
        Me.txtPackagesPerLine.Size = New System.Drawing.Size(32, 20)
        Me.txtPackagesPerLine.TabIndex = 57
        Me.txtPackagesPerLine.Text = "1"
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(119, 38)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(90, 15)
        Me.Label4.TabIndex = 56
        Me.Label4.Text = "Packages / line"
        '
        'txtNoOfLines
        '
        Me.txtNoOfLines.Location = New System.Drawing.Point(71, 35)
        Me.txtNoOfLines.Name = "txtNoOfLines"
        Me.txtNoOfLines.Size = New System.Drawing.Size(42, 20)
        Me.txtNoOfLines.TabIndex = 55
        Me.txtNoOfLines.Text = "1"
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(3, 35)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(72, 15)
        Me.Label3.TabIndex = 54
        Me.Label3.Text = "No. of Lines"
        '
        'txtProductID
        '
        Me.txtProductID.Location = New System.Drawing.Point(181, 7)
        Me.txtProductID.Name = "txtProductID"
        Me.txtProductID.Size = New System.Drawing.Size(43, 20)
        Me.txtProductID.TabIndex = 53
        Me.txtProductID.Text = "1041"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(119, 8)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(62, 15)
        Me.Label2.TabIndex = 52
        Me.Label2.Text = "Product Id"
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(20, 11)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(49, 15)
        Me.Label1.TabIndex = 51
        Me.Label1.Text = "Actor ID"
        '
        'txtActorID
        '
        Me.txtActorID.Location = New System.Drawing.Point(71, 8)
        Me.txtActorID.Name = "txtActorID"
        Me.txtActorID.Size = New System.Drawing.Size(42, 20)
        Me.txtActorID.TabIndex = 50
        Me.txtActorID.Text = "64"
        '
        'Panel2
        '
        Me.Panel2.Controls.Add(Me.txtDummyProductID)
        Me.Panel2.Controls.Add(Me.Label9)
        Me.Panel2.Controls.Add(Me.txtDummyActorID)
        Me.Panel2.Controls.Add(Me.Label8)
        Me.Panel2.Controls.Add(Me.btnClosePV)
        Me.Panel2.Controls.Add(Me.btnShowPV)
        Me.Panel2.Location = New System.Drawing.Point(15, 89)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Size = New System.Drawing.Size(196, 80)
        Me.Panel2.TabIndex = 51
        '
        'txtDummyProductID
        '
        Me.txtDummyProductID.Location = New System.Drawing.Point(96, 57)
        Me.txtDummyProductID.Name = "txtDummyProductID"
        Me.txtDummyProductID.Size = New System.Drawing.Size(41, 20)
        Me.txtDummyProductID.TabIndex = 19
        Me.txtDummyProductID.Text = "63"
        '
        'Label9
        '
        Me.Label9.AutoSize = True
        Me.Label9.Location = New System.Drawing.Point(-3, 60)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(107, 15)
        Me.Label9.TabIndex = 18
        Me.Label9.Text = "Dummy ProductID"
        '
        'txtDummyActorID
        '
        Me.txtDummyActorID.Location = New System.Drawing.Point(84, 31)
        Me.txtDummyActorID.Name = "txtDummyActorID"
        Me.txtDummyActorID.Size = New System.Drawing.Size(41, 20)
        Me.txtDummyActorID.TabIndex = 17
        Me.txtDummyActorID.Text = "73"
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.Location = New System.Drawing.Point(-3, 34)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(92, 15)
        Me.Label8.TabIndex = 16
        Me.Label8.Text = "Dummy ActorID"
        '
        'btnClosePV
        '
        Me.btnClosePV.Location = New System.Drawing.Point(81, 0)
        Me.btnClosePV.Name = "btnClosePV"
        Me.btnClosePV.Size = New System.Drawing.Size(75, 25)
        Me.btnClosePV.TabIndex = 15
        Me.btnClosePV.Text = "Close PV"
        Me.btnClosePV.UseVisualStyleBackColor = True
        '
        'btnShowPV
        '
        Me.btnShowPV.Location = New System.Drawing.Point(0, 0)
        Me.btnShowPV.Name = "btnShowPV"
        Me.btnShowPV.Size = New System.Drawing.Size(75, 25)
        Me.btnShowPV.TabIndex = 14
        Me.btnShowPV.Text = "Show PV"
        Me.btnShowPV.UseVisualStyleBackColor = True
        '
        'btnSaveShipment
        '
        Me.btnSaveShipment.Location = New System.Drawing.Point(733, 5)
        Me.btnSaveShipment.Name = "btnSaveShipment"
        Me.btnSaveShipment.Size = New System.Drawing.Size(85, 25)
        Me.btnSaveShipment.TabIndex = 52
        Me.btnSaveShipment.Text = "Save shipment"
        Me.btnSaveShipment.UseVisualStyleBackColor = True
        '
        'btnPrintShipment
        '
        Me.btnPrintShipment.Location = New System.Drawing.Point(824, 5)
        Me.btnPrintShipment.Name = "btnPrintShipment"
        Me.btnPrintShipment.Size = New System.Drawing.Size(85, 25)
        Me.btnPrintShipment.TabIndex = 53
        Me.btnPrintShipment.Text = "Print shipment"
        Me.btnPrintShipment.UseVisualStyleBackColor = True
        '
        'btnCalculatePrices
        '
        Me.btnCalculatePrices.Location = New System.Drawing.Point(217, 175)
        Me.btnCalculatePrices.Name = "btnCalculatePrices"
        Me.btnCalculatePrices.Size = New System.Drawing.Size(75, 23)
        Me.btnCalculatePrices.TabIndex = 54
        Me.btnCalculatePrices.Text = "Calc Prices"
        Me.btnCalculatePrices.UseVisualStyleBackColor = True
        '
        'tc
        '
        Me.tc.Controls.Add(Me.tpShipment)
        Me.tc.Controls.Add(Me.tpPrices)
        Me.tc.Location = New System.Drawing.Point(531, 32)
        Me.tc.Name = "tc"
        Me.tc.SelectedIndex = 0
        Me.tc.Size = New System.Drawing.Size(496, 176)
        Me.tc.TabIndex = 56
        '
        'tpShipment
        '
        Me.tpShipment.Controls.Add(Me.gbShipment)
        Me.tpShipment.Location = New System.Drawing.Point(4, 22)
        Me.tpShipment.Name = "tpShipment"
        Me.tpShipment.Size = New System.Drawing.Size(488, 150)
        Me.tpShipment.TabIndex = 1
        Me.tpShipment.Text = "Shipment"
        Me.tpShipment.UseVisualStyleBackColor = True
        '
        'gbShipment
        '
        Me.gbShipment.Controls.Add(Me.Panel1)
        Me.gbShipment.Dock = System.Windows.Forms.DockStyle.Fill
        Me.gbShipment.Location = New System.Drawing.Point(0, 0)
        Me.gbShipment.Name = "gbShipment"
        Me.gbShipment.Size = New System.Drawing.Size(488, 150)
        Me.gbShipment.TabIndex = 57
        Me.gbShipment.TabStop = False
        '
        'tpPrices
        '
        Me.tpPrices.Controls.Add(Me.gbPrices)
        Me.tpPrices.Location = New System.Drawing.Point(4, 22)
        Me.tpPrices.Name = "tpPrices"
        Me.tpPrices.Padding = New System.Windows.Forms.Padding(3)
        Me.tpPrices.Size = New System.Drawing.Size(488, 150)
        Me.tpPrices.TabIndex = 0
        Me.tpPrices.Text = "Prices"
        Me.tpPrices.UseVisualStyleBackColor = True
        '
        'gbPrices
        '
        Me.gbPrices.Controls.Add(Me.Panel3)
        Me.gbPrices.Dock = System.Windows.Forms.DockStyle.Fill
        Me.gbPrices.Location = New System.Drawing.Point(3, 3)
        Me.gbPrices.Name = "gbPrices"
        Me.gbPrices.Size = New System.Drawing.Size(482, 144)
        Me.gbPrices.TabIndex = 0
        Me.gbPrices.TabStop = False
        '
        'Panel3
        '
        Me.Panel3.Controls.Add(Me.tlp)
        Me.Panel3.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel3.Location = New System.Drawing.Point(3, 16)
        Me.Panel3.Name = "Panel3"
        Me.Panel3.Size = New System.Drawing.Size(476, 125)
        Me.Panel3.TabIndex = 1
        '
        'tlp
        '
        Me.tlp.ColumnCount = 3
        Me.tlp.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 90.0!))
        Me.tlp.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 100.0!))
        Me.tlp.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 286.0!))
        Me.tlp.Controls.Add(Me.tbPrice1, 1, 0)
        Me.tlp.Controls.Add(Me.chkCod, 0, 3)
        Me.tlp.Controls.Add(Me.chkPrice2, 0, 1)
        Me.tlp.Controls.Add(Me.chkPrice1, 0, 0)
        Me.tlp.Controls.Add(Me.chkFixedPrice, 0, 2)
        Me.tlp.Controls.Add(Me.tbPrice2, 1, 1)
        Me.tlp.Controls.Add(Me.tbFixedPrice, 1, 2)
        Me.tlp.Controls.Add(Me.tbCod, 1, 3)
        Me.tlp.Controls.Add(Me.tbPrice1Currency, 2, 0)
        Me.tlp.Controls.Add(Me.tbPrice2Currency, 2, 1)
        Me.tlp.Controls.Add(Me.tbFixedPriceCurrency, 2, 2)
        Me.tlp.Controls.Add(Me.tbCodCurrency, 2, 3)
        Me.tlp.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tlp.Location = New System.Drawing.Point(0, 0)
        Me.tlp.Name = "tlp"
        Me.tlp.RowCount = 4
        Me.tlp.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 30.0!))
        Me.tlp.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 30.0!))
        Me.tlp.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 30.0!))
        Me.tlp.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 30.0!))
        Me.tlp.Size = New System.Drawing.Size(476, 125)
        Me.tlp.TabIndex = 1
        '
        'tbPrice1
        '
        Me.tbPrice1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tbPrice1.Enabled = False
        Me.tbPrice1.Location = New System.Drawing.Point(93, 3)
        Me.tbPrice1.Name = "tbPrice1"
        Me.tbPrice1.Size = New System.Drawing.Size(94, 20)
        Me.tbPrice1.TabIndex = 83
        Me.tbPrice1.Text = "0"
        '
        'chkCod
        '
        Me.chkCod.AutoSize = True
        Me.chkCod.Dock = System.Windows.Forms.DockStyle.Fill
        Me.chkCod.Location = New System.Drawing.Point(3, 93)
        Me.chkCod.Name = "chkCod"
        Me.chkCod.Size = New System.Drawing.Size(84, 29)
        Me.chkCod.TabIndex = 77
        Me.chkCod.Text = "COD"
        Me.chkCod.UseVisualStyleBackColor = True
        '
        'chkPrice2
        '
        Me.chkPrice2.AutoSize = True
        Me.chkPrice2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.chkPrice2.Location = New System.Drawing.Point(3, 33)
        Me.chkPrice2.Name = "chkPrice2"
        Me.chkPrice2.Size = New System.Drawing.Size(84, 24)
        Me.chkPrice2.TabIndex = 3
        Me.chkPrice2.Text = "Price2"
        Me.chkPrice2.UseVisualStyleBackColor = True
        '
        'chkPrice1
        '
        Me.chkPrice1.AutoSize = True
        Me.chkPrice1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.chkPrice1.Location = New System.Drawing.Point(3, 3)
        Me.chkPrice1.Name = "chkPrice1"
        Me.chkPrice1.Size = New System.Drawing.Size(84, 24)
        Me.chkPrice1.TabIndex = 0
        Me.chkPrice1.Text = "Price1"
        Me.chkPrice1.UseVisualStyleBackColor = True
        '
        'chkFixedPrice
        '
        Me.chkFixedPrice.AutoSize = True
        Me.chkFixedPrice.Dock = System.Windows.Forms.DockStyle.Fill
        Me.chkFixedPrice.Location = New System.Drawing.Point(3, 63)
        Me.chkFixedPrice.Name = "chkFixedPrice"
        Me.chkFixedPrice.Size = New System.Drawing.Size(84, 24)
        Me.chkFixedPrice.TabIndex = 69
        Me.chkFixedPrice.Text = "Fixed price"
        Me.chkFixedPrice.UseVisualStyleBackColor = True
        '
        'tbPrice2
        '
        Me.tbPrice2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tbPrice2.Enabled = False
        Me.tbPrice2.Location = New System.Drawing.Point(93, 33)
        Me.tbPrice2.Name = "tbPrice2"
        Me.tbPrice2.Size = New System.Drawing.Size(94, 20)
        Me.tbPrice2.TabIndex = 5
        Me.tbPrice2.Text = "0"
        '
        'tbFixedPrice
        '
        Me.tbFixedPrice.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tbFixedPrice.Enabled = False
        Me.tbFixedPrice.Location = New System.Drawing.Point(93, 63)
        Me.tbFixedPrice.Name = "tbFixedPrice"
        Me.tbFixedPrice.Size = New System.Drawing.Size(94, 20)
        Me.tbFixedPrice.TabIndex = 71
        Me.tbFixedPrice.Text = "0"
        '
        'tbCod
        '
        Me.tbCod.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tbCod.Enabled = False
        Me.tbCod.Location = New System.Drawing.Point(93, 93)
        Me.tbCod.Name = "tbCod"
        Me.tbCod.Size = New System.Drawing.Size(94, 20)
        Me.tbCod.TabIndex = 79
        Me.tbCod.Text = "0"
        '
        'tbPrice1Currency
        '
        Me.tbPrice1Currency.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tbPrice1Currency.Enabled = False
        Me.tbPrice1Currency.Location = New System.Drawing.Point(193, 3)
        Me.tbPrice1Currency.Name = "tbPrice1Currency"
        Me.tbPrice1Currency.Size = New System.Drawing.Size(280, 20)
        Me.tbPrice1Currency.TabIndex = 84
        Me.tbPrice1Currency.Text = "NOK"
        '
        'tbPrice2Currency
        '
        Me.tbPrice2Currency.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tbPrice2Currency.Enabled = False
        Me.tbPrice2Currency.Location = New System.Drawing.Point(193, 33)
        Me.tbPrice2Currency.Name = "tbPrice2Currency"
        Me.tbPrice2Currency.Size = New System.Drawing.Size(280, 20)
        Me.tbPrice2Currency.TabIndex = 85
        Me.tbPrice2Currency.Text = "NOK"
        '
        'tbFixedPriceCurrency
        '
        Me.tbFixedPriceCurrency.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tbFixedPriceCurrency.Enabled = False
        Me.tbFixedPriceCurrency.Location = New System.Drawing.Point(193, 63)
        Me.tbFixedPriceCurrency.Name = "tbFixedPriceCurrency"
        Me.tbFixedPriceCurrency.Size = New System.Drawing.Size(280, 20)
        Me.tbFixedPriceCurrency.TabIndex = 86
        Me.tbFixedPriceCurrency.Text = "DKK"
        '
        'tbCodCurrency
        '
        Me.tbCodCurrency.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tbCodCurrency.Enabled = False
        Me.tbCodCurrency.Location = New System.Drawing.Point(193, 93)
        Me.tbCodCurrency.Name = "tbCodCurrency"
        Me.tbCodCurrency.Size = New System.Drawing.Size(280, 20)
        Me.tbCodCurrency.TabIndex = 87
        Me.tbCodCurrency.Text = "NOK"
        '
        'Mainform
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(1042, 1045)
        Me.Controls.Add(Me.pnlPV)
        Me.Controls.Add(Me.tc)
        Me.Controls.Add(Me.btnCalculatePrices)
        Me.Controls.Add(Me.btnPrintShipment)
        Me.Controls.Add(Me.btnSaveShipment)
        Me.Controls.Add(Me.Panel2)
        Me.Controls.Add(Me.Button2)
        Me.Controls.Add(Me.Button1)
        Me.Controls.Add(Me.txtPath)
        Me.Controls.Add(Me.chkSharedPath)
        Me.Controls.Add(Me.txtShipmentID)
        Me.Controls.Add(Me.btnLoadInPV)
        Me.Controls.Add(Me.lvStatus)
        Me.Controls.Add(Me.btnExitAPI)
        Me.Controls.Add(Me.btnInitAPI)
        Me.Name = "Mainform"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "VB TestApp for Consignor API"
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        Me.Panel2.ResumeLayout(False)
        Me.Panel2.PerformLayout()
        Me.tc.ResumeLayout(False)
        Me.tpShipment.ResumeLayout(False)
        Me.gbShipment.ResumeLayout(False)
        Me.tpPrices.ResumeLayout(False)
        Me.gbPrices.ResumeLayout(False)
        Me.Panel3.ResumeLayout(False)
        Me.tlp.ResumeLayout(False)
        Me.tlp.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents btnInitAPI As System.Windows.Forms.Button
    Friend WithEvents pnlPV As System.Windows.Forms.Panel
    Friend WithEvents btnExitAPI As System.Windows.Forms.Button
    Friend WithEvents lvStatus As System.Windows.Forms.ListBox
    Friend WithEvents btnLoadInPV As System.Windows.Forms.Button
    Friend WithEvents txtShipmentID As System.Windows.Forms.TextBox
    Friend WithEvents chkSharedPath As System.Windows.Forms.CheckBox
    Friend WithEvents txtPath As System.Windows.Forms.TextBox
    Friend WithEvents Button1 As System.Windows.Forms.Button
    Friend WithEvents Button2 As System.Windows.Forms.Button
    Friend WithEvents txtLength As System.Windows.Forms.TextBox
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents txtWidth As System.Windows.Forms.TextBox
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents txtHeight As System.Windows.Forms.TextBox
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents txtPackagesPerLine As System.Windows.Forms.TextBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents txtNoOfLines As System.Windows.Forms.TextBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents txtProductID As System.Windows.Forms.TextBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents txtActorID As System.Windows.Forms.TextBox
    Friend WithEvents txtDummyProductID As System.Windows.Forms.TextBox
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents txtDummyActorID As System.Windows.Forms.TextBox
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents btnClosePV As System.Windows.Forms.Button
    Friend WithEvents btnShowPV As System.Windows.Forms.Button
    Friend WithEvents btnSaveShipment As System.Windows.Forms.Button
    Friend WithEvents btnPrintShipment As System.Windows.Forms.Button
    Friend WithEvents btnCalculatePrices As System.Windows.Forms.Button
    Friend WithEvents chkAttachReturnShipment As System.Windows.Forms.CheckBox
    Friend WithEvents tc As System.Windows.Forms.TabControl
    Friend WithEvents tpPrices As System.Windows.Forms.TabPage
    Friend WithEvents Panel3 As System.Windows.Forms.Panel
    Friend WithEvents tlp As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents chkPrice1 As System.Windows.Forms.CheckBox
    Friend WithEvents tbPrice2 As System.Windows.Forms.TextBox
    Friend WithEvents chkPrice2 As System.Windows.Forms.CheckBox
    Friend WithEvents chkFixedPrice As System.Windows.Forms.CheckBox
    Friend WithEvents tbFixedPrice As System.Windows.Forms.TextBox
    Friend WithEvents chkCod As System.Windows.Forms.CheckBox
    Friend WithEvents tbCod As System.Windows.Forms.TextBox
    Friend WithEvents tbPrice1 As System.Windows.Forms.TextBox
    Friend WithEvents tpShipment As System.Windows.Forms.TabPage
    Friend WithEvents gbShipment As System.Windows.Forms.GroupBox
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents Panel2 As System.Windows.Forms.Panel
    Friend WithEvents gbPrices As System.Windows.Forms.GroupBox
    Friend WithEvents tbPrice1Currency As System.Windows.Forms.TextBox
    Friend WithEvents tbPrice2Currency As System.Windows.Forms.TextBox
    Friend WithEvents tbFixedPriceCurrency As System.Windows.Forms.TextBox
    Friend WithEvents tbCodCurrency As System.Windows.Forms.TextBox
    Friend WithEvents chkDisableProductSelection As System.Windows.Forms.CheckBox
    Friend WithEvents chkDisableCodAmountChange As System.Windows.Forms.CheckBox

End Class
