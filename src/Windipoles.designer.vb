Imports System.ComponentModel
Namespace WinDipoles
Partial Class Windipoles
    Inherits System.Windows.Forms.Form


    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using either the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(Windipoles))
        Me.Timer1 = New System.Windows.Forms.Timer(Me.components)
        Me.ToolStripContainer1 = New System.Windows.Forms.ToolStripContainer()
        Me.StatusStrip1 = New System.Windows.Forms.StatusStrip()
        Me.StatusLabel1 = New System.Windows.Forms.ToolStripStatusLabel()
        Me.SplitContainer1 = New System.Windows.Forms.SplitContainer()
        Me.tbGetFocus = New System.Windows.Forms.TextBox()
        Me.SplitContainer2 = New System.Windows.Forms.SplitContainer()
        Me.TabControl1 = New System.Windows.Forms.TabControl()
        Me.TabPage1 = New System.Windows.Forms.TabPage()
        Me.TabPage2 = New System.Windows.Forms.TabPage()
        Me.ToolStrip1 = New System.Windows.Forms.ToolStrip()
        Me.btnSelect = New System.Windows.Forms.ToolStripButton()
        Me.btnWire = New System.Windows.Forms.ToolStripButton()
        Me.btnLnOblicua = New System.Windows.Forms.ToolStripButton()
        Me.btnR = New System.Windows.Forms.ToolStripButton()
        Me.btnRv = New System.Windows.Forms.ToolStripButton()
        Me.btnL = New System.Windows.Forms.ToolStripButton()
        Me.btnLv = New System.Windows.Forms.ToolStripButton()
        Me.btnC = New System.Windows.Forms.ToolStripButton()
        Me.btnCv = New System.Windows.Forms.ToolStripButton()
        Me.btnGround = New System.Windows.Forms.ToolStripButton()
        Me.btnRedraw = New System.Windows.Forms.ToolStripButton()
        Me.RLC_contextmenu = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.ConvertToToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ConectorToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ResistanceToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.InductancToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.CapacitanceToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.InsertShiftRightToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ShiftleftToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.Panel1_contextMenu = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.AddConectorToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.AddRToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.AddLToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.AddCToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.AddgroundToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.AddResonanceLableToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.AddTextLableToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator15 = New System.Windows.Forms.ToolStripSeparator()
        Me.AddS2PToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.AddS3PToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.AddS4PToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.AddTransformerToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.AddInductiveCouplerToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator12 = New System.Windows.Forms.ToolStripSeparator()
        Me.mnChangeSource = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnChangeLoad = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator13 = New System.Windows.Forms.ToolStripSeparator()
        Me.mnLCseries = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnLCseriesGnd = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnLCparallel = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnLCparallelGnd = New System.Windows.Forms.ToolStripMenuItem()
        Me.MenuStrip1 = New System.Windows.Forms.MenuStrip()
        Me.FileToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.NewToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator4 = New System.Windows.Forms.ToolStripSeparator()
        Me.OpenToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.OpenNewtabToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator5 = New System.Windows.Forms.ToolStripSeparator()
        Me.SaveToolStripMenuItem1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.SaveToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnSaveAll = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator6 = New System.Windows.Forms.ToolStripSeparator()
        Me.SaveImageToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnNetworksImg = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnGainsImg = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnZoutinImg = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator2 = New System.Windows.Forms.ToolStripSeparator()
        Me.PrintToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator3 = New System.Windows.Forms.ToolStripSeparator()
        Me.ChangetxtTowdpToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator17 = New System.Windows.Forms.ToolStripSeparator()
        Me.ExitToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.HistorialToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.DeselectAllToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.SelectallToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator7 = New System.Windows.Forms.ToolStripSeparator()
        Me.mnCopy = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnPaste = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator16 = New System.Windows.Forms.ToolStripSeparator()
        Me.MultiplydivideByToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.MultiplyLCorR = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator8 = New System.Windows.Forms.ToolStripSeparator()
        Me.ToolStripLB1 = New System.Windows.Forms.ToolStripComboBox()
        Me.ViewToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.OrientHorizontalyMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.BlockMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator11 = New System.Windows.Forms.ToolStripSeparator()
        Me.mnZinGraph = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnZoutGraph = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnPhase = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator10 = New System.Windows.Forms.ToolStripSeparator()
        Me.mnMarkers = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnDspGMarkers = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnDspZmarkers = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator9 = New System.Windows.Forms.ToolStripSeparator()
        Me.ToolStripMenuDspResLabelsNodes = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator18 = New System.Windows.Forms.ToolStripSeparator()
        Me.mnGain = New System.Windows.Forms.ToolStripComboBox()
        Me.LogarithmicToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.DataToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.StartFrToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.tbStartFr = New System.Windows.Forms.ToolStripTextBox()
        Me.StopFrToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.tbStopFr = New System.Windows.Forms.ToolStripTextBox()
        Me.QToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.tbQ = New System.Windows.Forms.ToolStripTextBox()
        Me.MaximumToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.tbMaxZinOut = New System.Windows.Forms.ToolStripTextBox()
        Me.mnImpedanceMatching = New System.Windows.Forms.ToolStripMenuItem()
        Me.MaxdBToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.MxdbToolStripMenuItem = New System.Windows.Forms.ToolStripTextBox()
        Me.MinDBToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.MndBToolStripMenuItem = New System.Windows.Forms.ToolStripTextBox()
        Me.FilterDesignToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.BesselToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ButterworthToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.nmChebyshevI = New System.Windows.Forms.ToolStripMenuItem()
        Me.ChebyshevIIToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.CauerStripMenuItem4 = New System.Windows.Forms.ToolStripMenuItem()
        Me.FixedValuesToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.OverlapMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.HekToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.HelpToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.LogfileToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.AboutToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.OpenFileDialog1 = New System.Windows.Forms.OpenFileDialog()
        Me.SaveFileDialog1 = New System.Windows.Forms.SaveFileDialog()
        Me.ToolStripContainer2 = New System.Windows.Forms.ToolStripContainer()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.TabContext = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.CloseToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.CloseAllExceptThisTabToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.C_label_Context = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.mnuEditLabel = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ColorToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.BackgroundToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator()
        Me.mnuDeleteLabel = New System.Windows.Forms.ToolStripMenuItem()
        Me.ColorDialog1 = New System.Windows.Forms.ColorDialog()
        Me.s2p_Context = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.context_s2pOpenFile = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator14 = New System.Windows.Forms.ToolStripSeparator()
        Me.context_s2pRemove = New System.Windows.Forms.ToolStripMenuItem()
        Me.Timer2 = New System.Windows.Forms.Timer(Me.components)
        Me.Timer3 = New System.Windows.Forms.Timer(Me.components)
        Me.ToolStripContainer1.BottomToolStripPanel.SuspendLayout()
        Me.ToolStripContainer1.ContentPanel.SuspendLayout()
        Me.ToolStripContainer1.SuspendLayout()
        Me.StatusStrip1.SuspendLayout()
        CType(Me.SplitContainer1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SplitContainer1.Panel1.SuspendLayout()
        Me.SplitContainer1.Panel2.SuspendLayout()
        Me.SplitContainer1.SuspendLayout()
        CType(Me.SplitContainer2, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SplitContainer2.SuspendLayout()
        Me.TabControl1.SuspendLayout()
        Me.ToolStrip1.SuspendLayout()
        Me.RLC_contextmenu.SuspendLayout()
        Me.Panel1_contextMenu.SuspendLayout()
        Me.MenuStrip1.SuspendLayout()
        Me.ToolStripContainer2.ContentPanel.SuspendLayout()
        Me.ToolStripContainer2.LeftToolStripPanel.SuspendLayout()
        Me.ToolStripContainer2.TopToolStripPanel.SuspendLayout()
        Me.ToolStripContainer2.SuspendLayout()
        Me.TabContext.SuspendLayout()
        Me.C_label_Context.SuspendLayout()
        Me.s2p_Context.SuspendLayout()
        Me.SuspendLayout()
        'ToolStripContainer1
        'ToolStripContainer1.BottomToolStripPanel
        Me.ToolStripContainer1.BottomToolStripPanel.Controls.Add(Me.StatusStrip1)
        'ToolStripContainer1.ContentPanel
        Me.ToolStripContainer1.ContentPanel.Controls.Add(Me.SplitContainer1)
        Me.ToolStripContainer1.ContentPanel.Controls.Add(Me.TabControl1)
        Me.ToolStripContainer1.ContentPanel.Size = New System.Drawing.Size(785, 538)
        Me.ToolStripContainer1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ToolStripContainer1.Location = New System.Drawing.Point(0, 0)
        Me.ToolStripContainer1.Name = "ToolStripContainer1"
        Me.ToolStripContainer1.Size = New System.Drawing.Size(785, 585)
        Me.ToolStripContainer1.TabIndex = 0
        Me.ToolStripContainer1.Text = "ToolStripContainer1"
        'StatusStrip1
        Me.StatusStrip1.Dock = System.Windows.Forms.DockStyle.None
        Me.StatusStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.StatusLabel1})
        Me.StatusStrip1.Location = New System.Drawing.Point(0, 0)
        Me.StatusStrip1.Name = "StatusStrip1"
        Me.StatusStrip1.Size = New System.Drawing.Size(785, 22)
        Me.StatusStrip1.TabIndex = 1
        'StatusLabel1
        Me.StatusLabel1.Name = "StatusLabel1"
        Me.StatusLabel1.Size = New System.Drawing.Size(0, 17)
        'SplitContainer1
        Me.SplitContainer1.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.SplitContainer1.BackColor = System.Drawing.Color.White
        Me.SplitContainer1.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.SplitContainer1.Location = New System.Drawing.Point(0, 22)
        Me.SplitContainer1.Name = "SplitContainer1"
        Me.SplitContainer1.Orientation = System.Windows.Forms.Orientation.Horizontal
        'SplitContainer1.Panel1
        Me.SplitContainer1.Panel1.BackColor = System.Drawing.Color.White
        Me.SplitContainer1.Panel1.Controls.Add(Me.tbGetFocus)
        Me.SplitContainer1.Panel1.Cursor = System.Windows.Forms.Cursors.Cross
        'SplitContainer1.Panel2
        Me.SplitContainer1.Panel2.BackColor = System.Drawing.Color.FromArgb(CType(CType(236, Byte), Integer), CType(CType(233, Byte), Integer), CType(CType(216, Byte), Integer))
        Me.SplitContainer1.Panel2.Controls.Add(Me.SplitContainer2)
        Me.SplitContainer1.Size = New System.Drawing.Size(801, 516)
        Me.SplitContainer1.SplitterDistance = 165
        Me.SplitContainer1.SplitterWidth = 10
        Me.SplitContainer1.TabIndex = 0
        'tbGetFocus
        Me.tbGetFocus.Location = New System.Drawing.Point(0, 0)
        Me.tbGetFocus.Name = "tbGetFocus"
        Me.tbGetFocus.Size = New System.Drawing.Size(0, 20)
        Me.tbGetFocus.TabIndex = 0
        'SplitContainer2
        Me.SplitContainer2.BackColor = System.Drawing.Color.White
        Me.SplitContainer2.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.SplitContainer2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SplitContainer2.Location = New System.Drawing.Point(0, 0)
        Me.SplitContainer2.Name = "SplitContainer2"
        'SplitContainer2.Panel1
        Me.SplitContainer2.Panel1.BackColor = System.Drawing.Color.White
        'SplitContainer2.Panel2
        Me.SplitContainer2.Panel2.BackColor = System.Drawing.Color.White
        Me.SplitContainer2.Size = New System.Drawing.Size(801, 341)
        Me.SplitContainer2.SplitterDistance = 433
        Me.SplitContainer2.SplitterWidth = 10
        Me.SplitContainer2.TabIndex = 0
        'TabControl1
        Me.TabControl1.Appearance = System.Windows.Forms.TabAppearance.Buttons
        Me.TabControl1.Controls.Add(Me.TabPage1)
        Me.TabControl1.Controls.Add(Me.TabPage2)
        Me.TabControl1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TabControl1.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TabControl1.Location = New System.Drawing.Point(0, 0)
        Me.TabControl1.Name = "TabControl1"
        Me.TabControl1.SelectedIndex = 0
        Me.TabControl1.Size = New System.Drawing.Size(785, 538)
        Me.TabControl1.TabIndex = 1
        'TabPage1
        Me.TabPage1.Location = New System.Drawing.Point(4, 28)
        Me.TabPage1.Name = "TabPage1"
        Me.TabPage1.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage1.Size = New System.Drawing.Size(777, 506)
        Me.TabPage1.TabIndex = 0
        Me.TabPage1.Text = "TabPage1"
        Me.TabPage1.UseVisualStyleBackColor = True
        'TabPage2
        Me.TabPage2.Location = New System.Drawing.Point(4, 28)
        Me.TabPage2.Name = "TabPage2"
        Me.TabPage2.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage2.Size = New System.Drawing.Size(777, 506)
        Me.TabPage2.TabIndex = 1
        Me.TabPage2.Text = "TabPage2"
        Me.TabPage2.UseVisualStyleBackColor = True
        'ToolStrip1
        Me.ToolStrip1.Dock = System.Windows.Forms.DockStyle.None
        Me.ToolStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.btnSelect, Me.btnWire, Me.btnLnOblicua, Me.btnR, Me.btnRv, Me.btnL, Me.btnLv, Me.btnC, Me.btnCv, Me.btnGround, Me.btnRedraw})
        Me.ToolStrip1.Location = New System.Drawing.Point(0, 3)
        Me.ToolStrip1.Name = "ToolStrip1"
        Me.ToolStrip1.Size = New System.Drawing.Size(24, 264)
        Me.ToolStrip1.TabIndex = 0
        'btnSelect
        Me.btnSelect.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.btnSelect.Image = CType(resources.GetObject("btnSelect.Image"), System.Drawing.Image)
        Me.btnSelect.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnSelect.Name = "btnSelect"
        Me.btnSelect.Size = New System.Drawing.Size(22, 20)
        Me.btnSelect.Text = "ToolStripButton7"
        'btnWire
        Me.btnWire.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.btnWire.Image = CType(resources.GetObject("btnWire.Image"), System.Drawing.Image)
        Me.btnWire.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnWire.Name = "btnWire"
        Me.btnWire.Size = New System.Drawing.Size(22, 20)
        Me.btnWire.Text = "ToolStripButton1"
        'btnLnOblicua
        Me.btnLnOblicua.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.btnLnOblicua.Image = CType(resources.GetObject("btnLnOblicua.Image"), System.Drawing.Image)
        Me.btnLnOblicua.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnLnOblicua.Name = "btnLnOblicua"
        Me.btnLnOblicua.Size = New System.Drawing.Size(22, 20)
        Me.btnLnOblicua.Text = "Add wire"
        'btnR
        Me.btnR.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.btnR.Image = My.Resources.Resource1.resistor1
        Me.btnR.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnR.Name = "btnR"
        Me.btnR.Size = New System.Drawing.Size(22, 20)
        Me.btnR.Text = "Add resistance"
        'btnRv
        Me.btnRv.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.btnRv.Image = My.Resources.Resource1.resistorV1
        Me.btnRv.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnRv.Name = "btnRv"
        Me.btnRv.Size = New System.Drawing.Size(22, 20)
        Me.btnRv.Text = "Add vertical R"
        'btnL
        Me.btnL.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.btnL.Image = My.Resources.Resource1.inductor1
        Me.btnL.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnL.Name = "btnL"
        Me.btnL.Size = New System.Drawing.Size(22, 20)
        Me.btnL.Text = "Add inductance"
        'btnLv
        Me.btnLv.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.btnLv.Image = My.Resources.Resource1.inductorV1
        Me.btnLv.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnLv.Name = "btnLv"
        Me.btnLv.Size = New System.Drawing.Size(22, 20)
        Me.btnLv.Text = "Add vertical L"
        'btnC
        Me.btnC.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.btnC.Image = My.Resources.Resource1.capacitor1
        Me.btnC.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnC.Name = "btnC"
        Me.btnC.Size = New System.Drawing.Size(22, 20)
        Me.btnC.Text = "Add capacitance"
        'btnCv
        Me.btnCv.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.btnCv.Image = My.Resources.Resource1.capacitorV1
        Me.btnCv.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnCv.Name = "btnCv"
        Me.btnCv.Size = New System.Drawing.Size(22, 20)
        Me.btnCv.Text = "Add vertical C"
        'btnGround
        Me.btnGround.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.btnGround.Image = My.Resources.Resource1.ground
        Me.btnGround.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnGround.Name = "btnGround"
        Me.btnGround.Size = New System.Drawing.Size(22, 20)
        Me.btnGround.Text = "Add ground"
        'btnRedraw
        Me.btnRedraw.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.btnRedraw.Image = CType(resources.GetObject("btnRedraw.Image"), System.Drawing.Image)
        Me.btnRedraw.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnRedraw.Name = "btnRedraw"
        Me.btnRedraw.Size = New System.Drawing.Size(22, 20)
        Me.btnRedraw.Text = "ToolStripButton1"
        Me.btnRedraw.ToolTipText = "Redraw"
        'RLC_contextmenu
        Me.RLC_contextmenu.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ConvertToToolStripMenuItem, Me.InsertShiftRightToolStripMenuItem, Me.ShiftleftToolStripMenuItem})
        Me.RLC_contextmenu.Name = "ContextMenuStrip1"
        Me.RLC_contextmenu.Size = New System.Drawing.Size(140, 70)
        'ConvertToToolStripMenuItem
        Me.ConvertToToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ConectorToolStripMenuItem, Me.ResistanceToolStripMenuItem, Me.InductancToolStripMenuItem, Me.CapacitanceToolStripMenuItem})
        Me.ConvertToToolStripMenuItem.Name = "ConvertToToolStripMenuItem"
        Me.ConvertToToolStripMenuItem.Size = New System.Drawing.Size(139, 22)
        Me.ConvertToToolStripMenuItem.Text = "&Convert to..."
        'ConectorToolStripMenuItem
        Me.ConectorToolStripMenuItem.Name = "ConectorToolStripMenuItem"
        Me.ConectorToolStripMenuItem.Size = New System.Drawing.Size(139, 22)
        Me.ConectorToolStripMenuItem.Text = "&Wire"
        'ResistanceToolStripMenuItem
        Me.ResistanceToolStripMenuItem.Name = "ResistanceToolStripMenuItem"
        Me.ResistanceToolStripMenuItem.Size = New System.Drawing.Size(139, 22)
        Me.ResistanceToolStripMenuItem.Tag = "R"
        Me.ResistanceToolStripMenuItem.Text = "&Resistance"
        'InductancToolStripMenuItem
        Me.InductancToolStripMenuItem.Name = "InductancToolStripMenuItem"
        Me.InductancToolStripMenuItem.Size = New System.Drawing.Size(139, 22)
        Me.InductancToolStripMenuItem.Tag = "L"
        Me.InductancToolStripMenuItem.Text = "&Inductance"
        'CapacitanceToolStripMenuItem
        Me.CapacitanceToolStripMenuItem.Name = "CapacitanceToolStripMenuItem"
        Me.CapacitanceToolStripMenuItem.Size = New System.Drawing.Size(139, 22)
        Me.CapacitanceToolStripMenuItem.Tag = "C"
        Me.CapacitanceToolStripMenuItem.Text = "&Capacitance"
        'InsertShiftRightToolStripMenuItem
        Me.InsertShiftRightToolStripMenuItem.Name = "InsertShiftRightToolStripMenuItem"
        Me.InsertShiftRightToolStripMenuItem.Size = New System.Drawing.Size(139, 22)
        Me.InsertShiftRightToolStripMenuItem.Text = "Shift &right"
        'ShiftleftToolStripMenuItem
        Me.ShiftleftToolStripMenuItem.Name = "ShiftleftToolStripMenuItem"
        Me.ShiftleftToolStripMenuItem.Size = New System.Drawing.Size(139, 22)
        Me.ShiftleftToolStripMenuItem.Text = "Shift &left"
        'Panel1_contextMenu
        Me.Panel1_contextMenu.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.AddConectorToolStripMenuItem, Me.AddRToolStripMenuItem, Me.AddLToolStripMenuItem, Me.AddCToolStripMenuItem, Me.AddgroundToolStripMenuItem, Me.AddResonanceLableToolStripMenuItem, Me.AddTextLableToolStripMenuItem, Me.ToolStripSeparator15, Me.AddS2PToolStripMenuItem, Me.AddS3PToolStripMenuItem, Me.AddS4PToolStripMenuItem, Me.AddTransformerToolStripMenuItem, Me.AddInductiveCouplerToolStripMenuItem, Me.ToolStripSeparator12, Me.mnChangeSource, Me.mnChangeLoad, Me.ToolStripSeparator13, Me.mnLCseries, Me.mnLCseriesGnd, Me.mnLCparallel, Me.mnLCparallelGnd})
        Me.Panel1_contextMenu.Name = "Panel1_contextMenu"
        Me.Panel1_contextMenu.Size = New System.Drawing.Size(215, 418)
        'AddConectorToolStripMenuItem
        Me.AddConectorToolStripMenuItem.Name = "AddConectorToolStripMenuItem"
        Me.AddConectorToolStripMenuItem.Size = New System.Drawing.Size(214, 22)
        Me.AddConectorToolStripMenuItem.Text = "&Add wire"
        'AddRToolStripMenuItem
        Me.AddRToolStripMenuItem.Name = "AddRToolStripMenuItem"
        Me.AddRToolStripMenuItem.Size = New System.Drawing.Size(214, 22)
        Me.AddRToolStripMenuItem.Text = "Add &R"
        'AddLToolStripMenuItem
        Me.AddLToolStripMenuItem.Name = "AddLToolStripMenuItem"
        Me.AddLToolStripMenuItem.Size = New System.Drawing.Size(214, 22)
        Me.AddLToolStripMenuItem.Text = "Add &L"
        'AddCToolStripMenuItem
        Me.AddCToolStripMenuItem.Name = "AddCToolStripMenuItem"
        Me.AddCToolStripMenuItem.Size = New System.Drawing.Size(214, 22)
        Me.AddCToolStripMenuItem.Text = "Add &C"
        'AddgroundToolStripMenuItem
        Me.AddgroundToolStripMenuItem.Name = "AddgroundToolStripMenuItem"
        Me.AddgroundToolStripMenuItem.Size = New System.Drawing.Size(214, 22)
        Me.AddgroundToolStripMenuItem.Text = "Add &Ground"
        'AddResonanceLableToolStripMenuItem
        Me.AddResonanceLableToolStripMenuItem.Name = "AddResonanceLableToolStripMenuItem"
        Me.AddResonanceLableToolStripMenuItem.Size = New System.Drawing.Size(214, 22)
        Me.AddResonanceLableToolStripMenuItem.Text = "Add Resonance label"
        'AddTextLableToolStripMenuItem
        Me.AddTextLableToolStripMenuItem.Name = "AddTextLableToolStripMenuItem"
        Me.AddTextLableToolStripMenuItem.Size = New System.Drawing.Size(214, 22)
        Me.AddTextLableToolStripMenuItem.Text = "Add te&xt label"
        'ToolStripSeparator15
        Me.ToolStripSeparator15.Name = "ToolStripSeparator15"
        Me.ToolStripSeparator15.Size = New System.Drawing.Size(211, 6)
        'AddS2PToolStripMenuItem
        Me.AddS2PToolStripMenuItem.Name = "AddS2PToolStripMenuItem"
        Me.AddS2PToolStripMenuItem.Size = New System.Drawing.Size(214, 22)
        Me.AddS2PToolStripMenuItem.Text = "Add S2&P"
        'AddS3PToolStripMenuItem
        Me.AddS3PToolStripMenuItem.Name = "AddS3PToolStripMenuItem"
        Me.AddS3PToolStripMenuItem.Size = New System.Drawing.Size(214, 22)
        Me.AddS3PToolStripMenuItem.Text = "Add S&3P"
        'AddS4PToolStripMenuItem
        Me.AddS4PToolStripMenuItem.Name = "AddS4PToolStripMenuItem"
        Me.AddS4PToolStripMenuItem.Size = New System.Drawing.Size(214, 22)
        Me.AddS4PToolStripMenuItem.Text = "Add S&4P"
        'AddTransformerToolStripMenuItem
        Me.AddTransformerToolStripMenuItem.Name = "AddTransformerToolStripMenuItem"
        Me.AddTransformerToolStripMenuItem.Size = New System.Drawing.Size(214, 22)
        Me.AddTransformerToolStripMenuItem.Text = "Add &Transformer"
        'AddInductiveCouplerToolStripMenuItem
        Me.AddInductiveCouplerToolStripMenuItem.Name = "AddInductiveCouplerToolStripMenuItem"
        Me.AddInductiveCouplerToolStripMenuItem.Size = New System.Drawing.Size(214, 22)
        Me.AddInductiveCouplerToolStripMenuItem.Text = "Add Inductive Co&upler"
        'ToolStripSeparator12
        Me.ToolStripSeparator12.Name = "ToolStripSeparator12"
        Me.ToolStripSeparator12.Size = New System.Drawing.Size(211, 6)
        'mnChangeSource
        Me.mnChangeSource.Name = "mnChangeSource"
        Me.mnChangeSource.Size = New System.Drawing.Size(214, 22)
        Me.mnChangeSource.Text = "Change &Source"
        'mnChangeLoad
        Me.mnChangeLoad.Name = "mnChangeLoad"
        Me.mnChangeLoad.Size = New System.Drawing.Size(214, 22)
        Me.mnChangeLoad.Text = "Change &Load"
        'ToolStripSeparator13
        Me.ToolStripSeparator13.Name = "ToolStripSeparator13"
        Me.ToolStripSeparator13.Size = New System.Drawing.Size(211, 6)
        'mnLCseries
        Me.mnLCseries.Name = "mnLCseries"
        Me.mnLCseries.Size = New System.Drawing.Size(214, 22)
        Me.mnLCseries.Text = "Add resonant &series L,C ..."
        'mnLCseriesGnd
        Me.mnLCseriesGnd.Name = "mnLCseriesGnd"
        Me.mnLCseriesGnd.Size = New System.Drawing.Size(214, 22)
        Me.mnLCseriesGnd.Text = "Add res. &series L,C shunt ..."
        'mnLCparallel
        Me.mnLCparallel.Name = "mnLCparallel"
        Me.mnLCparallel.Size = New System.Drawing.Size(214, 22)
        Me.mnLCparallel.Text = "Add resonant // L,C..."
        'mnLCparallelGnd
        Me.mnLCparallelGnd.Name = "mnLCparallelGnd"
        Me.mnLCparallelGnd.Size = New System.Drawing.Size(214, 22)
        Me.mnLCparallelGnd.Text = "Add  res. // L,C shunt..."
        'MenuStrip1
        Me.MenuStrip1.Dock = System.Windows.Forms.DockStyle.None
        Me.MenuStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.FileToolStripMenuItem, Me.HistorialToolStripMenuItem, Me.ViewToolStripMenuItem, Me.DataToolStripMenuItem, Me.FilterDesignToolStripMenuItem, Me.OverlapMenuItem, Me.HekToolStripMenuItem})
        Me.MenuStrip1.Location = New System.Drawing.Point(0, 0)
        Me.MenuStrip1.Name = "MenuStrip1"
        Me.MenuStrip1.Size = New System.Drawing.Size(809, 24)
        Me.MenuStrip1.TabIndex = 2
        Me.MenuStrip1.Text = "MenuStrip1"
        'FileToolStripMenuItem
        Me.FileToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.NewToolStripMenuItem, Me.ToolStripSeparator4, Me.OpenToolStripMenuItem, Me.OpenNewtabToolStripMenuItem, Me.ToolStripSeparator5, Me.SaveToolStripMenuItem1, Me.SaveToolStripMenuItem, Me.mnSaveAll, Me.ToolStripSeparator6, Me.SaveImageToolStripMenuItem, Me.ToolStripSeparator2, Me.PrintToolStripMenuItem, Me.ToolStripSeparator3, Me.ChangetxtTowdpToolStripMenuItem, Me.ToolStripSeparator17, Me.ExitToolStripMenuItem})
        Me.FileToolStripMenuItem.Name = "FileToolStripMenuItem"
        Me.FileToolStripMenuItem.Size = New System.Drawing.Size(37, 20)
        Me.FileToolStripMenuItem.Text = "&File"
        'NewToolStripMenuItem
        Me.NewToolStripMenuItem.Name = "NewToolStripMenuItem"
        Me.NewToolStripMenuItem.Size = New System.Drawing.Size(189, 22)
        Me.NewToolStripMenuItem.Text = "&New"
        'ToolStripSeparator4
        Me.ToolStripSeparator4.Name = "ToolStripSeparator4"
        Me.ToolStripSeparator4.Size = New System.Drawing.Size(186, 6)
        'OpenToolStripMenuItem
        Me.OpenToolStripMenuItem.Name = "OpenToolStripMenuItem"
        Me.OpenToolStripMenuItem.Size = New System.Drawing.Size(189, 22)
        Me.OpenToolStripMenuItem.Text = "&Open..."
        'OpenNewtabToolStripMenuItem
        Me.OpenNewtabToolStripMenuItem.Name = "OpenNewtabToolStripMenuItem"
        Me.OpenNewtabToolStripMenuItem.Size = New System.Drawing.Size(189, 22)
        Me.OpenNewtabToolStripMenuItem.Text = "Open new &tab..."
        'ToolStripSeparator5
        Me.ToolStripSeparator5.Name = "ToolStripSeparator5"
        Me.ToolStripSeparator5.Size = New System.Drawing.Size(186, 6)
        'SaveToolStripMenuItem1
        Me.SaveToolStripMenuItem1.Name = "SaveToolStripMenuItem1"
        Me.SaveToolStripMenuItem1.Size = New System.Drawing.Size(189, 22)
        Me.SaveToolStripMenuItem1.Text = "&Save network"
        'SaveToolStripMenuItem
        Me.SaveToolStripMenuItem.Name = "SaveToolStripMenuItem"
        Me.SaveToolStripMenuItem.Size = New System.Drawing.Size(189, 22)
        Me.SaveToolStripMenuItem.Text = "Sa&ve network as..."
        'mnSaveAll
        Me.mnSaveAll.Name = "mnSaveAll"
        Me.mnSaveAll.Size = New System.Drawing.Size(189, 22)
        Me.mnSaveAll.Text = "Save &All"
        Me.mnSaveAll.Visible = False
        'ToolStripSeparator6
        Me.ToolStripSeparator6.Name = "ToolStripSeparator6"
        Me.ToolStripSeparator6.Size = New System.Drawing.Size(186, 6)
        'SaveImageToolStripMenuItem
        Me.SaveImageToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnNetworksImg, Me.mnGainsImg, Me.mnZoutinImg})
        Me.SaveImageToolStripMenuItem.Name = "SaveImageToolStripMenuItem"
        Me.SaveImageToolStripMenuItem.Size = New System.Drawing.Size(189, 22)
        Me.SaveImageToolStripMenuItem.Text = "Save &Image"
        'mnNetworksImg
        Me.mnNetworksImg.Name = "mnNetworksImg"
        Me.mnNetworksImg.Size = New System.Drawing.Size(172, 22)
        Me.mnNetworksImg.Text = "&Network's image..."
        'mnGainsImg
        Me.mnGainsImg.Name = "mnGainsImg"
        Me.mnGainsImg.Size = New System.Drawing.Size(172, 22)
        Me.mnGainsImg.Text = "&Gain's image..."
        'mnZoutinImg
        Me.mnZoutinImg.Name = "mnZoutinImg"
        Me.mnZoutinImg.Size = New System.Drawing.Size(172, 22)
        Me.mnZoutinImg.Text = "Zout/in image..."
        'ToolStripSeparator2
        Me.ToolStripSeparator2.Name = "ToolStripSeparator2"
        Me.ToolStripSeparator2.Size = New System.Drawing.Size(186, 6)
        'PrintToolStripMenuItem
        Me.PrintToolStripMenuItem.Name = "PrintToolStripMenuItem"
        Me.PrintToolStripMenuItem.Size = New System.Drawing.Size(189, 22)
        Me.PrintToolStripMenuItem.Text = "&Print network..."
        'ToolStripSeparator3
        Me.ToolStripSeparator3.Name = "ToolStripSeparator3"
        Me.ToolStripSeparator3.Size = New System.Drawing.Size(186, 6)
        'ChangetxtTowdpToolStripMenuItem
        Me.ChangetxtTowdpToolStripMenuItem.Name = "ChangetxtTowdpToolStripMenuItem"
        Me.ChangetxtTowdpToolStripMenuItem.Size = New System.Drawing.Size(189, 22)
        Me.ChangetxtTowdpToolStripMenuItem.Text = "&Change .txt to .wdp ..."
        'ToolStripSeparator17
        Me.ToolStripSeparator17.Name = "ToolStripSeparator17"
        Me.ToolStripSeparator17.Size = New System.Drawing.Size(186, 6)
        'ExitToolStripMenuItem
        Me.ExitToolStripMenuItem.Name = "ExitToolStripMenuItem"
        Me.ExitToolStripMenuItem.Size = New System.Drawing.Size(189, 22)
        Me.ExitToolStripMenuItem.Text = "&Exit"
        'HistorialToolStripMenuItem
        Me.HistorialToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.DeselectAllToolStripMenuItem, Me.SelectallToolStripMenuItem, Me.ToolStripSeparator7, Me.mnCopy, Me.mnPaste, Me.ToolStripSeparator16, Me.MultiplydivideByToolStripMenuItem, Me.MultiplyLCorR, Me.ToolStripSeparator8, Me.ToolStripLB1})
        Me.HistorialToolStripMenuItem.Name = "HistorialToolStripMenuItem"
        Me.HistorialToolStripMenuItem.Size = New System.Drawing.Size(39, 20)
        Me.HistorialToolStripMenuItem.Text = "&Edit"
        'DeselectAllToolStripMenuItem
        Me.DeselectAllToolStripMenuItem.Name = "DeselectAllToolStripMenuItem"
        Me.DeselectAllToolStripMenuItem.Size = New System.Drawing.Size(190, 22)
        Me.DeselectAllToolStripMenuItem.Text = "&Deselect all"
        'SelectallToolStripMenuItem
        Me.SelectallToolStripMenuItem.Name = "SelectallToolStripMenuItem"
        Me.SelectallToolStripMenuItem.Size = New System.Drawing.Size(190, 22)
        Me.SelectallToolStripMenuItem.Text = "Select &all"
        'ToolStripSeparator7
        Me.ToolStripSeparator7.Name = "ToolStripSeparator7"
        Me.ToolStripSeparator7.Size = New System.Drawing.Size(187, 6)
        Me.ToolStripSeparator7.Visible = False
        'mnCopy
        Me.mnCopy.Name = "mnCopy"
        Me.mnCopy.Size = New System.Drawing.Size(190, 22)
        Me.mnCopy.Text = "&Copy"
        Me.mnCopy.Visible = False
        'mnPaste
        Me.mnPaste.Name = "mnPaste"
        Me.mnPaste.Size = New System.Drawing.Size(190, 22)
        Me.mnPaste.Text = "&Paste"
        Me.mnPaste.Visible = False
        'ToolStripSeparator16
        Me.ToolStripSeparator16.Name = "ToolStripSeparator16"
        Me.ToolStripSeparator16.Size = New System.Drawing.Size(187, 6)
        'MultiplydivideByToolStripMenuItem
        Me.MultiplydivideByToolStripMenuItem.Name = "MultiplydivideByToolStripMenuItem"
        Me.MultiplydivideByToolStripMenuItem.Size = New System.Drawing.Size(190, 22)
        Me.MultiplydivideByToolStripMenuItem.Text = "Multiply/divide by..."
        'MultiplyLCorR
        Me.MultiplyLCorR.Name = "MultiplyLCorR"
        Me.MultiplyLCorR.Size = New System.Drawing.Size(190, 22)
        Me.MultiplyLCorR.Text = "Multiply L, C or R by..."
        'ToolStripSeparator8
        Me.ToolStripSeparator8.Name = "ToolStripSeparator8"
        Me.ToolStripSeparator8.Size = New System.Drawing.Size(187, 6)
        'ToolStripLB1
        Me.ToolStripLB1.DropDownHeight = 250
        Me.ToolStripLB1.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ToolStripLB1.IntegralHeight = False
        Me.ToolStripLB1.Name = "ToolStripLB1"
        Me.ToolStripLB1.Size = New System.Drawing.Size(121, 23)
        'ViewToolStripMenuItem
        Me.ViewToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.OrientHorizontalyMenuItem, Me.BlockMenuItem, Me.ToolStripMenuItem2, Me.ToolStripSeparator11, Me.mnZinGraph, Me.mnZoutGraph, Me.mnPhase, Me.ToolStripSeparator10, Me.mnMarkers, Me.mnDspGMarkers, Me.mnDspZmarkers, Me.ToolStripSeparator9, Me.ToolStripMenuDspResLabelsNodes, Me.ToolStripSeparator18, Me.mnGain, Me.LogarithmicToolStripMenuItem})
        Me.ViewToolStripMenuItem.Name = "ViewToolStripMenuItem"
        Me.ViewToolStripMenuItem.Size = New System.Drawing.Size(44, 20)
        Me.ViewToolStripMenuItem.Text = "&View"
        'OrientHorizontalyMenuItem
        Me.OrientHorizontalyMenuItem.Checked = True
        Me.OrientHorizontalyMenuItem.CheckOnClick = True
        Me.OrientHorizontalyMenuItem.CheckState = System.Windows.Forms.CheckState.Checked
        Me.OrientHorizontalyMenuItem.Name = "OrientHorizontalyMenuItem"
        Me.OrientHorizontalyMenuItem.Size = New System.Drawing.Size(248, 22)
        Me.OrientHorizontalyMenuItem.Text = "Tile &horizontal"
        'BlockMenuItem
        Me.BlockMenuItem.CheckOnClick = True
        Me.BlockMenuItem.Name = "BlockMenuItem"
        Me.BlockMenuItem.Size = New System.Drawing.Size(248, 22)
        Me.BlockMenuItem.Text = "&Lock"
        'ToolStripMenuItem2
        Me.ToolStripMenuItem2.Name = "ToolStripMenuItem2"
        Me.ToolStripMenuItem2.Size = New System.Drawing.Size(248, 22)
        Me.ToolStripMenuItem2.Text = "&Redraw"
        'ToolStripSeparator11
        Me.ToolStripSeparator11.Name = "ToolStripSeparator11"
        Me.ToolStripSeparator11.Size = New System.Drawing.Size(245, 6)
        'mnZinGraph
        Me.mnZinGraph.Checked = True
        Me.mnZinGraph.CheckOnClick = True
        Me.mnZinGraph.CheckState = System.Windows.Forms.CheckState.Checked
        Me.mnZinGraph.Name = "mnZinGraph"
        Me.mnZinGraph.Size = New System.Drawing.Size(248, 22)
        Me.mnZinGraph.Text = "Z&in graph"
        'mnZoutGraph
        Me.mnZoutGraph.Checked = True
        Me.mnZoutGraph.CheckOnClick = True
        Me.mnZoutGraph.CheckState = System.Windows.Forms.CheckState.Checked
        Me.mnZoutGraph.Name = "mnZoutGraph"
        Me.mnZoutGraph.Size = New System.Drawing.Size(248, 22)
        Me.mnZoutGraph.Text = "Z&out graph"
        'mnPhase
        Me.mnPhase.CheckOnClick = True
        Me.mnPhase.Name = "mnPhase"
        Me.mnPhase.Size = New System.Drawing.Size(248, 22)
        Me.mnPhase.Text = "&Phase"
        'ToolStripSeparator10
        Me.ToolStripSeparator10.Name = "ToolStripSeparator10"
        Me.ToolStripSeparator10.Size = New System.Drawing.Size(245, 6)
        'mnMarkers
        Me.mnMarkers.Name = "mnMarkers"
        Me.mnMarkers.Size = New System.Drawing.Size(248, 22)
        Me.mnMarkers.Text = "&Markers..."
        'mnDspGMarkers
        Me.mnDspGMarkers.Checked = True
        Me.mnDspGMarkers.CheckOnClick = True
        Me.mnDspGMarkers.CheckState = System.Windows.Forms.CheckState.Checked
        Me.mnDspGMarkers.Name = "mnDspGMarkers"
        Me.mnDspGMarkers.Size = New System.Drawing.Size(248, 22)
        Me.mnDspGMarkers.Text = "Display &G && Ret.L. markers"
        'mnDspZmarkers
        Me.mnDspZmarkers.Checked = True
        Me.mnDspZmarkers.CheckOnClick = True
        Me.mnDspZmarkers.CheckState = System.Windows.Forms.CheckState.Checked
        Me.mnDspZmarkers.Name = "mnDspZmarkers"
        Me.mnDspZmarkers.Size = New System.Drawing.Size(248, 22)
        Me.mnDspZmarkers.Text = "Display &Zin,Zout markers"
        'ToolStripSeparator9
        Me.ToolStripSeparator9.Name = "ToolStripSeparator9"
        Me.ToolStripSeparator9.Size = New System.Drawing.Size(245, 6)
        'ToolStripMenuDspResLabelsNodes
        Me.ToolStripMenuDspResLabelsNodes.CheckOnClick = True
        Me.ToolStripMenuDspResLabelsNodes.Name = "ToolStripMenuDspResLabelsNodes"
        Me.ToolStripMenuDspResLabelsNodes.Size = New System.Drawing.Size(248, 22)
        Me.ToolStripMenuDspResLabelsNodes.Text = "Display Resonance Labels' &Nodes"
        'ToolStripSeparator18
        Me.ToolStripSeparator18.Name = "ToolStripSeparator18"
        Me.ToolStripSeparator18.Size = New System.Drawing.Size(245, 6)
        'mnGain
        Me.mnGain.Items.AddRange(New Object() {"Power Gain", "Voltage Gain"})
        Me.mnGain.Name = "mnGain"
        Me.mnGain.Size = New System.Drawing.Size(121, 23)
        'LogarithmicToolStripMenuItem
        Me.LogarithmicToolStripMenuItem.CheckOnClick = True
        Me.LogarithmicToolStripMenuItem.Name = "LogarithmicToolStripMenuItem"
        Me.LogarithmicToolStripMenuItem.Size = New System.Drawing.Size(248, 22)
        Me.LogarithmicToolStripMenuItem.Text = "Logarithmic"
        'DataToolStripMenuItem
        Me.DataToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.StartFrToolStripMenuItem, Me.StopFrToolStripMenuItem, Me.QToolStripMenuItem, Me.MaximumToolStripMenuItem, Me.mnImpedanceMatching, Me.MaxdBToolStripMenuItem, Me.MinDBToolStripMenuItem})
        Me.DataToolStripMenuItem.Name = "DataToolStripMenuItem"
        Me.DataToolStripMenuItem.Size = New System.Drawing.Size(43, 20)
        Me.DataToolStripMenuItem.Text = "&Data"
        'StartFrToolStripMenuItem
        Me.StartFrToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tbStartFr})
        Me.StartFrToolStripMenuItem.Name = "StartFrToolStripMenuItem"
        Me.StartFrToolStripMenuItem.Size = New System.Drawing.Size(196, 22)
        Me.StartFrToolStripMenuItem.Text = "&Start Fr."
        'tbStartFr
        Me.tbStartFr.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.tbStartFr.Name = "tbStartFr"
        Me.tbStartFr.Size = New System.Drawing.Size(70, 23)
        'StopFrToolStripMenuItem
        Me.StopFrToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tbStopFr})
        Me.StopFrToolStripMenuItem.Name = "StopFrToolStripMenuItem"
        Me.StopFrToolStripMenuItem.Size = New System.Drawing.Size(196, 22)
        Me.StopFrToolStripMenuItem.Text = "Sto&p Fr."
        'tbStopFr
        Me.tbStopFr.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.tbStopFr.Name = "tbStopFr"
        Me.tbStopFr.Size = New System.Drawing.Size(70, 23)
        'QToolStripMenuItem
        Me.QToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tbQ})
        Me.QToolStripMenuItem.Name = "QToolStripMenuItem"
        Me.QToolStripMenuItem.Size = New System.Drawing.Size(196, 22)
        Me.QToolStripMenuItem.Text = "&Q"
        'tbQ
        Me.tbQ.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.tbQ.Name = "tbQ"
        Me.tbQ.Size = New System.Drawing.Size(70, 23)
        'MaximumToolStripMenuItem
        Me.MaximumToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tbMaxZinOut})
        Me.MaximumToolStripMenuItem.Name = "MaximumToolStripMenuItem"
        Me.MaximumToolStripMenuItem.Size = New System.Drawing.Size(196, 22)
        Me.MaximumToolStripMenuItem.Text = "Maximum &Zin/out"
        'tbMaxZinOut
        Me.tbMaxZinOut.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.tbMaxZinOut.Name = "tbMaxZinOut"
        Me.tbMaxZinOut.Size = New System.Drawing.Size(50, 23)
        'mnImpedanceMatching
        Me.mnImpedanceMatching.Name = "mnImpedanceMatching"
        Me.mnImpedanceMatching.Size = New System.Drawing.Size(196, 22)
        Me.mnImpedanceMatching.Text = "&Impedance matching..."
        'MaxdBToolStripMenuItem
        Me.MaxdBToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.MxdbToolStripMenuItem})
        Me.MaxdBToolStripMenuItem.Name = "MaxdBToolStripMenuItem"
        Me.MaxdBToolStripMenuItem.Size = New System.Drawing.Size(196, 22)
        Me.MaxdBToolStripMenuItem.Text = "Max &dB"
        'MxdbToolStripMenuItem
        Me.MxdbToolStripMenuItem.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.MxdbToolStripMenuItem.MaxLength = 5
        Me.MxdbToolStripMenuItem.Name = "MxdbToolStripMenuItem"
        Me.MxdbToolStripMenuItem.Size = New System.Drawing.Size(52, 23)
        Me.MxdbToolStripMenuItem.Text = "10"
        'MinDBToolStripMenuItem
        Me.MinDBToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.MndBToolStripMenuItem})
        Me.MinDBToolStripMenuItem.Name = "MinDBToolStripMenuItem"
        Me.MinDBToolStripMenuItem.Size = New System.Drawing.Size(196, 22)
        Me.MinDBToolStripMenuItem.Text = "Min d&B"
        'MndBToolStripMenuItem
        Me.MndBToolStripMenuItem.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.MndBToolStripMenuItem.MaxLength = 5
        Me.MndBToolStripMenuItem.Name = "MndBToolStripMenuItem"
        Me.MndBToolStripMenuItem.Size = New System.Drawing.Size(52, 23)
        Me.MndBToolStripMenuItem.Text = "-120"
        'FilterDesignToolStripMenuItem
        Me.FilterDesignToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.BesselToolStripMenuItem, Me.ButterworthToolStripMenuItem, Me.nmChebyshevI, Me.ChebyshevIIToolStripMenuItem, Me.CauerStripMenuItem4, Me.FixedValuesToolStripMenuItem})
        Me.FilterDesignToolStripMenuItem.Name = "FilterDesignToolStripMenuItem"
        Me.FilterDesignToolStripMenuItem.Size = New System.Drawing.Size(83, 20)
        Me.FilterDesignToolStripMenuItem.Text = "&Filter design"
        'BesselToolStripMenuItem
        Me.BesselToolStripMenuItem.Name = "BesselToolStripMenuItem"
        Me.BesselToolStripMenuItem.Size = New System.Drawing.Size(147, 22)
        Me.BesselToolStripMenuItem.Text = "B&essel..."
        'ButterworthToolStripMenuItem
        Me.ButterworthToolStripMenuItem.Name = "ButterworthToolStripMenuItem"
        Me.ButterworthToolStripMenuItem.Size = New System.Drawing.Size(147, 22)
        Me.ButterworthToolStripMenuItem.Text = "&Butterworth..."
        'nmChebyshevI
        Me.nmChebyshevI.Name = "nmChebyshevI"
        Me.nmChebyshevI.Size = New System.Drawing.Size(147, 22)
        Me.nmChebyshevI.Text = "&Chebyshev I..."
        'ChebyshevIIToolStripMenuItem
        Me.ChebyshevIIToolStripMenuItem.Name = "ChebyshevIIToolStripMenuItem"
        Me.ChebyshevIIToolStripMenuItem.Size = New System.Drawing.Size(147, 22)
        Me.ChebyshevIIToolStripMenuItem.Text = "C&hebyshev II"
        'CauerStripMenuItem4
        Me.CauerStripMenuItem4.Name = "CauerStripMenuItem4"
        Me.CauerStripMenuItem4.Size = New System.Drawing.Size(147, 22)
        Me.CauerStripMenuItem4.Text = "C&auer..."
        'FixedValuesToolStripMenuItem
        Me.FixedValuesToolStripMenuItem.Name = "FixedValuesToolStripMenuItem"
        Me.FixedValuesToolStripMenuItem.Size = New System.Drawing.Size(147, 22)
        Me.FixedValuesToolStripMenuItem.Text = "&Fixed values..."
        Me.FixedValuesToolStripMenuItem.Visible = False
        'OverlapMenuItem
        Me.OverlapMenuItem.Name = "OverlapMenuItem"
        Me.OverlapMenuItem.Size = New System.Drawing.Size(60, 20)
        Me.OverlapMenuItem.Text = "&Overlap"
        'HekToolStripMenuItem
        Me.HekToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.HelpToolStripMenuItem, Me.LogfileToolStripMenuItem, Me.AboutToolStripMenuItem})
        Me.HekToolStripMenuItem.Name = "HekToolStripMenuItem"
        Me.HekToolStripMenuItem.Size = New System.Drawing.Size(24, 20)
        Me.HekToolStripMenuItem.Text = "&?"
        'HelpToolStripMenuItem
        Me.HelpToolStripMenuItem.Name = "HelpToolStripMenuItem"
        Me.HelpToolStripMenuItem.Size = New System.Drawing.Size(169, 22)
        Me.HelpToolStripMenuItem.Text = "&Help"
        'LogfileToolStripMenuItem
        Me.LogfileToolStripMenuItem.Name = "LogfileToolStripMenuItem"
        Me.LogfileToolStripMenuItem.Size = New System.Drawing.Size(169, 22)
        Me.LogfileToolStripMenuItem.Text = "&Logfile"
        'AboutToolStripMenuItem
        Me.AboutToolStripMenuItem.Name = "AboutToolStripMenuItem"
        Me.AboutToolStripMenuItem.Size = New System.Drawing.Size(169, 22)
        Me.AboutToolStripMenuItem.Text = "&About Windipoles"
        'OpenFileDialog1
        Me.OpenFileDialog1.FileName = "OpenFileDialog1"
        'ToolStripContainer2
        'ToolStripContainer2.ContentPanel
        Me.ToolStripContainer2.ContentPanel.AutoScroll = True
        Me.ToolStripContainer2.ContentPanel.Controls.Add(Me.ToolStripContainer1)
        Me.ToolStripContainer2.ContentPanel.Size = New System.Drawing.Size(785, 585)
        Me.ToolStripContainer2.Dock = System.Windows.Forms.DockStyle.Fill
        'ToolStripContainer2.LeftToolStripPanel
        Me.ToolStripContainer2.LeftToolStripPanel.Controls.Add(Me.ToolStrip1)
        Me.ToolStripContainer2.Location = New System.Drawing.Point(0, 0)
        Me.ToolStripContainer2.Name = "ToolStripContainer2"
        Me.ToolStripContainer2.RightToolStripPanelVisible = False
        Me.ToolStripContainer2.Size = New System.Drawing.Size(809, 609)
        Me.ToolStripContainer2.TabIndex = 3
        Me.ToolStripContainer2.Text = "ToolStripContainer2"
        'ToolStripContainer2.TopToolStripPanel
        Me.ToolStripContainer2.TopToolStripPanel.Controls.Add(Me.MenuStrip1)
        'ToolTip1
        Me.ToolTip1.Active = False
        'TabContext
        Me.TabContext.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.CloseToolStripMenuItem, Me.CloseAllExceptThisTabToolStripMenuItem})
        Me.TabContext.Name = "TabContext"
        Me.TabContext.Size = New System.Drawing.Size(200, 48)
        'CloseToolStripMenuItem
        Me.CloseToolStripMenuItem.Name = "CloseToolStripMenuItem"
        Me.CloseToolStripMenuItem.Size = New System.Drawing.Size(199, 22)
        Me.CloseToolStripMenuItem.Tag = "close"
        Me.CloseToolStripMenuItem.Text = "&Close"
        'CloseAllExceptThisTabToolStripMenuItem
        Me.CloseAllExceptThisTabToolStripMenuItem.Name = "CloseAllExceptThisTabToolStripMenuItem"
        Me.CloseAllExceptThisTabToolStripMenuItem.Size = New System.Drawing.Size(199, 22)
        Me.CloseAllExceptThisTabToolStripMenuItem.Tag = "closeall"
        Me.CloseAllExceptThisTabToolStripMenuItem.Text = "Close &All except this tab"
        'C_label_Context
        Me.C_label_Context.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuEditLabel, Me.ToolStripMenuItem1, Me.ColorToolStripMenuItem, Me.BackgroundToolStripMenuItem, Me.ToolStripSeparator1, Me.mnuDeleteLabel})
        Me.C_label_Context.Name = "C_label_Context"
        Me.C_label_Context.Size = New System.Drawing.Size(139, 120)
        'mnuEditLabel
        Me.mnuEditLabel.Name = "mnuEditLabel"
        Me.mnuEditLabel.Size = New System.Drawing.Size(138, 22)
        Me.mnuEditLabel.Text = "&Edit"
        'ToolStripMenuItem1
        Me.ToolStripMenuItem1.Name = "ToolStripMenuItem1"
        Me.ToolStripMenuItem1.Size = New System.Drawing.Size(138, 22)
        Me.ToolStripMenuItem1.Text = "&Font"
        'ColorToolStripMenuItem
        Me.ColorToolStripMenuItem.Name = "ColorToolStripMenuItem"
        Me.ColorToolStripMenuItem.Size = New System.Drawing.Size(138, 22)
        Me.ColorToolStripMenuItem.Text = "&Color"
        'BackgroundToolStripMenuItem
        Me.BackgroundToolStripMenuItem.Name = "BackgroundToolStripMenuItem"
        Me.BackgroundToolStripMenuItem.Size = New System.Drawing.Size(138, 22)
        Me.BackgroundToolStripMenuItem.Text = "&Background"
        'ToolStripSeparator1
        Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
        Me.ToolStripSeparator1.Size = New System.Drawing.Size(135, 6)
        'mnuDeleteLabel
        Me.mnuDeleteLabel.Name = "mnuDeleteLabel"
        Me.mnuDeleteLabel.Size = New System.Drawing.Size(138, 22)
        Me.mnuDeleteLabel.Text = "&Delete label"
        's2p_Context
        Me.s2p_Context.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.context_s2pOpenFile, Me.ToolStripSeparator14, Me.context_s2pRemove})
        Me.s2p_Context.Name = "s2p_Context"
        Me.s2p_Context.Size = New System.Drawing.Size(123, 54)
        'context_s2pOpenFile
        Me.context_s2pOpenFile.Name = "context_s2pOpenFile"
        Me.context_s2pOpenFile.Size = New System.Drawing.Size(122, 22)
        Me.context_s2pOpenFile.Text = "&Open file"
        'ToolStripSeparator14
        Me.ToolStripSeparator14.Name = "ToolStripSeparator14"
        Me.ToolStripSeparator14.Size = New System.Drawing.Size(119, 6)
        'context_s2pRemove
        Me.context_s2pRemove.Name = "context_s2pRemove"
        Me.context_s2pRemove.Size = New System.Drawing.Size(122, 22)
        Me.context_s2pRemove.Text = "&Remove"
        'Windipoles
        Me.AllowDrop = True
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.White
        Me.ClientSize = New System.Drawing.Size(809, 609)
        Me.Controls.Add(Me.ToolStripContainer2)
        Me.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MainMenuStrip = Me.MenuStrip1
        Me.Name = "Windipoles"
        Me.Text = "WinDipoles "
        Me.TransparencyKey = System.Drawing.Color.FromArgb(CType(CType(200, Byte), Integer), CType(CType(200, Byte), Integer), CType(CType(200, Byte), Integer))
        Me.ToolStripContainer1.BottomToolStripPanel.ResumeLayout(False)
        Me.ToolStripContainer1.BottomToolStripPanel.PerformLayout()
        Me.ToolStripContainer1.ContentPanel.ResumeLayout(False)
        Me.ToolStripContainer1.ResumeLayout(False)
        Me.ToolStripContainer1.PerformLayout()
        Me.StatusStrip1.ResumeLayout(False)
        Me.StatusStrip1.PerformLayout()
        Me.SplitContainer1.Panel1.ResumeLayout(False)
        Me.SplitContainer1.Panel1.PerformLayout()
        Me.SplitContainer1.Panel2.ResumeLayout(False)
        CType(Me.SplitContainer1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.SplitContainer1.ResumeLayout(False)
        CType(Me.SplitContainer2, System.ComponentModel.ISupportInitialize).EndInit()
        Me.SplitContainer2.ResumeLayout(False)
        Me.TabControl1.ResumeLayout(False)
        Me.ToolStrip1.ResumeLayout(False)
        Me.ToolStrip1.PerformLayout()
        Me.RLC_contextmenu.ResumeLayout(False)
        Me.Panel1_contextMenu.ResumeLayout(False)
        Me.MenuStrip1.ResumeLayout(False)
        Me.MenuStrip1.PerformLayout()
        Me.ToolStripContainer2.ContentPanel.ResumeLayout(False)
        Me.ToolStripContainer2.LeftToolStripPanel.ResumeLayout(False)
        Me.ToolStripContainer2.LeftToolStripPanel.PerformLayout()
        Me.ToolStripContainer2.TopToolStripPanel.ResumeLayout(False)
        Me.ToolStripContainer2.TopToolStripPanel.PerformLayout()
        Me.ToolStripContainer2.ResumeLayout(False)
        Me.ToolStripContainer2.PerformLayout()
        Me.TabContext.ResumeLayout(False)
        Me.C_label_Context.ResumeLayout(False)
        Me.s2p_Context.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

End Class
End Namespace
