' Looks up codes and names through shared global lookup objects. It builds a new code from a label
' sequence, sorts a code into registered or new, and resolves size and item-category names. Each
' function sets key fields on a shared object such as gobjSName, gobjSYOHN or gobjBUMON, calls its
' check or get method, and reads the result fields back. Each call therefore overwrites keys left
' by the previous one.
Option Strict On

Module modSK_Tool

    ''' <summary>
    ''' 新ＪＡＮ取得
    ''' </summary>
    ''' <returns>新ＪＡＮ</returns>
    Public Function fncGetNewJAN() As Long

        fncGetNewJAN = 0
        gobjCommDB.pfcGetLabelSEQ_999()
        ' The sequence is added to the fixed base 210000000000, so sequence 5 gives the input
        ' 210000000005. When fncＪＡＮ_Chk_Add returns False, the result stays at the 0 set above.
        gobj共通JAN.mlngInJAN = 210000000000 + gobjCommDB.mintLabelSEQ_999
        If gobj共通JAN.fncＪＡＮ_Chk_Add() Then
            fncGetNewJAN = gobj共通JAN.mlngOutJAN
        End If

    End Function

    ''' <summary>
    ''' ＪＡＮ区分取得
    ''' </summary>
    ''' <returns>1：登録済　2：新規</returns>
    Public Function fncGetJAN_Flag(ByVal intTenpo As Integer, ByVal lngJAN As Long) As Integer

        ' The company always comes from gintIni会社, so only the shop and the code vary between
        ' calls.
        gobjSYOHN.mintKaisya = gintIni会社
        gobjSYOHN.mintTenpo = intTenpo
        gobjSYOHN.mlngCd = lngJAN

        If gobjSYOHN.fncSyohn_Check() Then
            Return 1
        End If

        '合致なしの場合、例外で返る「新規」のパターン
        Return 2

    End Function

    Public Function fncGetSIZE_NM(ByVal intSIZEKUBN As Integer, ByVal intSIZENO As Integer, Optional ByVal intBUMON As Integer = 0) As String

        Const LEN_セット名称 As Integer = 10
        Dim intSIZEKUBN_IN As Integer = intSIZEKUBN
        If 0 < intBUMON Then  '部門が設定されていた場合
            ' ReDim without Preserve leaves one fresh element, so any earlier contents of
            ' mudtBUMON are discarded before the department lookup.
            ReDim gobjBUMON.mudtBUMON(0)
            gobjBUMON.mudtBUMON(0).mintKAISYA = gintIni会社
            gobjBUMON.mudtBUMON(0).mintCD = intBUMON
            If gobjBUMON.fnc部門_get() Then
                ' The department's own size category replaces intSIZEKUBN. With intBUMON of 0 or
                ' less, the caller's value is used unchanged.
                intSIZEKUBN_IN = gobjBUMON.mudtBUMON(0).mintSIZEKUBN
            Else
                Return ""
            End If
        End If

        With gobjSName
            .mintKaisya = gintIni会社
            .mintMain = intSIZEKUBN_IN
            .mlngSub = intSIZENO
        End With
        If gobjSName.fncSname_Check() Then
            ' The name is cut to at most LEN_セット名称 (10) bytes by fncTrimByteSize. An unmatched key
            ' gives an empty string.
            Return fncTrimByteSize(gobjSName.mstrSname_Name, LEN_セット名称)
        End If

        Return ""

    End Function

    ''' <summary>
    ''' タグ：部門名称
    ''' ---------------------
    ''' 　【陳列管理番号】－アイテム
    ''' </summary>
    Public Function fncGetBumonNMForTag(ByVal intBUMON As Integer, ByVal intKIKAKMEISAI As Integer) As String

        Return ""

    End Function

    Public Function fncGet品番区分名称(ByVal intHINKUBN1 As Integer, ByVal intHINKUBN2 As Integer) As String

        ' This uses the same gobjSName object as fncGetSIZE_NM, with the two category codes as
        ' main and sub keys.
        With gobjSName
            .mintKaisya = gintIni会社
            .mintMain = intHINKUBN1
            .mlngSub = intHINKUBN2
        End With
        Call gobjSName.fncSname_Check()
        fncGet品番区分名称 = gobjSName.mstrSname_Name

    End Function

End Module
