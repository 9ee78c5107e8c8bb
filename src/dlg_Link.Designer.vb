Namespace WinDipoles
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class dlg_Link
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
        Me.lblLab1 = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.tbLvalue = New System.Windows.Forms.TextBox()
        Me.tbCvalue = New System.Windows.Forms.TextBox()
        Me.tbFres = New System.Windows.Forms.TextBox()
        Me.getL = New System.Windows.Forms.Button()
        Me.getC = New System.Windows.Forms.Button()
        Me.btnFres = New System.Windows.Forms.Button()
        Me.lblXc = New System.Windows.Forms.Label()
        Me.tbXL = New System.Windows.Forms.TextBox()
        Me.lblXL = New System.Windows.Forms.Label()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.lblLab2 = New System.Windows.Forms.Label()
        Me.lbLab = New System.Windows.Forms.Label()
        Me.cbCapacitance = New System.Windows.Forms.ComboBox()
        Me.tbk = New System.Windows.Forms.TextBox()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.chkNoC = New System.Windows.Forms.CheckBox()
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
        Me.TableLayoutPanel1.Location = New System.Drawing.Point(311, 141)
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
        Me.Label1.Location = New System.Drawing.Point(5, 9)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(247, 15)
        Me.Label1.TabIndex = 1
        Me.Label1.Text = "Indicate nodes sourrounding the capacitor:  "
        '
        'lblLab1
        '
        Me.lblLab1.AutoSize = True
        Me.lblLab1.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblLab1.Location = New System.Drawing.Point(23, 66)
        Me.lblLab1.Name = "lblLab1"
        Me.lblLab1.Size = New System.Drawing.Size(17, 15)
        Me.lblLab1.TabIndex = 5
        Me.lblLab1.Text = "L:"
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label4.Location = New System.Drawing.Point(23, 92)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(19, 15)
        Me.Label4.TabIndex = 6
        Me.Label4.Text = "C:"
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label5.Location = New System.Drawing.Point(23, 39)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(38, 15)
        Me.Label5.TabIndex = 7
        Me.Label5.Text = "Fres.:"
        '
        'tbLvalue
        '
        Me.tbLvalue.Location = New System.Drawing.Point(73, 63)
        Me.tbLvalue.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.tbLvalue.Name = "tbLvalue"
        Me.tbLvalue.Size = New System.Drawing.Size(101, 22)
        Me.tbLvalue.TabIndex = 8
        '
        'tbCvalue
        '
        Me.tbCvalue.Location = New System.Drawing.Point(73, 90)
        Me.tbCvalue.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.tbCvalue.Name = "tbCvalue"
        Me.tbCvalue.Size = New System.Drawing.Size(101, 22)
        Me.tbCvalue.TabIndex = 9
        '
        'tbFres
        '
        Me.tbFres.Location = New System.Drawing.Point(73, 35)
        Me.tbFres.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.tbFres.Name = "tbFres"
        Me.tbFres.Size = New System.Drawing.Size(101, 22)
        Me.tbFres.TabIndex = 10
        Me.tbFres.Text = "10 MHz"
        '
        'getL
        '
        Me.getL.Location = New System.Drawing.Point(10, 146)
        Me.getL.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.getL.Name = "getL"
        Me.getL.Size = New System.Drawing.Size(82, 28)
        Me.getL.TabIndex = 11
        Me.getL.Text = "Calculate L"
        Me.getL.UseVisualStyleBackColor = True
        '
        'getC
        '
        Me.getC.Location = New System.Drawing.Point(101, 146)
        Me.getC.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.getC.Name = "getC"
        Me.getC.Size = New System.Drawing.Size(96, 28)
        Me.getC.TabIndex = 12
        Me.getC.Text = "Calculate C"
        Me.getC.UseVisualStyleBackColor = True
        '
        'btnFres
        '
        Me.btnFres.Location = New System.Drawing.Point(206, 146)
        Me.btnFres.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.btnFres.Name = "btnFres"
        Me.btnFres.Size = New System.Drawing.Size(96, 28)
        Me.btnFres.TabIndex = 13
        Me.btnFres.Text = "Calc. Fres."
        Me.btnFres.UseVisualStyleBackColor = True
        '
        'lblXc
        '
        Me.lblXc.AutoSize = True
        Me.lblXc.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblXc.Location = New System.Drawing.Point(182, 63)
        Me.lblXc.Name = "lblXc"
        Me.lblXc.Size = New System.Drawing.Size(26, 15)
        Me.lblXc.TabIndex = 15
        Me.lblXc.Text = "XC:"
        '
        'tbXL
        '
        Me.tbXL.Location = New System.Drawing.Point(230, 92)
        Me.tbXL.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.tbXL.Name = "tbXL"
        Me.tbXL.Size = New System.Drawing.Size(84, 22)
        Me.tbXL.TabIndex = 16
        Me.tbXL.Text = "50 Ω"
        Me.tbXL.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'lblXL
        '
        Me.lblXL.AutoSize = True
        Me.lblXL.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblXL.Location = New System.Drawing.Point(183, 95)
        Me.lblXL.Name = "lblXL"
        Me.lblXL.Size = New System.Drawing.Size(31, 15)
        Me.lblXL.TabIndex = 17
        Me.lblXL.Text = "XL ="
        '
        'Label6
        '
        Me.Label6.Location = New System.Drawing.Point(362, 7)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(128, 107)
        Me.Label6.TabIndex = 18
        Me.Label6.Text = "To switch between La and Lb: 1) select the component and 2) press the space bar. " &
    "This will flip the component's terminals."
        '
        'lblLab2
        '
        Me.lblLab2.AutoSize = True
        Me.lblLab2.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblLab2.Location = New System.Drawing.Point(188, 117)
        Me.lblLab2.Name = "lblLab2"
        Me.lblLab2.Size = New System.Drawing.Size(14, 15)
        Me.lblLab2.TabIndex = 19
        Me.lblLab2.Text = "L"
        '
        'lbLab
        '
        Me.lbLab.AutoSize = True
        Me.lbLab.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lbLab.Location = New System.Drawing.Point(242, 117)
        Me.lbLab.Name = "lbLab"
        Me.lbLab.Size = New System.Drawing.Size(14, 15)
        Me.lbLab.TabIndex = 21
        Me.lbLab.Text = "0"
        '
        'cbCapacitance
        '
        Me.cbCapacitance.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbCapacitance.FormattingEnabled = True
        Me.cbCapacitance.Location = New System.Drawing.Point(261, 5)
        Me.cbCapacitance.Name = "cbCapacitance"
        Me.cbCapacitance.Size = New System.Drawing.Size(94, 24)
        Me.cbCapacitance.TabIndex = 22
        '
        'tbk
        '
        Me.tbk.Location = New System.Drawing.Point(73, 119)
        Me.tbk.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.tbk.Name = "tbk"
        Me.tbk.Size = New System.Drawing.Size(101, 22)
        Me.tbk.TabIndex = 24
        '
        'Label9
        '
        Me.Label9.AutoSize = True
        Me.Label9.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label9.Location = New System.Drawing.Point(23, 121)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(16, 15)
        Me.Label9.TabIndex = 23
        Me.Label9.Text = "k:"
        '
        'chkNoC
        '
        Me.chkNoC.AutoSize = True
        Me.chkNoC.Location = New System.Drawing.Point(259, 39)
        Me.chkNoC.Name = "CheckBox1"
        Me.chkNoC.Size = New System.Drawing.Size(100, 20)
        Me.chkNoC.TabIndex = 25
        Me.chkNoC.Text = "no Capacitor"
        Me.chkNoC.UseVisualStyleBackColor = True
        '
        'dlg_Link
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 16.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.Cancel_Button
        Me.ClientSize = New System.Drawing.Size(495, 186)
        Me.Controls.Add(Me.chkNoC)
        Me.Controls.Add(Me.tbk)
        Me.Controls.Add(Me.Label9)
        Me.Controls.Add(Me.cbCapacitance)
        Me.Controls.Add(Me.lbLab)
        Me.Controls.Add(Me.lblLab2)
        Me.Controls.Add(Me.Label6)
        Me.Controls.Add(Me.lblXL)
        Me.Controls.Add(Me.tbXL)
        Me.Controls.Add(Me.lblXc)
        Me.Controls.Add(Me.btnFres)
        Me.Controls.Add(Me.getC)
        Me.Controls.Add(Me.getL)
        Me.Controls.Add(Me.tbFres)
        Me.Controls.Add(Me.tbCvalue)
        Me.Controls.Add(Me.tbLvalue)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.lblLab1)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.TableLayoutPanel1)
        Me.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "dlg_Link"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Inductive Coupler"
        Me.TableLayoutPanel1.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents TableLayoutPanel1 As TableLayoutPanel
    Friend WithEvents Cancel_Button As Button
    Friend WithEvents Label1 As Label
    Friend WithEvents lblLab1 As Label
    Friend WithEvents Label4 As Label
    Friend WithEvents Label5 As Label
    Friend WithEvents tbLvalue As TextBox
    Friend WithEvents tbCvalue As TextBox
    Friend WithEvents tbFres As TextBox
    Friend WithEvents getL As Button
    Friend WithEvents getC As Button
    Friend WithEvents btnFres As Button
    Friend WithEvents lblXc As Label
    Friend WithEvents OK As Button
    Friend WithEvents tbXL As TextBox
    Friend WithEvents lblXL As Label
    Friend WithEvents Label6 As Label
    Friend WithEvents lblLab2 As Label
    Friend WithEvents lbLab As Label
    Friend WithEvents cbCapacitance As ComboBox
    Friend WithEvents tbk As TextBox
    Friend WithEvents Label9 As Label
    Friend WithEvents chkNoC As CheckBox
End Class
End Namespace
