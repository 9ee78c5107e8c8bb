Namespace WinDipoles
Partial Class Windipoles
    Inherits System.Windows.Forms.Form

    Friend WithEvents SaveToolStripMenuItem1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents SelectallToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents DeselectAllToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MaximumToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tbMaxZinOut As System.Windows.Forms.ToolStripTextBox
    Friend WithEvents ExitToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents TabControl1 As System.Windows.Forms.TabControl
    Friend WithEvents TabPage1 As System.Windows.Forms.TabPage
    Friend WithEvents TabPage2 As System.Windows.Forms.TabPage
    Friend WithEvents OpenNewtabToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents OverlapMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents HekToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents HelpToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents TabContext As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents CloseToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents AddResonanceLableToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents AddS2PToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents btnRedraw As System.Windows.Forms.ToolStripButton
    Friend WithEvents AddTextLableToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents C_label_Context As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents mnuEditLabel As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuDeleteLabel As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ToolStripSeparator4 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ToolStripSeparator5 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ToolStripSeparator2 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents PrintToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator3 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ToolStripSeparator6 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents SaveImageToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnNetworksImg As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnGainsImg As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnZoutinImg As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnImpedanceMatching As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnChangeSource As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnChangeLoad As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnGain As System.Windows.Forms.ToolStripComboBox
    Friend WithEvents ToolStripSeparator7 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents mnCopy As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnPaste As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator8 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents mnZinGraph As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnZoutGraph As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnMarkers As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnDspGMarkers As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnDspZmarkers As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator10 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ToolStripSeparator11 As System.Windows.Forms.ToolStripSeparator
End Class
End Namespace
