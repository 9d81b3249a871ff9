' シリアル受信: プログラムの YMODEM 受信 (YRecv) を、代用ハンディー (stubs/handheld, sz --ymodem) から受ける
Imports System.IO
Imports H0601MH.modH0601MT

Public Class SerialReceiveTests

    Private ReadOnly mstrHandy As String = Application.StartupPath & "/Handy"

    ''' <summary>The stand-in handheld sends the files to the program's COM1 (tests/run.sh starts the cable).</summary>
    Private Function StartHandheld(ByVal strFile As String) As Process
        Dim strSend As String = Path.GetFullPath(Path.Combine(Application.StartupPath, "../../../../../stubs/handheld/send.sh"))
        Return Process.Start(New ProcessStartInfo("bash", "-c 'exec bash """ & strSend & """ 1 """ & Application.StartupPath & """ """ & strFile & """ 2>/dev/null'") With {.UseShellExecute = False})
    End Function

    Private Function MakeHtDat(ByVal intRows As Integer) As String
        Dim strFile As String = Path.Combine(Path.GetTempPath, "Ht.dat")
        File.WriteAllLines(strFile, Enumerable.Range(1, intRows).Select(Function(i) "100001001" & i.ToString("00000000") & "4901234567894000001261215093000"))
        Return strFile
    End Function

    Private Sub OpenPort()
        Set_Crctab16()
        gstrAPL_PATH = Application.StartupPath
        C_DIR_HANDY = "\Handy"
        gstrUserDir = ""
        Directory.CreateDirectory(mstrHandy)
        If File.Exists(mstrHandy & "/Ht.dat") Then File.Delete(mstrHandy & "/Ht.dat")
        Assert.Null(fncPortOpen("COM1", 9600))
    End Sub

    <Fact>
    Public Sub YRecv_ReceivesMultiBlockFileByteForByte()
        Dim strFile As String = MakeHtDat(100)
        Using prc As Process = StartHandheld(strFile)
            OpenPort()
            Try
                Assert.Equal(0, YRecv())
            Finally
                fncPortClose()
            End Try
            prc.WaitForExit(10000)
        End Using
        Assert.Equal(File.ReadAllBytes(strFile), File.ReadAllBytes(mstrHandy & "/Ht.dat"))
    End Sub

    <Fact>
    Public Sub YRecv_StopsWithStatusWhenSenderCancels()
        Dim strFile As String = MakeHtDat(20000)
        Using prc As Process = StartHandheld(strFile)
            OpenPort()
            ' the handheld stops mid-file and, once the program waits for the next block, cancels (CAN CAN)
            Dim thd As New Threading.Thread(Sub()
                                                Dim dtmEnd As Date = Now.AddSeconds(60)
                                                While Not (File.Exists(mstrHandy & "/Ht.dat") AndAlso New FileInfo(mstrHandy & "/Ht.dat").Length > 50000) AndAlso Now < dtmEnd
                                                    Threading.Thread.Sleep(100)
                                                End While
                                                Process.Start("kill", "-KILL " & prc.Id).WaitForExit()
                                                Threading.Thread.Sleep(gintLineTimeout + 1500)
                                                Process.Start("bash", "-c ""printf '\030\030' > '" & Application.StartupPath & "/COM1.handheld'""").WaitForExit()
                                            End Sub)
            thd.Start()
            Try
                Assert.Equal(2, YRecv())
            Finally
                fncPortClose()
            End Try
            thd.Join()
        End Using
    End Sub
End Class
