' Receives one or more files from a handheld terminal over gobjSerialPort, using an
' XMODEM/YMODEM-style protocol with CRC-16 checks. YRecv clears the port buffers and calls
' RcvStart. RcvStart repeatedly takes a header block through RcvFileInfoBlock, opens the named
' file with openit, and lets RcvMain pull numbered data blocks through getblock and append them to
' the file until EOT. A header whose name is empty ends the batch. The module fields hold the open
' file number, the declared and received sizes and the current block length, and are shared by
' these functions and by subDspStatus, which reports progress on frmH0601MT.
Option Explicit On

Module modRecv
#Region "変数定義"
    ''' <summary>
    ''' Public so that other code can read the current or last transfer's name, size, times and
    ''' result word.
    ''' </summary>
    Public gudtRcvInfo As RcvFileInfo   'ファイル受信情報

    Structure RcvFileInfo
        Dim intSize As Integer
        Public strFileName As String
        Public dtmStart As Date
        Public dtmEnd As Date
        Public strStatus As String
    End Structure
    ''' <summary>
    ''' Declared size from the header. It is 0 when the header gives no usable size, which turns off
    ''' trimming of the last block.
    ''' </summary>
    Private mintReceiveFileSize As Integer
    ''' <summary>
    ''' Bytes written so far for the current file, capped at mintReceiveFileSize when that size is
    ''' known.
    ''' </summary>
    Private mintReceivedSize As Integer
    Private mintFileNum As Integer      'Openファイル番号
    ''' <summary>
    ''' Set by getblock to 128 or 1024 from the block's start byte, then reduced by RcvMain for the
    ''' final partial block.
    ''' </summary>
    Private mintBlockLen As Integer

    ''' <summary>
    ''' Wait used for the first byte of each block; bytes inside a block use gintLineTimeout
    ''' instead.
    ''' </summary>
    Private mintRecvTimeout As Integer = 10000                  '受信タイムアウト時間

#End Region

#Region "受信関数"
    Private Function fncRecvFilePath(ByVal strFileName As String) As String
        ' GetFullPath resolves ".." segments before the check. A name such as "..\x.txt" that
        ' lands outside the receive folder, or one that resolves to the folder itself, yields an
        ' empty string, and openit refuses it.
        Dim strBase As String = System.IO.Path.GetFullPath(gstrAPL_PATH & gstrUserDir & C_DIR_HANDY & "\")
        Dim strFull As String = System.IO.Path.GetFullPath(strBase & strFileName)

        If strFull.Length > strBase.Length AndAlso strFull.StartsWith(strBase, StringComparison.OrdinalIgnoreCase) Then
            Return strFull
        End If
        Return ""
    End Function

    Private Function openit(ByRef bytFileInfo() As Byte) As Integer

        ' The header holds a NUL-terminated file name followed by the size as ASCII digits ending
        ' at a space. For the bytes "A.CSV", 0, "1234", " " it records the name A.CSV and the size
        ' 1234. Each byte becomes one character through ChrW, so bytes above 127 are not decoded
        ' as Shift_JIS.
        Dim FileNameByteCount As Integer
        Dim FileSzieByteCount As Integer
        Dim FileName As String
        Dim FileSzieStr As String
        Dim RetMsg As String
        Dim RetValue As Integer
        Dim strPath As String = ""

        FileName = ""
        FileSzieStr = ""
        mintReceivedSize = 0
        mintReceiveFileSize = 0

        ' Under On Error Resume Next a failing statement is skipped, and Err.Number keeps the most
        ' recent error. The value returned at the end is therefore nonzero if the size conversion
        ' or the open failed.
        On Error Resume Next

        For FileNameByteCount = 0 To 127
            If bytFileInfo(FileNameByteCount) = 0 Then Exit For
            FileName = FileName & ChrW(bytFileInfo(FileNameByteCount))
        Next

        For FileSzieByteCount = FileNameByteCount + 1 To 127
            If bytFileInfo(FileSzieByteCount) = Asc(" ") Then Exit For
            FileSzieStr = FileSzieStr & ChrW(bytFileInfo(FileSzieByteCount))
        Next

        ' This is an implicit string-to-Integer conversion. If the text is not a number, the
        ' assignment is skipped and the size stays 0.
        mintReceiveFileSize = FileSzieStr

        gudtRcvInfo.strFileName = FileName
        gudtRcvInfo.intSize = mintReceiveFileSize

        mintFileNum = FreeFile()

        strPath = fncRecvFilePath(FileName)
        ' A rejected path returns a nonzero code before FileOpen, which RcvStart treats as a file
        ' error.
        If strPath = "" Then
            On Error GoTo 0
            Return 75
        End If

        FileOpen(mintFileNum, strPath, _
                 OpenMode.Binary, OpenAccess.Write, OpenShare.Default, -1)

        ' Binary write access does not truncate an existing file, so seeking past its end appends:
        ' a file of 500 bytes receives new data from position 501.
        Seek(mintFileNum, LOF(mintFileNum) + 1)

        RetMsg = "FileName=" & FileName & "  FileSize=" & FileSzieStr & " RET=" & CStr(Err.Number)

        RetValue = Err.Number
        On Error GoTo 0

        Return RetValue

    End Function

    ''' <summary>
    ''' Always returns False, so RcvMain's EOT branch always acknowledges with ACK and reports OK.
    ''' </summary>
    Private Function closeit() As Boolean
        Dim intIdx(0) As Integer

        intIdx(0) = mintFileNum
        FileClose(intIdx)

        Return False
    End Function

    ''' <summary>
    ''' Reads one block into gbytBlockBuffer and returns its block number (0 to 255). It returns
    ''' WCEOT on end of transmission, -4 on two consecutive CAN bytes, RS_ERROR on a bad block
    ''' number or CRC, and any ReadLineX result below zero unchanged.
    ''' </summary>
    Private Function getblock(ByVal maxtime As Integer) As Short
        Dim i As Integer
        Dim b2 As Short
        Dim b1 As Short
        Dim b0 As Short
        Dim crc As UShort

        crc = 0
        ' The buffer is cleared first so that a call ending before any data is stored leaves zeros
        ' rather than the previous block's bytes.
        Array.Clear(gbytBlockBuffer, 0, gbytBlockBuffer.Length)
GetStart:
        b0 = ReadLineX(maxtime) '最初の１バイトを受信
GetCheck:
        'ＳＯＨ か ＳＴＸ を受信した場合
        'SOH:01
        'STX:02
        If b0 = SOH Then
            mintBlockLen = 128
            '128ｂｙｔｅ長の場合
            GoTo GetNext
        ElseIf b0 = STX Then
            mintBlockLen = 1024
            '1024ｂｙｔｅ長の場合
            GoTo GetNext
        ElseIf b0 = CAN Then
            '取消(CAN)の場合
            '連続で2回以上受信する
            b0 = ReadLineX(gintLineTimeout)
            ' If the byte after a single CAN is not a second CAN, it goes back to be classified
            ' like any other byte, so an isolated CAN does not cancel.
            If b0 = CAN Then
                Return -4
            End If
            GoTo GetCheck
        ElseIf b0 = EOT Then
            '受信終了(EOT)
            Return WCEOT
        ElseIf b0 = TIMEOUT Or b0 = USERABORT Then
            'タイムアウト・ETX受信の場合
            Return b0
        Else
            ' Any other byte is discarded as noise, and waiting restarts with the full maxtime.
            GoTo GetStart
        End If
GetNext:
        'ブロック番号の取得
        b1 = ReadLineX(gintLineTimeout)
        If b1 < 0 Then
            Return b1
        End If

        'ブロック番号反転の取得
        b2 = ReadLineX(gintLineTimeout)
        If b2 < 0 Then
            Return b2
        End If

        'ブロック番号が合ってない場合
        If b1 <> (b2 Xor &HFF) Then
            ' The second byte must be the one's complement of the first: block 1 arrives as 01 FE,
            ' and 01 equals FE Xor FF.
            Return RS_ERROR
        End If

        ' The CRC runs over the data and then over the two received CRC bytes; with CRC-CCITT this
        ' leaves 0 when the transmitted CRC matches, which the check below tests.
        For i = 0 To mintBlockLen - 1
            b0 = ReadLineX(gintLineTimeout) 'データ部の受信

            If b0 < 0 Then                  '受信が異常の場合
                Return b0
            End If
            gbytBlockBuffer(i) = b0
            crc = UpdCRC16(b0, crc)             'CRC-CCITTで計算する
        Next

        b0 = ReadLineX(gintLineTimeout)     'CRC上位を受信
        If b0 < 0 Then
            Return b0
        End If
        crc = UpdCRC16(b0, crc)

        b0 = ReadLineX(gintLineTimeout)     'CRC下位を受信
        If b0 < 0 Then
            Return b0
        End If
        crc = UpdCRC16(b0, crc)

        'CRCが合ってない場合

        If crc <> 0 Then
            Return RS_ERROR
        End If

        Return b1                           'ブロック番号を返す

    End Function

    ''' <summary>
    ''' Receives data blocks for the open file until EOT and writes each new block once. Block
    ''' numbers count modulo 256 starting from 1, and the header block 0 counts as already received,
    ''' so a repeat of it is only acknowledged.
    ''' </summary>
    Private Function RcvMain() As Short

        Dim retblk As Short
        Dim IncBlk As Short
        Dim retry As Integer
        Dim i As Integer
        Dim c As Short
        Dim maxtime As Integer

        IncBlk = 0 '       ブロック番号初期化
        retblk = 0
        c = WANTCRC '           文字をC（ASC?）にする
        retry = 0 '         リトレーカウント初期化
        maxtime = mintRecvTimeout
        mintReceivedSize = 0


        ' retry counts consecutive timeouts only. The loop gives up with ERETRYMAX after 11 in a
        ' row, and any block that passes its checks resets the count.
        Do While retry <= 10                              '規定回数のエラーまで

            ' 'C' is sent until the first data block arrives. After that it sends ACK after each
            ' good block, and NAK after a bad block or a timeout once data has come in.
            SendLine(c)
            retblk = getblock(maxtime)

            '----------------------------------------
            Select Case retblk

                Case WCEOT       '受信終了(EOT)
                    If (closeit()) Then
                        RcvMain = EFILEIO
                    Else
                        SendLine(ACK)
                        RcvMain = OK
                    End If
                    Exit Function
                ' VB Select does not fall through. A bad block leaves retry unchanged; only
                ' timeouts count toward the limit.
                Case RS_ERROR                                 'ブロック番号・CRCエラー
                    ' While mintReceivedSize is still 0, c is left unchanged instead of switching
                    ' to NAK.
                    If 0 < mintReceivedSize Then
                        c = NAK
                    End If
                Case TIMEOUT                                 'タイムアウト
                    retry = retry + 1
                    If 0 < mintReceivedSize Then
                        c = NAK
                    End If
                Case -4
                    RcvMain = EGOTCANCEL                                     '中断が押された
                    Exit Function
                Case USERABORT
                    RcvMain = EUSERABORT
                    Exit Function                         'ETX(Ctrl-C)が押された場合
                Case Else
                    retry = 0
                    c = ACK
                    '増分したブロック番号が一致する場合
                    If retblk = ((IncBlk + 1) And &HFF) Then
                        IncBlk = (IncBlk + 1 And &HFF) '一致すればブロック番号を増分する
                        mintReceivedSize += mintBlockLen
                        ' With a known size the last block's padding is cut off. With a size of
                        ' 1000 and a 1024-byte block, the total exceeds 1000 by 24, so only 1000
                        ' bytes are written, and any further block writes 0 bytes.
                        If 0 < mintReceiveFileSize AndAlso mintReceiveFileSize < mintReceivedSize Then
                            mintBlockLen = mintBlockLen - (mintReceivedSize - mintReceiveFileSize)
                            mintReceivedSize = mintReceiveFileSize
                        End If
                        ' Bytes are written one at a time at the current file position, which
                        ' openit placed at the end of the file.
                        For i = 0 To mintBlockLen - 1
                            FilePut(mintFileNum, gbytBlockBuffer(i))
                        Next i
                        subDspStatus()
                    ElseIf retblk <> IncBlk Then
                        '増分していなければブロック番号をチェックする

                        'ブロック番号が一致しない場合
                        Return EPROTOCOL                             'ブロック番号のエラー
                    Else
                        '前回と同じ場合
                    End If

            End Select


        Loop

        RcvMain = ERETRYMAX

        Exit Function


    End Function
    ''' <summary>
    ''' Waits for the header block numbered 0, inviting it with WANTCRC up to 10 times and showing
    ''' the attempt number in full-width digits. Only block 0 is accepted and acknowledged. An EOT
    ''' is acknowledged and one more byte is read and dropped. Timeouts, bad blocks and other block
    ''' numbers simply use up an attempt.
    ''' </summary>
    Private Function RcvFileInfoBlock() As Short

        Dim retry As Integer
        Dim c As Short
        c = WANTCRC '           文字をC（ASC?）にする

        For retry = 0 To 9                             '規定回数のエラーまで
            frmH0601MT.lblStatus.Text = String.Format("受信待機中・・・  {0,2} 回目／ {1}       ハンディーをセットして下さい", StrConv((retry + 1).ToString, VbStrConv.Wide), 10)
            SendLine(c)
            '----------------------------------------
            Select Case getblock(mintRecvTimeout)

                Case 0                                          '条件成立
                    SendLine(ACK)
                    RcvFileInfoBlock = OK
                    Exit Function

                Case WCEOT                                '受信終了(EOT)
                    SendLine(ACK)
                    Call ReadLineX(gintLineTimeout)

                Case -4
                    RcvFileInfoBlock = EGOTCANCEL                                     '中断が押された
                    Exit Function

                Case USERABORT
                    RcvFileInfoBlock = EUSERABORT                             'ETX(Ctrl-C)が押された場合
                    Exit Function
            End Select
        Next

        RcvFileInfoBlock = ERETRYMAX

        Exit Function


    End Function

    ''' <summary>
    ''' Loops once per file until a header with an empty name arrives, which shows as a zero first
    ''' byte in the buffer getblock filled. A nonzero result from the header wait, a failed open or
    ''' a non-OK result from RcvMain ends the batch with that code.
    ''' </summary>
    Private Function RcvStart() As Short

        Dim retval As Short

        Do

            retval = RcvFileInfoBlock()


            If retval Then
                RcvStart = retval
                Exit Function
            End If

            If gbytBlockBuffer(0) = 0 Then
                Exit Do
            End If

            ' The end time is reset to the default Date value for each new file.
            gudtRcvInfo.dtmEnd = Nothing
            gudtRcvInfo.dtmStart = Now

            ' openit returns 0 on success. Any other value aborts the batch as EFILEIO, and YRecv
            ' then closes the file number.
            If openit(gbytBlockBuffer) Then    'ファイルオープン失敗
                RcvStart = EFILEIO
                Exit Function
            End If

            subDspStatus()

            retval = RcvMain()
            If retval <> OK Then
                RcvStart = retval
                Exit Function
            End If

        Loop

        RcvStart = OK

    End Function

    Public Function YRecv() As Integer
        Dim retval As Short


        ' Clearing both port buffers first keeps stale bytes from being read as the start of the
        ' header.
        gobjSerialPort.DiscardInBuffer()
        gobjSerialPort.DiscardOutBuffer()


        retval = RcvStart()

        If retval = OK Then                      '正常終了
            gudtRcvInfo.dtmEnd = Now
            gudtRcvInfo.strStatus = "正常"
            frmH0601MT.ProgressBar1.Value = frmH0601MT.ProgressBar1.Maximum

        Else
            ' A cancel sent by the handheld (two CANs) only records 中断, while a user abort or any
            ' other error also calls Canit.
            If retval = EGOTCANCEL Then              '中断終了
                gudtRcvInfo.strStatus = "中断"
            Else
                If retval = EUSERABORT Then          'ETX(Ctrl-C)終了
                    gudtRcvInfo.strStatus = "中止"
                    Canit()
                Else                        '異常終了
                    gudtRcvInfo.strStatus = "異常"
                    Canit()
                End If
            End If
            ' RcvMain and RcvStart return on errors without closing the file, so it is closed
            ' here.
            If 0 < mintFileNum Then
                Dim intIdx(0) As Integer

                intIdx(0) = mintFileNum
                FileClose(intIdx)
            End If

        End If

        YRecv = retval
        Exit Function

    End Function

    '***************************************
    Sub subDspStatus()
        ' Called right after openit, while mintReceivedSize is 0, to set up the label and the
        ' progress range, and after each written block to show bytes received against the declared
        ' size.
        With frmH0601MT
            If mintReceivedSize = 0 Then
                '1ブロック目の時
                .lblStatus.Text = "受信中･･･  ファイル名：" & gudtRcvInfo.strFileName
                .ProgressBar1.Minimum = 0
                ' With no declared size the maximum becomes 1, and later updates skip setting
                ' Value because the received count then exceeds the size of 0.
                If mintReceiveFileSize = 0 Then
                    .ProgressBar1.Maximum = 1
                Else
                    .ProgressBar1.Maximum = mintReceiveFileSize
                    .ProgressBar1.Refresh()
                End If
            Else
                .lblStatus.Text = String.Format("受信中･･･  ファイル名：{0}  {1,8}/{2,8} byte", gudtRcvInfo.strFileName, mintReceivedSize, mintReceiveFileSize)

                ' Value is set only while it stays within the declared size, because ProgressBar
                ' throws when Value exceeds Maximum; RcvMain's capping keeps transfers of known
                ' size inside that range.
                If mintReceivedSize <= mintReceiveFileSize Then
                    .ProgressBar1.Value = mintReceivedSize
                    .ProgressBar1.Refresh()

                End If
            End If
        End With
    End Sub
#End Region

End Module
