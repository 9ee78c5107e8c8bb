Namespace WinDipoles
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class dlg_design_FixedValues
    Inherits System.Windows.Forms.Form

    'Form reemplaza a Dispose para limpiar la lista de componentes.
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
        Me.btnApply = New System.Windows.Forms.Button()
        Me.OK_Button = New System.Windows.Forms.Button()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.GroupBox3 = New System.Windows.Forms.GroupBox()
        Me.chkShunt = New System.Windows.Forms.RadioButton()
        Me.chkSeries = New System.Windows.Forms.RadioButton()
        Me.tbN = New System.Windows.Forms.TextBox()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.tbdB2 = New System.Windows.Forms.TextBox()
        Me.tbF2 = New System.Windows.Forms.TextBox()
        Me.tbdB1 = New System.Windows.Forms.TextBox()
        Me.tbF1 = New System.Windows.Forms.TextBox()
        Me.lbldB2 = New System.Windows.Forms.Label()
        Me.lbldB1 = New System.Windows.Forms.Label()
        Me.lblF2 = New System.Windows.Forms.Label()
        Me.lblFrAtt = New System.Windows.Forms.Label()
        Me.GroupBox2 = New System.Windows.Forms.GroupBox()
        Me.rbSB = New System.Windows.Forms.RadioButton()
        Me.rbPB = New System.Windows.Forms.RadioButton()
        Me.rbHP = New System.Windows.Forms.RadioButton()
        Me.rbLP = New System.Windows.Forms.RadioButton()
        Me.tbRipple = New System.Windows.Forms.TextBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.tbRpb = New System.Windows.Forms.TextBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.lblF1 = New System.Windows.Forms.Label()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.tbFcut = New System.Windows.Forms.TextBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.tbCalc = New System.Windows.Forms.Button()
        Me.TableLayoutPanel1.SuspendLayout()
        Me.GroupBox3.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        Me.SuspendLayout()
        '
        'TableLayoutPanel1
        '
        Me.TableLayoutPanel1.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TableLayoutPanel1.ColumnCount = 3
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 33.33333!))
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 33.33333!))
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 33.33333!))
        Me.TableLayoutPanel1.Controls.Add(Me.btnApply, 2, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.OK_Button, 0, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.btnCancel, 1, 0)
        Me.TableLayoutPanel1.Location = New System.Drawing.Point(187, 198)
        Me.TableLayoutPanel1.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
        Me.TableLayoutPanel1.RowCount = 1
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel1.Size = New System.Drawing.Size(243, 36)
        Me.TableLayoutPanel1.TabIndex = 0
        '
        'btnApply
        '
        Me.btnApply.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.btnApply.Location = New System.Drawing.Point(165, 4)
        Me.btnApply.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.btnApply.Name = "btnApply"
        Me.btnApply.Size = New System.Drawing.Size(74, 28)
        Me.btnApply.TabIndex = 2
        Me.btnApply.Text = "Apply"
        '
        'OK_Button
        '
        Me.OK_Button.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.OK_Button.Location = New System.Drawing.Point(3, 4)
        Me.OK_Button.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.OK_Button.Name = "OK_Button"
        Me.OK_Button.Size = New System.Drawing.Size(74, 28)
        Me.OK_Button.TabIndex = 0
        Me.OK_Button.Text = "Aceptar"
        '
        'btnCancel
        '
        Me.btnCancel.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.Location = New System.Drawing.Point(84, 4)
        Me.btnCancel.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(74, 28)
        Me.btnCancel.TabIndex = 1
        Me.btnCancel.Text = "Cancelar"
        '
        'GroupBox3
        '
        Me.GroupBox3.Controls.Add(Me.chkShunt)
        Me.GroupBox3.Controls.Add(Me.chkSeries)
        Me.GroupBox3.Location = New System.Drawing.Point(13, 161)
        Me.GroupBox3.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.GroupBox3.Name = "GroupBox3"
        Me.GroupBox3.Padding = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.GroupBox3.Size = New System.Drawing.Size(153, 74)
        Me.GroupBox3.TabIndex = 29
        Me.GroupBox3.TabStop = False
        Me.GroupBox3.Text = "First element is:"
        '
        'chkShunt
        '
        Me.chkShunt.AutoSize = True
        Me.chkShunt.Checked = True
        Me.chkShunt.Location = New System.Drawing.Point(40, 43)
        Me.chkShunt.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.chkShunt.Name = "chkShunt"
        Me.chkShunt.Size = New System.Drawing.Size(60, 20)
        Me.chkShunt.TabIndex = 1
        Me.chkShunt.TabStop = True
        Me.chkShunt.Text = "Shunt"
        Me.chkShunt.UseVisualStyleBackColor = True
        '
        'chkSeries
        '
        Me.chkSeries.Location = New System.Drawing.Point(40, 18)
        Me.chkSeries.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.chkSeries.Name = "chkSeries"
        Me.chkSeries.Size = New System.Drawing.Size(73, 25)
        Me.chkSeries.TabIndex = 0
        Me.chkSeries.Text = "Series"
        Me.chkSeries.UseVisualStyleBackColor = True
        '
        'tbN
        '
        Me.tbN.Location = New System.Drawing.Point(255, 136)
        Me.tbN.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.tbN.Name = "tbN"
        Me.tbN.Size = New System.Drawing.Size(63, 22)
        Me.tbN.TabIndex = 28
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(216, 140)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(19, 16)
        Me.Label6.TabIndex = 27
        Me.Label6.Text = "n:"
        '
        'tbdB2
        '
        Me.tbdB2.Location = New System.Drawing.Point(368, 75)
        Me.tbdB2.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.tbdB2.Name = "tbdB2"
        Me.tbdB2.Size = New System.Drawing.Size(63, 22)
        Me.tbdB2.TabIndex = 26
        Me.tbdB2.Text = "15"
        '
        'tbF2
        '
        Me.tbF2.Location = New System.Drawing.Point(255, 75)
        Me.tbF2.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.tbF2.Name = "tbF2"
        Me.tbF2.Size = New System.Drawing.Size(63, 22)
        Me.tbF2.TabIndex = 25
        Me.tbF2.Text = "15m"
        '
        'tbdB1
        '
        Me.tbdB1.Location = New System.Drawing.Point(368, 49)
        Me.tbdB1.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.tbdB1.Name = "tbdB1"
        Me.tbdB1.Size = New System.Drawing.Size(63, 22)
        Me.tbdB1.TabIndex = 24
        Me.tbdB1.Text = "3"
        '
        'tbF1
        '
        Me.tbF1.Location = New System.Drawing.Point(255, 49)
        Me.tbF1.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.tbF1.Name = "tbF1"
        Me.tbF1.Size = New System.Drawing.Size(63, 22)
        Me.tbF1.TabIndex = 23
        Me.tbF1.Text = "10 m"
        '
        'lbldB2
        '
        Me.lbldB2.AutoSize = True
        Me.lbldB2.Location = New System.Drawing.Point(327, 78)
        Me.lbldB2.Name = "lbldB2"
        Me.lbldB2.Size = New System.Drawing.Size(28, 16)
        Me.lbldB2.TabIndex = 22
        Me.lbldB2.Text = "dB:"
        '
        'lbldB1
        '
        Me.lbldB1.AutoSize = True
        Me.lbldB1.Location = New System.Drawing.Point(328, 52)
        Me.lbldB1.Name = "lbldB1"
        Me.lbldB1.Size = New System.Drawing.Size(28, 16)
        Me.lbldB1.TabIndex = 21
        Me.lbldB1.Text = "dB:"
        '
        'lblF2
        '
        Me.lblF2.AutoSize = True
        Me.lblF2.Location = New System.Drawing.Point(172, 78)
        Me.lblF2.Name = "lblF2"
        Me.lblF2.Size = New System.Drawing.Size(65, 16)
        Me.lblF2.TabIndex = 20
        Me.lblF2.Text = "     Fstop:"
        '
        'lblFrAtt
        '
        Me.lblFrAtt.AutoSize = True
        Me.lblFrAtt.Location = New System.Drawing.Point(258, 20)
        Me.lblFrAtt.Name = "lblFrAtt"
        Me.lblFrAtt.Size = New System.Drawing.Size(162, 16)
        Me.lblFrAtt.TabIndex = 18
        Me.lblFrAtt.Text = "Frequency       Attenuation"
        '
        'GroupBox2
        '
        Me.GroupBox2.Controls.Add(Me.rbSB)
        Me.GroupBox2.Controls.Add(Me.rbPB)
        Me.GroupBox2.Controls.Add(Me.rbHP)
        Me.GroupBox2.Controls.Add(Me.rbLP)
        Me.GroupBox2.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.GroupBox2.Location = New System.Drawing.Point(9, 20)
        Me.GroupBox2.Margin = New System.Windows.Forms.Padding(3, 5, 3, 5)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Padding = New System.Windows.Forms.Padding(3, 5, 3, 5)
        Me.GroupBox2.Size = New System.Drawing.Size(157, 132)
        Me.GroupBox2.TabIndex = 17
        Me.GroupBox2.TabStop = False
        Me.GroupBox2.Text = "Filter type:"
        '
        'rbSB
        '
        Me.rbSB.AutoSize = True
        Me.rbSB.Location = New System.Drawing.Point(40, 104)
        Me.rbSB.Margin = New System.Windows.Forms.Padding(3, 5, 3, 5)
        Me.rbSB.Name = "rbSB"
        Me.rbSB.Size = New System.Drawing.Size(82, 19)
        Me.rbSB.TabIndex = 3
        Me.rbSB.Text = "Stop Band"
        Me.rbSB.UseVisualStyleBackColor = True
        '
        'rbPB
        '
        Me.rbPB.AutoSize = True
        Me.rbPB.Location = New System.Drawing.Point(40, 77)
        Me.rbPB.Margin = New System.Windows.Forms.Padding(3, 5, 3, 5)
        Me.rbPB.Name = "rbPB"
        Me.rbPB.Size = New System.Drawing.Size(86, 19)
        Me.rbPB.TabIndex = 2
        Me.rbPB.Text = "Pass Band"
        Me.rbPB.UseVisualStyleBackColor = True
        '
        'rbHP
        '
        Me.rbHP.AutoSize = True
        Me.rbHP.Location = New System.Drawing.Point(40, 51)
        Me.rbHP.Margin = New System.Windows.Forms.Padding(3, 5, 3, 5)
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
        Me.rbLP.Location = New System.Drawing.Point(40, 25)
        Me.rbLP.Margin = New System.Windows.Forms.Padding(3, 5, 3, 5)
        Me.rbLP.Name = "rbLP"
        Me.rbLP.Size = New System.Drawing.Size(80, 19)
        Me.rbLP.TabIndex = 0
        Me.rbLP.TabStop = True
        Me.rbLP.Text = "Low Pass"
        Me.rbLP.UseVisualStyleBackColor = True
        '
        'tbRipple
        '
        Me.tbRipple.Location = New System.Drawing.Point(363, 136)
        Me.tbRipple.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.tbRipple.Name = "tbRipple"
        Me.tbRipple.Size = New System.Drawing.Size(63, 22)
        Me.tbRipple.TabIndex = 31
        Me.tbRipple.Text = "1"
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(318, 140)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(48, 16)
        Me.Label1.TabIndex = 30
        Me.Label1.Text = "Ripple:"
        '
        'tbRpb
        '
        Me.tbRpb.Location = New System.Drawing.Point(363, 165)
        Me.tbRpb.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.tbRpb.Name = "tbRpb"
        Me.tbRpb.Size = New System.Drawing.Size(63, 22)
        Me.tbRpb.TabIndex = 33
        Me.tbRpb.Text = "1"
        Me.tbRpb.Visible = False
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(251, 169)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(110, 16)
        Me.Label2.TabIndex = 32
        Me.Label2.Text = "Passband Ripple:"
        Me.Label2.Visible = False
        '
        'lblF1
        '
        Me.lblF1.AutoSize = True
        Me.lblF1.Location = New System.Drawing.Point(179, 52)
        Me.lblF1.Name = "lblF1"
        Me.lblF1.Size = New System.Drawing.Size(47, 16)
        Me.lblF1.TabIndex = 19
        Me.lblF1.Text = "     F1:"
        '
        'Panel1
        '
        Me.Panel1.BackColor = System.Drawing.Color.Black
        Me.Panel1.Location = New System.Drawing.Point(214, 129)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(212, 1)
        Me.Panel1.TabIndex = 34
        '
        'tbFcut
        '
        Me.tbFcut.Location = New System.Drawing.Point(254, 101)
        Me.tbFcut.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.tbFcut.Name = "tbFcut"
        Me.tbFcut.ReadOnly = True
        Me.tbFcut.Size = New System.Drawing.Size(63, 22)
        Me.tbFcut.TabIndex = 36
        Me.tbFcut.Visible = False
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(178, 104)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(58, 16)
        Me.Label3.TabIndex = 35
        Me.Label3.Text = "     Fcut:"
        Me.Label3.Visible = False
        '
        'tbCalc
        '
        Me.tbCalc.Location = New System.Drawing.Point(214, 163)
        Me.tbCalc.Name = "tbCalc"
        Me.tbCalc.Size = New System.Drawing.Size(75, 29)
        Me.tbCalc.TabIndex = 37
        Me.tbCalc.Text = "Calculate"
        Me.tbCalc.UseVisualStyleBackColor = True
        Me.tbCalc.Visible = False
        '
        'dlg_design_FixedValues
        '
        Me.AcceptButton = Me.OK_Button
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 16.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.btnCancel
        Me.ClientSize = New System.Drawing.Size(442, 247)
        Me.Controls.Add(Me.tbCalc)
        Me.Controls.Add(Me.tbFcut)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.Panel1)
        Me.Controls.Add(Me.tbRpb)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.tbRipple)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.GroupBox3)
        Me.Controls.Add(Me.tbN)
        Me.Controls.Add(Me.Label6)
        Me.Controls.Add(Me.tbdB2)
        Me.Controls.Add(Me.tbF2)
        Me.Controls.Add(Me.tbdB1)
        Me.Controls.Add(Me.tbF1)
        Me.Controls.Add(Me.lbldB2)
        Me.Controls.Add(Me.lbldB1)
        Me.Controls.Add(Me.lblF2)
        Me.Controls.Add(Me.lblF1)
        Me.Controls.Add(Me.lblFrAtt)
        Me.Controls.Add(Me.GroupBox2)
        Me.Controls.Add(Me.TableLayoutPanel1)
        Me.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "dlg_design_FixedValues"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Fixed values -- any filter type"
        Me.TableLayoutPanel1.ResumeLayout(False)
        Me.GroupBox3.ResumeLayout(False)
        Me.GroupBox3.PerformLayout()
        Me.GroupBox2.ResumeLayout(False)
        Me.GroupBox2.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents TableLayoutPanel1 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents OK_Button As System.Windows.Forms.Button
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents GroupBox3 As System.Windows.Forms.GroupBox
    Friend WithEvents chkShunt As System.Windows.Forms.RadioButton
    Friend WithEvents chkSeries As System.Windows.Forms.RadioButton
    Friend WithEvents tbN As System.Windows.Forms.TextBox
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents tbdB2 As System.Windows.Forms.TextBox
    Friend WithEvents tbF2 As System.Windows.Forms.TextBox
    Friend WithEvents tbdB1 As System.Windows.Forms.TextBox
    Friend WithEvents tbF1 As System.Windows.Forms.TextBox
    Friend WithEvents lbldB2 As System.Windows.Forms.Label
    Friend WithEvents lbldB1 As System.Windows.Forms.Label
    Friend WithEvents lblF2 As System.Windows.Forms.Label
    Friend WithEvents lblFrAtt As System.Windows.Forms.Label
    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Friend WithEvents rbSB As System.Windows.Forms.RadioButton
    Friend WithEvents rbPB As System.Windows.Forms.RadioButton
    Friend WithEvents rbHP As System.Windows.Forms.RadioButton
    Friend WithEvents rbLP As System.Windows.Forms.RadioButton
    Friend WithEvents btnApply As System.Windows.Forms.Button
    Friend WithEvents tbRipple As System.Windows.Forms.TextBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents tbRpb As System.Windows.Forms.TextBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents lblF1 As System.Windows.Forms.Label
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents tbFcut As System.Windows.Forms.TextBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents tbCalc As System.Windows.Forms.Button
End Class
End Namespace
