Namespace WinDipoles
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class dlg_FrResonancia
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()>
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
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel()
        Me.OK = New System.Windows.Forms.Button()
        Me.Cancel_Button = New System.Windows.Forms.Button()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.tbC1 = New System.Windows.Forms.TextBox()
        Me.tbL1 = New System.Windows.Forms.TextBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.tbLvalue = New System.Windows.Forms.TextBox()
        Me.tbCvalue = New System.Windows.Forms.TextBox()
        Me.tbFres = New System.Windows.Forms.TextBox()
        Me.getL = New System.Windows.Forms.Button()
        Me.getC = New System.Windows.Forms.Button()
        Me.btnFres = New System.Windows.Forms.Button()
        Me.lblXL = New System.Windows.Forms.Label()
        Me.lblXc = New System.Windows.Forms.Label()
        Me.cbL = New System.Windows.Forms.ComboBox()
        Me.cbC = New System.Windows.Forms.ComboBox()
        Me.TableLayoutPanel1.SuspendLayout()
        Me.SuspendLayout()
        '
        'TableLayoutPanel1
        '
        Me.TableLayoutPanel1.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TableLayoutPanel1.ColumnCount = 2
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel1.Controls.Add(Me.OK, 0, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.Cancel_Button, 1, 0)
        Me.TableLayoutPanel1.Location = New System.Drawing.Point(311, 156)
        Me.TableLayoutPanel1.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
        Me.TableLayoutPanel1.RowCount = 1
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel1.Size = New System.Drawing.Size(170, 36)
        Me.TableLayoutPanel1.TabIndex = 0
        '
        'OK
        '
        Me.OK.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.OK.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.OK.Location = New System.Drawing.Point(3, 4)
        Me.OK.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.OK.Name = "OK"
        Me.OK.Size = New System.Drawing.Size(78, 28)
        Me.OK.TabIndex = 2
        Me.OK.Text = "OK"
        '
        'Cancel_Button
        '
        Me.Cancel_Button.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.Cancel_Button.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Cancel_Button.Location = New System.Drawing.Point(88, 4)
        Me.Cancel_Button.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.Cancel_Button.Name = "Cancel_Button"
        Me.Cancel_Button.Size = New System.Drawing.Size(78, 28)
        Me.Cancel_Button.TabIndex = 1
        Me.Cancel_Button.Text = "Cancel"
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.Location = New System.Drawing.Point(11, 43)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(304, 15)
        Me.Label1.TabIndex = 1
        Me.Label1.Text = "Indicate nodes surrounding the capacitance (e.g. 3/4): "
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.Location = New System.Drawing.Point(11, 11)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(298, 15)
        Me.Label2.TabIndex = 2
        Me.Label2.Text = "Indicate nodes surrounding the inductance (e.g. 2/3): "
        '
        'tbC1
        '
        Me.tbC1.Location = New System.Drawing.Point(331, 121)
        Me.tbC1.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.tbC1.Name = "tbC1"
        Me.tbC1.Size = New System.Drawing.Size(116, 22)
        Me.tbC1.TabIndex = 2
        Me.tbC1.Visible = False
        '
        'tbL1
        '
        Me.tbL1.Location = New System.Drawing.Point(331, 89)
        Me.tbL1.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.tbL1.Name = "tbL1"
        Me.tbL1.Size = New System.Drawing.Size(116, 22)
        Me.tbL1.TabIndex = 1
        Me.tbL1.Visible = False
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label3.Location = New System.Drawing.Point(23, 74)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(17, 15)
        Me.Label3.TabIndex = 5
        Me.Label3.Text = "L:"
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label4.Location = New System.Drawing.Point(23, 101)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(19, 15)
        Me.Label4.TabIndex = 6
        Me.Label4.Text = "C:"
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label5.Location = New System.Drawing.Point(14, 129)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(38, 15)
        Me.Label5.TabIndex = 7
        Me.Label5.Text = "Freq.:"
        '
        'tbLvalue
        '
        Me.tbLvalue.Location = New System.Drawing.Point(73, 71)
        Me.tbLvalue.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.tbLvalue.Name = "tbLvalue"
        Me.tbLvalue.Size = New System.Drawing.Size(101, 22)
        Me.tbLvalue.TabIndex = 8
        '
        'tbCvalue
        '
        Me.tbCvalue.Location = New System.Drawing.Point(73, 99)
        Me.tbCvalue.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.tbCvalue.Name = "tbCvalue"
        Me.tbCvalue.Size = New System.Drawing.Size(101, 22)
        Me.tbCvalue.TabIndex = 9
        '
        'tbFres
        '
        Me.tbFres.Location = New System.Drawing.Point(73, 129)
        Me.tbFres.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.tbFres.Name = "tbFres"
        Me.tbFres.Size = New System.Drawing.Size(101, 22)
        Me.tbFres.TabIndex = 10
        '
        'getL
        '
        Me.getL.Location = New System.Drawing.Point(10, 160)
        Me.getL.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.getL.Name = "getL"
        Me.getL.Size = New System.Drawing.Size(82, 28)
        Me.getL.TabIndex = 11
        Me.getL.Text = "Calculate L"
        Me.getL.UseVisualStyleBackColor = True
        '
        'getC
        '
        Me.getC.Location = New System.Drawing.Point(101, 160)
        Me.getC.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.getC.Name = "getC"
        Me.getC.Size = New System.Drawing.Size(96, 28)
        Me.getC.TabIndex = 12
        Me.getC.Text = "Calculate C"
        Me.getC.UseVisualStyleBackColor = True
        '
        'btnFres
        '
        Me.btnFres.Location = New System.Drawing.Point(206, 160)
        Me.btnFres.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.btnFres.Name = "btnFres"
        Me.btnFres.Size = New System.Drawing.Size(96, 28)
        Me.btnFres.TabIndex = 13
        Me.btnFres.Text = "Calc. Freq."
        Me.btnFres.UseVisualStyleBackColor = True
        '
        'lblXL
        '
        Me.lblXL.AutoSize = True
        Me.lblXL.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblXL.Location = New System.Drawing.Point(203, 74)
        Me.lblXL.Name = "lblXL"
        Me.lblXL.Size = New System.Drawing.Size(17, 15)
        Me.lblXL.TabIndex = 14
        Me.lblXL.Text = "L:"
        '
        'lblXc
        '
        Me.lblXc.AutoSize = True
        Me.lblXc.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblXc.Location = New System.Drawing.Point(203, 101)
        Me.lblXc.Name = "lblXc"
        Me.lblXc.Size = New System.Drawing.Size(17, 15)
        Me.lblXc.TabIndex = 15
        Me.lblXc.Text = "L:"
        '
        'cbL
        '
        Me.cbL.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbL.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.cbL.FormattingEnabled = True
        Me.cbL.Location = New System.Drawing.Point(372, 7)
        Me.cbL.Name = "cbL"
        Me.cbL.Size = New System.Drawing.Size(98, 24)
        Me.cbL.TabIndex = 16
        '
        'cbC
        '
        Me.cbC.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbC.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.cbC.FormattingEnabled = True
        Me.cbC.Location = New System.Drawing.Point(372, 39)
        Me.cbC.Name = "cbC"
        Me.cbC.Size = New System.Drawing.Size(98, 24)
        Me.cbC.TabIndex = 17
        '
        'dlg_FrResonancia
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 16.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.Cancel_Button
        Me.ClientSize = New System.Drawing.Size(489, 201)
        Me.Controls.Add(Me.cbC)
        Me.Controls.Add(Me.cbL)
        Me.Controls.Add(Me.lblXc)
        Me.Controls.Add(Me.lblXL)
        Me.Controls.Add(Me.btnFres)
        Me.Controls.Add(Me.getC)
        Me.Controls.Add(Me.getL)
        Me.Controls.Add(Me.tbFres)
        Me.Controls.Add(Me.tbCvalue)
        Me.Controls.Add(Me.tbLvalue)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.tbL1)
        Me.Controls.Add(Me.tbC1)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.TableLayoutPanel1)
        Me.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "dlg_FrResonancia"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Resonance frequency"
        Me.TableLayoutPanel1.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents TableLayoutPanel1 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents Cancel_Button As System.Windows.Forms.Button
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents tbC1 As System.Windows.Forms.TextBox
    Friend WithEvents tbL1 As System.Windows.Forms.TextBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents tbLvalue As System.Windows.Forms.TextBox
    Friend WithEvents tbCvalue As System.Windows.Forms.TextBox
    Friend WithEvents tbFres As System.Windows.Forms.TextBox
    Friend WithEvents getL As System.Windows.Forms.Button
    Friend WithEvents getC As System.Windows.Forms.Button
    Friend WithEvents btnFres As System.Windows.Forms.Button
    Friend WithEvents lblXL As System.Windows.Forms.Label
    Friend WithEvents lblXc As System.Windows.Forms.Label
    Friend WithEvents OK As Button
    Friend WithEvents cbL As ComboBox
    Friend WithEvents cbC As ComboBox
End Class
End Namespace
