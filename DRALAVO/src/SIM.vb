' SIMAccess reads and writes SIM rows for a named reference list over a shared OleDb command and
' connection. It keeps each list's rows as a DataTable in the SIMHash entry indexed by the
' upper-cased reference name. SIM is a TextBox bound to one list through RefName. It maps text to
' id and back through that cached table, and it opens a FrmSelection dialog whenever the user's
' typing changes the text. SaveFunction calls ReBind after each add, edit or delete so that later
' lookups see the change. Bind, run by the RefName setter, must fill the cache before GetValue,
' GetItem or GetSelectionSource read Tbl.
Imports System.Data.OleDb
Imports System.Drawing

Public Class SIMAccess
    ''' <summary>
    ''' Doubles each single quote so the value can sit inside a quoted SQL or DataTable filter
    ''' literal; for example O'Neil becomes O''Neil.
    ''' </summary>
    Private Shared Function SqlText(ByVal Value As String) As String
        Return Replace(Value, "'", "''")
    End Function

    Public Shared Function GetFSIMRef() As DataTable
        Return RetTable("*", "simRef", "SIMREF", "")
    End Function

    Public Shared Function GetFSIMSource(ByVal RefName As String, ByVal Cond As String) As DataTable
        ' Cond is used as a LIKE pattern, so only quotes are escaped and any wildcards in it pass
        ' through.
        Return RetTable("simName,simId", "SIM,SIMREF", "sim", "SIM.REFID=SIMREF.REFID and RefName='" & SqlText(RefName) & "' and simName Like '" & SqlText(Cond) & "'")
    End Function

    Public Shared Sub Bind(ByVal RefName As String)
        Try
            ' Loads only while the entry has no table, so repeated Bind calls reuse the cache; any
            ' exception from the lookup or load is shown as a message and swallowed.
            If SIMHash(RefName.ToUpper()).tbl Is Nothing Then
                ReBind(RefName)
            End If
        Catch ex As Exception
            MsgBox("Invalid Reference Name", MsgBoxStyle.Information, "TCTSIM")
        End Try
    End Sub

    Public Shared Sub ReBind(ByVal RefName As String)
        ' Always reloads and replaces the cached table, which is why SaveFunction calls this after
        ' writing.
        SIMHash(RefName.ToUpper()).tbl = RetTable("simName,simId", "SIM,SIMREF", "sim", "SIM.REFID=SIMREF.REFID and RefName='" & SqlText(RefName) & "'")
        ' Making the name column non-null and unique throws if the loaded rows already hold a null
        ' or repeated name.
        SIMHash(RefName.ToUpper()).tbl.Columns(0).AllowDBNull = False
        SIMHash(RefName.ToUpper()).tbl.Columns(0).Unique = True
    End Sub

    Public Shared Function GetValue(ByVal RefName As String, ByVal Item As String) As Integer
        Dim r() As DataRow
        Dim Ret As Integer
        Try
            ' A failed lookup returns 0, while a name that is not found returns -1, so the two
            ' cases give different results.
            r = SIMHash(RefName.ToUpper()).Tbl.Select("SimName='" & SqlText(Item) & "'")
        Catch ex As Exception
            Return 0
        End Try
        If r.Length > 0 Then
            ' Only the first match is read; the unique name column allows at most one.
            Ret = CInt(r(0)("SIMId"))
        Else
            Ret = -1
        End If
        r = Nothing
        Return Ret
    End Function

    Public Shared Function GetItem(ByVal RefName As String, ByVal Value As Integer) As String
        ' Unlike GetValue there is no Try here, so a failure in the cache lookup propagates to the
        ' caller.
        If RefName Is Nothing Then Return Nothing
        Dim Ret As String
        ' An id with no row gives Nothing, which makes a TextBox assignment empty.
        Dim r() As DataRow = SIMHash(RefName.ToUpper()).Tbl.Select("SimId=" & Value)
        If r.Length > 0 Then
            Ret = CStr(r(0)("SimName"))
        Else
            Ret = Nothing
        End If
        r = Nothing
        Return Ret
    End Function


    Public Shared Function GetSelectionSource(ByVal RefName As String) As SelectionDefinitions.SelectionDef
        Try
            Dim SelectionDef As New SelectionDefinitions.SelectionDef
            SelectionDef.DisplayMember = "SimName"
            SelectionDef.ValueMember = "SimId"
            ' The cached DataTable object itself is assigned, so renaming it to Sim renames the
            ' cached table as well.
            SelectionDef.DataTbl = SIMHash(RefName.ToUpper()).Tbl
            SelectionDef.DataTbl.TableName = "Sim"
            Return SelectionDef
        Catch ex As Exception
            ' After the message the function ends without a Return and so gives Nothing.
            MsgBox("Invalid Reference Name", MsgBoxStyle.Information, "TCTSIM")
        End Try
    End Function

    Public Shared Function SaveFunction(ByVal Mode As Saving.SaveType, ByVal _SimId As Integer, ByVal _SimName As String, ByVal _RefName As String, ByVal _UpDownNo As Integer) As Boolean
        Try
            ' The insert below uses MaxSim + 1 and MaxUpDownNo + 1 as the new id and up-down
            ' number; for example, a MaxSim of 41 gives id 42.
            MaxSIMId(_RefName)
            MaxUpDown(_RefName)
            If Mode = Saving.SaveType.Add Then
                OleCmd.CommandText = "Select count(*) from SIM where SimName='" & SqlText(_SimName) & "' and RefId=" & SIMHash(_RefName.ToUpper()).RefId & ""
                ' The duplicate check is scoped to this reference's RefId; a duplicate only shows
                ' a message, and the code still reaches ReBind and returns True.
                If CInt(OleCmd.ExecuteScalar()) > 0 Then
                    MsgBox("Already Exists..", MsgBoxStyle.Information, _RefName)
                Else
                    OleCmd.CommandText = "Insert SIM Values (" & MaxSim + 1 & ",'" & SqlText(_SimName) & "'," & SIMHash(_RefName.ToUpper()).RefId & "," & MaxUpDownNo + 1 & ")"
                    Try
                        ' Each write runs in its own transaction on the shared connection; a
                        ' failure is shown and rolled back inside this block, and the outer flow
                        ' continues to ReBind.
                        Dim OleTrn As OleDbTransaction = OleConnection.BeginTransaction
                        OleCmd.Transaction = OleTrn
                        OleCmd.ExecuteNonQuery()
                        OleCmd.Transaction.Commit()
                    Catch ex As Exception
                        MsgBox(ex.ToString)
                        OleCmd.Transaction.Rollback()
                    End Try
                End If
            ElseIf Mode = Saving.SaveType.Edit Then
                OleCmd.CommandText = "Select SimName from SIM where SimId =" & _SimId & " "
                ' The current name is read so that saving a row under its own name is not
                ' rejected; for example, row 7 named A saved as A counts 1 but matches
                ' CurrentName, so the update runs.
                Dim CurrentName As String = CStr(OleCmd.ExecuteScalar)
                OleCmd.CommandText = "Select count(*) from SIM where  SimName='" & SqlText(_SimName) & "' and  RefId=" & SIMHash(_RefName.ToUpper()).RefId & ""
                If CInt(OleCmd.ExecuteScalar()) > 0 And Not (CurrentName = _SimName) Then
                    MsgBox("Already Exists..", MsgBoxStyle.Information, _RefName)
                Else
                    OleCmd.CommandText = "Update SIM Set SimName = '" & SqlText(_SimName) & "' Where SIMId = " & _SimId
                    Try
                        Dim OleTrn As OleDbTransaction = OleConnection.BeginTransaction
                        OleCmd.Transaction = OleTrn
                        OleCmd.ExecuteNonQuery()
                        OleCmd.Transaction.Commit()
                    Catch ex As Exception
                        MsgBox(ex.ToString)
                        OleCmd.Transaction.Rollback()
                    End Try
                End If
            ElseIf Mode = Saving.SaveType.Delete Then
                ' Delete is matched by SIMId alone, without the RefId filter used for add and
                ' edit.
                OleCmd.CommandText = "Delete From SIM Where SIMId = " & _SimId
                Try
                    Dim OleTrn As OleDbTransaction = OleConnection.BeginTransaction
                    OleCmd.Transaction = OleTrn
                    OleCmd.ExecuteNonQuery()
                    OleCmd.Transaction.Commit()
                Catch ex As Exception
                    MsgBox(ex.ToString)
                    OleCmd.Transaction.Rollback()
                End Try

            End If
            ReBind(_RefName)
            Return True
        Catch ex As Exception
            ' Exceptions that escape the inner blocks are matched by their upper-cased message
            ' text; each matched case returns False, and any other exception is rethrown.
            If InStr(ex.Message.ToUpper, "COLUMN REFERENCE") > 0 Then
                MsgBox("Record Is In Link", MsgBoxStyle.Information, "Master")
            ElseIf InStr(ex.Message.ToUpper, "CAN'T DELETE") > 0 Then
                MsgBox("Can't Delete...It is PreDefined", MsgBoxStyle.Information, "Master")
            Else
                Throw ex
            End If
            Return False
        End Try
    End Function
End Class

''' <summary>
''' TextBox for choosing one item of a reference list; ItemChanged fires only after a confirmed
''' choice in the dialog.
''' </summary>
Public Class SIM
    Inherits System.Windows.Forms.TextBox
    Event ItemChanged(ByVal sender As Object, ByVal e As EventArgs)
    ''' <summary>
    ''' Passed unchanged to each selection dialog.
    ''' </summary>
    Public FilterIds As String = ""
    ''' <summary>
    ''' False while code sets Text, so TextChanged records the text instead of opening the dialog.
    ''' </summary>
    Private ShowGrid As Boolean = True
    Dim _ColorScheme As Color
    Property ColorScheme() As Color
        Get
            Return _ColorScheme
        End Get
        Set(ByVal Value As Color)
            _ColorScheme = Value
        End Set
    End Property

    Dim _BtnColorScheme As Color
    Property BtnColorScheme() As Color
        Get
            Return _BtnColorScheme
        End Get
        Set(ByVal Value As Color)
            _BtnColorScheme = Value
        End Set
    End Property

    Dim _GridColorScheme As Color
    Property GridColorScheme() As Color
        Get
            Return _GridColorScheme
        End Get
        Set(ByVal Value As Color)
            _GridColorScheme = Value
        End Set
    End Property

    ''' <summary>
    ''' Add, Edit and Delete are only stored here; nothing in this class reads them.
    ''' </summary>
    Dim _Add As Boolean = True
    Property Add() As Boolean
        Get
            Return _Add
        End Get
        Set(ByVal Value As Boolean)
            _Add = Value
        End Set
    End Property

    Dim _Edit As Boolean = True
    Property Edit() As Boolean
        Get
            Return _Edit
        End Get
        Set(ByVal Value As Boolean)
            _Edit = Value
        End Set
    End Property

    Dim _Delete As Boolean = True
    Property Delete() As Boolean
        Get
            Return _Delete
        End Get
        Set(ByVal Value As Boolean)
            _Delete = Value
        End Set
    End Property

    Dim _RefName As String
    Property RefName() As String
        Get
            Return _RefName
        End Get
        Set(ByVal Value As String)
            _RefName = Value
            ' Nothing skips binding; any other name loads its list once through Bind.
            If Not Value Is Nothing Then
                SIMAccess.Bind(Value)
            End If
        End Set
    End Property


    Public ReadOnly Property SelectedItem() As String
        Get
            Return Text
        End Get
    End Property

    Property SelectedValue() As Integer
        Get
            ' Gives -1 for text that is not in the list and 0 if the lookup throws.
            Return SIMAccess.GetValue(_RefName, Text)
        End Get
        Set(ByVal Value As Integer)
            ' The flag is off around the assignment, so the resulting TextChanged stores the new
            ' text as PreText.
            ShowGrid = False
            Text = SIMAccess.GetItem(_RefName, Value)
            ShowGrid = True
        End Set
    End Property

    Private Sub Col_Enter(ByVal sender As Object, ByVal e As System.EventArgs)

    End Sub

    Private PreText As String = ""
    Private Sub SIM_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.TextChanged
        ' Text set from code is what a dismissed selection goes back to; text typed by the user opens
        ' the selection for this list.
        If Not ShowGrid Then PreText = Text : Exit Sub
        ' Each user edit opens a new modal dialog seeded with the typed text and this control's
        ' colours.
        Dim Frm As New FrmSelection
        Frm.RefName = _RefName
        Frm.FilterIds = FilterIds
        Frm.Source = SIMAccess.GetSelectionSource(_RefName)
        Frm.DisplayValue = Text
        Frm.FormColorScheme(_ColorScheme)
        Frm.ButtonColorScheme(_BtnColorScheme)
        Frm.DGColorScheme(_GridColorScheme)
        If Frm.ShowDialog() = DialogResult.OK Then
            ' Writes the chosen item's name back through the SelectedValue setter, with the dialog
            ' suppressed, before raising ItemChanged.
            SelectedValue = Frm.SelectedValue
            RaiseEvent ItemChanged(Me, EventArgs.Empty)
        Else
            ' On cancel, the last code-set text is restored, again with the flag off so no second
            ' dialog opens.
            ShowGrid = False
            Text = PreText
            ShowGrid = True
        End If
        ' The dialog is disposed after either outcome.
        Frm.Dispose()
    End Sub

End Class
