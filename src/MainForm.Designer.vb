<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class MainForm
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
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(MainForm))
        Me.TheTimer = New System.Windows.Forms.Timer(Me.components)
        Me.BackgroundFileWatcher = New System.IO.FileSystemWatcher
        Me.SplitContainer1 = New System.Windows.Forms.SplitContainer
        Me.GroupBox2 = New System.Windows.Forms.GroupBox
        Me.btn_SaveAs = New System.Windows.Forms.Button
        Me.Lst_Templates = New System.Windows.Forms.ListBox
        Me.btn_Save = New System.Windows.Forms.Button
        Me.SplitContainer2 = New System.Windows.Forms.SplitContainer
        Me.SplitContainer3 = New System.Windows.Forms.SplitContainer
        Me.lbl_mouseover = New System.Windows.Forms.Label
        Me.TextBox1 = New System.Windows.Forms.TextBox
        Me.BackgroundGroupBox = New System.Windows.Forms.GroupBox
        Me.ChangeButton = New System.Windows.Forms.Button
        Me.BackgroundImageLabel = New System.Windows.Forms.Label
        Me.EditImageButton = New System.Windows.Forms.Button
        Me.TestGroupBox = New System.Windows.Forms.GroupBox
        Me.TestAllCheckBox = New System.Windows.Forms.CheckBox
        Me.TestCurrentButton = New System.Windows.Forms.Button
        Me.PeakTrackBar = New System.Windows.Forms.TrackBar
        Me.CurrentTrackBar = New System.Windows.Forms.TrackBar
        Me.txtCurrentValue = New System.Windows.Forms.TextBox
        Me.txtPeakValue = New System.Windows.Forms.TextBox
        Me.Label2 = New System.Windows.Forms.Label
        Me.Label1 = New System.Windows.Forms.Label
        Me.GroupBox1 = New System.Windows.Forms.GroupBox
        Me.PaintButton = New System.Windows.Forms.Button
        Me.Label4 = New System.Windows.Forms.Label
        Me.NotesTextBox = New System.Windows.Forms.TextBox
        Me.CopyGaugeButton = New System.Windows.Forms.Button
        Me.DeleteGaugeButton = New System.Windows.Forms.Button
        Me.cboSelectGauge = New System.Windows.Forms.ComboBox
        Me.lbl_GaugeName = New System.Windows.Forms.Label
        Me.PropGrid = New System.Windows.Forms.PropertyGrid
        CType(Me.BackgroundFileWatcher, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SplitContainer1.Panel1.SuspendLayout()
        Me.SplitContainer1.Panel2.SuspendLayout()
        Me.SplitContainer1.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        Me.SplitContainer2.Panel1.SuspendLayout()
        Me.SplitContainer2.Panel2.SuspendLayout()
        Me.SplitContainer2.SuspendLayout()
        Me.SplitContainer3.Panel1.SuspendLayout()
        Me.SplitContainer3.Panel2.SuspendLayout()
        Me.SplitContainer3.SuspendLayout()
        Me.BackgroundGroupBox.SuspendLayout()
        Me.TestGroupBox.SuspendLayout()
        CType(Me.PeakTrackBar, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.CurrentTrackBar, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupBox1.SuspendLayout()
        Me.SuspendLayout()
        '
        'TheTimer
        '
        '
        'BackgroundFileWatcher
        '
        Me.BackgroundFileWatcher.EnableRaisingEvents = True
        Me.BackgroundFileWatcher.NotifyFilter = System.IO.NotifyFilters.LastWrite
        Me.BackgroundFileWatcher.SynchronizingObject = Me
        '
        'SplitContainer1
        '
        Me.SplitContainer1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SplitContainer1.FixedPanel = System.Windows.Forms.FixedPanel.Panel1
        Me.SplitContainer1.Location = New System.Drawing.Point(0, 0)
        Me.SplitContainer1.Name = "SplitContainer1"
        '
        'SplitContainer1.Panel1
        '
        Me.SplitContainer1.Panel1.Controls.Add(Me.GroupBox2)
        '
        'SplitContainer1.Panel2
        '
        Me.SplitContainer1.Panel2.Controls.Add(Me.SplitContainer2)
        Me.SplitContainer1.Size = New System.Drawing.Size(1033, 524)
        Me.SplitContainer1.SplitterDistance = 133
        Me.SplitContainer1.TabIndex = 62
        '
        'GroupBox2
        '
        Me.GroupBox2.Controls.Add(Me.btn_SaveAs)
        Me.GroupBox2.Controls.Add(Me.Lst_Templates)
        Me.GroupBox2.Controls.Add(Me.btn_Save)
        Me.GroupBox2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GroupBox2.Location = New System.Drawing.Point(0, 0)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(133, 524)
        Me.GroupBox2.TabIndex = 47
        Me.GroupBox2.TabStop = False
        Me.GroupBox2.Text = "My Templates"
        '
        'btn_SaveAs
        '
        Me.btn_SaveAs.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btn_SaveAs.Location = New System.Drawing.Point(8, 492)
        Me.btn_SaveAs.Name = "btn_SaveAs"
        Me.btn_SaveAs.Size = New System.Drawing.Size(119, 23)
        Me.btn_SaveAs.TabIndex = 2
        Me.btn_SaveAs.Text = "Save As..."
        Me.btn_SaveAs.UseVisualStyleBackColor = True
        '
        'Lst_Templates
        '
        Me.Lst_Templates.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Lst_Templates.FormattingEnabled = True
        Me.Lst_Templates.Location = New System.Drawing.Point(7, 19)
        Me.Lst_Templates.Name = "Lst_Templates"
        Me.Lst_Templates.Size = New System.Drawing.Size(119, 433)
        Me.Lst_Templates.Sorted = True
        Me.Lst_Templates.TabIndex = 0
        '
        'btn_Save
        '
        Me.btn_Save.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btn_Save.Location = New System.Drawing.Point(8, 463)
        Me.btn_Save.Name = "btn_Save"
        Me.btn_Save.Size = New System.Drawing.Size(119, 23)
        Me.btn_Save.TabIndex = 1
        Me.btn_Save.Text = "Save"
        Me.btn_Save.UseVisualStyleBackColor = True
        '
        'SplitContainer2
        '
        Me.SplitContainer2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SplitContainer2.FixedPanel = System.Windows.Forms.FixedPanel.Panel2
        Me.SplitContainer2.Location = New System.Drawing.Point(0, 0)
        Me.SplitContainer2.Name = "SplitContainer2"
        '
        'SplitContainer2.Panel1
        '
        Me.SplitContainer2.Panel1.Controls.Add(Me.SplitContainer3)
        '
        'SplitContainer2.Panel2
        '
        Me.SplitContainer2.Panel2.Controls.Add(Me.GroupBox1)
        Me.SplitContainer2.Size = New System.Drawing.Size(896, 524)
        Me.SplitContainer2.SplitterDistance = 686
        Me.SplitContainer2.TabIndex = 0
        '
        'SplitContainer3
        '
        Me.SplitContainer3.BackColor = System.Drawing.SystemColors.Control
        Me.SplitContainer3.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.SplitContainer3.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SplitContainer3.FixedPanel = System.Windows.Forms.FixedPanel.Panel2
        Me.SplitContainer3.Location = New System.Drawing.Point(0, 0)
        Me.SplitContainer3.Name = "SplitContainer3"
        Me.SplitContainer3.Orientation = System.Windows.Forms.Orientation.Horizontal
        '
        'SplitContainer3.Panel1
        '
        Me.SplitContainer3.Panel1.Controls.Add(Me.lbl_mouseover)
        Me.SplitContainer3.Panel1.Controls.Add(Me.TextBox1)
        '
        'SplitContainer3.Panel2
        '
        Me.SplitContainer3.Panel2.Controls.Add(Me.BackgroundGroupBox)
        Me.SplitContainer3.Panel2.Controls.Add(Me.TestGroupBox)
        Me.SplitContainer3.Size = New System.Drawing.Size(686, 524)
        Me.SplitContainer3.SplitterDistance = 373
        Me.SplitContainer3.TabIndex = 0
        '
        'lbl_mouseover
        '
        Me.lbl_mouseover.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.lbl_mouseover.AutoSize = True
        Me.lbl_mouseover.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lbl_mouseover.Location = New System.Drawing.Point(3, 351)
        Me.lbl_mouseover.Name = "lbl_mouseover"
        Me.lbl_mouseover.Size = New System.Drawing.Size(0, 20)
        Me.lbl_mouseover.TabIndex = 42
        '
        'TextBox1
        '
        Me.TextBox1.BackColor = System.Drawing.Color.Silver
        Me.TextBox1.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TextBox1.Location = New System.Drawing.Point(3, 3)
        Me.TextBox1.Multiline = True
        Me.TextBox1.Name = "TextBox1"
        Me.TextBox1.Size = New System.Drawing.Size(480, 274)
        Me.TextBox1.TabIndex = 3
        Me.TextBox1.Text = "{There is a new Point or Ellipse Tool to help you D.R.A.W. your racing gauges!" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "For detailed instr" & _
            "uctions, go to the EvteTo web site and see the updated user guides.}"
        Me.TextBox1.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'BackgroundGroupBox
        '
        Me.BackgroundGroupBox.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.BackgroundGroupBox.Controls.Add(Me.ChangeButton)
        Me.BackgroundGroupBox.Controls.Add(Me.BackgroundImageLabel)
        Me.BackgroundGroupBox.Controls.Add(Me.EditImageButton)
        Me.BackgroundGroupBox.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.BackgroundGroupBox.Location = New System.Drawing.Point(3, 6)
        Me.BackgroundGroupBox.Name = "BackgroundGroupBox"
        Me.BackgroundGroupBox.Size = New System.Drawing.Size(678, 48)
        Me.BackgroundGroupBox.TabIndex = 62
        Me.BackgroundGroupBox.TabStop = False
        Me.BackgroundGroupBox.Text = "Background"
        '
        'ChangeButton
        '
        Me.ChangeButton.Anchor = System.Windows.Forms.AnchorStyles.Right
        Me.ChangeButton.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ChangeButton.Location = New System.Drawing.Point(516, 19)
        Me.ChangeButton.Name = "ChangeButton"
        Me.ChangeButton.Size = New System.Drawing.Size(75, 23)
        Me.ChangeButton.TabIndex = 2
        Me.ChangeButton.Text = "File"
        Me.ChangeButton.UseVisualStyleBackColor = True
        '
        'BackgroundImageLabel
        '
        Me.BackgroundImageLabel.AutoSize = True
        Me.BackgroundImageLabel.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.BackgroundImageLabel.Location = New System.Drawing.Point(6, 24)
        Me.BackgroundImageLabel.Name = "BackgroundImageLabel"
        Me.BackgroundImageLabel.Size = New System.Drawing.Size(0, 13)
        Me.BackgroundImageLabel.TabIndex = 1
        '
        'EditImageButton
        '
        Me.EditImageButton.Anchor = System.Windows.Forms.AnchorStyles.Right
        Me.EditImageButton.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.EditImageButton.Location = New System.Drawing.Point(597, 19)
        Me.EditImageButton.Name = "EditImageButton"
        Me.EditImageButton.Size = New System.Drawing.Size(75, 23)
        Me.EditImageButton.TabIndex = 0
        Me.EditImageButton.Text = "Edit"
        Me.EditImageButton.UseVisualStyleBackColor = True
        '
        'TestGroupBox
        '
        Me.TestGroupBox.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TestGroupBox.Controls.Add(Me.TestAllCheckBox)
        Me.TestGroupBox.Controls.Add(Me.TestCurrentButton)
        Me.TestGroupBox.Controls.Add(Me.PeakTrackBar)
        Me.TestGroupBox.Controls.Add(Me.CurrentTrackBar)
        Me.TestGroupBox.Controls.Add(Me.txtCurrentValue)
        Me.TestGroupBox.Controls.Add(Me.txtPeakValue)
        Me.TestGroupBox.Controls.Add(Me.Label2)
        Me.TestGroupBox.Controls.Add(Me.Label1)
        Me.TestGroupBox.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TestGroupBox.Location = New System.Drawing.Point(3, 54)
        Me.TestGroupBox.Name = "TestGroupBox"
        Me.TestGroupBox.Size = New System.Drawing.Size(678, 88)
        Me.TestGroupBox.TabIndex = 61
        Me.TestGroupBox.TabStop = False
        Me.TestGroupBox.Text = "Test"
        '
        'TestAllCheckBox
        '
        Me.TestAllCheckBox.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TestAllCheckBox.AutoSize = True
        Me.TestAllCheckBox.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TestAllCheckBox.Location = New System.Drawing.Point(635, 60)
        Me.TestAllCheckBox.Name = "TestAllCheckBox"
        Me.TestAllCheckBox.Size = New System.Drawing.Size(37, 17)
        Me.TestAllCheckBox.TabIndex = 67
        Me.TestAllCheckBox.Text = "All"
        Me.TestAllCheckBox.UseVisualStyleBackColor = True
        Me.TestAllCheckBox.Visible = False
        '
        'TestCurrentButton
        '
        Me.TestCurrentButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TestCurrentButton.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TestCurrentButton.Image = GaugeResources.GetTestBitmap()
        Me.TestCurrentButton.Location = New System.Drawing.Point(635, 27)
        Me.TestCurrentButton.Name = "TestCurrentButton"
        Me.TestCurrentButton.Size = New System.Drawing.Size(37, 23)
        Me.TestCurrentButton.TabIndex = 66
        Me.TestCurrentButton.UseVisualStyleBackColor = True
        Me.TestCurrentButton.Visible = False
        '
        'PeakTrackBar
        '
        Me.PeakTrackBar.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.PeakTrackBar.Location = New System.Drawing.Point(165, 56)
        Me.PeakTrackBar.Maximum = 255
        Me.PeakTrackBar.Name = "PeakTrackBar"
        Me.PeakTrackBar.Size = New System.Drawing.Size(464, 45)
        Me.PeakTrackBar.TabIndex = 65
        Me.PeakTrackBar.TickStyle = System.Windows.Forms.TickStyle.None
        Me.PeakTrackBar.Visible = False
        '
        'CurrentTrackBar
        '
        Me.CurrentTrackBar.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CurrentTrackBar.Location = New System.Drawing.Point(165, 22)
        Me.CurrentTrackBar.Maximum = 255
        Me.CurrentTrackBar.Name = "CurrentTrackBar"
        Me.CurrentTrackBar.Size = New System.Drawing.Size(464, 45)
        Me.CurrentTrackBar.TabIndex = 64
        Me.CurrentTrackBar.Tag = "Down"
        Me.CurrentTrackBar.TickStyle = System.Windows.Forms.TickStyle.None
        Me.CurrentTrackBar.Visible = False
        '
        'txtCurrentValue
        '
        Me.txtCurrentValue.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.txtCurrentValue.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtCurrentValue.Location = New System.Drawing.Point(86, 24)
        Me.txtCurrentValue.Name = "txtCurrentValue"
        Me.txtCurrentValue.Size = New System.Drawing.Size(73, 26)
        Me.txtCurrentValue.TabIndex = 60
        '
        'txtPeakValue
        '
        Me.txtPeakValue.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.txtPeakValue.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtPeakValue.Location = New System.Drawing.Point(86, 56)
        Me.txtPeakValue.Name = "txtPeakValue"
        Me.txtPeakValue.Size = New System.Drawing.Size(73, 26)
        Me.txtPeakValue.TabIndex = 62
        '
        'Label2
        '
        Me.Label2.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.Label2.AutoSize = True
        Me.Label2.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.Location = New System.Drawing.Point(6, 64)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(68, 13)
        Me.Label2.TabIndex = 63
        Me.Label2.Text = "Peak Value:"
        '
        'Label1
        '
        Me.Label1.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.Label1.AutoSize = True
        Me.Label1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.Location = New System.Drawing.Point(6, 32)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(74, 13)
        Me.Label1.TabIndex = 61
        Me.Label1.Text = "Current Value:"
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.PaintButton)
        Me.GroupBox1.Controls.Add(Me.Label4)
        Me.GroupBox1.Controls.Add(Me.NotesTextBox)
        Me.GroupBox1.Controls.Add(Me.CopyGaugeButton)
        Me.GroupBox1.Controls.Add(Me.DeleteGaugeButton)
        Me.GroupBox1.Controls.Add(Me.cboSelectGauge)
        Me.GroupBox1.Controls.Add(Me.lbl_GaugeName)
        Me.GroupBox1.Controls.Add(Me.PropGrid)
        Me.GroupBox1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GroupBox1.Location = New System.Drawing.Point(0, 0)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(206, 524)
        Me.GroupBox1.TabIndex = 46
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Selected Template Options"
        '
        'PaintButton
        '
        Me.PaintButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.PaintButton.Image = GaugeResources.GetPaintBitmap()
        Me.PaintButton.Location = New System.Drawing.Point(173, 89)
        Me.PaintButton.Name = "PaintButton"
        Me.PaintButton.Size = New System.Drawing.Size(23, 23)
        Me.PaintButton.TabIndex = 51
        Me.PaintButton.UseVisualStyleBackColor = True
        '
        'Label4
        '
        Me.Label4.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(7, 420)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(77, 13)
        Me.Label4.TabIndex = 50
        Me.Label4.Text = "Template Notes:"
        '
        'NotesTextBox
        '
        Me.NotesTextBox.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.NotesTextBox.Location = New System.Drawing.Point(8, 436)
        Me.NotesTextBox.Multiline = True
        Me.NotesTextBox.Name = "NotesTextBox"
        Me.NotesTextBox.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.NotesTextBox.Size = New System.Drawing.Size(188, 49)
        Me.NotesTextBox.TabIndex = 49
        '
        'CopyGaugeButton
        '
        Me.CopyGaugeButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.CopyGaugeButton.Location = New System.Drawing.Point(7, 495)
        Me.CopyGaugeButton.Name = "CopyGaugeButton"
        Me.CopyGaugeButton.Size = New System.Drawing.Size(90, 23)
        Me.CopyGaugeButton.TabIndex = 48
        Me.CopyGaugeButton.Text = "Copy Gauge"
        Me.CopyGaugeButton.UseVisualStyleBackColor = True
        '
        'DeleteGaugeButton
        '
        Me.DeleteGaugeButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.DeleteGaugeButton.Location = New System.Drawing.Point(106, 495)
        Me.DeleteGaugeButton.Name = "DeleteGaugeButton"
        Me.DeleteGaugeButton.Size = New System.Drawing.Size(90, 23)
        Me.DeleteGaugeButton.TabIndex = 47
        Me.DeleteGaugeButton.Text = "Delete Gauge"
        Me.DeleteGaugeButton.UseVisualStyleBackColor = True
        '
        'cboSelectGauge
        '
        Me.cboSelectGauge.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cboSelectGauge.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboSelectGauge.FormattingEnabled = True
        Me.cboSelectGauge.ItemHeight = 13
        Me.cboSelectGauge.Location = New System.Drawing.Point(7, 19)
        Me.cboSelectGauge.MaxDropDownItems = 30
        Me.cboSelectGauge.Name = "cboSelectGauge"
        Me.cboSelectGauge.Size = New System.Drawing.Size(188, 21)
        Me.cboSelectGauge.TabIndex = 46
        '
        'lbl_GaugeName
        '
        Me.lbl_GaugeName.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lbl_GaugeName.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lbl_GaugeName.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lbl_GaugeName.Location = New System.Drawing.Point(7, 43)
        Me.lbl_GaugeName.Name = "lbl_GaugeName"
        Me.lbl_GaugeName.Size = New System.Drawing.Size(189, 43)
        Me.lbl_GaugeName.TabIndex = 45
        '
        'PropGrid
        '
        Me.PropGrid.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.PropGrid.Location = New System.Drawing.Point(7, 89)
        Me.PropGrid.Name = "PropGrid"
        Me.PropGrid.PropertySort = System.Windows.Forms.PropertySort.NoSort
        Me.PropGrid.Size = New System.Drawing.Size(189, 328)
        Me.PropGrid.TabIndex = 44
        '
        'MainForm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(1033, 524)
        Me.Controls.Add(Me.SplitContainer1)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "MainForm"
        Me.Text = "Point and Ellipse Template Manager"
        CType(Me.BackgroundFileWatcher, System.ComponentModel.ISupportInitialize).EndInit()
        Me.SplitContainer1.Panel1.ResumeLayout(False)
        Me.SplitContainer1.Panel2.ResumeLayout(False)
        Me.SplitContainer1.ResumeLayout(False)
        Me.GroupBox2.ResumeLayout(False)
        Me.SplitContainer2.Panel1.ResumeLayout(False)
        Me.SplitContainer2.Panel2.ResumeLayout(False)
        Me.SplitContainer2.ResumeLayout(False)
        Me.SplitContainer3.Panel1.ResumeLayout(False)
        Me.SplitContainer3.Panel1.PerformLayout()
        Me.SplitContainer3.Panel2.ResumeLayout(False)
        Me.SplitContainer3.ResumeLayout(False)
        Me.BackgroundGroupBox.ResumeLayout(False)
        Me.BackgroundGroupBox.PerformLayout()
        Me.TestGroupBox.ResumeLayout(False)
        Me.TestGroupBox.PerformLayout()
        CType(Me.PeakTrackBar, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.CurrentTrackBar, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents TheTimer As System.Windows.Forms.Timer
    Friend WithEvents BackgroundFileWatcher As System.IO.FileSystemWatcher
    Friend WithEvents SplitContainer1 As System.Windows.Forms.SplitContainer
    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Friend WithEvents btn_SaveAs As System.Windows.Forms.Button
    Friend WithEvents Lst_Templates As System.Windows.Forms.ListBox
    Friend WithEvents btn_Save As System.Windows.Forms.Button
    Friend WithEvents SplitContainer2 As System.Windows.Forms.SplitContainer
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents PaintButton As System.Windows.Forms.Button
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents NotesTextBox As System.Windows.Forms.TextBox
    Friend WithEvents CopyGaugeButton As System.Windows.Forms.Button
    Friend WithEvents DeleteGaugeButton As System.Windows.Forms.Button
    Friend WithEvents cboSelectGauge As System.Windows.Forms.ComboBox
    Friend WithEvents lbl_GaugeName As System.Windows.Forms.Label
    Friend WithEvents PropGrid As System.Windows.Forms.PropertyGrid
    Friend WithEvents SplitContainer3 As System.Windows.Forms.SplitContainer
    Friend WithEvents TextBox1 As System.Windows.Forms.TextBox
    Friend WithEvents BackgroundGroupBox As System.Windows.Forms.GroupBox
    Friend WithEvents ChangeButton As System.Windows.Forms.Button
    Friend WithEvents BackgroundImageLabel As System.Windows.Forms.Label
    Friend WithEvents EditImageButton As System.Windows.Forms.Button
    Friend WithEvents TestGroupBox As System.Windows.Forms.GroupBox
    Friend WithEvents TestAllCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents TestCurrentButton As System.Windows.Forms.Button
    Friend WithEvents PeakTrackBar As System.Windows.Forms.TrackBar
    Friend WithEvents CurrentTrackBar As System.Windows.Forms.TrackBar
    Friend WithEvents txtCurrentValue As System.Windows.Forms.TextBox
    Friend WithEvents txtPeakValue As System.Windows.Forms.TextBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents lbl_mouseover As System.Windows.Forms.Label

End Class
