Option Strict On
Option Explicit On

Imports System.Threading

''' <summary>
''' Mate-II の返品。mod返品 (Mate-I) と同じ規則で1伝票分の明細をためて、
''' fnc返品Mate2_1伝票_Insert で書き込み、ためた内容をクリアする。
''' 明細とバラ行には mod仕入Mate2 と同じ Mate-II 項目 (品番・色・サイズ・企画など) を付加する。
''' </summary>
Module mod返品Mate2

    ''' <summary>
    ''' 行ごとに上書きされるので、伝票のキーは最後の行のもの。
    ''' </summary>
    Private mudtKey As clsSITZ.ClsSITZ.Data_Key
    Private mlstM As New List(Of clsSITZ.ClsSITZ.Data_M)
    Private mlstBara As New List(Of clsSITZ.ClsSITZ.Data_M)
    Private mlstRecNum As New List(Of Long)

    '************************************************************************************************
    '* 関数名     : fncAdd返品明細Mate2
    '* 機能       : 返品明細をセット (mod返品.fncAdd返品明細 の Mate-II 版)
    '* 引数     1 : strRowData()    ：セットする明細データ
    '*            2 : udtSYOHN        ：商品マスタ構造体
    '*            3 : intErrField     ：明細インポートでエラーとなっている項目配列番号
    '* 戻り値     : 0      ：正常
    '*            -2     ：仕入先マスタなし
    '*            -3     ：部門マスタなし
    '*            -4     ：帳合先マスタなし
    '*            -11～-14：エラー明細として追加
    '************************************************************************************************
    Public Function fncAdd返品明細Mate2(ByVal strRowData() As String, _
                                     ByVal udtSYOHN As clsSYOHN.mclsSYOHN.Data, _
                                     ByVal intErrField As Integer) As Integer

        Dim udtSITZ As New clsSITZ.ClsSITZ.Data_M
        Dim blnRet As Boolean
        Dim intRet As Integer = 0
        Dim decDKIN As Decimal = 0
        Dim decUKIN As Decimal = 0
        Dim intKUBN As Integer = 2
        Dim intSIIRE As Integer = 0
        Dim intCYOUAI As Integer = 0
        Dim intSIREX_J As Integer = 0
        Dim intSAXKUBN_J As Integer = 0
        Dim intERR As Integer = 0

        If IsNumeric(strRowData(11)) = True Then decDKIN = CDec(strRowData(11))
        If IsNumeric(strRowData(12)) = True Then decUKIN = CDec(strRowData(12))

        If strRowData(0) = "53" Then
            ' 返品(処分)は、仕入区分「12」で作成する
            intKUBN = 12
        End If

        If gintDataKeta < 60 Then
            intSIIRE = udtSYOHN.mintSIIRE
        End If

        '帳合先処理(仕入先・問屋)
        If String.IsNullOrWhiteSpace(strRowData(10)) = False Then
            intCYOUAI = CInt(strRowData(10))
        End If
        If String.IsNullOrWhiteSpace(strRowData(9)) = False Then
            intSIIRE = CInt(strRowData(9))
        End If

        '問屋が設定されていない場合は仕入先マスタの帳合先
        If intCYOUAI = 0 Then
            gobjSIIRE.mudtSIIRE = New clsSIIRE.mclsSIIRE.Data(0) {}
            gobjSIIRE.mudtSIIRE(0).mintKAISYA = gintIni会社
            gobjSIIRE.mudtSIIRE(0).mintCD = intSIIRE

            blnRet = gobjSIIRE.fnc仕入先_get()
            If blnRet = False Then
                If gblnErrOK = True Then
                    intERR = -14
                Else
                    Return -4
                End If
            Else
                intCYOUAI = gobjSIIRE.mudtSIIRE(0).mintCYOUAI
            End If
        End If

        '仕入先と帳合先が異なる場合は帳合先が仕入先マスタに必要
        If intSIIRE <> intCYOUAI Then
            If intCYOUAI = 0 Then
                If gblnErrOK = True Then
                    intERR = -14
                Else
                    Return -4
                End If
            Else
                gobjSIIRE.mudtSIIRE = New clsSIIRE.mclsSIIRE.Data(0) {}
                gobjSIIRE.mudtSIIRE(0).mintKAISYA = gintIni会社
                gobjSIIRE.mudtSIIRE(0).mintCD = intCYOUAI

                blnRet = gobjSIIRE.fnc仕入先_get()
                If blnRet = False Then
                    If gblnErrOK = True Then
                        intERR = -14
                    Else
                        Return -4
                    End If
                End If
            End If
        End If

        '仕入先マスタ (税・端数処理・総額・配賦はこのレコードを使うので最後に読む)
        gobjSIIRE.mudtSIIRE = New clsSIIRE.mclsSIIRE.Data(0) {}
        gobjSIIRE.mudtSIIRE(0).mintKAISYA = gintIni会社
        gobjSIIRE.mudtSIIRE(0).mintCD = intSIIRE

        blnRet = gobjSIIRE.fnc仕入先_get()
        If blnRet = False Then
            If gblnErrOK = True Then
                intERR = -12
            Else
                Return -2
            End If
        Else
            intSIREX_J = gobjSIIRE.mudtSIIRE(0).mintTAXCOMP
            intSAXKUBN_J = gobjSIIRE.mudtSIIRE(0).mintTAXKUBN
            '端数処理
            gintRound仕入_原価 = gobjSIIRE.mudtSIIRE(0).mintDKEI_COMP
            gintRound仕入_売価 = gobjSIIRE.mudtSIIRE(0).mintUKEI_COMP
            If gint帳合先Type = 1 Then
                intCYOUAI = gobjSIIRE.mudtSIIRE(0).mintCYOUAI
            End If
        End If

        '課税区分が未設定(=9)の場合は部門マスタの課税区分
        If udtSYOHN.mintSIRTAX = 9 Then
            gobjBUMON.mudtBUMON = New clsBUMON.mclsBUMON.Data(0) {}
            gobjBUMON.mudtBUMON(0).mintKAISYA = gintIni会社
            gobjBUMON.mudtBUMON(0).mintCD = udtSYOHN.mintBUMON
            blnRet = gobjBUMON.fnc部門_get()
            If blnRet = False Then
                If gblnErrOK = True Then
                    intERR = -13
                Else
                    Return -3
                End If
            End If
            udtSYOHN.mintSIRTAX = gobjBUMON.mudtBUMON(0).mintSIRTAX
        End If

        '総額経費対応
        If gobjSIIRE.mudtSIIRE(0).mintSOUGAKU = 1 And udtSYOHN.mintSIRTAX <> 2 Then
            udtSYOHN.mintSIRTAX = 1
        End If

        '返品ヘッドキー
        mudtKey.intS_DATE = gintPC処理日
        mudtKey.intTENPO = CInt(strRowData(1))
        mudtKey.intKUBN = intKUBN
        mudtKey.intSIIRE = intSIIRE
        mudtKey.intDDATE = CInt("20" & strRowData(6))
        If gint返品DDATE = 1 Then
            mudtKey.intDDATE = 20991231
        End If
        mudtKey.intDENP = CInt(strRowData(3))
        mudtKey.intCYOUAI = intCYOUAI

        If mudtKey.intDENP <= 1 Then
            gobjCommDB.pfcGetSirtzSEQ_999()
            mudtKey.intDENP = gobjCommDB.mintSirtzSEQ_999
        End If

        gobjSITZ.mlngTANTO = CLng(strRowData(8))

        '返品明細
        udtSITZ.intLine = mlstM.Count + 1
        udtSITZ.intMKUBN = udtSYOHN.mintSETKUB
        udtSITZ.intBGYO = 0
        udtSITZ.lngTANTO = gobjSITZ.mlngTANTO
        udtSITZ.intMAKER = udtSYOHN.mintMAKER
        udtSITZ.intBUMON = udtSYOHN.mintBUMON
        udtSITZ.lngJAN = udtSYOHN.mlngCD
        udtSITZ.intTOKUBAI = 0
        udtSITZ.intHAHOU = gobjSIIRE.mudtSIIRE(0).mintHAHOU
        udtSITZ.intITAK = udtSYOHN.mintITAK
        udtSITZ.intTAXKUBN = udtSYOHN.mintSIRTAX
        udtSITZ.decKOSU = CDec(strRowData(5))               ' 個数(マイナスで返品)

        udtSITZ.decDKIN = udtSYOHN.mdecDKIN
        udtSITZ.decDKINS = udtSYOHN.mdecDKINS
        udtSITZ.decUKIN = udtSYOHN.mdecUKIN
        udtSITZ.decUKINS = udtSYOHN.mdecUKINS

        '単価が0,-(マイナス)は置き換えない
        If udtSITZ.intTAXKUBN = 0 Then
            If decDKIN > 0 Then
                udtSITZ.decDKIN = decDKIN
                udtSITZ.decDKINS = fncGet税込額(udtSITZ.decDKIN, gint端数処理, udtSITZ.intBUMON, mudtKey.intDDATE)
            End If
            If decUKIN > 0 Then
                udtSITZ.decUKINS = decUKIN
                udtSITZ.decUKIN = fncGet税抜額(udtSITZ.decUKINS, gint端数処理, udtSITZ.intBUMON, mudtKey.intS_DATE)
                If gintHT売価税種別 = 1 Then
                    udtSITZ.decUKIN = decUKIN
                    udtSITZ.decUKINS = fncGet税込額(udtSITZ.decUKIN, gint端数処理, udtSITZ.intBUMON, mudtKey.intS_DATE)
                End If
            End If
        ElseIf udtSITZ.intTAXKUBN = 1 Then
            If decDKIN > 0 Then
                udtSITZ.decDKINS = decDKIN
                udtSITZ.decDKIN = fncGet税抜額(udtSITZ.decDKINS, gint端数処理, udtSITZ.intBUMON, mudtKey.intDDATE)
            End If
            If decUKIN > 0 Then
                udtSITZ.decUKINS = decUKIN
                udtSITZ.decUKIN = fncGet税抜額(udtSITZ.decUKINS, gint端数処理, udtSITZ.intBUMON, mudtKey.intS_DATE)
                If gintHT売価税種別 = 1 Then
                    udtSITZ.decUKIN = decUKIN
                    udtSITZ.decUKINS = fncGet税込額(udtSITZ.decUKIN, gint端数処理, udtSITZ.intBUMON, mudtKey.intS_DATE)
                End If
            End If
        ElseIf udtSITZ.intTAXKUBN = 2 Then
            If decDKIN > 0 Then
                udtSITZ.decDKINS = decDKIN
                udtSITZ.decDKIN = decDKIN
            End If
            If decUKIN > 0 Then
                udtSITZ.decUKINS = decUKIN
                udtSITZ.decUKIN = decUKIN
            End If
        End If

        udtSITZ.decDKEI = fncRound(udtSITZ.decDKIN * udtSITZ.decKOSU, 0, gintRound仕入_原価)
        udtSITZ.decDKEIS = fncRound(udtSITZ.decDKINS * udtSITZ.decKOSU, 0, gintRound仕入_原価)
        udtSITZ.decUKEI = fncRound(udtSITZ.decUKIN * udtSITZ.decKOSU, 0, gintRound仕入_売価)
        udtSITZ.decUKEIS = fncRound(udtSITZ.decUKINS * udtSITZ.decKOSU, 0, gintRound仕入_売価)

        udtSITZ.intZKOSIN = 0
        If udtSITZ.intTAXKUBN = 1 Then
            udtSITZ.decDKINN = udtSITZ.decDKINS
            udtSITZ.decUKINN = udtSITZ.decUKINS
            udtSITZ.decDKEIN = udtSITZ.decDKEIS
            udtSITZ.decUKEIN = udtSITZ.decUKEIS
        Else
            udtSITZ.decDKINN = udtSITZ.decDKIN
            udtSITZ.decUKINN = udtSITZ.decUKIN
            udtSITZ.decDKEIN = udtSITZ.decDKEI
            udtSITZ.decUKEIN = udtSITZ.decUKEI
        End If

        'フィールドエラーと商品不在エラーをセットする
        If intErrField = 0 And intERR = 0 Then
            udtSITZ.intERR = 0
        Else
            udtSITZ.intERR = 99999999
        End If

        'Mate-II 項目
        Call subSetMate2項目(udtSITZ, udtSYOHN)

        ' セット商品で個数が0以外の時
        If udtSYOHN.mintSETKUB = 1 AndAlso udtSITZ.intERR = 0 AndAlso udtSITZ.decKOSU <> 0 Then
            intRet = fncAdd返品バラMate2(udtSITZ, udtSYOHN)
            If intRet < 0 Then
                udtSITZ.intERR = 99999999
                intERR = -11
            End If
            If intRet = 0 Then
                udtSITZ.intMKUBN = 0
            End If
        End If

        If intRet >= 0 Or gblnErrOK = True Then
            '0行は入れない
            If udtSITZ.decKOSU <> 0 Then
                mlstM.Add(udtSITZ)
            End If
            mlstRecNum.Add(glngNowRecNum)
        End If

        '合計行データを作成する
        If udtSITZ.intERR = 0 And udtSITZ.decKOSU <> 0 Then
            Call subAdd仕入合計(udtSITZ, udtSYOHN, intSIREX_J, intSAXKUBN_J, mudtKey.intDDATE)
        End If

        Return intERR
    End Function

    ''' <summary>
    ''' 返品-バラ行追加 (mod返品.fncAdd返品バラ の Mate-II 版)。セット明細の件数を返す
    ''' (0:セット明細なし、マイナス:エラー)。
    ''' </summary>
    Private Function fncAdd返品バラMate2(ByVal udtM As clsSITZ.ClsSITZ.Data_M, _
                                       ByVal udtSYOHN As clsSYOHN.mclsSYOHN.Data) As Integer

        Dim udtB As New clsSITZ.ClsSITZ.Data_M
        Dim intLCount As Integer
        Dim blnRet As Boolean
        Dim intRet As Integer

        'セット詳細情報から商品を取得していく
        With gobjSETMF
            .mintKaisya = udtSYOHN.mintKAISYA
            .mintTenpo = udtSYOHN.mintTENPO
            .mlngCd = udtSYOHN.mlngCD
            ' 商品の本部設定に従う
            If gintSyohnTenpoLock = 1 Then
                .mintTenpo = 0
            End If
        End With

        intRet = gobjSETMF.fncGetAll()
        If intRet <= 0 Then
            Return intRet
        End If

        For intLCount = 1 To intRet

            gobjSYOHN.sub商品_Clear_All()
            With gobjSYOHN.mudtSYOHN(0)
                .mintKAISYA = gintIni会社
                .mintTENPO = udtSYOHN.mintTENPO
                .mlngCD = gobjSETMF.mudtSETMF(intLCount).mlngJAN
            End With
            ' 商品マスタに無いバラもセット明細マスタの値で追加する
            Call gobjSYOHN.fnc商品_get()

            udtB.intLine = udtM.intLine                                 ' 親と同じ行
            udtB.intMKUBN = gobjSYOHN.mudtSYOHN(0).mintSETKUB
            udtB.intBGYO = gobjSETMF.mudtSETMF(intLCount).mintGYO
            udtB.lngTANTO = udtM.lngTANTO
            udtB.intMAKER = gobjSYOHN.mudtSYOHN(0).mintMAKER
            udtB.intBUMON = gobjSYOHN.mudtSYOHN(0).mintBUMON
            udtB.lngJAN = gobjSETMF.mudtSETMF(intLCount).mlngJAN
            udtB.intTOKUBAI = 0
            udtB.intHAHOU = udtM.intHAHOU
            udtB.intITAK = gobjSYOHN.mudtSYOHN(0).mintITAK
            udtB.intTAXKUBN = gobjSYOHN.mudtSYOHN(0).mintSIRTAX

            udtB.decKOSU = gobjSETMF.mudtSETMF(intLCount).mdecKOSU * udtM.decKOSU
            udtB.decDKIN = gobjSETMF.mudtSETMF(intLCount).mdecDKIN
            udtB.decDKINS = gobjSETMF.mudtSETMF(intLCount).mdecDKINS
            udtB.decUKIN = gobjSETMF.mudtSETMF(intLCount).mdecUKIN
            udtB.decUKINS = gobjSETMF.mudtSETMF(intLCount).mdecUKINS

            udtB.decDKEI = fncRound(udtB.decDKIN * udtB.decKOSU, 0, gintRound仕入_原価)
            udtB.decDKEIS = fncRound(udtB.decDKINS * udtB.decKOSU, 0, gintRound仕入_原価)
            udtB.decUKEI = fncRound(udtB.decUKIN * udtB.decKOSU, 0, gintRound仕入_売価)
            udtB.decUKEIS = fncRound(udtB.decUKINS * udtB.decKOSU, 0, gintRound仕入_売価)
            udtB.intZKOSIN = 0
            ' N項目はセット商品(親)の課税区分に従う
            If udtSYOHN.mintSIRTAX = 0 Then
                udtB.decDKINN = udtB.decDKIN
                udtB.decUKINN = udtB.decUKIN
                udtB.decDKEIN = udtB.decDKEI
                udtB.decUKEIN = udtB.decUKEI
            Else
                udtB.decDKINN = udtB.decDKINS
                udtB.decUKINN = udtB.decUKINS
                udtB.decDKEIN = udtB.decDKEIS
                udtB.decUKEIN = udtB.decUKEIS
            End If
            If udtB.intTAXKUBN = 9 Then
                gobjBUMON.mudtBUMON = New clsBUMON.mclsBUMON.Data(0) {}
                gobjBUMON.mudtBUMON(0).mintKAISYA = gintIni会社
                gobjBUMON.mudtBUMON(0).mintCD = udtB.intBUMON
                blnRet = gobjBUMON.fnc部門_get()
                If blnRet = True Then
                    udtB.intTAXKUBN = gobjBUMON.mudtBUMON(0).mintSIRTAX
                End If
            End If

            'Mate-II 項目 (バラの商品マスタから)
            Call subSetMate2項目(udtB, gobjSYOHN.mudtSYOHN(0))

            mlstBara.Add(udtB)

        Next

        Return intRet

    End Function

    ''' <summary>
    ''' Mate-II 項目のセット (mod仕入Mate2 の商品マスタ仕入と同じ内容のうち SITZM に書く項目)。
    ''' udtM の金額・課税区分が決まってから呼ぶ。
    ''' </summary>
    Private Sub subSetMate2項目(ByRef udtM As clsSITZ.ClsSITZ.Data_M, _
                                ByVal udtSYOHN As clsSYOHN.mclsSYOHN.Data)

        '商品情報
        udtM.strHINBAN = "" & udtSYOHN.mstrHINBAN
        udtM.intCOLONO = udtSYOHN.mintCOLONO
        udtM.intSIZENO = udtSYOHN.mintSIZENO
        udtM.intKISETU = udtSYOHN.mintKISETU

        'Mate-II仕入から付加
        udtM.decKKEIN = udtM.decDKEIN
        udtM.decKKEI = udtM.decDKEI
        udtM.decKKEIS = udtM.decDKEIS
        udtM.intKIKAKCD1 = udtSYOHN.mintKIKAKCD1
        udtM.intKIKAKCD2 = udtSYOHN.mintKIKAKCD2
        udtM.intKIKAKCD3 = udtSYOHN.mintKIKAKCD3
        udtM.intKIKAKCD4 = udtSYOHN.mintKIKAKCD4
        udtM.intKIKAKCD5 = udtSYOHN.mintKIKAKCD5
        udtM.intKIKAKCD6 = udtSYOHN.mintKIKAKCD6
        udtM.intHINKUBN1 = udtSYOHN.mintHINKUBN1
        udtM.intHINKUBN2 = udtSYOHN.mintHINKUBN2
        udtM.intGENKA = udtSYOHN.mintGENKA
        udtM.intPRES = udtSYOHN.mintPRES

        '色・サイズ名称セット
        If gblnColorNameType = True Then
            udtM.strCOLONAME = "" & udtSYOHN.mstrCOLOR
        Else
            udtM.strCOLONAME = fncTrimByteSize(fncGetNM_MyTable(gdtbCOLOR, udtM.intCOLONO), 10)
        End If
        If gblnSizeNameType = True Then
            udtM.strSIZENAME = "" & udtSYOHN.mstrSSIZE
        Else
            udtM.strSIZENAME = fncTrimByteSize(fncGetNM_MyTable(gdtbSIZE, udtM.intSIZENO), 10)
        End If

        udtM.intHINBAN_N = udtSYOHN.mintHINBAN_N
        udtM.intCOLOR_N = udtSYOHN.mintCOLOR_N
        udtM.intSIRTAX = udtM.intTAXKUBN

    End Sub

    '************************************************************************************************
    '* 関数名     : fnc返品Mate2_1伝票_Insert
    '* 機能       : 返品データのデータベース(仕入管理)への書き込み処理（仕入ＤＢのｸﾘｱﾌﾗｸﾞｾｯﾄも行う）
    '* 戻り値     : True=正常、False=異常
    '* 備考       : 書き込み失敗時は最大3回まで再試行する。成否に関わらず、ためた明細と合計をクリアする。
    '************************************************************************************************
    Public Function fnc返品Mate2_1伝票_Insert() As Boolean
        Dim blnRet As Boolean = False
        Dim intCnt As Integer

        ReDim gobjSITZ.mudtM(mlstM.Count)
        ReDim gobjSITZ.mudtMB(mlstBara.Count)
        mlstM.CopyTo(gobjSITZ.mudtM, 1)
        mlstBara.CopyTo(gobjSITZ.mudtMB, 1)

        ' 端末登録データ、又は自動伝票番号以下の伝票番号は採番し直す
        If gintDataKeta < 60 Or mudtKey.intDENP <= gint自動伝票番号 Then
            gobjCommDB.pfcGetSirtzSEQ_999()
            mudtKey.intDENP = gobjCommDB.mintSirtzSEQ_999
        End If

        gobjSITZ.mudtKey = mudtKey
        With gobjSITZ
            .mintTNMTNO = gintIni端末
            .mintKaisya = gintIni会社
            .mstrPGMID = gstrPGMID
            .mintM_udt_Max = UBound(gobjSITZ.mudtM)
            .mintMB_udt_Max = UBound(gobjSITZ.mudtMB)
        End With

        For intCnt = 1 To 3
            blnRet = gobjSITZ.FncSITZ_Insert_Syori()
            If blnRet = True Or intCnt = 3 Then Exit For
            Thread.Sleep(5000)
        Next

        If blnRet = True Then
            'フラグを処理中から完了に書き戻し、モニター用にキーを保持
            Call fncReWriteFlg_C(mlstRecNum)
            glstKey_SITZ.Add(gobjSITZ.mudtKey)
        Else
            gint書込失敗件数 += gobjSITZ.mintM_udt_Max
        End If

        subPutLog("返品Mate2Insert Ret=" & blnRet.ToString & "  リトライ回数=" & intCnt.ToString & _
                  "  明細件数=" & gobjSITZ.mintM_udt_Max.ToString & "  バラ件数=" & gobjSITZ.mintMB_udt_Max.ToString)

        Call subClearT()
        mlstM.Clear()
        mlstBara.Clear()
        mlstRecNum.Clear()

        Return blnRet
    End Function

End Module
