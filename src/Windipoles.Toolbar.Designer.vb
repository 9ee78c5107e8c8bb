Namespace WinDipoles
Partial Class Windipoles
    Inherits System.Windows.Forms.Form

    Friend WithEvents ImageList1 As System.Windows.Forms.ImageList
    Friend WithEvents Timer1 As System.Windows.Forms.Timer
    Friend WithEvents ToolStripContainer1 As System.Windows.Forms.ToolStripContainer
    Friend WithEvents ToolStrip1 As System.Windows.Forms.ToolStrip
    Friend WithEvents btnR As System.Windows.Forms.ToolStripButton
    Friend WithEvents btnRv As System.Windows.Forms.ToolStripButton
    Friend WithEvents btnL As System.Windows.Forms.ToolStripButton
    Friend WithEvents btnLv As System.Windows.Forms.ToolStripButton
    Friend WithEvents btnC As System.Windows.Forms.ToolStripButton
    Friend WithEvents btnCv As System.Windows.Forms.ToolStripButton
    Friend WithEvents btnSelect As System.Windows.Forms.ToolStripButton
    Friend WithEvents btnLnOblicua As System.Windows.Forms.ToolStripButton
    Friend WithEvents SplitContainer1 As System.Windows.Forms.SplitContainer
    Friend WithEvents btnGround As System.Windows.Forms.ToolStripButton
    Friend WithEvents RLC_contextmenu As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents ConvertToToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ConectorToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ResistanceToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents InductancToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents CapacitanceToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Panel1_contextMenu As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents AddConectorToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents AddRToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents AddLToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents AddCToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents AddgroundToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MenuStrip1 As System.Windows.Forms.MenuStrip
    Friend WithEvents HistorialToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents FileToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents SaveToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents OpenToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents NewToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents OpenFileDialog1 As System.Windows.Forms.OpenFileDialog
    Friend WithEvents SaveFileDialog1 As System.Windows.Forms.SaveFileDialog
    Friend WithEvents StatusStrip1 As System.Windows.Forms.StatusStrip
    Friend WithEvents StatusLabel1 As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents SplitContainer2 As System.Windows.Forms.SplitContainer
    Friend WithEvents DataToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents StartFrToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tbStartFr As System.Windows.Forms.ToolStripTextBox
    Friend WithEvents StopFrToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tbStopFr As System.Windows.Forms.ToolStripTextBox
    Friend WithEvents QToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tbQ As System.Windows.Forms.ToolStripTextBox
    Friend WithEvents ToolStripContainer2 As System.Windows.Forms.ToolStripContainer
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents ToolStripLB1 As System.Windows.Forms.ToolStripComboBox
    Friend WithEvents ViewToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents OrientHorizontalyMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents BlockMenuItem As System.Windows.Forms.ToolStripMenuItem
End Class
End Namespace
