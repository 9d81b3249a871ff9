' Drives one shared serial port for a byte-level transfer protocol. fncPortOpen must run first: it
' creates gobjSerialPort and clears gblnFlgCancel. SendLine and Canit write single control bytes,
' and ReadLineX polls for one byte at a time until data arrives, the cancel flag is set or a
' deadline passes. Set_Crctab16 fills the lookup table that UpdCRC16 reads, so it must run before
' any checksum is computed. The negative constants are results from ReadLineX, while the
' E-prefixed codes line up with positions in gstrErrMsg.
Option Strict On

Imports System.IO.Ports


Module modSerial

    ''' <summary>
    ''' These are ASCII control codes, held as Short so they can be passed straight to SendLine and
    ''' compared with the value ReadLineX returns.
    ''' </summary>
    Public Const SOH As Short = &H1
    Public Const STX As Short = &H2
    Public Const EOT As Short = &H4
    Public Const ACK As Short = &H6
    Public Const NAK As Short = &H15
    Public Const CAN As Short = &H18
    Public Const CPMEOF As Short = &H1A
    Public Const WANTCRC As Short = &H43

    ''' <summary>
    ''' The negative values cannot collide with a received byte: ReadLineX returns bytes as 0 to
    ''' 255, so a caller can tell data from a failure by sign.
    ''' </summary>
    Public Const OK As Short = 0              '戻り値：正常終了
    Public Const RS_ERROR As Short = -1       '戻り値：ERROR
    Public Const TIMEOUT As Short = -2        '戻り値：TimeOut
    Public Const RCDO As Short = -3           '戻り値：キャリア信号のOFFを検出
    Public Const GCOUNT As Short = -4         '戻り値：
    Public Const USERABORT As Short = -5      '戻り値：操作者の中止指示を検出
    Public Const RETRYMAX As Short = -8       '戻り値：Ｒｅｔｒｙｏｖｅｒ
    Public Const WCEOT As Short = -10         '戻り値：
    ''' <summary>
    ''' Codes 1 to 7 match indexes 1 to 7 of gstrErrMsg, and index 0 holds the normal-completion
    ''' message.
    ''' </summary>
    Public Const EUSERABORT As Short = 1        '戻り値：操作者の中止指示を検出
    Public Const EGOTCANCEL As Short = 2        '相手先の中止指示を検出
    Public Const ECARRIERLOST As Short = 3        'キャリア信号のOFFを検出
    Public Const ETIMEOUT As Short = 4        'ＴｉｍｅＯｕｔ
    Public Const ERETRYMAX As Short = 5        'Ｒｅｔｒｙｏｖｅｒ
    Public Const EFILEIO As Short = 6        'ファイルオープンに失敗
    Public Const EPROTOCOL As Short = 7        '転送ブロック番号に異常発生

    Public gobjSerialPort As SerialPort
    ''' <summary>
    ''' The declared bound 2048 gives 2049 elements, indexes 0 to 2048.
    ''' </summary>
    Public gbytBlockBuffer(2048) As Byte  'ブロック用バッファ
    ''' <summary>
    ''' Declared with bound 256, the array has 257 slots. Set_Crctab16 fills only 0 to 255, which is
    ''' the whole range UpdCRC16 can index.
    ''' </summary>
    Public gushCrcTab16(256) As UShort 'CRCテーブル
    Public gblnFlgCancel As Boolean '中止操作が行われた
    Public gintLineTimeout As Integer = 5000
    Public gstrErrMsg() As String = { _
        "転送を正常終了しました", _
        "中止操作により、転送を中断終了しました", _
        "通信先よりの中止操作により、転送を中断終了しました", _
        "キャリア信号のOFFを検出し、転送を中断終了しました", _
        "タイムアウトにより、転送を中断終了しました", _
        "リトライオーバーにより、転送を中断終了しました", _
        "ファイルのオープン失敗により、転送を中断終了しました", _
        "転送ブロック番号異常により、転送を中断終了しました" _
       }
    ''' <summary>
    ''' This is applied as the port's WriteTimeout in fncPortOpen. A write that blocks longer
    ''' throws, and SendLine catches and logs it.
    ''' </summary>
    Private intTimeOutSend As Integer = 3000   '送信タイムアウト


    Public Const C_FileName_COMMLOG As String = "HTcomm.Log"


    Public Function fncPortOpen(ByVal strPort As String, ByVal intBaudRate As Integer) As String

        ' The result stays Nothing on success. A non-Nothing return is the exception message from
        ' opening or configuring the port.
        Dim strErrMsg As String = Nothing
        ' The flag is cleared here so a cancel left over from an earlier transfer does not stop
        ' the next ReadLineX at once.
        gblnFlgCancel = False
        Try

            ' If opening throws, the assignment never happens and gobjSerialPort keeps whatever
            ' object it held before.
            gobjSerialPort = My.Computer.Ports.OpenSerialPort(strPort _
                                                              , intBaudRate _
                                                              , Parity.None _
                                                              , 8 _
                                                              , StopBits.One)

            With gobjSerialPort
                .DtrEnable = True  'デスクトップに向けて、送信要求を行う
                .Handshake = Handshake.RequestToSend  'ＲｔＳが必要なので
                .WriteTimeout = intTimeOutSend
            End With

        Catch ex As Exception
            strErrMsg = ex.Message
        End Try
        fncPortOpen = strErrMsg

    End Function

    Public Function fncPortClose() As Integer

        ' The port is closed only when open, so a second call finds it closed and does nothing.
        ' The result is 0 in every case.
        If gobjSerialPort.IsOpen Then
            gobjSerialPort.Close()
        End If

        Return 0

    End Function

    Public Sub Canit()

        ' Two CAN bytes are sent back to back, and each waits the 20 ms pause inside SendLine
        ' first.
        SendLine(CAN)
        SendLine(CAN)

    End Sub

    Public Function ReadLineX(ByVal intTimeOut As Integer) As Short

        Dim GetBin As Integer
        Dim GetTime As DateTime

        ' The deadline is fixed once on entry, so time spent in DoEvents counts against it. For
        ' example, 5000 with no incoming data returns TIMEOUT about five seconds later.
        GetTime = Now.AddMilliseconds(intTimeOut)

        Do
            GetBin = gobjSerialPort.BytesToRead
            ' Available data is checked before the cancel flag and the deadline, so a byte already
            ' waiting is returned even if cancel was just pressed.
            If GetBin > 0 Then
                ' ReadByte yields 0 to 255, which CShort keeps as a non-negative Short distinct
                ' from the negative result codes.
                ReadLineX = CShort(gobjSerialPort.ReadByte())
                Exit Do
            End If

            If gblnFlgCancel Then
                ReadLineX = USERABORT
                Exit Do
            End If

            If Now >= GetTime Then
                ReadLineX = TIMEOUT
                Exit Do
            End If

            ' DoEvents lets the UI process messages during the wait, which is how a cancel handler
            ' can set gblnFlgCancel while this loop runs.
            Application.DoEvents()
        Loop

    End Function

    Public Function SendLine(ByVal shtCode As Short) As Short

        ' CByte throws OverflowException for values outside 0 to 255. This conversion sits outside
        ' the Try, so such a value reaches the caller.
        Dim bytBuff As Byte = CByte(shtCode)
        Dim bytB(1) As Byte

        bytB(0) = bytBuff
        ' Every byte is preceded by a fixed 20 ms pause, so n calls take at least n times 20 ms.
        System.Threading.Thread.Sleep(20)
        Try
            ' Only the first element of the two-element array is sent. A write failure, such as
            ' the WriteTimeout set in fncPortOpen, is logged and not rethrown.
            gobjSerialPort.Write(bytB, 0, 1)
        Catch ex As Exception
            subPutLog("SendLine:" & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' This fills the 256-entry table read by UpdCRC16. It must be called once before any checksum,
    ''' or every lookup returns 0.
    ''' </summary>
    Public Sub Set_Crctab16()

        gushCrcTab16(0) = 0
        gushCrcTab16(1) = &H1021
        gushCrcTab16(2) = &H2042
        gushCrcTab16(3) = &H3063
        gushCrcTab16(4) = &H4084
        gushCrcTab16(5) = &H50A5
        gushCrcTab16(6) = &H60C6
        gushCrcTab16(7) = &H70E7
        gushCrcTab16(8) = &H8108
        gushCrcTab16(9) = &H9129
        gushCrcTab16(10) = &HA14A
        gushCrcTab16(11) = &HB16B
        gushCrcTab16(12) = &HC18C
        gushCrcTab16(13) = &HD1AD
        gushCrcTab16(14) = &HE1CE
        gushCrcTab16(15) = &HF1EF
        gushCrcTab16(16) = &H1231
        gushCrcTab16(17) = &H210
        gushCrcTab16(18) = &H3273
        gushCrcTab16(19) = &H2252
        gushCrcTab16(20) = &H52B5
        gushCrcTab16(21) = &H4294
        gushCrcTab16(22) = &H72F7
        gushCrcTab16(23) = &H62D6
        gushCrcTab16(24) = &H9339
        gushCrcTab16(25) = &H8318
        gushCrcTab16(26) = &HB37B
        gushCrcTab16(27) = &HA35A
        gushCrcTab16(28) = &HD3BD
        gushCrcTab16(29) = &HC39C
        gushCrcTab16(30) = &HF3FF
        gushCrcTab16(31) = &HE3DE
        gushCrcTab16(32) = &H2462
        gushCrcTab16(33) = &H3443
        gushCrcTab16(34) = &H420
        gushCrcTab16(35) = &H1401
        gushCrcTab16(36) = &H64E6
        gushCrcTab16(37) = &H74C7
        gushCrcTab16(38) = &H44A4
        gushCrcTab16(39) = &H5485
        gushCrcTab16(40) = &HA56A
        gushCrcTab16(41) = &HB54B
        gushCrcTab16(42) = &H8528
        gushCrcTab16(43) = &H9509
        gushCrcTab16(44) = &HE5EE
        gushCrcTab16(45) = &HF5CF
        gushCrcTab16(46) = &HC5AC
        gushCrcTab16(47) = &HD58D
        gushCrcTab16(48) = &H3653
        gushCrcTab16(49) = &H2672
        gushCrcTab16(50) = &H1611
        gushCrcTab16(51) = &H630
        gushCrcTab16(52) = &H76D7
        gushCrcTab16(53) = &H66F6
        gushCrcTab16(54) = &H5695
        gushCrcTab16(55) = &H46B4
        gushCrcTab16(56) = &HB75B
        gushCrcTab16(57) = &HA77A
        gushCrcTab16(58) = &H9719
        gushCrcTab16(59) = &H8738
        gushCrcTab16(60) = &HF7DF
        gushCrcTab16(61) = &HE7FE
        gushCrcTab16(62) = &HD79D
        gushCrcTab16(63) = &HC7BC
        gushCrcTab16(64) = &H48C4
        gushCrcTab16(65) = &H58E5
        gushCrcTab16(66) = &H6886
        gushCrcTab16(67) = &H78A7
        gushCrcTab16(68) = &H840
        gushCrcTab16(69) = &H1861
        gushCrcTab16(70) = &H2802
        gushCrcTab16(71) = &H3823
        gushCrcTab16(72) = &HC9CC
        gushCrcTab16(73) = &HD9ED
        gushCrcTab16(74) = &HE98E
        gushCrcTab16(75) = &HF9AF
        gushCrcTab16(76) = &H8948
        gushCrcTab16(77) = &H9969
        gushCrcTab16(78) = &HA90A
        gushCrcTab16(79) = &HB92B
        gushCrcTab16(80) = &H5AF5
        gushCrcTab16(81) = &H4AD4
        gushCrcTab16(82) = &H7AB7
        gushCrcTab16(83) = &H6A96
        gushCrcTab16(84) = &H1A71
        gushCrcTab16(85) = &HA50
        gushCrcTab16(86) = &H3A33
        gushCrcTab16(87) = &H2A12
        gushCrcTab16(88) = &HDBFD
        gushCrcTab16(89) = &HCBDC
        gushCrcTab16(90) = &HFBBF
        gushCrcTab16(91) = &HEB9E
        gushCrcTab16(92) = &H9B79
        gushCrcTab16(93) = &H8B58
        gushCrcTab16(94) = &HBB3B
        gushCrcTab16(95) = &HAB1A
        gushCrcTab16(96) = &H6CA6
        gushCrcTab16(97) = &H7C87
        gushCrcTab16(98) = &H4CE4
        gushCrcTab16(99) = &H5CC5
        gushCrcTab16(100) = &H2C22
        gushCrcTab16(101) = &H3C03
        gushCrcTab16(102) = &HC60
        gushCrcTab16(103) = &H1C41
        gushCrcTab16(104) = &HEDAE
        gushCrcTab16(105) = &HFD8F
        gushCrcTab16(106) = &HCDEC
        gushCrcTab16(107) = &HDDCD
        gushCrcTab16(108) = &HAD2A
        gushCrcTab16(109) = &HBD0B
        gushCrcTab16(110) = &H8D68
        gushCrcTab16(111) = &H9D49
        gushCrcTab16(112) = &H7E97
        gushCrcTab16(113) = &H6EB6
        gushCrcTab16(114) = &H5ED5
        gushCrcTab16(115) = &H4EF4
        gushCrcTab16(116) = &H3E13
        gushCrcTab16(117) = &H2E32
        gushCrcTab16(118) = &H1E51
        gushCrcTab16(119) = &HE70
        gushCrcTab16(120) = &HFF9F
        gushCrcTab16(121) = &HEFBE
        gushCrcTab16(122) = &HDFDD
        gushCrcTab16(123) = &HCFFC
        gushCrcTab16(124) = &HBF1B
        gushCrcTab16(125) = &HAF3A
        gushCrcTab16(126) = &H9F59
        gushCrcTab16(127) = &H8F78
        gushCrcTab16(128) = &H9188
        gushCrcTab16(129) = &H81A9
        gushCrcTab16(130) = &HB1CA
        gushCrcTab16(131) = &HA1EB
        gushCrcTab16(132) = &HD10C
        gushCrcTab16(133) = &HC12D
        gushCrcTab16(134) = &HF14E
        gushCrcTab16(135) = &HE16F
        gushCrcTab16(136) = &H1080
        gushCrcTab16(137) = &HA1
        gushCrcTab16(138) = &H30C2
        gushCrcTab16(139) = &H20E3
        gushCrcTab16(140) = &H5004
        gushCrcTab16(141) = &H4025
        gushCrcTab16(142) = &H7046
        gushCrcTab16(143) = &H6067
        gushCrcTab16(144) = &H83B9
        gushCrcTab16(145) = &H9398
        gushCrcTab16(146) = &HA3FB
        gushCrcTab16(147) = &HB3DA
        gushCrcTab16(148) = &HC33D
        gushCrcTab16(149) = &HD31C
        gushCrcTab16(150) = &HE37F
        gushCrcTab16(151) = &HF35E
        gushCrcTab16(152) = &H2B1
        gushCrcTab16(153) = &H1290
        gushCrcTab16(154) = &H22F3
        gushCrcTab16(155) = &H32D2
        gushCrcTab16(156) = &H4235
        gushCrcTab16(157) = &H5214
        gushCrcTab16(158) = &H6277
        gushCrcTab16(159) = &H7256
        gushCrcTab16(160) = &HB5EA
        gushCrcTab16(161) = &HA5CB
        gushCrcTab16(162) = &H95A8
        gushCrcTab16(163) = &H8589
        gushCrcTab16(164) = &HF56E
        gushCrcTab16(165) = &HE54F
        gushCrcTab16(166) = &HD52C
        gushCrcTab16(167) = &HC50D
        gushCrcTab16(168) = &H34E2
        gushCrcTab16(169) = &H24C3
        gushCrcTab16(170) = &H14A0
        gushCrcTab16(171) = &H481
        gushCrcTab16(172) = &H7466
        gushCrcTab16(173) = &H6447
        gushCrcTab16(174) = &H5424
        gushCrcTab16(175) = &H4405
        gushCrcTab16(176) = &HA7DB
        gushCrcTab16(177) = &HB7FA
        gushCrcTab16(178) = &H8799
        gushCrcTab16(179) = &H97B8
        gushCrcTab16(180) = &HE75F
        gushCrcTab16(181) = &HF77E
        gushCrcTab16(182) = &HC71D
        gushCrcTab16(183) = &HD73C
        gushCrcTab16(184) = &H26D3
        gushCrcTab16(185) = &H36F2
        gushCrcTab16(186) = &H691
        gushCrcTab16(187) = &H16B0
        gushCrcTab16(188) = &H6657
        gushCrcTab16(189) = &H7676
        gushCrcTab16(190) = &H4615
        gushCrcTab16(191) = &H5634
        gushCrcTab16(192) = &HD94C
        gushCrcTab16(193) = &HC96D
        gushCrcTab16(194) = &HF90E
        gushCrcTab16(195) = &HE92F
        gushCrcTab16(196) = &H99C8
        gushCrcTab16(197) = &H89E9
        gushCrcTab16(198) = &HB98A
        gushCrcTab16(199) = &HA9AB
        gushCrcTab16(200) = &H5844
        gushCrcTab16(201) = &H4865
        gushCrcTab16(202) = &H7806
        gushCrcTab16(203) = &H6827
        gushCrcTab16(204) = &H18C0
        gushCrcTab16(205) = &H8E1
        gushCrcTab16(206) = &H3882
        gushCrcTab16(207) = &H28A3
        gushCrcTab16(208) = &HCB7D
        gushCrcTab16(209) = &HDB5C
        gushCrcTab16(210) = &HEB3F
        gushCrcTab16(211) = &HFB1E
        gushCrcTab16(212) = &H8BF9
        gushCrcTab16(213) = &H9BD8
        gushCrcTab16(214) = &HABBB
        gushCrcTab16(215) = &HBB9A
        gushCrcTab16(216) = &H4A75
        gushCrcTab16(217) = &H5A54
        gushCrcTab16(218) = &H6A37
        gushCrcTab16(219) = &H7A16
        gushCrcTab16(220) = &HAF1
        gushCrcTab16(221) = &H1AD0
        gushCrcTab16(222) = &H2AB3
        gushCrcTab16(223) = &H3A92
        gushCrcTab16(224) = &HFD2E
        gushCrcTab16(225) = &HED0F
        gushCrcTab16(226) = &HDD6C
        gushCrcTab16(227) = &HCD4D
        gushCrcTab16(228) = &HBDAA
        gushCrcTab16(229) = &HAD8B
        gushCrcTab16(230) = &H9DE8
        gushCrcTab16(231) = &H8DC9
        gushCrcTab16(232) = &H7C26
        gushCrcTab16(233) = &H6C07
        gushCrcTab16(234) = &H5C64
        gushCrcTab16(235) = &H4C45
        gushCrcTab16(236) = &H3CA2
        gushCrcTab16(237) = &H2C83
        gushCrcTab16(238) = &H1CE0
        gushCrcTab16(239) = &HCC1
        gushCrcTab16(240) = &HEF1F
        gushCrcTab16(241) = &HFF3E
        gushCrcTab16(242) = &HCF5D
        gushCrcTab16(243) = &HDF7C
        gushCrcTab16(244) = &HAF9B
        gushCrcTab16(245) = &HBFBA
        gushCrcTab16(246) = &H8FD9
        gushCrcTab16(247) = &H9FF8
        gushCrcTab16(248) = &H6E17
        gushCrcTab16(249) = &H7E36
        gushCrcTab16(250) = &H4E55
        gushCrcTab16(251) = &H5E74
        gushCrcTab16(252) = &H2E93
        gushCrcTab16(253) = &H3EB2
        gushCrcTab16(254) = &HED1
        gushCrcTab16(255) = &H1EF0

    End Sub

    Public Function UpdCRC16(ByVal ushCp As UShort, ByVal ushCrc As UShort) As UShort

        Dim chrCp As Integer
        Dim ushCrcHi As UShort

        ' The high byte of the running value selects the table entry, and And 255 keeps the index
        ' within 0 to 255.
        chrCp = (ushCrc >> 8) And 255
        ushCrcHi = gushCrcTab16(chrCp)
        ' Shifting a UShort left by 8 drops its old high byte, and the new data byte is XORed into
        ' the low byte. For example, with a running value of 0 and a byte of &H41, the index is 0,
        ' table entry 0 is 0, and the result is &H41.
        UpdCRC16 = ushCrcHi Xor (ushCrc << 8) Xor ushCp

    End Function

    Public Sub DialModem()

        ' Dials on the port that fncPortOpen holds open, so DTR stays on for the call.
        With gobjSerialPort
            .DtrEnable = True
            ' The command ends in CR LF and goes through the same Write path, so the 3000 ms
            ' WriteTimeout and RTS handshake from fncPortOpen apply.
            .Write("ATDT 555-0100" & vbCrLf)
        End With

    End Sub

End Module
