Option Strict On
Option Explicit On

''' <summary>
''' Mate-II の返品。mod返品 (Mate-I) と同じ規則で明細をため、同じ1伝票書込みを使う。
''' ためた明細とバラ行に mod仕入Mate2 と同じ Mate-II 項目 (品番・色・サイズ・企画など) を付加する。
''' </summary>
Partial Module mod返品

    '************************************************************************************************
    '* 関数名     : fncAdd返品明細Mate2
    '* 機能       : 返品明細をセット (mod返品.fncAdd返品明細 の Mate-II 版)
    '* 引数     1 : strRowData()    ：セットする明細データ
    '*            2 : udtSYOHN        ：商品マスタ構造体
    '*            3 : intErrField     ：明細インポートでエラーとなっている項目配列番号
    '* 戻り値     : fncAdd返品明細 と同じ (0:正常 -2,-3,-4:マスタなし -11～-14:エラー明細として追加)
    '************************************************************************************************
    Public Function fncAdd返品明細Mate2(ByVal strRowData() As String, _
                                     ByVal udtSYOHN As clsSYOHN.mclsSYOHN.Data, _
                                     ByVal intErrField As Integer) As Integer
        ' Adds Mate-II return lines: the Mate-I routine fncAdd返品明細 does the checking and
        ' appending, and this code then fills the Mate-II item fields on the entries it appended.
        ' The list sizes are taken before that call, so only the new entries of mlstM and mlstBara
        ' are touched afterwards. Main lines take their fields from the returned item's master
        ' passed in. Each bara line looks up its own item by JAN through the shared gobjSYOHN.
        Dim intM As Integer = mlstM.Count
        Dim intB As Integer = mlstBara.Count
        Dim udtM As clsSITZ.ClsSITZ.Data_M
        Dim i As Integer

        ' The return code passes through unchanged. When the call appends nothing, both loops
        ' start past their end; for example, if mlstM had 5 entries and still has 5, For i = 5 To
        ' 4 does not run.
        fncAdd返品明細Mate2 = fncAdd返品明細(strRowData, udtSYOHN, intErrField)

        '追加された明細は返品商品のマスタから
        For i = intM To mlstM.Count - 1
            udtM = mlstM(i)
            Call subSetMate2項目(udtM, udtSYOHN)
            mlstM(i) = udtM
        Next

        '追加されたバラ行は構成商品のマスタから
        For i = intB To mlstBara.Count - 1
            udtM = mlstBara(i)
            ' gobjSYOHN is shared, so it is cleared and keyed afresh for each bara row: company
            ' from gintIni会社, shop from the returned item, and code from the row's JAN.
            gobjSYOHN.sub商品_Clear_All()
            With gobjSYOHN.mudtSYOHN(0)
                .mintKAISYA = gintIni会社
                .mintTENPO = udtSYOHN.mintTENPO
                .mlngCD = udtM.lngJAN
            End With
            ' If the lookup fails, the row is stored back as it was, with no Mate-II fields set.
            If gobjSYOHN.fnc商品_get() Then Call subSetMate2項目(udtM, gobjSYOHN.mudtSYOHN(0))
            mlstBara(i) = udtM
        Next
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
        ' These K amounts copy the D amounts as they stand at this moment, like decKKEIN above;
        ' later changes to the D amounts are not carried over.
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
            ' Concatenating with "" gives an empty string when the master text is Nothing.
            udtM.strCOLONAME = "" & udtSYOHN.mstrCOLOR
        Else
            ' With the flag off, the name comes from gdtbCOLOR by colour number instead of the
            ' master, cut by fncTrimByteSize with 10.
            udtM.strCOLONAME = fncTrimByteSize(fncGetNM_MyTable(gdtbCOLOR, udtM.intCOLONO), 10)
        End If
        If gblnSizeNameType = True Then
            udtM.strSIZENAME = "" & udtSYOHN.mstrSSIZE
        Else
            udtM.strSIZENAME = fncTrimByteSize(fncGetNM_MyTable(gdtbSIZE, udtM.intSIZENO), 10)
        End If

        udtM.intHINBAN_N = udtSYOHN.mintHINBAN_N
        udtM.intCOLOR_N = udtSYOHN.mintCOLOR_N
        ' The purchase tax field copies the line's own tax class, so intTAXKUBN must already hold
        ' its final value.
        udtM.intSIRTAX = udtM.intTAXKUBN

    End Sub

    '************************************************************************************************
    '* 関数名     : fnc返品Mate2_1伝票_Insert
    '* 機能       : 返品データの書き込み (mod返品.fnc返品_1伝票_Insert と同じ)
    '* 戻り値     : True=正常、False=異常
    '************************************************************************************************
    Public Function fnc返品Mate2_1伝票_Insert() As Boolean
        Return fnc返品_1伝票_Insert()
    End Function

End Module
