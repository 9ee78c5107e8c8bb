Namespace WinDipoles
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class dlg_design_Butterworth
    Inherits System.Windows.Forms.Form

    'Form remplaza a Dispose para limpiar la lista de componentes.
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

    'Requerido por el Diseñador de Windows Forms
    Private components As System.ComponentModel.IContainer

    'NOTA: el Diseñador de Windows Forms necesita el siguiente procedimiento
    'Se puede modificar usando el Diseñador de Windows Forms.  
    'No lo modifique con el editor de código.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel()
        Me.OK_Button = New System.Windows.Forms.Button()
        Me.Cancel_Button = New System.Windows.Forms.Button()
        Me.GBox1 = New System.Windows.Forms.GroupBox()
        Me.rbSB = New System.Windows.Forms.RadioButton()
        Me.rbPB = New System.Windows.Forms.RadioButton()
        Me.rbHP = New System.Windows.Forms.RadioButton()
        Me.rbLP = New System.Windows.Forms.RadioButton()
        Me.lblFrAtt = New System.Windows.Forms.Label()
        Me.lblF1 = New System.Windows.Forms.Label()
        Me.lblF2 = New System.Windows.Forms.Label()
        Me.lbldB1 = New System.Windows.Forms.Label()
        Me.lbldB2 = New System.Windows.Forms.Label()
        Me.tbF1 = New System.Windows.Forms.TextBox()
        Me.tbdB1 = New System.Windows.Forms.TextBox()
        Me.tbdB2 = New System.Windows.Forms.TextBox()
        Me.tbF2 = New System.Windows.Forms.TextBox()
        Me.tbN = New System.Windows.Forms.TextBox()
        Me.lbln = New System.Windows.Forms.Label()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.chkShunt = New System.Windows.Forms.RadioButton()
        Me.chkSeries = New System.Windows.Forms.RadioButton()
        Me.TableLayoutPanel2 = New System.Windows.Forms.TableLayoutPanel()
        Me.btnApply = New System.Windows.Forms.Button()
        Me.Button1 = New System.Windows.Forms.Button()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.TableLayoutPanel1.SuspendLayout()
        Me.GBox1.SuspendLayout()
        Me.GroupBox1.SuspendLayout()
        Me.TableLayoutPanel2.SuspendLayout()
        Me.SuspendLayout()
        '
        'TableLayoutPanel1
        '
        Me.TableLayoutPanel1.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TableLayoutPanel1.ColumnCount = 2
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanel1.Controls.Add(Me.OK_Button, 0, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.Cancel_Button, 1, 0)
        Me.TableLayoutPanel1.Location = New System.Drawing.Point(306, 183)
        Me.TableLayoutPanel1.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
        Me.TableLayoutPanel1.RowCount = 1
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel1.Size = New System.Drawing.Size(175, 36)
        Me.TableLayoutPanel1.TabIndex = 0
        '
        'OK_Button
        '
        Me.OK_Button.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.OK_Button.Location = New System.Drawing.Point(9, 4)
        Me.OK_Button.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.OK_Button.Name = "OK_Button"
        Me.OK_Button.Size = New System.Drawing.Size(69, 28)
        Me.OK_Button.TabIndex = 0
        Me.OK_Button.Text = "Aceptar"
        '
        'Cancel_Button
        '
        Me.Cancel_Button.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.Cancel_Button.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Cancel_Button.Location = New System.Drawing.Point(96, 4)
        Me.Cancel_Button.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.Cancel_Button.Name = "Cancel_Button"
        Me.Cancel_Button.Size = New System.Drawing.Size(69, 28)
        Me.Cancel_Button.TabIndex = 1
        Me.Cancel_Button.Text = "Cancelar"
        '
        'GBox1
        '
        Me.GBox1.Controls.Add(Me.rbSB)
        Me.GBox1.Controls.Add(Me.rbPB)
        Me.GBox1.Controls.Add(Me.rbHP)
        Me.GBox1.Controls.Add(Me.rbLP)
        Me.GBox1.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.GBox1.Location = New System.Drawing.Point(7, 9)
        Me.GBox1.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.GBox1.Name = "GBox1"
        Me.GBox1.Padding = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.GBox1.Size = New System.Drawing.Size(181, 134)
        Me.GBox1.TabIndex = 1
        Me.GBox1.TabStop = False
        Me.GBox1.Text = "Please, choose one option:"
        '
        'rbSB
        '
        Me.rbSB.AutoSize = True
        Me.rbSB.Location = New System.Drawing.Point(35, 104)
        Me.rbSB.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.rbSB.Name = "rbSB"
        Me.rbSB.Size = New System.Drawing.Size(57, 19)
        Me.rbSB.TabIndex = 3
        Me.rbSB.Text = "Notch"
        Me.rbSB.UseVisualStyleBackColor = True
        '
        'rbPB
        '
        Me.rbPB.AutoSize = True
        Me.rbPB.Location = New System.Drawing.Point(35, 76)
        Me.rbPB.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.rbPB.Name = "rbPB"
        Me.rbPB.Size = New System.Drawing.Size(86, 19)
        Me.rbPB.TabIndex = 2
        Me.rbPB.Text = "Band Pass"
        Me.rbPB.UseVisualStyleBackColor = True
        '
        'rbHP
        '
        Me.rbHP.AutoSize = True
        Me.rbHP.Location = New System.Drawing.Point(35, 48)
        Me.rbHP.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.rbHP.Name = "rbHP"
        Me.rbHP.Size = New System.Drawing.Size(83, 19)
        Me.rbHP.TabIndex = 1
        Me.rbHP.Text = "High Pass"
        Me.rbHP.UseVisualStyleBackColor = True
        '
        'rbLP
        '
        Me.rbLP.AutoSize = True
        Me.rbLP.Checked = True
        Me.rbLP.Location = New System.Drawing.Point(35, 20)
        Me.rbLP.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.rbLP.Name = "rbLP"
        Me.rbLP.Size = New System.Drawing.Size(80, 19)
        Me.rbLP.TabIndex = 0
        Me.rbLP.TabStop = True
        Me.rbLP.Text = "Low Pass"
        Me.rbLP.UseVisualStyleBackColor = True
        '
        'lblFrAtt
        '
        Me.lblFrAtt.AutoSize = True
        Me.lblFrAtt.Location = New System.Drawing.Point(249, 39)
        Me.lblFrAtt.Name = "lblFrAtt"
        Me.lblFrAtt.Size = New System.Drawing.Size(150, 16)
        Me.lblFrAtt.TabIndex = 4
        Me.lblFrAtt.Text = "Frequency    Attenuation"
        '
        'lblF1
        '
        Me.lblF1.AutoSize = True
        Me.lblF1.Location = New System.Drawing.Point(197, 65)
        Me.lblF1.Name = "lblF1"
        Me.lblF1.Size = New System.Drawing.Size(55, 16)
        Me.lblF1.TabIndex = 6
        Me.lblF1.Text = "        F1"
        '
        'lblF2
        '
        Me.lblF2.AutoSize = True
        Me.lblF2.Location = New System.Drawing.Point(197, 91)
        Me.lblF2.Name = "lblF2"
        Me.lblF2.Size = New System.Drawing.Size(55, 16)
        Me.lblF2.TabIndex = 7
        Me.lblF2.Text = "        F2"
        '
        'lbldB1
        '
        Me.lbldB1.AutoSize = True
        Me.lbldB1.Location = New System.Drawing.Point(329, 65)
        Me.lbldB1.Name = "lbldB1"
        Me.lbldB1.Size = New System.Drawing.Size(24, 16)
        Me.lbldB1.TabIndex = 8
        Me.lbldB1.Text = "dB"
        '
        'lbldB2
        '
        Me.lbldB2.AutoSize = True
        Me.lbldB2.Location = New System.Drawing.Point(329, 91)
        Me.lbldB2.Name = "lbldB2"
        Me.lbldB2.Size = New System.Drawing.Size(24, 16)
        Me.lbldB2.TabIndex = 9
        Me.lbldB2.Text = "dB"
        '
        'tbF1
        '
        Me.tbF1.Location = New System.Drawing.Point(263, 62)
        Me.tbF1.Name = "tbF1"
        Me.tbF1.Size = New System.Drawing.Size(55, 22)
        Me.tbF1.TabIndex = 10
        Me.tbF1.Text = "10m"
        '
        'tbdB1
        '
        Me.tbdB1.Location = New System.Drawing.Point(372, 62)
        Me.tbdB1.Name = "tbdB1"
        Me.tbdB1.Size = New System.Drawing.Size(55, 22)
        Me.tbdB1.TabIndex = 11
        Me.tbdB1.Text = "3"
        '
        'tbdB2
        '
        Me.tbdB2.Location = New System.Drawing.Point(371, 88)
        Me.tbdB2.Name = "tbdB2"
        Me.tbdB2.Size = New System.Drawing.Size(55, 22)
        Me.tbdB2.TabIndex = 13
        Me.tbdB2.Text = "55"
        '
        'tbF2
        '
        Me.tbF2.Location = New System.Drawing.Point(262, 88)
        Me.tbF2.Name = "tbF2"
        Me.tbF2.Size = New System.Drawing.Size(55, 22)
        Me.tbF2.TabIndex = 12
        Me.tbF2.Text = "55m"
        '
        'tbN
        '
        Me.tbN.Location = New System.Drawing.Point(262, 116)
        Me.tbN.Name = "tbN"
        Me.tbN.Size = New System.Drawing.Size(55, 22)
        Me.tbN.TabIndex = 15
        '
        'lbln
        '
        Me.lbln.AutoSize = True
        Me.lbln.Location = New System.Drawing.Point(236, 119)
        Me.lbln.Name = "lbln"
        Me.lbln.Size = New System.Drawing.Size(15, 16)
        Me.lbln.TabIndex = 14
        Me.lbln.Text = "n"
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.chkShunt)
        Me.GroupBox1.Controls.Add(Me.chkSeries)
        Me.GroupBox1.Location = New System.Drawing.Point(7, 150)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(181, 72)
        Me.GroupBox1.TabIndex = 16
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "First element is:"
        '
        'chkShunt
        '
        Me.chkShunt.AutoSize = True
        Me.chkShunt.Checked = True
        Me.chkShunt.Location = New System.Drawing.Point(35, 44)
        Me.chkShunt.Name = "chkShunt"
        Me.chkShunt.Size = New System.Drawing.Size(60, 20)
        Me.chkShunt.TabIndex = 1
        Me.chkShunt.TabStop = True
        Me.chkShunt.Text = "Shunt"
        Me.chkShunt.UseVisualStyleBackColor = True
        '
        'chkSeries
        '
        Me.chkSeries.Location = New System.Drawing.Point(35, 21)
        Me.chkSeries.Name = "chkSeries"
        Me.chkSeries.Size = New System.Drawing.Size(63, 20)
        Me.chkSeries.TabIndex = 0
        Me.chkSeries.Text = "Series"
        Me.chkSeries.UseVisualStyleBackColor = True
        '
        'TableLayoutPanel2
        '
        Me.TableLayoutPanel2.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TableLayoutPanel2.ColumnCount = 3
        Me.TableLayoutPanel2.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 33.33333!))
        Me.TableLayoutPanel2.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 33.33333!))
        Me.TableLayoutPanel2.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 33.33333!))
        Me.TableLayoutPanel2.Controls.Add(Me.btnApply, 2, 0)
        Me.TableLayoutPanel2.Controls.Add(Me.Button1, 0, 0)
        Me.TableLayoutPanel2.Controls.Add(Me.btnCancel, 1, 0)
        Me.TableLayoutPanel2.Location = New System.Drawing.Point(240, 183)
        Me.TableLayoutPanel2.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.TableLayoutPanel2.Name = "TableLayoutPanel2"
        Me.TableLayoutPanel2.RowCount = 1
        Me.TableLayoutPanel2.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel2.Size = New System.Drawing.Size(241, 36)
        Me.TableLayoutPanel2.TabIndex = 0
        '
        'btnApply
        '
        Me.btnApply.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.btnApply.Location = New System.Drawing.Point(166, 4)
        Me.btnApply.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.btnApply.Name = "btnApply"
        Me.btnApply.Size = New System.Drawing.Size(69, 28)
        Me.btnApply.TabIndex = 2
        Me.btnApply.Text = "Apply"
        '
        'Button1
        '
        Me.Button1.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.Button1.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.Button1.Location = New System.Drawing.Point(5, 4)
        Me.Button1.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.Button1.Name = "Button1"
        Me.Button1.Size = New System.Drawing.Size(69, 28)
        Me.Button1.TabIndex = 0
        Me.Button1.Text = "Aceptar"
        '
        'btnCancel
        '
        Me.btnCancel.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.Location = New System.Drawing.Point(85, 4)
        Me.btnCancel.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(69, 28)
        Me.btnCancel.TabIndex = 1
        Me.btnCancel.Text = "Cancel"
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(249, 39)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(150, 16)
        Me.Label1.TabIndex = 4
        Me.Label1.Text = "Frequency    Attenuation"
        '
        'dlg_design_Butterworth
        '
        Me.AcceptButton = Me.OK_Button
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 16.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.Cancel_Button
        Me.ClientSize = New System.Drawing.Size(493, 232)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.tbN)
        Me.Controls.Add(Me.lbln)
        Me.Controls.Add(Me.tbdB2)
        Me.Controls.Add(Me.tbF2)
        Me.Controls.Add(Me.tbdB1)
        Me.Controls.Add(Me.tbF1)
        Me.Controls.Add(Me.lbldB2)
        Me.Controls.Add(Me.lbldB1)
        Me.Controls.Add(Me.lblF2)
        Me.Controls.Add(Me.lblF1)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.lblFrAtt)
        Me.Controls.Add(Me.GBox1)
        Me.Controls.Add(Me.TableLayoutPanel2)
        Me.Controls.Add(Me.TableLayoutPanel1)
        Me.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "dlg_design_Butterworth"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Butterworth Filter Design"
        Me.TableLayoutPanel1.ResumeLayout(False)
        Me.GBox1.ResumeLayout(False)
        Me.GBox1.PerformLayout()
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.TableLayoutPanel2.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents TableLayoutPanel1 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents OK_Button As System.Windows.Forms.Button
    Friend WithEvents Cancel_Button As System.Windows.Forms.Button
    Friend WithEvents GBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents rbSB As System.Windows.Forms.RadioButton
    Friend WithEvents rbPB As System.Windows.Forms.RadioButton
    Friend WithEvents rbHP As System.Windows.Forms.RadioButton
    Friend WithEvents rbLP As System.Windows.Forms.RadioButton
    Friend WithEvents lblFrAtt As System.Windows.Forms.Label
    Friend WithEvents lblF1 As System.Windows.Forms.Label
    Friend WithEvents lblF2 As System.Windows.Forms.Label
    Friend WithEvents lbldB1 As System.Windows.Forms.Label
    Friend WithEvents lbldB2 As System.Windows.Forms.Label
    Friend WithEvents tbF1 As System.Windows.Forms.TextBox
    Friend WithEvents tbdB1 As System.Windows.Forms.TextBox
    Friend WithEvents tbdB2 As System.Windows.Forms.TextBox
    Friend WithEvents tbF2 As System.Windows.Forms.TextBox
    Friend WithEvents tbN As System.Windows.Forms.TextBox
    Friend WithEvents lbln As System.Windows.Forms.Label
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents chkShunt As System.Windows.Forms.RadioButton
    Friend WithEvents chkSeries As System.Windows.Forms.RadioButton
    Friend WithEvents TableLayoutPanel2 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents Button1 As System.Windows.Forms.Button
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents btnApply As System.Windows.Forms.Button
End Class
End Namespace
