Partial Class Form1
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

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer. 
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.Label1 = New System.Windows.Forms.Label
        Me.Label2 = New System.Windows.Forms.Label
        Me.Label3 = New System.Windows.Forms.Label
        Me.Label4 = New System.Windows.Forms.Label
        Me.Label5 = New System.Windows.Forms.Label
        Me.TxtName = New System.Windows.Forms.TextBox
        Me.TxtAdd1 = New System.Windows.Forms.TextBox
        Me.TxtAdd2 = New System.Windows.Forms.TextBox
        Me.CmdAdd = New System.Windows.Forms.Button
        Me.CmdCls = New System.Windows.Forms.Button
        Me.CmdView = New System.Windows.Forms.Button
        Me.SIMCity = New DRALAVO.SIM
        Me.SIMCountry = New DRALAVO.SIM
        Me.DGView = New System.Windows.Forms.DataGrid
        CType(Me.DGView, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'Label1
        '
        Me.Label1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Label1.Location = New System.Drawing.Point(8, 8)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(320, 160)
        Me.Label1.TabIndex = 0
        '
        'Label2
        '
        Me.Label2.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.Location = New System.Drawing.Point(16, 16)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(40, 16)
        Me.Label2.TabIndex = 1
        Me.Label2.Text = "Name"
        '
        'Label3
        '
        Me.Label3.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label3.Location = New System.Drawing.Point(16, 40)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(48, 23)
        Me.Label3.TabIndex = 2
        Me.Label3.Text = "Address"
        '
        'Label4
        '
        Me.Label4.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label4.Location = New System.Drawing.Point(16, 88)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(40, 16)
        Me.Label4.TabIndex = 3
        Me.Label4.Text = "City"
        '
        'Label5
        '
        Me.Label5.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label5.Location = New System.Drawing.Point(16, 112)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(48, 18)
        Me.Label5.TabIndex = 4
        Me.Label5.Text = "Country"
        '
        'TxtName
        '
        Me.TxtName.Location = New System.Drawing.Point(72, 16)
        Me.TxtName.Name = "TxtName"
        Me.TxtName.Size = New System.Drawing.Size(248, 20)
        Me.TxtName.TabIndex = 1
        Me.TxtName.Text = ""
        '
        'TxtAdd1
        '
        Me.TxtAdd1.Location = New System.Drawing.Point(72, 40)
        Me.TxtAdd1.Name = "TxtAdd1"
        Me.TxtAdd1.Size = New System.Drawing.Size(248, 20)
        Me.TxtAdd1.TabIndex = 2
        Me.TxtAdd1.Text = ""
        '
        'TxtAdd2
        '
        Me.TxtAdd2.Location = New System.Drawing.Point(72, 63)
        Me.TxtAdd2.Name = "TxtAdd2"
        Me.TxtAdd2.Size = New System.Drawing.Size(248, 20)
        Me.TxtAdd2.TabIndex = 3
        Me.TxtAdd2.Text = ""
        '
        'CmdAdd
        '
        Me.CmdAdd.BackColor = System.Drawing.Color.FromArgb(CType(CType(26, Byte), Integer), CType(CType(45, Byte), Integer), CType(CType(13, Byte), Integer))
        Me.CmdAdd.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CmdAdd.ForeColor = System.Drawing.SystemColors.ControlLightLight
        Me.CmdAdd.Location = New System.Drawing.Point(153, 136)
        Me.CmdAdd.Name = "CmdAdd"
        Me.CmdAdd.Size = New System.Drawing.Size(56, 24)
        Me.CmdAdd.TabIndex = 6
        Me.CmdAdd.Text = "Add"
        '
        'CmdCls
        '
        Me.CmdCls.BackColor = System.Drawing.Color.FromArgb(CType(CType(26, Byte), Integer), CType(CType(45, Byte), Integer), CType(CType(13, Byte), Integer))
        Me.CmdCls.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CmdCls.ForeColor = System.Drawing.SystemColors.ControlLightLight
        Me.CmdCls.Location = New System.Drawing.Point(265, 136)
        Me.CmdCls.Name = "CmdCls"
        Me.CmdCls.Size = New System.Drawing.Size(56, 24)
        Me.CmdCls.TabIndex = 8
        Me.CmdCls.Text = "Close"
        '
        'CmdView
        '
        Me.CmdView.BackColor = System.Drawing.Color.FromArgb(CType(CType(26, Byte), Integer), CType(CType(45, Byte), Integer), CType(CType(13, Byte), Integer))
        Me.CmdView.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CmdView.ForeColor = System.Drawing.SystemColors.ControlLightLight
        Me.CmdView.Location = New System.Drawing.Point(209, 136)
        Me.CmdView.Name = "CmdView"
        Me.CmdView.Size = New System.Drawing.Size(56, 24)
        Me.CmdView.TabIndex = 7
        Me.CmdView.Text = "View"
        '
        'SIMCity
        '
        Me.SIMCity.Add = True
        Me.SIMCity.BtnColorScheme = System.Drawing.SystemColors.Control
        Me.SIMCity.ColorScheme = System.Drawing.SystemColors.Control
        Me.SIMCity.Delete = True
        Me.SIMCity.Edit = True
        Me.SIMCity.GridColorScheme = System.Drawing.SystemColors.Control
        Me.SIMCity.Location = New System.Drawing.Point(72, 88)
        Me.SIMCity.Name = "SIMCity"
        Me.SIMCity.RefName = Nothing
        Me.SIMCity.SelectedValue = 0
        Me.SIMCity.Size = New System.Drawing.Size(248, 24)
        Me.SIMCity.TabIndex = 15
        '
        'SIMCountry
        '
        Me.SIMCountry.Add = True
        Me.SIMCountry.BtnColorScheme = System.Drawing.SystemColors.Control
        Me.SIMCountry.ColorScheme = System.Drawing.SystemColors.Control
        Me.SIMCountry.Delete = True
        Me.SIMCountry.Edit = True
        Me.SIMCountry.GridColorScheme = System.Drawing.SystemColors.Control
        Me.SIMCountry.Location = New System.Drawing.Point(72, 112)
        Me.SIMCountry.Name = "SIMCountry"
        Me.SIMCountry.RefName = Nothing
        Me.SIMCountry.SelectedValue = 0
        Me.SIMCountry.Size = New System.Drawing.Size(248, 24)
        Me.SIMCountry.TabIndex = 16
        '
        'DGView
        '
        Me.DGView.CaptionVisible = False
        Me.DGView.DataMember = ""
        Me.DGView.HeaderForeColor = System.Drawing.SystemColors.ControlText
        Me.DGView.Location = New System.Drawing.Point(8, 8)
        Me.DGView.Name = "DGView"
        Me.DGView.Size = New System.Drawing.Size(320, 128)
        Me.DGView.TabIndex = 17
        '
        'Form1
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.BackColor = System.Drawing.Color.FromArgb(CType(CType(211, Byte), Integer), CType(CType(211, Byte), Integer), CType(CType(188, Byte), Integer))
        Me.ClientSize = New System.Drawing.Size(336, 173)
        Me.Controls.AddRange(New System.Windows.Forms.Control() {Me.DGView, Me.SIMCountry, Me.SIMCity, Me.CmdView, Me.CmdCls, Me.CmdAdd, Me.TxtAdd2, Me.TxtAdd1, Me.TxtName, Me.Label5, Me.Label4, Me.Label3, Me.Label2, Me.Label1})
        Me.Name = "Form1"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "DRALAVO Demo Using SIM"
        CType(Me.DGView, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents DGView As System.Windows.Forms.DataGrid
    Friend WithEvents SIMCountry As DRALAVO.SIM
    Friend WithEvents SIMCity As DRALAVO.SIM
    Friend WithEvents CmdView As System.Windows.Forms.Button
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents CmdCls As System.Windows.Forms.Button
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents TxtName As System.Windows.Forms.TextBox
    Friend WithEvents CmdAdd As System.Windows.Forms.Button
    Friend WithEvents TxtAdd1 As System.Windows.Forms.TextBox
    Friend WithEvents TxtAdd2 As System.Windows.Forms.TextBox

End Class
