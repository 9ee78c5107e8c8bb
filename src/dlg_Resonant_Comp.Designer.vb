Namespace WinDipoles
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class dlg_Resonant_Comp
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
        Me.OK_Button = New System.Windows.Forms.Button()
        Me.Cancel_Button = New System.Windows.Forms.Button()
        Me.lblXc = New System.Windows.Forms.Label()
        Me.lblXL = New System.Windows.Forms.Label()
        Me.btnFres = New System.Windows.Forms.Button()
        Me.getC = New System.Windows.Forms.Button()
        Me.getL = New System.Windows.Forms.Button()
        Me.tbFres = New System.Windows.Forms.TextBox()
        Me.tbLvalue = New System.Windows.Forms.TextBox()
        Me.tbCvalue = New System.Windows.Forms.TextBox()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.cmdCstandard = New System.Windows.Forms.Button()
        Me.TableLayoutPanel1.SuspendLayout()
        Me.SuspendLayout()
        '
        'TableLayoutPanel1
        '
        Me.TableLayoutPanel1.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TableLayoutPanel1.ColumnCount = 2
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel1.Controls.Add(Me.OK_Button, 0, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.Cancel_Button, 1, 0)
        Me.TableLayoutPanel1.Location = New System.Drawing.Point(323, 127)
        Me.TableLayoutPanel1.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
        Me.TableLayoutPanel1.RowCount = 1
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel1.Size = New System.Drawing.Size(170, 36)
        Me.TableLayoutPanel1.TabIndex = 0
        '
        'OK_Button
        '
        Me.OK_Button.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.OK_Button.Location = New System.Drawing.Point(3, 4)
        Me.OK_Button.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.OK_Button.Name = "OK_Button"
        Me.OK_Button.Size = New System.Drawing.Size(78, 28)
        Me.OK_Button.TabIndex = 0
        Me.OK_Button.Text = "Aceptar"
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
        Me.Cancel_Button.Text = "Cancelar"
        '
        'lblXc
        '
        Me.lblXc.AutoSize = True
        Me.lblXc.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblXc.Location = New System.Drawing.Point(290, 90)
        Me.lblXc.Name = "lblXc"
        Me.lblXc.Size = New System.Drawing.Size(19, 15)
        Me.lblXc.TabIndex = 31
        Me.lblXc.Text = "C:"
        '
        'lblXL
        '
        Me.lblXL.AutoSize = True
        Me.lblXL.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblXL.Location = New System.Drawing.Point(290, 54)
        Me.lblXL.Name = "lblXL"
        Me.lblXL.Size = New System.Drawing.Size(17, 15)
        Me.lblXL.TabIndex = 30
        Me.lblXL.Text = "L:"
        '
        'btnFres
        '
        Me.btnFres.Location = New System.Drawing.Point(6, 12)
        Me.btnFres.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.btnFres.Name = "btnFres"
        Me.btnFres.Size = New System.Drawing.Size(96, 28)
        Me.btnFres.TabIndex = 29
        Me.btnFres.Text = "Calc. Fres."
        Me.btnFres.UseVisualStyleBackColor = True
        '
        'getC
        '
        Me.getC.Location = New System.Drawing.Point(6, 85)
        Me.getC.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.getC.Name = "getC"
        Me.getC.Size = New System.Drawing.Size(96, 28)
        Me.getC.TabIndex = 28
        Me.getC.Text = "Calculate C"
        Me.getC.UseVisualStyleBackColor = True
        '
        'getL
        '
        Me.getL.Location = New System.Drawing.Point(6, 49)
        Me.getL.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.getL.Name = "getL"
        Me.getL.Size = New System.Drawing.Size(96, 28)
        Me.getL.TabIndex = 27
        Me.getL.Text = "Calculate L"
        Me.getL.UseVisualStyleBackColor = True
        '
        'tbFres
        '
        Me.tbFres.Location = New System.Drawing.Point(167, 15)
        Me.tbFres.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.tbFres.Name = "tbFres"
        Me.tbFres.Size = New System.Drawing.Size(102, 22)
        Me.tbFres.TabIndex = 26
        '
        'tbLvalue
        '
        Me.tbLvalue.Location = New System.Drawing.Point(167, 52)
        Me.tbLvalue.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.tbLvalue.Name = "tbLvalue"
        Me.tbLvalue.Size = New System.Drawing.Size(101, 22)
        Me.tbLvalue.TabIndex = 25
        '
        'tbCvalue
        '
        Me.tbCvalue.Location = New System.Drawing.Point(167, 88)
        Me.tbCvalue.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.tbCvalue.Name = "tbCvalue"
        Me.tbCvalue.Size = New System.Drawing.Size(101, 22)
        Me.tbCvalue.TabIndex = 24
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label5.Location = New System.Drawing.Point(112, 16)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(38, 15)
        Me.Label5.TabIndex = 23
        Me.Label5.Text = "Fres.:"
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label4.Location = New System.Drawing.Point(121, 90)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(19, 15)
        Me.Label4.TabIndex = 22
        Me.Label4.Text = "C:"
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label3.Location = New System.Drawing.Point(121, 54)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(17, 15)
        Me.Label3.TabIndex = 21
        Me.Label3.Text = "L:"
        '
        'cmdCstandard
        '
        Me.cmdCstandard.Location = New System.Drawing.Point(6, 127)
        Me.cmdCstandard.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.cmdCstandard.Name = "cmdCstandard"
        Me.cmdCstandard.Size = New System.Drawing.Size(262, 28)
        Me.cmdCstandard.TabIndex = 32
        Me.cmdCstandard.Text = "Aproximate to a C standard value"
        Me.cmdCstandard.UseVisualStyleBackColor = True
        '
        'dlg_Resonant_Comp
        '
        Me.AcceptButton = Me.OK_Button
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 16.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.Cancel_Button
        Me.ClientSize = New System.Drawing.Size(507, 177)
        Me.Controls.Add(Me.cmdCstandard)
        Me.Controls.Add(Me.lblXc)
        Me.Controls.Add(Me.lblXL)
        Me.Controls.Add(Me.btnFres)
        Me.Controls.Add(Me.getC)
        Me.Controls.Add(Me.getL)
        Me.Controls.Add(Me.tbFres)
        Me.Controls.Add(Me.tbLvalue)
        Me.Controls.Add(Me.tbCvalue)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.TableLayoutPanel1)
        Me.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "dlg_Resonant_Comp"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "dlg_Resonant_Comp"
        Me.TableLayoutPanel1.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents TableLayoutPanel1 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents OK_Button As System.Windows.Forms.Button
    Friend WithEvents Cancel_Button As System.Windows.Forms.Button
    Friend WithEvents lblXc As System.Windows.Forms.Label
    Friend WithEvents lblXL As System.Windows.Forms.Label
    Friend WithEvents btnFres As System.Windows.Forms.Button
    Friend WithEvents getC As System.Windows.Forms.Button
    Friend WithEvents getL As System.Windows.Forms.Button
    Friend WithEvents tbFres As System.Windows.Forms.TextBox
    Friend WithEvents tbLvalue As System.Windows.Forms.TextBox
    Friend WithEvents tbCvalue As System.Windows.Forms.TextBox
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents cmdCstandard As System.Windows.Forms.Button
End Class
End Namespace
