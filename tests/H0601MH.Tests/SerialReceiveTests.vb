' シリアル受信: プログラムの YMODEM 受信 (YRecv) を、代用ハンディー (stubs/handheld, sz --ymodem) から受ける
Imports System.IO
Imports H0601MH.modH0601MT

Public Class SerialReceiveTests

    Private ReadOnly mstrHandy As String = Application.StartupPath & "/Handy"

    ''' <summary>The stand-in handheld sends the files to the program's COM1 (tests/run.sh starts the cable).</summary>
    Private Function StartHandheld(ByVal strFile As String) As Process
        Dim strSend As String = Path.GetFullPath(Path.Combine(Application.StartupPath, "../../../../../stubs/handheld/send.sh"))
        ' exec makes bash replace itself with the sender, so the returned Process is the sender
        ' itself and the cancel test can kill it by its Id; the sender's stderr is discarded.
        Return Process.Start(New ProcessStartInfo("bash", "-c 'exec bash """ & strSend & """ 1 """ & Application.StartupPath & """ """ & strFile & """ 2>/dev/null'") With {.UseShellExecute = False})
    End Function

    Private Function MakeHtDat(ByVal intRows As Integer) As String
        Dim strFile As String = Path.Combine(Path.GetTempPath, "Ht.dat")
        ' Each row is 48 characters with its own eight-digit counter, so 100 rows give at least
        ' 4,900 bytes (more than one block) and no two rows are alike.
        File.WriteAllLines(strFile, Enumerable.Range(1, intRows).Select(Function(i) "100001001" & i.ToString("00000000") & "4901234567894000001261215093000"))
        Return strFile
    End Function

    ''' <summary>
    ''' Every test here uses the same set-up: the receive writes under gstrAPL_PATH plus C_DIR_HANDY
    ''' with no user folder, which is the mstrHandy folder the assertions read.
    ''' </summary>
    Private Sub OpenPort()
        Set_Crctab16()
        gstrAPL_PATH = Application.StartupPath
        C_DIR_HANDY = "\Handy"
        gstrUserDir = ""
        Directory.CreateDirectory(mstrHandy)
        ' A leftover Ht.dat is deleted so neither the byte comparison nor the cancel test's size
        ' wait can pass on an old file.
        If File.Exists(mstrHandy & "/Ht.dat") Then File.Delete(mstrHandy & "/Ht.dat")
        ' fncPortOpen returns Nothing when the port opened.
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
                ' The port is closed even when the receive throws, so the next test can open COM1
                ' again.
                fncPortClose()
            End Try
            prc.WaitForExit(10000)
        End Using
        Assert.Equal(File.ReadAllBytes(strFile), File.ReadAllBytes(mstrHandy & "/Ht.dat"))
    End Sub

    <Fact>
    Public Sub YRecv_StopsWithStatusWhenSenderCancels()
        ' 20,000 rows make at least 980,000 bytes, so the transfer is still running when the file
        ' passes 50,000 bytes.
        Dim strFile As String = MakeHtDat(20000)
        Using prc As Process = StartHandheld(strFile)
            OpenPort()
            ' the handheld stops mid-file and, once the program waits for the next block, cancels (CAN CAN)
            Dim thd As New Threading.Thread(Sub()
                                                ' The 60-second limit lets the thread go on to the
                                                ' kill even if the file never grows.
                                                Dim dtmEnd As Date = Now.AddSeconds(60)
                                                While Not (File.Exists(mstrHandy & "/Ht.dat") AndAlso New FileInfo(mstrHandy & "/Ht.dat").Length > 50000) AndAlso Now < dtmEnd
                                                    Threading.Thread.Sleep(100)
                                                End While
                                                Process.Start("kill", "-KILL " & prc.Id).WaitForExit()
                                                ' Waiting one line timeout plus 1.5 seconds lets the
                                                ' receiver give up on the current block and wait for
                                                ' the next before the CAN bytes arrive.
                                                Threading.Thread.Sleep(gintLineTimeout + 1500)
                                                ' Octal 030 is CAN; the two bytes go into the
                                                ' handheld end of the cable, and the receive must
                                                ' then return 2.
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

    <Fact>
    Public Sub YRecv_NaksABadBlockAfterAGoodOneAndTakesItAgain()
        ' 手作りの送信側: ブロック 2 を CRC を壊して送り、NAK (21) なら送り直す
        Dim bytData() As Byte = Enumerable.Range(0, 256).Select(Function(i) CByte(97 + i Mod 26)).ToArray
        Dim lstReply As New List(Of Integer)
        OpenPort()
        ' Drops any bytes left on the handheld end from earlier, so the first byte read is a fresh
        ' reply.
        Process.Start("bash", "-c ""timeout 0.3 cat '" & Application.StartupPath & "/COM1.handheld' >/dev/null""").WaitForExit()
        Dim thd As New Threading.Thread(
            Sub()
                ' A one-byte buffer plus Flush sends each block at once and lets each reply be
                ' read as it arrives.
                Using fs As New FileStream(Application.StartupPath & "/COM1.handheld", FileMode.Open, FileAccess.ReadWrite, FileShare.ReadWrite, 1)
                    Dim Send = Sub(intNo As Integer, bytBody() As Byte, blnBad As Boolean)
                                   Dim ushCrc As UShort = 0
                                   ' The two zero bytes complete the table CRC; if the receiver
                                   ' computed differently, the good blocks would be NAKed too.
                                   For Each b As Byte In bytBody.Concat(New Byte() {0, 0})
                                       ushCrc = UpdCRC16(b, ushCrc)
                                   Next
                                   ' Flipping the lowest bit leaves the block well-formed but with
                                   ' a wrong CRC.
                                   If blnBad Then ushCrc = ushCrc Xor 1US
                                   ' SOH, block number, 255 minus the number (block 2 gives 2 and
                                   ' 253), 128 data bytes, CRC high byte first.
                                   Dim bytBlock() As Byte = New Byte() {1, CByte(intNo), CByte(255 - intNo)}.Concat(bytBody).Concat(New Byte() {CByte(ushCrc >> 8), CByte(ushCrc And 255)}).ToArray
                                   fs.Write(bytBlock, 0, bytBlock.Length)
                                   fs.Flush()
                                   lstReply.Add(fs.ReadByte())
                               End Sub
                    ' Skips bytes until the receiver's 'C' asks for CRC mode.
                    While fs.ReadByte() <> &H43
                    End While
                    Dim bytInfo(127) As Byte
                    ' The name, a NUL and the size 256, zero-filled to 128 bytes, so the receiver
                    ' keeps exactly 256 bytes.
                    Text.Encoding.ASCII.GetBytes("Ht.dat" & vbNullChar & "256 ").CopyTo(bytInfo, 0)
                    Send(0, bytInfo, False)
                    ' Takes the second 'C' sent after block 0 is ACKed; it is not recorded.
                    fs.ReadByte()
                    Send(1, bytData.Take(128).ToArray, False)
                    Send(2, bytData.Skip(128).ToArray, True)
                    If lstReply.Last = 21 Then Send(2, bytData.Skip(128).ToArray, False)
                    ' EOT ends the file; after its reply, the next 'C' is consumed and an all-zero
                    ' block 0 ends the batch.
                    fs.WriteByte(4)
                    fs.Flush()
                    lstReply.Add(fs.ReadByte())
                    fs.ReadByte()
                    Send(0, New Byte(127) {}, False)
                End Using
            End Sub) With {.IsBackground = True}
        thd.Start()
        Try
            Assert.Equal(0, YRecv())
        Finally
            fncPortClose()
        End Try
        ' The background thread may block on a read if the receive stops early, so the join waits
        ' at most 5 seconds.
        thd.Join(5000)
        ' Header ACK, block 1 ACK, bad block 2 NAK, resent block 2 ACK, EOT ACK, end-of-batch ACK.
        Assert.Equal({6, 6, 21, 6, 6, 6}, lstReply)
        Assert.Equal(bytData, File.ReadAllBytes(mstrHandy & "/Ht.dat"))
    End Sub
End Class
