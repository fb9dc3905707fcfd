' Saves a name, two address lines and the selected city and country as a database row, and shows
' the joined rows in a grid. On load the form opens one OleDb connection and gives the same server
' settings to DRALAVO.Common before the two SIM controls are set up. The add and view handlers
' then share one command object bound to that connection. The grid stays hidden until viewed, and
' add or Escape hides it again.
Imports System.ComponentModel
Imports System.Data.OleDb

Public Class Form1
    Inherits System.Windows.Forms.Form

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub

#Region " Common declarations and methods "

    ''' <summary>
    ''' Con and Cmd are created once and reused by every handler, so Cmd keeps its connection, text
    ''' and parameters from one click to the next.
    ''' </summary>
    Private ConStr As String
    Private Con As New System.Data.OleDb.OleDbConnection
    Private Cmd As New System.Data.OleDb.OleDbCommand
    Private OleDa As New System.Data.OleDb.OleDbDataAdapter
    Private Tbl As DataTable
    Private OleDS As New DataSet
    Private strSQL As String
#End Region

#Region "Form Code"

    Private Sub Form1_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        DGView.Visible = False

        ' Connect runs before the SIM controls get their RefName and colours, so DRALAVO.Common
        ' already holds the server settings at that point.
        Call Connect()

        SIMCity.RefName = "City"
        SIMCity.ColorScheme = System.Drawing.Color.FromArgb(211, 211, 188)
        SIMCity.BtnColorScheme = System.Drawing.Color.FromArgb(26, 45, 13)
        SIMCity.GridColorScheme = System.Drawing.Color.FromArgb(182, 72, 81)

        SIMCountry.RefName = "Country"
        SIMCountry.ColorScheme = System.Drawing.Color.FromArgb(211, 211, 188)
        SIMCountry.BtnColorScheme = System.Drawing.Color.FromArgb(26, 45, 13)
        SIMCountry.GridColorScheme = System.Drawing.Color.FromArgb(182, 72, 81)

    End Sub

    ' OleDB Connection procedure for other than Access databases
    Public Sub Connect()
        Try

            ConStr = "Provider=SQLOLEDB.1;User Id=sa;pwd=YOUR_PASSWORD;initial catalog=SIMDemo;data source=dbserver.example"
            ' Closing first lets Connect be called again, because the connection string cannot be
            ' changed while the connection is open; closing a connection that is already closed
            ' does nothing.
            Con.Close()
            Con.ConnectionString = ConStr
            Con.Open()
            Cmd.Connection = Con

        Catch e As Exception
            ' After an error is shown, execution still goes on to assign the DRALAVO.Common
            ' settings below.
            MsgBox(e.ToString)
        End Try

        ' Initialize Sim required fields
        ' Provider = SQLOLEDB.1,SQLOLEDB.1.DBIMPLOLE.1
        DRALAVO.Common.Provider = "SQLOLEDB.1"
        DRALAVO.Common.DBServer = "dbserver.example"
        DRALAVO.Common.DataBase = "SIMDemo"
        DRALAVO.Common.UserName = "sa"
        DRALAVO.Common.Password = "YOUR_PASSWORD"

        DRALAVO.Common.InitSIM() ' refresh Sim properties 
    End Sub

    Private Sub CmdAdd_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CmdAdd.Click
        DGView.Visible = False
        Try
            ' A row needs a non-blank name and both selections above zero; otherwise nothing is
            ' saved and no message appears. For example, a name of three spaces trims to "" and
            ' the click does nothing.
            If Trim(Me.TxtName.Text) <> "" And SIMCity.SelectedValue > 0 And SIMCountry.SelectedValue > 0 Then
                ' OleDb binds ? placeholders by position, so the names below are ignored and the
                ' order of the AddWithValue calls must match the table's column order.
                Cmd.CommandText = "INSERT SIMDemo VALUES (?,?,?,?,?)"
                Cmd.Parameters.Clear()
                ' The name is stored untrimmed, while both address lines are trimmed.
                Cmd.Parameters.AddWithValue("@Name", Me.TxtName.Text)
                Cmd.Parameters.AddWithValue("@Address1", Trim(Me.TxtAdd1.Text))
                Cmd.Parameters.AddWithValue("@Address2", Trim(Me.TxtAdd2.Text))
                Cmd.Parameters.AddWithValue("@CityId", Val(SIMCity.SelectedValue))
                Cmd.Parameters.AddWithValue("@CountryId", Val(SIMCountry.SelectedValue))
                Cmd.ExecuteNonQuery()
                MsgBox("Entry Saved", MsgBoxStyle.Information, Me.Text)
                ' The text boxes are cleared only after a successful insert; the city and country
                ' selections stay as they were.
                Call Clrscr()
            End If
        Catch ex As Exception
            MsgBox(ex.ToString)
        End Try
    End Sub

    Private Sub CmdView_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CmdView.Click

        DGView.Visible = True

        Try
            ' A new table each time means a repeated view replaces the grid's rows rather than
            ' appending to them.
            Tbl = New DataTable
            ' This removes any insert parameters left on the shared command, since this query has
            ' no placeholders.
            Cmd.Parameters.Clear()
            ' The inner join keeps only rows whose city and country ids both match a row in the
            ' views.
            Cmd.CommandText = "Select Name,Address1,Address2,City,Country From SimDemo,Vw_City,Vw_Country " & _
                                "Where SimDemo.CityId=Vw_City.CityId and SimDemo.CountryId=Vw_Country.CountryId"

            OleDa.SelectCommand = Cmd
            OleDa.Fill(Tbl)
            DGView.DataBindings.Clear()
            DGView.DataSource = Tbl
        Catch ex As Exception
            MsgBox(ex.ToString)
        End Try
    End Sub

    Private Sub DGView_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles DGView.KeyDown
        If DGView.Visible And e.KeyCode = Keys.Escape Then
            DGView.Visible = False
        End If
    End Sub

    Protected Overrides Function ProcessCmdKey(ByRef msg As Message, ByVal keyData As Keys) As Boolean
        ' Mono's DataGrid takes Escape for itself before its KeyDown is raised, so it is handed on here.
        If DGView.ContainsFocus Then DGView_KeyDown(DGView, New KeyEventArgs(keyData))
        ' Handing every key on to the base class keeps normal shortcut handling, Escape included.
        Return MyBase.ProcessCmdKey(msg, keyData)
    End Function

    Private Sub Clrscr()
        Me.TxtName.Text = ""
        Me.TxtAdd1.Text = ""
        Me.TxtAdd2.Text = ""
    End Sub

    Private Sub CmdCls_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CmdCls.Click
        Me.Dispose()
    End Sub

#End Region

End Class
