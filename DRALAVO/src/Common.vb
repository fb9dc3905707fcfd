Imports System.Data.OleDb

Public Module Common

#Region " Decl "

    ''' <summary>
    ''' Every routine shares this one connection, command and adapter. InitSIM must run first
    ''' because it opens the connection and binds OleCmd to it.
    ''' </summary>
    Public OleConnection As New OleDbConnection, _
            OleCmd As New OleDbCommand, _
            OleAdapter As New OleDbDataAdapter, _
            OleReader As OleDbDataReader

    'Variables for connections
    Public Provider, _
        DBServer, _
        DataBase, _
        UserName, _
        Password As String
    ''' <summary>
    ''' InitSIM builds this from the fields above. When Pooling is False it adds ";pooling=false" to
    ''' the end.
    ''' </summary>
    Friend ConStr As String
    Public Pooling As Boolean = True

    'Maximum unit no. for installing SIMs
    Public MaxSim, _
        MaxUpDownNo As Integer
    Public SearchAll As Boolean

    ''' <summary>
    ''' Holds a SIMStruct for each upper-cased RefName, so lookups must upper-case their key;
    ''' InitSIM rebuilds it.
    ''' </summary>
    Friend SIMHash As New System.Collections.Hashtable

#End Region

#Region " Public Subs " '----------------------------------------------------------------------

    Public Sub InitSIM()
        'Initialize connection string
        ConStr = "Provider=" & Provider & _
            ";User ID=" & UserName & _
            ";Password=" & Password & _
            ";Initial Catalog=" & DataBase & _
            ";Data Source=" & DBServer & IIf(Pooling, "", ";pooling=false")
        SIMHash.Clear()
        SIMHash = New System.Collections.Hashtable
        ' A second call reconnects: the connection string can only be changed on a closed connection.
        OleConnection.Close()
        OleConnection.ConnectionString = ConStr
        OleConnection.Open()
        OleCmd.Connection = OleConnection

        'Cache/initialize SIMRef hashtable
        Dim R As DataRow
        ' Each row must supply RefName, RefId and FrmId. Two names that differ only in case make
        ' Add throw, which leaves the table partly filled.
        For Each R In SIMAccess.GetFSIMRef.Rows
            SIMHash.Add(R("RefName").ToString.ToUpper, _
                        New SIMStruct(R("RefId"), R("FrmId")))
        Next
    End Sub

    Public Sub MaxSIMId(ByVal RefName As String)
        'Checking the max SIMId
        OleCmd.CommandText = "select isnull(Max(SimId),0) as SIMId From" & _
            " SIM,SIMRef Where SIM.RefId=SIMRef.RefId"
        ' isnull turns an empty match into 0, so ExecuteScalar returns a number and not DBNull;
        ' the value converts implicitly to Integer.
        MaxSim = OleCmd.ExecuteScalar
    End Sub

    Public Sub MaxUpDown(ByVal RefName As String)
        'Checking the max UpDown of this Form/Ref
        OleCmd.CommandText = "select isnull(Max(UpDown),0) as UpDown From" & _
            " SIM,SIMRef Where SIM.RefId=SIMRef.RefId and RefName = ?"
        ' OleCmd is shared, so parameters left by earlier calls are removed. The "?" placeholder
        ' is bound by position, so exactly one parameter must be present.
        OleCmd.Parameters.Clear()
        ' Nothing is sent as an empty string, which then matches no RefName and yields 0.
        OleCmd.Parameters.Add(New OleDbParameter("@RefName", IIf(RefName Is Nothing, "", RefName)))
        Try
            MaxUpDownNo = OleCmd.ExecuteScalar
        Finally
            ' The parameter is cleared even when the query fails, so it cannot leak into the next
            ' command that reuses OleCmd.
            OleCmd.Parameters.Clear()
        End Try
    End Sub

    'Retrieving data
    Public Function RetTable(ByVal Fields As String, _
                    ByVal Tables As String, _
                    ByVal TblName As String, _
                    Optional ByVal Conditions As String = "") As DataTable
        Try
            ' For example, Fields "A", Tables "T" and Conditions "B=1" give "select A from T Where
            ' B=1"; an empty Conditions adds no clause.
            If Not Conditions.Equals("") Then Conditions = " Where " & Conditions
            Dim DataTbl As New DataTable
            OleCmd.CommandText = "select " & Fields & _
                    " from " & Tables & Conditions
            OleAdapter.SelectCommand = OleCmd
            OleAdapter.Fill(DataTbl)
            ' TblName only labels the returned table and is not used in the query.
            DataTbl.TableName = TblName
            Return DataTbl

        Catch ex As Exception
            Throw (ex)
        End Try
    End Function

#End Region

#Region " Friend Classes "
    Friend Class SIMStruct
        Public RefId, FrmId As Integer
        Public Tbl As DataTable
        Public SearchDirAll As Boolean = True  'Default is true
        Public Sub New(ByVal RId As Integer, ByVal FId As Integer)
            RefId = RId
            FrmId = FId
            ' Both constructors copy the module's SearchAll at creation, so the True initializer
            ' is always overwritten. Later changes to SearchAll leave existing entries unchanged.
            SearchDirAll = SearchAll
        End Sub
        Public Sub New(ByVal RId As Integer, ByVal FId As Integer, ByVal Table As DataTable)
            RefId = RId
            FrmId = FId
            Me.Tbl = Table
            SearchDirAll = SearchAll
        End Sub
    End Class
#End Region

End Module
