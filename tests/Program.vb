Imports System.Reflection
Imports System.Threading
Imports MySqlConnector

' The programs that the tests start share DRALAVO's connection and lists: one test at a time.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Starts SIMSample as its Main does, Application.Run(New Form1), on a thread of its own, runs test
''' steps on that thread and answers the modal windows they open: a message box is closed with
''' Reply and its text kept in Said; any other window is handed to OnDialog.
''' </summary>
Public Class Program
    Implements IDisposable

    Public Form As SIMSample.Form1
    Public ReadOnly Said As New List(Of String)
    Public ReadOnly Errors As New List(Of Exception)
    Public Reply As DialogResult = DialogResult.OK
    Public OnDialog As Action(Of Form)
    Public ReadOnly UI As Thread
    Private ReadOnly Answered As New List(Of Form)

    Public Sub New()
        Dim Shown As New ManualResetEvent(False)
        UI = New Thread(Sub()
                            Form = New SIMSample.Form1
                            AddHandler Form.Shown, Sub() Shown.Set()
                            Dim Watch As New Windows.Forms.Timer With {.Interval = 50, .Enabled = True}
                            AddHandler Watch.Tick, AddressOf Answer
                            AddHandler Application.ThreadException, Sub(S, E) Errors.Add(E.Exception)
                            Application.Run(Form)
                        End Sub)
        UI.IsBackground = True
        UI.Start()
        Shown.WaitOne()
    End Sub

    Private Sub Answer(ByVal sender As Object, ByVal e As EventArgs)
        For Each Frm As Form In Application.OpenForms.Cast(Of Form).ToList()
            If Not Frm.Modal OrElse Not Frm.Visible OrElse Frm.InvokeRequired OrElse Answered.Contains(Frm) Then Continue For
            Answered.Add(Frm)
            Dim Text As FieldInfo = Frm.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance)
            If Text Is Nothing Then
                ' Run after this tick, so that the timer answers the message boxes that OnDialog opens.
                Frm.BeginInvoke(Sub()
                                    Try
                                        OnDialog(Frm)
                                    Catch ex As Exception
                                        Errors.Add(ex)
                                        Frm.Close()
                                    End Try
                                End Sub)
            Else
                Said.Add(Text.GetValue(Frm))
                Frm.DialogResult = Reply
            End If
        Next
    End Sub

    ''' <summary>Runs Steps on the program's thread; a step that fails or hangs fails the test.</summary>
    Public Sub Run(ByVal Steps As Action)
        Dim Done As IAsyncResult = Form.BeginInvoke(Steps)
        Assert.True(Done.AsyncWaitHandle.WaitOne(20000), "The steps did not end.")
        Assert.Empty(Errors)
    End Sub

    ''' <summary>
    ''' Presses Key in the form's focused control as Mono's message loop hands a key on: the control and
    ''' its parents pre-process it, and what they leave goes to the control's window procedure.
    ''' </summary>
    Public Shared Sub Press(ByVal Frm As Form, ByVal Key As Keys)
        Dim Target As Control = If(Frm.ActiveControl, Frm)
        Dim M As Message = Message.Create(Target.Handle, &H100, New IntPtr(Key), IntPtr.Zero)
        If Target.PreProcessControlMessage(M) <> PreProcessControlState.MessageProcessed Then Send(Target, M.Msg, Key)
    End Sub

    ''' <summary>Types a character into a control and lets the key go.</summary>
    Public Shared Sub Type(ByVal Target As Control, ByVal Character As Char)
        Send(Target, &H102, AscW(Character))
        Send(Target, &H101, AscW(Char.ToUpper(Character)))
    End Sub

    Private Shared Sub Send(ByVal Target As Control, ByVal Msg As Integer, ByVal WParam As Integer)
        Dim M As Message = Message.Create(Target.Handle, Msg, New IntPtr(WParam), IntPtr.Zero)
        GetType(Control).GetMethod("WndProc", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(Target, {M})
    End Sub

    ''' <summary>Waits until the program has done what its steps left to do and no dialog is open.</summary>
    Public Sub Settle()
        Dim Busy As Boolean = True
        For Wait = 1 To 200
            ' Mono may run this check before what the steps posted: it waits for that first.
            Thread.Sleep(50)
            Run(Sub() Busy = Application.OpenForms.Cast(Of Form).Any(Function(Frm) Frm.Modal))
            If Not Busy Then Exit Sub
        Next
        Assert.False(Busy, "A dialog stayed open.")
    End Sub

    ''' <summary>Clicks a control, or double-clicks it with OnDoubleClick, as its mouse handling does.</summary>
    Public Shared Sub Click(ByVal Target As Control, Optional ByVal Handler As String = "OnClick")
        GetType(Control).GetMethod(Handler, BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(Target, {EventArgs.Empty})
    End Sub

    Public Function Box(ByVal Name As String) As Control
        Return Form.Controls(Name)
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        If Not Form.IsDisposed Then Form.BeginInvoke(New Action(AddressOf Form.Dispose))
        UI.Join(5000)
    End Sub
End Class

''' <summary>A test against a new SIMSample, with the cities Testville and Testburg and the country Testland.</summary>
Public MustInherit Class ProgramTest
    Implements IDisposable

    Protected ReadOnly VilleId, BurgId, CountryId As Integer
    Protected ReadOnly App As Program

    Protected Sub New()
        Db.Clean()
        VilleId = Db.AddEntry("City", "Testville")
        BurgId = Db.AddEntry("City", "Testburg")
        CountryId = Db.AddEntry("Country", "Testland")
        App = New Program
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        App.Dispose()
        Db.Clean()
    End Sub
End Class

''' <summary>The test's own view of the SIMDemo database, beside the code under test.</summary>
Public Module Db
    Public Function Scalar(ByVal Sql As String, ByVal ParamArray Values() As Object) As Object
        Using Con As New MySqlConnection("Server=dbserver.example;User Id=sa;Password=YOUR_PASSWORD;Database=SIMDemo")
            Con.Open()
            Dim Cmd As New MySqlCommand(Sql, Con)
            For Each V As Object In Values
                Cmd.Parameters.Add(New MySqlParameter With {.Value = V})
            Next
            Return Cmd.ExecuteScalar()
        End Using
    End Function

    ''' <summary>Adds an entry to a SIM list and gives its SimId.</summary>
    Public Function AddEntry(ByVal RefName As String, ByVal Name As String) As Integer
        Scalar("INSERT INTO SIM SELECT ifnull(max(SimId), 0) + 1, ?, (SELECT RefId FROM SIMRef WHERE RefName = ?), 1 FROM SIM", Name, RefName)
        Return Scalar("SELECT SimId FROM SIM WHERE SimName = ?", Name)
    End Function

    ''' <summary>Removes what the tests wrote: every name starting with Test.</summary>
    Public Sub Clean()
        Scalar("DELETE FROM SIM WHERE SimName LIKE 'Test%'")
        Scalar("DELETE FROM SIMDemo WHERE Name LIKE 'Test%'")
    End Sub
End Module
