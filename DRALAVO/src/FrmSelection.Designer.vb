Partial Class FrmSelection
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Friend WithEvents CmdAll As System.Windows.Forms.Button
    Friend WithEvents CmdStart As System.Windows.Forms.Button
    Public WithEvents DGValues As DRALAVOGrid
    Public WithEvents TxtValue As System.Windows.Forms.TextBox
    Public WithEvents CmdOk As System.Windows.Forms.Button
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Public WithEvents CmdRight As System.Windows.Forms.Button
    Public WithEvents CmdWrong As System.Windows.Forms.Button
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox

    'This procedure is required by the Windows Form Designer.
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.CmdAll = New System.Windows.Forms.Button()
        Me.CmdStart = New System.Windows.Forms.Button()
        Me.DGValues = New DRALAVOGrid()
        Me.TxtValue = New System.Windows.Forms.TextBox()
        Me.CmdOk = New System.Windows.Forms.Button()
        Me.CmdRight = New System.Windows.Forms.Button()
        Me.CmdWrong = New System.Windows.Forms.Button()
        '
        'Label1
        '
        Me.Label1.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.Location = New System.Drawing.Point(8, 8)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(311, 15)
        Me.Label1.TabIndex = 0
        '
        'GroupBox1
        '
        Me.GroupBox1.Location = New System.Drawing.Point(277, -1)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(4, 334)
        Me.GroupBox1.TabIndex = 24
        Me.GroupBox1.TabStop = False
        '
        'CmdAll
        '
        Me.CmdAll.BackColor = System.Drawing.SystemColors.Control
        Me.CmdAll.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.CmdAll.Image = Global.DRALAVO.My.Resources.Resources.picGlobal
        Me.CmdAll.Location = New System.Drawing.Point(285, 92)
        Me.CmdAll.Name = "CmdAll"
        Me.CmdAll.Size = New System.Drawing.Size(32, 24)
        Me.CmdAll.TabIndex = 23
        '
        'CmdStart
        '
        Me.CmdStart.BackColor = System.Drawing.SystemColors.Control
        Me.CmdStart.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.CmdStart.Image = Global.DRALAVO.My.Resources.Resources.YelGlob
        Me.CmdStart.Location = New System.Drawing.Point(285, 92)
        Me.CmdStart.Name = "CmdStart"
        Me.CmdStart.Size = New System.Drawing.Size(32, 24)
        Me.CmdStart.TabIndex = 22
        '
        'DGValues
        '
        Me.DGValues.BackColor = System.Drawing.Color.White
        Me.DGValues.DataMember = ""
        Me.DGValues.GridLineColor = System.Drawing.Color.Gray
        Me.DGValues.HeaderBackColor = System.Drawing.Color.Black
        Me.DGValues.HeaderForeColor = System.Drawing.SystemColors.ControlText
        Me.DGValues.Location = New System.Drawing.Point(5, 117)
        Me.DGValues.Name = "DGValues"
        Me.DGValues.Size = New System.Drawing.Size(262, 204)
        Me.DGValues.TabIndex = 6
        '
        'TxtValue
        '
        Me.TxtValue.BackColor = System.Drawing.SystemColors.ControlLight
        Me.TxtValue.ForeColor = System.Drawing.Color.Gray
        Me.TxtValue.Location = New System.Drawing.Point(7, 59)
        Me.TxtValue.Name = "TxtValue"
        Me.TxtValue.Size = New System.Drawing.Size(262, 20)
        Me.TxtValue.TabIndex = 4
        '
        'CmdOk
        '
        Me.CmdOk.BackColor = System.Drawing.SystemColors.Control
        Me.CmdOk.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.CmdOk.Image = Global.DRALAVO.My.Resources.Resources.picOK
        Me.CmdOk.Location = New System.Drawing.Point(285, 30)
        Me.CmdOk.Name = "CmdOk"
        Me.CmdOk.Size = New System.Drawing.Size(32, 24)
        Me.CmdOk.TabIndex = 2
        '
        'CmdRight
        '
        Me.CmdRight.BackColor = System.Drawing.SystemColors.Control
        Me.CmdRight.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.CmdRight.Image = Global.DRALAVO.My.Resources.Resources.picRight
        Me.CmdRight.Location = New System.Drawing.Point(285, 30)
        Me.CmdRight.Name = "CmdRight"
        Me.CmdRight.Size = New System.Drawing.Size(32, 24)
        Me.CmdRight.TabIndex = 25
        Me.CmdRight.Visible = False
        '
        'CmdWrong
        '
        Me.CmdWrong.BackColor = System.Drawing.SystemColors.Control
        Me.CmdWrong.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.CmdWrong.Image = Global.DRALAVO.My.Resources.Resources.picWrong
        Me.CmdWrong.Location = New System.Drawing.Point(285, 61)
        Me.CmdWrong.Name = "CmdWrong"
        Me.CmdWrong.Size = New System.Drawing.Size(32, 24)
        Me.CmdWrong.TabIndex = 26
        Me.CmdWrong.Visible = False
        '
        'FrmSelection
        '
        Me.ClientSize = New System.Drawing.Size(335, 330)
        Me.Controls.Add(Me.CmdWrong)
        Me.Controls.Add(Me.CmdRight)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.CmdAll)
        Me.Controls.Add(Me.CmdStart)
        Me.Controls.Add(Me.DGValues)
        Me.Controls.Add(Me.TxtValue)
        Me.Controls.Add(Me.CmdOk)
        Me.Controls.Add(Me.Label1)
        Me.KeyPreview = True
        Me.Name = "FrmSelection"
        Me.Text = "Selection"
        Me.ResumeLayout(False)

    End Sub

End Class
