' 試験の共通部品: 試験用データベース、プログラムの開始、メッセージボックスの記録と応答
Imports System.IO
Imports System.Reflection
Imports H0601MH.modH0601MT

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

Friend Module TestSupport

    ''' <summary>tests/run.sh loads db/schema.sql and stubs/db/sample.sql into this database.</summary>
    Friend Const C_TEST_DB As String = "H0601MH_TEST"
    Friend Const C_TEST_CONNECT As String = "User Id=MATE;Password=MATE;Data Source=127.0.0.1:33061/" & C_TEST_DB

    ''' <summary>The program's own start-up (fncStartMain, then fncInitDB) on the test database.</summary>
    Friend Sub StartProgram()
        If gobjCommDB.mcnnMate IsNot Nothing Then gobjCommDB.mcnnMate.Close()
        gobjCommDB = New clsCommDB.mclsCommDB
        Assert.True(fncStartMain())
        gobjCommDB.Xml初期設定.Xmlオラクル = C_TEST_CONNECT
        Assert.Equal("", fncInitDB())
    End Sub

    ''' <summary>Runs SQL on the program's connection (the test's own set-up and checks).</summary>
    Friend Function Exec(ByVal strSQL As String) As Integer
        Using cmd As New Oracle.DataAccess.Client.OracleCommand(strSQL, gobjCommDB.mcnnMate)
            Return cmd.ExecuteNonQuery()
        End Using
    End Function

    Friend Function Scalar(ByVal strSQL As String) As Object
        Using cmd As New Oracle.DataAccess.Client.OracleCommand(strSQL, gobjCommDB.mcnnMate)
            Return cmd.ExecuteScalar()
        End Using
    End Function

    ''' <summary>A private member of the program's form or module, as the program itself reaches it.</summary>
    Friend Function CallPrivate(ByVal obj As Object, ByVal strName As String, ParamArray args() As Object) As Object
        Dim t As Type = If(TypeOf obj Is Type, DirectCast(obj, Type), obj.GetType)
        Dim mi As MethodInfo = t.GetMethod(strName, BindingFlags.NonPublic Or BindingFlags.Public Or BindingFlags.Instance Or BindingFlags.Static)
        Return mi.Invoke(If(TypeOf obj Is Type, Nothing, obj), args)
    End Function

    Friend Function GetPrivate(ByVal obj As Object, ByVal strName As String) As Object
        Return obj.GetType.GetField(strName, BindingFlags.NonPublic Or BindingFlags.Public Or BindingFlags.Instance).GetValue(obj)
    End Function

    Friend Sub SetPrivate(ByVal obj As Object, ByVal strName As String, ByVal objValue As Object)
        obj.GetType.GetField(strName, BindingFlags.NonPublic Or BindingFlags.Public Or BindingFlags.Instance).SetValue(obj, objValue)
    End Sub
End Module

''' <summary>
''' Records the text of every message box the program shows while it is in use, and answers it
''' (with the queued answers, else its first button), so that no test waits for a user.
''' </summary>
Friend Class MessageCatcher
    Implements IDisposable

    Public ReadOnly Texts As New List(Of String)
    Public ReadOnly Answers As New Queue(Of DialogResult)
    Private WithEvents mtmr As New Timer With {.Interval = 50}

    Public Sub New(ParamArray answers() As DialogResult)
        For Each a As DialogResult In answers
            Me.Answers.Enqueue(a)
        Next
        mtmr.Start()
    End Sub

    Private Sub mtmr_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles mtmr.Tick
        For Each frm As Form In Application.OpenForms.Cast(Of Form).ToArray
            If frm.GetType.Name <> "MessageBoxForm" OrElse Not frm.Visible Then Continue For
            Texts.Add(CStr(GetPrivate(frm, "msgbox_text")))
            If Answers.Count > 0 Then
                frm.DialogResult = Answers.Dequeue()
            Else
                DirectCast(GetPrivate(frm, "buttons"), Button())(0).PerformClick()
            End If
        Next
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        mtmr.Stop()
        mtmr.Dispose()
    End Sub
End Class
