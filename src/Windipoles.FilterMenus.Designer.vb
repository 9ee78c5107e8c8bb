Namespace WinDipoles
Partial Class Windipoles
    Inherits System.Windows.Forms.Form

    Friend WithEvents AboutToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnLCseries As ToolStripMenuItem
    Friend WithEvents mnLCparallel As ToolStripMenuItem
    Friend WithEvents mnLCseriesGnd As ToolStripMenuItem
    Friend WithEvents mnLCparallelGnd As ToolStripMenuItem
    Friend WithEvents ToolStripSeparator12 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ToolStripSeparator13 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents FilterDesignToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents nmChebyshevI As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ChebyshevIIToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents CloseAllExceptThisTabToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnSaveAll As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents LogfileToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents CauerStripMenuItem4 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ButterworthToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnPhase As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator9 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents LogarithmicToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents AddTransformerToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents AddS4PToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ColorToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ColorDialog1 As System.Windows.Forms.ColorDialog
    Friend WithEvents BackgroundToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents s2p_Context As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents context_s2pRemove As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents context_s2pOpenFile As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator14 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents AddS3PToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MaxdBToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MxdbToolStripMenuItem As System.Windows.Forms.ToolStripTextBox
    Friend WithEvents MinDBToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MndBToolStripMenuItem As System.Windows.Forms.ToolStripTextBox
    Friend WithEvents AddInductiveCouplerToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator15 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents Timer2 As Timer
    Friend WithEvents FixedValuesToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents ToolStripSeparator16 As ToolStripSeparator
    Friend WithEvents MultiplydivideByToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents BesselToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents MultiplyLCorR As ToolStripMenuItem
    Friend WithEvents Timer3 As Timer
    Friend WithEvents ChangetxtTowdpToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents ToolStripSeparator17 As ToolStripSeparator
    Friend WithEvents btnWire As ToolStripButton
    Friend WithEvents ToolStripMenuDspResLabelsNodes As ToolStripMenuItem
    Friend WithEvents ToolStripSeparator18 As ToolStripSeparator
    Friend WithEvents tbGetFocus As TextBox
    Friend WithEvents InsertShiftRightToolStripMenuItem As ToolStripMenuItem
End Class
End Namespace
