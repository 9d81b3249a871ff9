' Holds the shared constants, column-index enums and global state for importing handheld terminal
' data, plus the start-up routines that fill that state. fncStartMain must run first: it picks the
' working folder in C_DIR_HANDY (default, company-numbered or per-user), creates that folder and
' its backup subfolder, and copies the XML start-up settings into the gstrIni/gintIni globals.
' fncInitDB then opens the Oracle connection, creates the master and transaction helper objects,
' gives them one shared connection and gobjCommDB, and loads system and other-name parameters into
' module fields, returning an empty string on success or a message on failure. The remaining
' routines rewrite the receive-history file, append to the log, cut a fixed-width terminal line
' into fields, translate department and JAN codes, and run SQL on the shared connection.
Imports Microsoft.VisualBasic.FileIO
Imports Oracle.DataAccess.Client
Imports System.IO
Imports System.Windows.Forms


Module modH0601MT

    ''' <summary>
    ''' Appended after C_DIR_HANDY, so backups live in a subfolder of whichever working folder
    ''' fncStartMain chose; fncStartMain creates it when absent.
    ''' </summary>
    Public Const C_DIR_BACK As String = "\Data_Bak"
    ''' <summary>
    ''' Not a constant despite its prefix: fncStartMain resets it and may replace it with a
    ''' company-numbered or per-user path. Every file path in this module is built from it, so it
    ''' has to be settled before subReMake履歴 or subPutLog run.
    ''' </summary>
    Public C_DIR_HANDY As String = "\Handy"                '2017/08/22 標準化対応
    ''' <summary>
    ''' Stays empty unless fncStartMain selects the per-user layout, in which case it holds that
    ''' user folder prefix without the trailing Handy part.
    ''' </summary>
    Public gstrUserDir As String = ""           '2017/08/22 標準化対応
    Public Const C_FILE_HT As String = "Ht.dat"      'H端末取込ファイル
    Public Const C_FILE_URI As String = "Uri.dat"      'H端末取込ファイル
    Public Const C_FILE_HTALL As String = "HtALL.dat"      'H端末取込ファイル
    Public Const C_FILE_URIALL As String = "UriALL.dat"      'H端末取込ファイル
    Public Const C_FILE_HT_ERR As String = "HtErr.dat"      'H端末取込エラーファイル
    Public Const C_FILE_HT_TEMP As String = "HtTemp.dat"      'HtErr作成前データファイル
    ''' <summary>
    ''' Comma-separated history rewritten by subReMake履歴; rows of 10, 11 or more fields are
    ''' normalised there.
    ''' </summary>
    Public Const C_FILE_履歴 As String = "HtRecv.txt"      '受信履歴
    Public Const C_FILE_BAIHEN As String = "HtBaihen.dat"    '売変履歴データ
    ''' <summary>
    ''' Scratch file in the same folder; subReMake履歴 appends kept rows here and then copies it over
    ''' the history file.
    ''' </summary>
    Public Const C_FILE_履歴TEMP As String = "履歴TEMP.txt"     '

    ''' <summary>
    ''' subPutLog appends one timestamped line per call to this file inside the working folder.
    ''' </summary>
    Public Const C_FILE_LOG As String = "Handy.Log"  'デバックログ
    Public Const C_KUBN_URIAGE As String = "01"
    Public Const C_URIAGE_MEISAI As String = "60"
    Public Const C_URIAGE_GOUKEI As String = "61"
    Public Const C_GOUKEI_END As String = "0"

    Public Const C_URI_KETA As Integer = 113


    ''' <summary>
    ''' Indices into the array filled by subToArrayHtFormat, in the same order the fixed-width
    ''' fields are cut from a line; the array needs at least 14 slots, 0 through 13.
    ''' </summary>
    Public Enum HtFldNum
        区分 = 0
        店番
        号機
        汎用
        商品
        数量
        日付
        時刻
        担当
        仕入
        帳合
        原価
        売価
        部門FLG
    End Enum

    ''' <summary>
    ''' Positional column indices starting at 0 and rising by one, so KYKSO is 31 and UTIME 32;
    ''' inserting or reordering a member shifts every later index for all code that uses them.
    ''' </summary>
    Public Enum Field_M
        D_KUBN = 0      'Ｗ_売上月次_区分
        S_DATE                          'システムの処理日
        TENPO                           '店番
        REGNO                           '号機
        KUBN                            '売上区分
        KYAKU                           '客数
        DDATE                           '伝票日付　YYMMDD
        DENP                            '伝票NO
        GYO                             '行NO　　　
        TANTO                           '担当者CD
        BUMON                           '部門CD
        KYKSU                           '点数
        JAN                             'ＪＡＮコード
        MIX                             'ミックスNO
        TOKUBAI                         '特売フラグ
        TAXKUBN                         '課税区分
        KOSU                            '個数
        DKIN                            '単価
        DKINS                           '単価　正式
        UKIN                            '売値（売値×個数）
        UKINS                           '売値（売値×個数）　正式
        URKIN                           '決定売値
        URKINS                          '決定売値　正式
        URKEI                           '売価小計（累計)
        URKEIS                          '売価小計（累計)　正式
        NKUBN                           '納品書行区分　1:処理行 0:連番
        NEBK                            '値引額
        NEBKS                           '値引額　正式
        SKEIANBN                        '小計行区分　 0:連番以外 1:連番
        MIXANBN                         'ミックス行区分
        TAXANBN                         '税計行区分　N外税
        KYKSO                           '客数の総数
        UTIME                           '時間

    End Enum

    ''' <summary>
    ''' Same positional scheme as Field_M: CCD sits at 6, DATA1 through DATA13 occupy 14 through 26,
    ''' and FLG_END is 27.
    ''' </summary>
    Public Enum Field_G
        D_KUBN = 0      'Ｗ_売上月次_区分
        S_DATE                          'システムの処理日
        TENPO                           '店番
        REGNO                           '号機
        KUBN                            '売上区分
        KYAKU                           '客数
        CCD                             'CCD　前回処理コード
        DDATE                           '伝票日付　YYMMDD
        DENP                            '伝票NO
        GYO                             '行NO　　　
        TANTO                           '担当者CD
        KYKSO                           '客数の総数
        UTIME                           '時間
        DKUBN                           '表示区分  " " ,"M"：ミックス行　　（※使用は表示のみ）
        DATA1                           'DATA1
        DATA2                           'DATA2
        DATA3                           'DATA3
        DATA4                           'DATA4
        DATA5                           'DATA5
        DATA6                           'DATA6
        DATA7                           'DATA7
        DATA8                           'DATA8
        DATA9                           'DATA9
        DATA10                          'DATA10
        DATA11                          'DATA11
        DATA12                          'DATA12
        DATA13                          'DATA13
        FLG_END                         'レコード終了フラグ
    End Enum

    ''' <summary>
    ''' Row limits of 100 are only defaults; fncInitDB replaces each one only when the
    ''' system-parameter row holds a positive value, so zero or a negative stored value keeps 100.
    ''' </summary>
    Public gintMax棚卸行番号 As Integer = 100
    Public gintMax移動行番号 As Integer = 100
    Public gintMax仕入行番号 As Integer = 100

    ''' <summary>
    ''' Created in fncInitDB rather than at declaration, so these stay Nothing until fncInitDB has
    ''' opened the database.
    ''' </summary>
    Public gobjHACF As clsHACF.mclsHACF

    Public gobjTNATZ As clsTNAT.ClsTNAT
    Public gobjIDOTZ As clsIDOT.ClsIDOT
    Public gobjSITZ As clsSITZ.ClsSITZ
    Public gobjURTZ As clsURTZ.ClsURTZ

    ''' <summary>
    ''' Each of these, except gobj共通TAX and gobj共通JAN, receives gobjCommDB.mcnnMate and gobjCommDB
    ''' in fncInitDB; the two common-processing objects get neither there.
    ''' </summary>
    Public gobjTENPO As clsTENPO.mclsTENPO                  '店舗
    Public gobjSYOHN As clsSYOHN.mclsSYOHN                  '商品
    Public gobjSIIRE As clsSIIRE.mclsSIIRE                  '仕入先
    Public gobjBUMON As clsBUMON.mclsBUMON                  '部門
    Public gobjSETMF As clsSETMF.mclsSETMF                  '警告情報
    Public gobjSYOHN_H As clsSYOHN_H.mclsSYOHN_H            '商品変更
    Public gobjTAXMF As clsTAXMF.mclsTAXMF                  '消費税
    Public gobjMaker As clsMAKER.mclsMAKER                  'メーカー
    Public gobj共通TAX As cls共通.mclsTAX                   '消費税共通処理
    Public gobj共通JAN As cls共通.mClsＪＡＮ管理           'JAN管理共通処理
    Public gobjSName As clsSNAME.mclsSNAME                  'その他名称
    Public gobjHACY As clsHACY.ClsHACY                      '発注残情報
    Public gobjSystem As clsSYSTM.mclsSYSTM                 'システムパラメータ
    Public gobjHinban As clsHINBAN.mclsHINBAN               '品番マスター
    Public gobjKmf As clsKMF.mclsKMF                        'オペレーター名称マスタ

    Public gFrm集計明細 As Frm集計明細.mFrm集計明細

    Public gstrIniプリンター As String = ""

    ''' <summary>
    ''' Foreground (gcolF) and background (gcolB) colours come in pairs by row state: free, new,
    ''' change, delete and print, with each background a pale tint.
    ''' </summary>
    Public gcolFフリー As Color = Color.Black
    Public gcolF新規 As Color = Color.FromArgb(40, 255, 40)
    Public gcolF変更 As Color = Color.FromArgb(255, 130, 0)
    Public gcolF削除 As Color = Color.FromArgb(255, 0, 130)
    Public gcolF印字 As Color = Color.FromArgb(0, 130, 255)
    Public gcolBフリー As Color = Color.FromArgb(235, 235, 235)
    Public gcolB新規 As Color = Color.FromArgb(190, 255, 190)
    Public gcolB変更 As Color = Color.FromArgb(255, 255, 190)
    Public gcolB削除 As Color = Color.FromArgb(255, 190, 255)
    Public gcolB印字 As Color = Color.FromArgb(190, 255, 255)

    ''' <summary>
    ''' Filled from gobjCommDB.Xml初期設定 by fncStartMain; before that they hold their type defaults (0
    ''' or Nothing).
    ''' </summary>
    Public gintIni会社 As Integer                  '会社ｺｰﾄﾞ
    Public gintIni店舗 As Integer
    Public gstrIni名称 As String
    Public gintIni端末 As Integer                      '号機
    Public gstrIni端末名称 As String
    Public glngIni担当者 As Long
    Public gintInt複数起動 As Integer
    Public gstrIniオラクル As String
    Public gstrIniCSV_READ_PATH As String
    Public gstrIniCSV_READ_PATHLast As String
    Public gintIniCSV_READ_Last As Integer
    Public gstrIniCSV_WRITE_PATH As String
    Public gstrIniCSV_WRITE_PATHLast As String
    Public gintIniCSV_WRITE_Last As Integer
    Public gstrIniEXCEL_PATH As String
    Public gstrIniPDF_PATH As String
    Public gstrIniLOG_PATH As String
    Public gstrIniLOG As String
    Public gintIni端末Level As Integer
    Public gintIni担当Level As Integer
    Public gintIniメンテMode As Integer
    Public gblnIni実行chk As Boolean
    Public gintIniSuperPassWord As Integer
    Public gintIniPrintNo As Integer
    Public gintIni検索 As Integer
    Public gintIni処理店舗 As Integer
    Public gintIni週開始曜日 As Integer
    Public gintIni合計検証 As Integer
    Public gintIni複数実行 As Integer
    Public gintIni履歴実行 As Integer
    Public gintIniMATE As Integer
    Public gintIni発仕分配 As Integer
    Public gintIni伝票変更Pass As Integer
    Public gintIni伝票削除Pass As Integer
    Public gintIni下代表示 As Integer


    Public gstrName As String = "WELVOLOR_MATE"
    Public gstrPGMID As String = "H0601MH"

    ''' <summary>
    ''' Created at declaration so fncStartMain can set its path and run its start-up call before
    ''' anything else exists; later every helper object is handed this same instance.
    ''' </summary>
    Public gobjCommDB As New clsCommDB.mclsCommDB
    Public gobj共通4Out5in As New cls共通.mcls4Out5in

    Public gblnErrOK As Boolean = False

    Public gstrAPL_PATH As String

    ''' <summary>
    ''' Captured once in fncInitDB from pfcGetSysdate on the common object, not from the PC clock.
    ''' </summary>
    Public gintSTART_Date As Integer
    Public gintSTART_Time As Integer

    Public gintPC処理日 As Integer   'PCの処理日
    Public gintHT処理日 As Integer   'HTの処理日
    ''' <summary>
    ''' Set in fncInitDB from other-name sub 57, value 1 greater than zero.
    ''' </summary>
    Public gblnUseHT処理日 As Boolean = False   'HT処理日を使う

    Public gint端数処理 As Integer   '端数処理

    Public gintDataKeta As Integer  'データ内容取得桁数

    Public gdtbHTdat As DataTable 'HT端末取込データ

    ''' <summary>
    ''' Each pack flag is reset to False in fncInitDB and set True only when its other-name lookup
    ''' (subs 120 to 126) succeeds with value 1 greater than zero.
    ''' </summary>
    Public gblnPack棚卸 As Boolean = False  '使う時は必ず、設定すること
    Public gblnPack発注 As Boolean = False
    Public gblnPack仕入 As Boolean = False
    Public gblnPack売変 As Boolean = False
    Public gblnPack移動 As Boolean = False
    Public gblnPack返品 As Boolean = False
    Public gblnPack廃棄 As Boolean = False
    Public gblnMate2UseSyohn As Boolean = False '商品マスター統合　２０１３

    'その他名称　305 浮動小数点制御の持つ１：四捨五入　０：切捨　２：切上　一律小数点２桁
    Public gintRound仕入_原価 As Integer = 0   'ＨＴ仕入　原価値段の計算時
    Public gintRound仕入_売価 As Integer = 0   'ＨＴ仕入  売価値段の計算時
    ''' <summary>
    ''' Loaded in fncInitDB from value 1 of other-name sub 393; stays 0 when that lookup fails.
    ''' </summary>
    Public gintRound歩積_原価 As Integer = 0    'ＨＴ仕入の歩積原価の計算時 //受入の丸めは常に無しとする  2021/04/20
    ''' <summary>
    ''' The 移動, 売上 and 棚卸 pairs are loaded in fncInitDB from value 1 and value 2 of other-name subs
    ''' 303, 304 and 305 in that order, and stay 0 when a lookup fails.
    ''' </summary>
    Public gintRound移動_原価 As Integer = 0   'ＨＴ移動　原価値段の計算時
    Public gintRound移動_売価 As Integer = 0   'ＨＴ移動  売価値段の計算時
    Public gintRound売上_原価 As Integer = 0   'ＨＴ売上　原価値段の計算時
    Public gintRound売上_売価 As Integer = 0   'ＨＴ売上  売価値段の計算時
    Public gintRound棚卸_原価 As Integer = 0   'ＨＴ棚卸　原価値段の計算時
    Public gintRound棚卸_売価 As Integer = 0   'ＨＴ棚卸  売価値段の計算時


    Public gintUseCYOUAI As Integer             '調合機能を使う
    Public gblnUsePriceIn As Boolean
    Public gintSyohnTenpoLock As Integer
    Public gblnColorNameType As Boolean
    Public gblnSizeNameType As Boolean
    Public gdtbSort As DataTable
    Public gblnFTP As Boolean = False
    Public gbln入出荷 As Boolean = False
    'その他名称　263　自動発注入力を使う (発注有の仕入数量如何ではマイナス)
    Public gblnCheck発注範囲 As Boolean = False   'TRUE = 発注範囲のチェックをする
    Public gint返品DDATE As Integer = 0  '返品処理指定DDATE
    Public gint自動伝票番号 As Integer = 0 '自動入力時に使用する伝票番号
    'その他名称　320　最小発注単位数量チェック　SETMFマスターにセットされた処理コード（コスト差異分仕入返品)で最小発注単位数量チェックをする
    Public gblnCheck最小発注数 As Boolean = False
    Public gblnUse売上PC処理日 As Boolean = False
    Public gint払い除外店舗 As Integer = 0
    Public gintHT売価税種別 As Integer = 0 '0:15%にて計算    1:発生日に応じて税率決定
    Public gint2段Type As Integer = 0 '2段マークダウン時の売変率-売変額の計算
    Public gint定価Tax As Integer = 0  '定価の税込、税抜きの取扱　'151128
    Public gint部門変換V1 As Integer = 0  '部門の変換ロジック '2016/03/16
    Public gint帳合先Type As Integer = 0 '0:発注データの帳合先を使用  1:品番マスターの帳合先を使用
    Public gintJan1Type As Integer = 0 '0:JANCDから取得のまま（それ以降のロジックは変更なし）  1:JANCDをチェックデジットを付加する '2016/09/16
    Public gintJan1Hedda As Integer 'JANコード作成先頭２桁
    Public gintJan2Hedda As Integer '新JANコード作成先頭２桁   '2019/02/01
    Public gint売変TagGyo As Integer   '売価変更伝票の行番号
    Public gint売変IdoGyo As Integer    '売価変更移動の行番号
    Public gint売変Seq As Integer      '売価変更のシーケンス番号
    Public gint在庫振替IdoGyo As Integer    '在庫振替の行番号
    Public gint在庫振替Seq As Integer      '在庫振替のシーケンス番号
    Public gint売価格下振替CD As Integer = 0       '売価下/上振替のCD　SNAME S52/55
    Public gint売価格上振替CD As Integer = 0       '売価下/上振替のCD　SNAME S52/55
    Public gint在庫振替CD As Integer = 0        '在庫振替のCD　SNAME S56
    ''' <summary>
    ''' Built at declaration, so it is never Nothing even before initialisation.
    ''' </summary>
    Public gdtbMonitor As New DataTable      '実行モニター用データ
    Public gint数量小数桁 As Integer = 0       'その他名称　34　更数量小数桁
    Public gintEOSCD As Integer           '仕入 EOS登録のCD　22
    Public gintIniCYOUAI As Integer = 0     'ロット・単価調合を  0:使用しない 1:使用する
    Public gintMonitor移動売価Type As Integer = 0    '0:売価下代 or 上代  1:下代or既存売価100円変更
    Public gintOfsetTanto As Integer = 0  '0:振替は通常の処理日を使用  1:商品変の時はOFSETテーブルの店舗と担当を使う
    '+++           gintOfsetTanto呼び出し時は当メソッドsub仕入_商品_売変取消(),
    '+++                              sub仕入_商品_現在庫更新(),sub移動_商品_売変取消(),sub移動_商品_現在庫更新() +++

    Public Function fncStartMain() As Boolean
        ' Returns False, after a message box, only when the common start-up call fails; otherwise
        ' it creates the folders, copies the settings and returns True.
        Dim strErrMsg As String = ""
        Dim 戻り As Boolean

        ' The application folder is the base of every Handy path built in this module.
        gstrAPL_PATH = System.Windows.Forms.Application.StartupPath

        ' The common object is given the start-up folder before its start-up call is made.
        gobjCommDB.mstrPATH = Application.StartupPath
        戻り = gobjCommDB.pfc共通開始(Nothing)
        ' On failure no folders are created and no settings are copied, so the gstrIni/gintIni
        ' globals keep their defaults.
        If 戻り = False Then
            strErrMsg = "プログラム開始できませんでした。強制終了いたします。"
            System.Windows.Forms.MessageBox.Show(strErrMsg, "確認", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Return False
        End If

        '2017/08/22 標準化対応↓
        C_DIR_HANDY = "\Handy" '初期化
        ' Both are reset first so a repeated call starts from the default layout instead of
        ' keeping an earlier choice.
        gstrUserDir = ""      '初期化
        ' Company-number layout: with a company setting of 3 the folder becomes "\Handy3"; CInt
        ' drops any leading zeros of the configured value.
        If Trim(gobjCommDB.Xml初期設定.Xml会社選択) = "888" Then
            C_DIR_HANDY = "\Handy" & CInt(gobjCommDB.Xml初期設定.Xml会社).ToString
        End If
        ' Reads the version resource of clsCommDB.dll in the application folder; GetVersionInfo
        ' throws FileNotFoundException when that file is absent.
        Dim fvi As FileVersionInfo = FileVersionInfo.GetVersionInfo(gstrAPL_PATH & "\clsCommDB.dll")
        ' The dots are removed and Val reads the remaining digits as one number compared with
        ' 2050; when that holds and the system type is 1, the per-user layout replaces the
        ' company-number choice made just above.
        If (Val(fvi.ProductVersion.Replace(".", "")) >= 2050) AndAlso _
           (gobjCommDB.gintSYS_TYPE = 1) Then
            ' With USER_DIR "Users" and user ID "A01" the folder becomes "\Users\A01\Handy" and
            ' gstrUserDir "\Users\A01".
            C_DIR_HANDY = "\" & gobjCommDB.mstrUSER_DIR & "\" & gobjCommDB.gstrUSER_ID & "\Handy"
            gstrUserDir = "\" & gobjCommDB.mstrUSER_DIR & "\" & gobjCommDB.gstrUSER_ID
        End If
        '2017/08/22 標準化対応↑

        Dim strFolderHandy As String = gstrAPL_PATH & C_DIR_HANDY
        ' CreateDirectory also creates missing parent folders, so a nested per-user path is made
        ' in one call.
        If My.Computer.FileSystem.DirectoryExists(strFolderHandy) = False Then
            My.Computer.FileSystem.CreateDirectory(strFolderHandy)
        End If

        ' The backup folder sits inside the working folder and is created after it.
        Dim strFolderBack As String = gstrAPL_PATH & C_DIR_HANDY & C_DIR_BACK
        If My.Computer.FileSystem.DirectoryExists(strFolderBack) = False Then
            My.Computer.FileSystem.CreateDirectory(strFolderBack)
        End If


        ' Straight copies of the XML settings; nothing is range-checked here, and fncInitDB later
        ' reads gintIni会社 and gintIniMATE from these fields.
        gintIni会社 = gobjCommDB.Xml初期設定.Xml会社
        gintIni店舗 = gobjCommDB.Xml初期設定.Xml店舗
        gstrIni名称 = gobjCommDB.Xml初期設定.Xml名称
        gintIni端末 = gobjCommDB.Xml初期設定.Xml端末
        gstrIni端末名称 = gobjCommDB.Xml初期設定.Xml端末名称
        glngIni担当者 = gobjCommDB.Xml初期設定.Xml担当者
        gintInt複数起動 = gobjCommDB.Xml初期設定.Xml複数起動
        gstrIniオラクル = gobjCommDB.Xml初期設定.Xmlオラクル
        gstrIniCSV_READ_PATH = gobjCommDB.Xml初期設定.XmlCSV_READ_PATH
        gstrIniCSV_READ_PATHLast = gobjCommDB.Xml初期設定.XmlCSV_READ_PATHLast
        gintIniCSV_READ_Last = gobjCommDB.Xml初期設定.XmlCSV_READ_Last
        gstrIniCSV_WRITE_PATH = gobjCommDB.Xml初期設定.XmlCSV_WRITE_PATH
        gstrIniCSV_WRITE_PATHLast = gobjCommDB.Xml初期設定.XmlCSV_WRITE_PATHLast
        gintIniCSV_WRITE_Last = gobjCommDB.Xml初期設定.XmlCSV_WRITE_Last
        gstrIniEXCEL_PATH = gobjCommDB.Xml初期設定.XmlEXCEL_PATH
        gstrIniPDF_PATH = gobjCommDB.Xml初期設定.XmlPDF_PATH
        gstrIniLOG_PATH = gobjCommDB.Xml初期設定.XmlLOG_PATH
        gstrIniLOG = gobjCommDB.Xml初期設定.XmlLOG

        gintIni端末Level = gobjCommDB.Xml初期設定.Xml端末Level
        gintIni担当Level = gobjCommDB.Xml初期設定.Xml担当Level
        gintIniメンテMode = gobjCommDB.Xml初期設定.XmlメンテMode
        gblnIni実行chk = gobjCommDB.Xml初期設定.Xml実行チェック  '

        gintIniSuperPassWord = gobjCommDB.Xml初期設定.XmlSuperPassWord

        gintIniPrintNo = gobjCommDB.Xml初期設定.XmlPrintNo

        gintIni検索 = gobjCommDB.Xml初期設定.Xml検索  '
        gintIni処理店舗 = gobjCommDB.Xml初期設定.Xml処理店舗
        gintIni週開始曜日 = gobjCommDB.Xml初期設定.Xml週開始曜日
        gstrIniプリンター = gobjCommDB.Xml初期設定.Xmlプリンター

        gintIni合計検証 = gobjCommDB.Xml初期設定.Xml合計検証
        gintIni複数実行 = gobjCommDB.Xml初期設定.Xml複数実行
        gintIni履歴実行 = gobjCommDB.Xml初期設定.Xml履歴実行


        gintIniMATE = gobjCommDB.Xml初期設定.XmlMATE
        gintIni発仕分配 = gobjCommDB.Xml初期設定.Xml発仕分配
        gintIni伝票変更Pass = gobjCommDB.Xml初期設定.Xml伝票変更Pass
        gintIni伝票削除Pass = gobjCommDB.Xml初期設定.Xml伝票削除Pass
        gintIni下代表示 = gobjCommDB.Xml初期設定.Xml下代表示

        Return True

    End Function
    ''' <summary>
    ''' Returns an empty string on success and a user-facing message otherwise, so callers test for
    ''' a non-empty result. It depends on fncStartMain having filled gintIni会社 and gintIniMATE. On
    ''' an early return, globals already assigned before that point keep their new values.
    ''' </summary>
    Public Function fncInitDB() As String

        '２．ＤＢをオープン
        Dim blnRet As Boolean = gobjCommDB.pfcDBOpen()
        ' An open failure returns before any helper object is created, leaving all gobj fields
        ' Nothing.
        If blnRet = False Then
            Return "データベースに接続できませんでした。強制終了いたします。"
        End If

        ' Raised immediately after opening and never lowered here; errors from this routine reach
        ' the caller as returned strings instead of dialogs.
        gobjCommDB.mblnMsgBox禁止 = True


        ' Each call builds new instances, so calling fncInitDB again replaces any earlier objects.
        gobjHACF = New clsHACF.mclsHACF
        gobjTNATZ = New clsTNAT.ClsTNAT
        gobjIDOTZ = New clsIDOT.ClsIDOT
        gobjSITZ = New clsSITZ.ClsSITZ
        gobjURTZ = New clsURTZ.ClsURTZ

        gobjTENPO = New clsTENPO.mclsTENPO                  '店舗
        gobjSYOHN = New clsSYOHN.mclsSYOHN                  '商品
        gobjSIIRE = New clsSIIRE.mclsSIIRE                  '仕入先
        gobjBUMON = New clsBUMON.mclsBUMON                  '部門
        gobjSETMF = New clsSETMF.mclsSETMF                  '警告情報
        gobjSYOHN_H = New clsSYOHN_H.mclsSYOHN_H            '商品変更
        gobjTAXMF = New clsTAXMF.mclsTAXMF                  '消費税
        gobjMaker = New clsMAKER.mclsMAKER                  'メーカー
        gobj共通TAX = New cls共通.mclsTAX                   '消費税共通処理
        gobj共通JAN = New cls共通.mClsＪＡＮ管理           'JAN管理共通処理
        gobjSName = New clsSNAME.mclsSNAME                  'その他名称
        gobjHACY = New clsHACY.ClsHACY                      '発注残情報
        gobjSystem = New clsSYSTM.mclsSYSTM                 'システムパラメータ
        gobjHinban = New clsHINBAN.mclsHINBAN               '品番マスター
        gobjKmf = New clsKMF.mclsKMF                        'オペレーター名称マスタ

        gFrm集計明細 = New Frm集計明細.mFrm集計明細


        ' All helpers share one connection, so they also share its transaction state; the summary
        ' form receives it through gcnnMate.
        gobjHACF.mcnnMate = gobjCommDB.mcnnMate
        gobjTNATZ.mcnnMate = gobjCommDB.mcnnMate
        gobjIDOTZ.mcnnMate = gobjCommDB.mcnnMate
        gobjSITZ.mcnnMate = gobjCommDB.mcnnMate
        gobjURTZ.mcnnMate = gobjCommDB.mcnnMate

        gobjTENPO.mcnnMate = gobjCommDB.mcnnMate                 '店舗
        gobjSYOHN.mcnnMate = gobjCommDB.mcnnMate                 '商品
        gobjSIIRE.mcnnMate = gobjCommDB.mcnnMate                 '仕入先
        gobjBUMON.mcnnMate = gobjCommDB.mcnnMate                 '部門
        gobjSETMF.mcnnMate = gobjCommDB.mcnnMate                 '警告情報
        gobjSYOHN_H.mcnnMate = gobjCommDB.mcnnMate               '商品変更
        gobjTAXMF.mcnnMate = gobjCommDB.mcnnMate                 '消費税
        gobjMaker.mcnnMate = gobjCommDB.mcnnMate                 'メーカー
        gobjSName.mcnnMate = gobjCommDB.mcnnMate                 'その他名称
        gobjHACY.mcnnMate = gobjCommDB.mcnnMate                 '発注残情報
        gobjSystem.mcnnMate = gobjCommDB.mcnnMate               'システムパラメータ
        gobjHinban.mcnnMate = gobjCommDB.mcnnMate               '品番マスター
        gobjKmf.mcnnMate = gobjCommDB.mcnnMate                  'オペレーター名称マスタ

        gFrm集計明細.gcnnMate = gobjCommDB.mcnnMate


        ' The same helpers also hold a reference to the one gobjCommDB, used for its common
        ' services.
        gobjHACF.mobjcommDB = gobjCommDB
        gobjTNATZ.mobjcommDB = gobjCommDB
        gobjIDOTZ.mobjcommDB = gobjCommDB
        gobjSITZ.mobjcommDB = gobjCommDB
        gobjURTZ.mobjcommDB = gobjCommDB

        gobjTENPO.mobjcommDB = gobjCommDB                       '店舗
        gobjSYOHN.mobjcommDB = gobjCommDB                       '商品
        gobjSIIRE.mobjcommDB = gobjCommDB                       '仕入先
        gobjBUMON.mobjcommDB = gobjCommDB                       '部門
        gobjSETMF.mobjcommDB = gobjCommDB                       '警告情報
        gobjSYOHN_H.mobjcommDB = gobjCommDB                     '商品変更
        gobjTAXMF.mobjcommDB = gobjCommDB                       '消費税
        gobjMaker.mobjcommDB = gobjCommDB                       'メーカー
        gobjSName.mobjcommDB = gobjCommDB                       'その他名称
        gobjHACY.mobjcommDB = gobjCommDB                       '発注残情報
        gobjSystem.mobjcommDB = gobjCommDB                     'システムパラメータ
        gobjHinban.mobjcommDB = gobjCommDB                     '品番マスター
        gobjKmf.mobjcommDB = gobjCommDB                        'オペレーター名称マスタ

        ' Start date and time come from the database after the connection is open.
        gobjCommDB.pfcGetSysdate()
        gintSTART_Date = gobjCommDB.mintSYSDATE
        gintSTART_Time = gobjCommDB.mintSYSDATE_Time

        With gobjSystem         'システム環境マスタ
            ' The buffer is cleared and the company key written into row 0 before the get, because
            ' the lookup is keyed by that row.
            .subシステム_Clear_All()
            .mudtSYSTM(0).mintKAISYA = gintIni会社
            If .fncシステム_get() = True Then
                gint端数処理 = .mudtSYSTM(0).mintHASU

                ' Each limit is replaced only by a positive value; zero keeps the current limit.
                If .mudtSYSTM(0).mintTADENGYO > 0 Then
                    gintMax棚卸行番号 = .mudtSYSTM(0).mintTADENGYO
                End If

                If .mudtSYSTM(0).mintIDDENGYO > 0 Then
                    gintMax移動行番号 = .mudtSYSTM(0).mintIDDENGYO
                End If

                If .mudtSYSTM(0).mintSIDENGYO > 0 Then
                    gintMax仕入行番号 = .mudtSYSTM(0).mintSIDENGYO
                End If

            Else
                ' On failure the row limits keep their previous values and no other-name
                ' parameters are loaded.
                Return "システムパラメータの取得に失敗しました。強制終了いたします。"
            End If
        End With

        '浮動小数点制御

        '〇その他名称：305
        '   （浮動小数点制御の持つ１：四捨五入　０：切捨　２：切上　一律小数点２桁）
        '　　値１を移動計算に使用します。（０：切捨　１：四捨五入　２：切上）
        '　　値２を売上計算に使用します。（０：切捨　１：四捨五入　２：（切上）１円より小数端数金額がある場合１円へ切上）

        ''
        '   固定HT処理のみ  ＞  NNSの制御を引き継ぐ

        With gobjSName
            ' Every lookup below repeats one pattern: write company, main code (999, except 352
            ' for the department table) and sub code into row 0 of the shared buffer, call
            ' fncその他名_get, and copy value 1 or value 2 on success; the target field is reset first
            ' so a failed lookup leaves 0 or False.
            .mudtSNAME(0).mintKAISYA = gintIni会社
            .mudtSNAME(0).mintMAIN = 999
            .mudtSNAME(0).mlngSUB = 40
            gintSyohnTenpoLock = 0
            If gobjSName.fncその他名_get() = True Then
                gintSyohnTenpoLock = gobjSName.mudtSNAME(0).mdecVALUE1
            End If
            ' The lock value is pushed into the product helper so its own lookups use the same
            ' setting.
            gobjSYOHN.mintSyohnTenpoLock = gintSyohnTenpoLock

            '2015/11/20 = その他名称　４９は 下代使用しない、０：未使用   0以外（入力値）：使用
            '2015/11/20 = その他名称　５０は 上代使用しない、０：未使用   0以外（入力値）：使用
            .mudtSNAME(0).mintKAISYA = gintIni会社
            .mudtSNAME(0).mintMAIN = 999
            .mudtSNAME(0).mlngSUB = 49
            gblnColorNameType = False
            ' The flag turns on only when the lookup succeeds and value 1 is positive; zero or a
            ' negative value leaves it False.
            If gobjSName.fncその他名_get() = True And _
                gobjSName.mudtSNAME(0).mdecVALUE1 > 0 Then
                gblnColorNameType = True
            End If

            .mudtSNAME(0).mintKAISYA = gintIni会社
            .mudtSNAME(0).mintMAIN = 999
            .mudtSNAME(0).mlngSUB = 50
            gblnSizeNameType = False
            If gobjSName.fncその他名_get() = True And _
                gobjSName.mudtSNAME(0).mdecVALUE1 > 0 Then
                gblnSizeNameType = True
            End If

            .mudtSNAME(0).mintKAISYA = gintIni会社
            .mudtSNAME(0).mintMAIN = 999
            .mudtSNAME(0).mlngSUB = 57
            gblnUseHT処理日 = False  '2015/11/06
            gblnUse売上PC処理日 = False '2015/11/04
            ' Sub 57 carries two independent switches: value 1 for the terminal date, value 2 for
            ' the PC date on sales.
            If gobjSName.fncその他名_get() = True Then
                '2015/11/06
                If gobjSName.mudtSNAME(0).mdecVALUE1 > 0 Then
                    gblnUseHT処理日 = True '移動・仕入・在庫振替・廃棄
                End If
                If gobjSName.mudtSNAME(0).mdecVALUE2 > 0 Then
                    gblnUse売上PC処理日 = True  '売上
                End If

            End If

            ' Reset before the lookup so that a missing entry always means off.
            gblnPack発注 = False
            .mudtSNAME(0).mintKAISYA = gintIni会社
            .mudtSNAME(0).mintMAIN = 999
            .mudtSNAME(0).mlngSUB = 120
            If gobjSName.fncその他名_get() = True And _
                  gobjSName.mudtSNAME(0).mdecVALUE1 > 0 Then
                gblnPack発注 = True
            End If

            'その他名称（丸め）・・・入出荷を使用するか。
            gblnPack仕入 = False
            .mudtSNAME(0).mintKAISYA = gintIni会社
            .mudtSNAME(0).mintMAIN = 999
            .mudtSNAME(0).mlngSUB = 121
            If gobjSName.fncその他名_get() = True And _
                  gobjSName.mudtSNAME(0).mdecVALUE1 > 0 Then
                gblnPack仕入 = True
            End If

            'その他名称（消化パック実施有無）
            gblnPack棚卸 = False
            .mudtSNAME(0).mintKAISYA = gintIni会社
            .mudtSNAME(0).mintMAIN = 999
            .mudtSNAME(0).mlngSUB = 122
            If gobjSName.fncその他名_get() = True And _
                  gobjSName.mudtSNAME(0).mdecVALUE1 > 0 Then
                gblnPack棚卸 = True
            End If

            'その他名称（消化パック実施有無）
            gblnPack売変 = False
            .mudtSNAME(0).mintKAISYA = gintIni会社
            .mudtSNAME(0).mintMAIN = 999
            .mudtSNAME(0).mlngSUB = 123
            If gobjSName.fncその他名_get() = True And _
                  gobjSName.mudtSNAME(0).mdecVALUE1 > 0 Then
                gblnPack売変 = True
            End If
            'その他名称（消化パック実施有無）
            gblnPack返品 = False
            .mudtSNAME(0).mintKAISYA = gintIni会社
            .mudtSNAME(0).mintMAIN = 999
            .mudtSNAME(0).mlngSUB = 124
            If gobjSName.fncその他名_get() = True And _
                  gobjSName.mudtSNAME(0).mdecVALUE1 > 0 Then
                gblnPack返品 = True
            End If
            'その他名称（消化パック実施有無）
            gblnPack移動 = False
            .mudtSNAME(0).mintKAISYA = gintIni会社
            .mudtSNAME(0).mintMAIN = 999
            .mudtSNAME(0).mlngSUB = 125
            If gobjSName.fncその他名_get() = True And _
                  gobjSName.mudtSNAME(0).mdecVALUE1 > 0 Then
                gblnPack移動 = True
            End If
            'その他名称（消化パック実施有無）
            gblnPack廃棄 = False
            .mudtSNAME(0).mintKAISYA = gintIni会社
            .mudtSNAME(0).mintMAIN = 999
            .mudtSNAME(0).mlngSUB = 126
            If gobjSName.fncその他名_get() = True And _
                  gobjSName.mudtSNAME(0).mdecVALUE1 > 0 Then
                gblnPack廃棄 = True
            End If
            gblnMate2UseSyohn = False
            .mudtSNAME(0).mintKAISYA = gintIni会社
            .mudtSNAME(0).mintMAIN = 999
            .mudtSNAME(0).mlngSUB = 95

            If gobjSName.fncその他名_get() = True And _
                  gobjSName.mudtSNAME(0).mdecVALUE1 > 0 Then
                gblnMate2UseSyohn = True
            End If

            gintRound移動_原価 = 0
            gintRound移動_売価 = 0
            .mudtSNAME(0).mintKAISYA = gintIni会社
            .mudtSNAME(0).mintMAIN = 999
            .mudtSNAME(0).mlngSUB = 303

            If gobjSName.fncその他名_get() = True Then
                ' Decimal values are converted to Integer on assignment, so a fractional stored
                ' value is rounded to a whole number.
                gintRound移動_原価 = gobjSName.mudtSNAME(0).mdecVALUE1
                gintRound移動_売価 = gobjSName.mudtSNAME(0).mdecVALUE2
            End If

            gintRound売上_原価 = 0
            gintRound売上_売価 = 0
            .mudtSNAME(0).mintKAISYA = gintIni会社
            .mudtSNAME(0).mintMAIN = 999
            .mudtSNAME(0).mlngSUB = 304
            If gobjSName.fncその他名_get() = True Then
                gintRound売上_原価 = gobjSName.mudtSNAME(0).mdecVALUE1
                gintRound売上_売価 = gobjSName.mudtSNAME(0).mdecVALUE2
            End If

            gintRound棚卸_原価 = 0
            gintRound棚卸_売価 = 0
            .mudtSNAME(0).mintKAISYA = gintIni会社
            .mudtSNAME(0).mintMAIN = 999
            .mudtSNAME(0).mlngSUB = 305
            If gobjSName.fncその他名_get() = True Then
                gintRound棚卸_原価 = gobjSName.mudtSNAME(0).mdecVALUE1
                gintRound棚卸_売価 = gobjSName.mudtSNAME(0).mdecVALUE2
            End If

            gblnCheck発注範囲 = False
            .mudtSNAME(0).mintKAISYA = gintIni会社
            .mudtSNAME(0).mintMAIN = 999
            .mudtSNAME(0).mlngSUB = 263
            If gobjSName.fncその他名_get() = True And _
                  gobjSName.mudtSNAME(0).mdecVALUE1 > 0 Then
                gblnCheck発注範囲 = True
            End If

            '　発注データを使用する。（商品種類区分２桁、仕入先２桁、部門３桁）
            .mudtSNAME(0).mintKAISYA = gintIni会社
            .mudtSNAME(0).mintMAIN = 999
            .mudtSNAME(0).mlngSUB = 272
            ' Reset before the lookup so a missing entry yields 0.
            gint返品DDATE = 0
            If gobjSName.fncその他名_get = True Then
                gint返品DDATE = gobjSName.mudtSNAME(0).mdecVALUE1
            End If

            .mudtSNAME(0).mintKAISYA = gintIni会社
            .mudtSNAME(0).mintMAIN = 999
            .mudtSNAME(0).mlngSUB = 281
            gint自動伝票番号 = 0
            If gobjSName.fncその他名_get = True Then
                gint自動伝票番号 = gobjSName.mudtSNAME(0).mdecVALUE1
            End If

            .mudtSNAME(0).mintKAISYA = gintIni会社
            .mudtSNAME(0).mintMAIN = 999
            ' Any positive value 1 turns the check on; zero, negative or a missing entry leaves it
            ' off.
            .mudtSNAME(0).mlngSUB = 320
            gblnCheck最小発注数 = False
            If gobjSName.fncその他名_get = True Then
                If gobjSName.mudtSNAME(0).mdecVALUE1 > 0 Then
                    gblnCheck最小発注数 = True
                End If
            End If
            '払い除外店舗
            '   7でＨＴミス入荷処理（メーカー返品）
            .mudtSNAME(0).mintKAISYA = gintIni会社
            .mudtSNAME(0).mintMAIN = 999
            .mudtSNAME(0).mlngSUB = 337
            gint払い除外店舗 = 0
            If gobjSName.fncその他名_get = True Then
                '２０１９
                gint払い除外店舗 = gobjSName.mudtSNAME(0).mdecVALUE1
            End If

            'その他名称　３４５　ＨＴ処理での小計の税計算()
            '０：切上　１：28.5%に統一　２：税率　3:税率を使用しないで計算する
            .mudtSNAME(0).mintKAISYA = gintIni会社
            .mudtSNAME(0).mintMAIN = 999
            .mudtSNAME(0).mlngSUB = 345
            gintHT売価税種別 = 0
            If gobjSName.fncその他名_get = True Then
                gintHT売価税種別 = gobjSName.mudtSNAME(0).mdecVALUE1
            End If

            'その他名称　３４６　２段時の売変額の計算方法
            .mudtSNAME(0).mintKAISYA = gintIni会社
            .mudtSNAME(0).mintMAIN = 999
            .mudtSNAME(0).mlngSUB = 346
            gint2段Type = 0
            If gobjSName.fncその他名_get = True Then
                gint2段Type = gobjSName.mudtSNAME(0).mdecVALUE1
            End If

            .mudtSNAME(0).mintKAISYA = gintIni会社
            .mudtSNAME(0).mintMAIN = 999
            ' Copied as-is from value 1; a missing entry leaves 0.
            .mudtSNAME(0).mlngSUB = 60
            gint定価Tax = 0
            If gobjSName.fncその他名_get = True Then
                gint定価Tax = gobjSName.mudtSNAME(0).mdecVALUE1
            End If

            'その他名称
            '   大分類:66 その他名称　３５２　部門の変換ロジック
            '   小分類:0　その他名称　*1  値１・・・１：使用する　１０４（1bit目が1）を　　　
            '0だけ？　１０１　１０２　１０４　１０６　１０８　１１０
            .mudtSNAME(0).mintKAISYA = gintIni会社
            ' Main code 352 with sub 0 is the only lookup here outside main 999; ConvertBumon
            ' reads the same main code with a department code as the sub.
            .mudtSNAME(0).mintMAIN = 352
            .mudtSNAME(0).mlngSUB = 0
            gint部門変換V1 = 0
            If gobjSName.fncその他名_get = True Then
                gint部門変換V1 = gobjSName.mudtSNAME(0).mdecVALUE1
            End If

            'その他名称　351　HT発注の帳合先　0:発注データ   1:品番マスターから取得
            .mudtSNAME(0).mintKAISYA = gintIni会社
            .mudtSNAME(0).mintMAIN = 999
            .mudtSNAME(0).mlngSUB = 351
            gint帳合先Type = 0
            If gobjSName.fncその他名_get = True Then
                gint帳合先Type = gobjSName.mudtSNAME(0).mdecVALUE1
            End If

            'その他名称　171　JANコード1　0:JANコードから取得   1:JANコードにチェックデジットを付加　　2016/09/16
            .mudtSNAME(0).mintKAISYA = gintIni会社
            .mudtSNAME(0).mintMAIN = 999
            .mudtSNAME(0).mlngSUB = 171
            gintJan1Type = 0
            If gobjSName.fncその他名_get = True Then
                gintJan1Type = gobjSName.mudtSNAME(0).mdecVALUE1
            End If

            .mudtSNAME(0).mintKAISYA = gintIni会社
            .mudtSNAME(0).mintMAIN = 999
            .mudtSNAME(0).mlngSUB = 48
            ' Both prefixes are reset together and only loaded when sub 48 exists.
            gintJan1Hedda = 0
            gintJan2Hedda = 0
            If gobjSName.fncその他名_get = True Then
                gintJan1Hedda = gobjSName.mudtSNAME(0).mdecVALUE1
                gintJan2Hedda = gobjSName.mudtSNAME(0).mdecVALUE2       '2019/02/01
            End If

            ' The check is on the decimal text of the prefix: 45 passes, while 5, 0 or 123 fail,
            ' and a missing entry leaves 0, which also fails, but only when gintIniMATE is 2.
            If gintJan1Hedda.ToString.Length <> 2 And gintIniMATE = 2 Then
                Return "ＪＡＮコード作成パラメータ(先頭２桁）が不正です。" & vbCrLf & _
                               "              強制終了いたします。"
            End If


            ' その他名称（Ｈ振替関連コード）
            .mudtSNAME(0).mintKAISYA = gintIni会社
            .mudtSNAME(0).mintMAIN = 999
            .mudtSNAME(0).mlngSUB = 188
            ' Sub 188 supplies both transfer codes, down from value 1 and up from value 2; both
            ' stay 0 if it is missing.
            gint売価格下振替CD = 0
            gint売価格上振替CD = 0
            If gobjSName.fncその他名_get = True Then
                gint売価格下振替CD = gobjSName.mudtSNAME(0).mdecVALUE1
                gint売価格上振替CD = gobjSName.mudtSNAME(0).mdecVALUE2
            End If


            'その他名称　34の値１に更数量小数桁　＃.###　まで使われる
            .mudtSNAME(0).mintKAISYA = gintIni会社
            .mudtSNAME(0).mintMAIN = 999
            .mudtSNAME(0).mlngSUB = 34
            ' A missing entry means 0 decimal places for quantities.
            gint数量小数桁 = 0
            If gobjSName.fncその他名_get = True Then
                gint数量小数桁 = gobjSName.mudtSNAME(0).mdecVALUE1
            End If

            .mudtSNAME(0).mintKAISYA = gintIni会社
            .mudtSNAME(0).mintMAIN = 999
            .mudtSNAME(0).mlngSUB = 28
            gintIniCYOUAI = 0
            If gobjSName.fncその他名_get = True Then
                gintIniCYOUAI = gobjSName.mudtSNAME(0).mdecVALUE1
            End If

            '仕入 EOS登録のチェック22
            .mudtSNAME(0).mintKAISYA = gintIni会社
            .mudtSNAME(0).mintMAIN = 999
            ' Reset to 0 before the lookup; value 1 of sub 73 becomes the code, so a missing entry
            ' gives 0.
            .mudtSNAME(0).mlngSUB = 73
            gintEOSCD = 0
            If gobjSName.fncその他名_get = True Then
                gintEOSCD = gobjSName.mudtSNAME(0).mdecVALUE1
            End If

            .mudtSNAME(0).mintKAISYA = gintIni会社
            .mudtSNAME(0).mintMAIN = 999
            .mudtSNAME(0).mlngSUB = 372
            gint在庫振替CD = 0
            If gobjSName.fncその他名_get = True Then
                gint在庫振替CD = gobjSName.mudtSNAME(0).mdecVALUE1
            End If

            'その他名称 ３６０
            '0:        移動票　売価下代　(2011/07/29 と同等） デフォルト
            '1：　移動票　売価下代　or 既存売価+100円
            '2：　他（削除）１：売価下代　or 既存売価+100円

            .mudtSNAME(0).mintKAISYA = gintIni会社
            .mudtSNAME(0).mintMAIN = 999
            ' Value 1 of sub 160 is copied directly; a missing entry leaves type 0.
            .mudtSNAME(0).mlngSUB = 160
            gintMonitor移動売価Type = 0
            If gobjSName.fncその他名_get = True Then
                gintMonitor移動売価Type = gobjSName.mudtSNAME(0).mdecVALUE1
            End If

            '１：ＨＴ仕入の歩積値引きは、税込額からの計算する。

            gintRound歩積_原価 = 0
            .mudtSNAME(0).mintKAISYA = gintIni会社
            .mudtSNAME(0).mintMAIN = 999
            .mudtSNAME(0).mlngSUB = 393

            ' Value 1 of sub 393 is copied directly; a missing entry leaves 0.
            If gobjSName.fncその他名_get() = True Then
                gintRound歩積_原価 = gobjSName.mudtSNAME(0).mdecVALUE1
            End If
        End With

        ' Empty string signals success to the caller.
        Return ""   '2015/11/18 追加
    End Function
    '   受信履歴ファイル更新
    '↓　古い履歴ファイル作り替え
    Public Sub subReMake履歴(ByVal str処理日 As String, ByVal str処理結果 As String, _
                             Optional ByVal strRecvFile As String = "")
        ' Rewrites the history file in place: each row is brought to the current column layout,
        ' rows that fail the age check are dropped, and the result replaces the original through
        ' the temp file. When a processing date is passed, it also stamps that date and the result
        ' onto the matching 11-field row.
        Dim strFnameNEW As String = System.Windows.Forms.Application.StartupPath & C_DIR_HANDY & "\" & _
                                 C_FILE_履歴

        Dim strDelimiter As String = ","
        Dim strFields() As String
        Dim intFpos As Integer
        Dim strWk As String = ""
        ' The temp file lives beside the history file in the same working folder.
        Dim strFTEMP As String = gstrAPL_PATH & C_DIR_HANDY & "\" & C_FILE_履歴TEMP

        Dim str受信日時 As String = ""
        ' When str処理日 is given, strRecvFile must hold at least 12 characters or Substring throws.
        If str処理日 <> "" Then
            If IsNumeric(strRecvFile.Substring(0, 12)) = True Then
                ' The format only inserts separators between digit pairs, so "123456789012"
                ' becomes "12/34/56 78:90:12"; a non-numeric prefix leaves the text empty and then
                ' no row can match.
                str受信日時 = CDec(strRecvFile.Substring(0, 12)).ToString("00/00/00 00:00:00")
            End If
        End If

        '2015/10/16 追加
        '  新履歴ファイルを作る際、初回のデータ受信は処理結果無しで作っているので
        '   処理結果を更新する。

        If My.Computer.FileSystem.FileExists(strFnameNEW) = False Then
            ' Nothing to rewrite; the temp file is left untouched.
            Return
        End If

        If My.Computer.FileSystem.FileExists(strFTEMP) Then
            ' Deleted first because kept rows are appended below; a leftover file would be copied
            ' back with stale rows.
            My.Computer.FileSystem.DeleteFile(strFTEMP)
        End If

        Using objHist As New Microsoft.VisualBasic.FileIO.TextFieldParser _
              (strFnameNEW, System.Text.Encoding.Default)

            ' Comma-delimited parsing with the system default encoding, the same encoding used to
            ' write the temp file.
            objHist.SetDelimiters(strDelimiter)

            While Not objHist.EndOfData
                strFields = objHist.ReadFields()
                strWk = ""

                ' Dispatch on field count: 10 and 11 fields are the older layouts, anything else
                ' goes to the general branch.
                Select Case strFields.Length
                    ' Ten fields are widened to 13 by inserting a blank file name after field 4
                    ' and appending "---" for result and user.
                    Case 10     'ファイル名が無い
                        strWk += strFields(0) & ","  '処理日付
                        strWk += strFields(1) & ","  '処理時刻
                        strWk += strFields(2) & ","  '会社
                        strWk += strFields(3) & ","  '号機
                        strWk += strFields(4) & ","  '機種名
                        strWk += " ,"                'ファイル名
                        strWk += strFields(5) & ","  '受信日付
                        strWk += strFields(6) & ","  '受信時刻
                        strWk += strFields(7) & ","  '処理件数
                        strWk += strFields(8) & ","  '処理区分
                        strWk += strFields(9) & ","  'カウント
                        strWk += "---,"              '処理結果
                        strWk += "---"               'ユーザー
                    ' Eleven fields are copied unchanged and become 13 only when this call's
                    ' receive time matches.
                    Case 11
                        strWk += strFields(0) & ","  '処理日付
                        strWk += strFields(1) & ","  '処理時刻
                        strWk += strFields(2) & ","  '会社
                        strWk += strFields(3) & ","  '号機
                        strWk += strFields(4) & ","  '機種名
                        strWk += strFields(5) & ","  'ファイル名
                        strWk += strFields(6) & ","  '受信日付
                        strWk += strFields(7) & ","  '受信時刻
                        strWk += strFields(8) & ","   '処理件数
                        strWk += strFields(9) & ","   '処理区分
                        strWk += strFields(10)        'カウント
                        '↓ 追加　　　　　　　　　　　　　　↓
                        If str処理日 <> "" Then
                            ' Only a row whose field 9 equals the formatted receive time exactly
                            ' is stamped; other 11-field rows stay as they are and can be stamped
                            ' by a later call.
                            If str受信日時 = strFields(9) Then
                                strWk = strWk & "," & str処理日 & "," & str処理結果
                            End If
                        End If
                        '↑ 追加　　　　　　　　　　　　　　↑
                    Case Else
                        'ファイル名が入っている　またはアクセスした時のバグ
                        '　先の方が既に開かれていた場合などに発生　その時は受信時刻は00:00:00となる（2009/05/23）
                        '12桁にする
                        If strFields(9).Length < 15 Then
                            ' Field 9 shorter than 15 characters gets a two-digit prefix chosen by
                            ' Val of its leading digits: "05/..." reads 5 and gets "08/", while
                            ' "11/..." reads 11 and text without leading digits reads 0, both
                            ' getting "07/".
                            intFpos = Val(strFields(9))
                            If intFpos > 8 Or intFpos = 0 Then
                                strFields(9) = "07/" & strFields(9)
                            Else
                                strFields(9) = "08/" & strFields(9)
                            End If
                        End If
                        ' Fields are rejoined with plain commas and no quoting, keeping the
                        ' original field count.
                        For intFpos = 0 To strFields.Length - 2
                            strWk += strFields(intFpos) & ","
                        Next
                        strWk += strFields(strFields.Length - 1)
                End Select

                '受信計算　
                '  2015/10/08 のデータだろう が　2008/07/12 とか2009/05/23など、
                'のデータしかない場合、末尾が～|であれば、ファイルは新しいだろう　と
                'いう事で取り込まれたと思われるので取得しない
                If fncCheckOldData(strFields(9)) = True Then
                    ' Only rows for which fncCheckOldData accepts field 9 are kept; each append
                    ' opens and closes the temp file.
                    My.Computer.FileSystem.WriteAllText(strFTEMP, strWk & vbCrLf, True, System.Text.Encoding.Default)
                End If
            End While
        End Using

        ' If every row was dropped no temp file exists, so the original history stays as it was
        ' instead of becoming empty.
        If My.Computer.FileSystem.FileExists(strFTEMP) Then
            My.Computer.FileSystem.CopyFile(strFTEMP, strFnameNEW, True)
        End If
    End Sub

    ''' <summary>
    ''' Appends one line of the form "current time : text" using the default encoding; WriteAllText
    ''' creates the file when absent but not its folder, which fncStartMain has made.
    ''' </summary>
    Public Sub subPutLog(ByVal strSummary As String)
        Dim strFnameLOG As String = System.Windows.Forms.Application.StartupPath & C_DIR_HANDY & "\" & _
                         C_FILE_LOG
        Dim strContents As String
        strContents = Now.ToString & " : " & strSummary & vbCrLf

        My.Computer.FileSystem.WriteAllText(strFnameLOG, strContents, True, System.Text.Encoding.Default)

    End Sub

    '古すぎる受信日付はファイルに残らない
    '　年末年始の旧年日付や受信ミスの旧年日付を防ぐ
    Private Function fncCheckOldData(ByVal strRecvDate As String) As Boolean
        Dim inti As Integer
        Dim str受信日付 As String

        ' Returns False only for a parsed date older than two months before today; any other
        ' shape, and any parse error, returns True so the row is kept.
        Try
            inti = strRecvDate.IndexOf(" "c)
            ' Only text whose first space is at index 8, as in "yy/MM/dd hh:mm:ss", is checked;
            ' "20" is prefixed to make a four-digit year before CDate.
            If inti = 8 Then
                str受信日付 = "20" & strRecvDate.Substring(0, 8)
                ' Dates exactly two months back are kept; only strictly earlier ones are rejected.
                If CDate(str受信日付) < Today.AddMonths(-2) Then
                    Return False
                End If
            End If
        Catch ex As Exception
            ' A date CDate cannot read is logged and the row is still kept.
            subPutLog("履歴ﾌｧｲﾙの受信日付ﾁｪｯｸ :" & strRecvDate & "  " & ex.Message)
        End Try
        Return True
    End Function

    ''' <summary>
    ''' Cuts one fixed-width line into strRowData using the widths in frmH0601MT.gudtMyIni, in
    ''' HtFldNum order. Reading starts at index 1, so the line's first character is skipped. The
    ''' array must have at least 14 slots, and a line shorter than 1 plus the sum of the widths
    ''' makes Substring throw.
    ''' </summary>
    Public Sub subToArrayHtFormat(ByVal str1Line As String, ByRef strRowData() As String)
        Dim intPos As Integer = 1
        With frmH0601MT
            ' With 区分 width 2 and 店番 width 3, 区分 is taken from index 1 for 2 characters, 店番 from
            ' index 3 for 3, and the next field starts at index 6.
            intPos = 1
            strRowData(HtFldNum.区分) = str1Line.Substring(intPos, .gudtMyIni.Xml桁数_区分) : intPos = intPos + .gudtMyIni.Xml桁数_区分
            strRowData(HtFldNum.店番) = str1Line.Substring(intPos, .gudtMyIni.Xml桁数_店番) : intPos = intPos + .gudtMyIni.Xml桁数_店番
            strRowData(HtFldNum.号機) = str1Line.Substring(intPos, .gudtMyIni.Xml桁数_号機) : intPos = intPos + .gudtMyIni.Xml桁数_号機
            strRowData(HtFldNum.汎用) = str1Line.Substring(intPos, .gudtMyIni.Xml桁数_汎用) : intPos = intPos + .gudtMyIni.Xml桁数_汎用
            strRowData(HtFldNum.商品) = str1Line.Substring(intPos, .gudtMyIni.Xml桁数_JAN) : intPos = intPos + .gudtMyIni.Xml桁数_JAN
            strRowData(HtFldNum.数量) = str1Line.Substring(intPos, .gudtMyIni.Xml桁数_数量) : intPos = intPos + .gudtMyIni.Xml桁数_数量
            strRowData(HtFldNum.日付) = str1Line.Substring(intPos, .gudtMyIni.Xml桁数_日付) : intPos = intPos + .gudtMyIni.Xml桁数_日付
            strRowData(HtFldNum.時刻) = str1Line.Substring(intPos, .gudtMyIni.Xml桁数_時刻) : intPos = intPos + .gudtMyIni.Xml桁数_時刻
            strRowData(HtFldNum.担当) = str1Line.Substring(intPos, .gudtMyIni.Xml桁数_担当) : intPos = intPos + .gudtMyIni.Xml桁数_担当
            strRowData(HtFldNum.仕入) = str1Line.Substring(intPos, .gudtMyIni.Xml桁数_仕入先) : intPos = intPos + .gudtMyIni.Xml桁数_仕入先
            strRowData(HtFldNum.帳合) = str1Line.Substring(intPos, .gudtMyIni.Xml桁数_帳合先) : intPos = intPos + .gudtMyIni.Xml桁数_帳合先
            strRowData(HtFldNum.原価) = str1Line.Substring(intPos, .gudtMyIni.Xml桁数_原価) : intPos = intPos + .gudtMyIni.Xml桁数_原価
            strRowData(HtFldNum.売価) = str1Line.Substring(intPos, .gudtMyIni.Xml桁数_売価) : intPos = intPos + .gudtMyIni.Xml桁数_売価
            ' The last field does not advance the position; anything after it on the line is
            ' ignored.
            strRowData(HtFldNum.部門FLG) = str1Line.Substring(intPos, .gudtMyIni.Xml桁数_部門FLG)

        End With

    End Sub

    ''' <summary>
    ''' Maps a department code through main code 352 with the department as the sub code: when that
    ''' entry exists its value 1 is returned, otherwise the parsed code itself. It overwrites row 0
    ''' of the shared other-name buffer, so values from an earlier lookup are lost.
    ''' </summary>
    Public Function ConvertBumon(strBumon As String) As Integer

        Dim intBMN As Integer = modMyTool.fncCheck_CInt(strBumon)

        With gobjSName
            .mudtSNAME(0).mintKAISYA = gintIni会社
            .mudtSNAME(0).mintMAIN = 352
            .mudtSNAME(0).mlngSUB = intBMN
            If gobjSName.fncその他名_get = True Then
                intBMN = gobjSName.mudtSNAME(0).mdecVALUE1
            End If
        End With

        Return intBMN

    End Function

    ''' <summary>
    ''' Keeps the first 7 characters and appends five zeros, so "1234567..." becomes 123456700000,
    ''' then lets the JAN helper rework it; the helper's output replaces the value only when
    ''' fncＪＡＮ_Chk_Add returns True. Input shorter than 7 characters makes Substring throw, and
    ''' non-digit text makes CLng throw.
    ''' </summary>
    Public Function ConvertJan(strJan As String) As Long

        Dim lngJan As Long = CLng(strJan.Substring(0, 7) & StrDup(5, "0"c))

        gobj共通JAN.mlngInJAN = lngJan
        If gobj共通JAN.fncＪＡＮ_Chk_Add Then
            lngJan = gobj共通JAN.mlngOutJAN
        End If

        Return lngJan

    End Function

    ''' <summary>
    ''' Returns 0 with an open reader in drdMate, or -1 with drdMate Nothing after logging the SQL.
    ''' The caller owns the reader and has to close it, as GetEosCode does.
    ''' </summary>
    Public Function dbRead(ByVal strSQL As String, ByRef drdMate As OracleDataReader) As Integer
        Dim objCmd As New OracleCommand
        Dim intRtn As Integer = 0

        Try
            ' Cleared first so a failure leaves Nothing, letting callers test the reader with Is
            ' Nothing.
            drdMate = Nothing
            With objCmd
                .CommandText = strSQL
                .Connection = gobjCommDB.mcnnMate
            End With
            drdMate = objCmd.ExecuteReader

        Catch ex As Exception
            gobjCommDB.psbログ出力ERR(gstrPGMID, strSQL, Nothing)
            intRtn = -1
        Finally
            ' The command is disposed on both paths while the reader is handed back to the caller.
            objCmd.Dispose()
        End Try
        Return intRtn

    End Function

    ''' <summary>
    ''' Returns the row count from ExecuteNonQuery, or -1 after logging when the statement throws;
    ''' the statement joins the given transaction only when one is passed.
    ''' </summary>
    Public Function dbWrite(ByVal strSQL As String, _
                            Optional ByVal dbTransact As OracleTransaction = Nothing) As Integer
        Dim objCmd As New OracleCommand
        Dim intRtn As Integer = 0

        Try
            With objCmd
                .CommandType = CommandType.Text
                .CommandText = strSQL
                .Connection = gobjCommDB.mcnnMate

                If Not dbTransact Is Nothing Then
                    .Transaction = dbTransact
                End If
            End With
            ' Under ADO.NET rules a statement other than INSERT, UPDATE or DELETE also reports -1,
            ' the same value as the failure path.
            intRtn = objCmd.ExecuteNonQuery

        Catch ex As Exception
            ' Write failures go to a different logging method than read failures in dbRead.
            gobjCommDB.psbログ出力ERR_LOG(gstrPGMID, strSQL, Nothing)
            intRtn = -1
        Finally
            objCmd.Dispose()
        End Try
        Return intRtn

    End Function

    ''' <summary>
    ''' Returns the EOS code for a company, store and JAN, or 0 when no row exists, the column is
    ''' NULL or the read fails.
    ''' </summary>
    Public Function GetEosCode(ByVal intTenpo As Integer, ByVal lngJan As Long) As Integer

        Dim strSql As String = ""
        Dim intRet As Integer = 0
        Dim drdMate As OracleDataReader = Nothing

        ' nvl turns a NULL code into 0, and every value joined into the SQL text is numeric, so
        ' only digits and a sign enter it.
        strSql = strSql & "select nvl(EOSCD, 0) as CD from EOSCD"
        strSql = strSql & " where KAISYA  = " & gintIni会社.ToString
        strSql = strSql & "   and TENPO = " & intTenpo.ToString
        strSql = strSql & "   and JAN = " & lngJan.ToString

        If dbRead(strSql, drdMate) = 0 Then
            If drdMate.Read Then
                ' Only the first row is read; further matching rows are ignored.
                intRet = drdMate.Item(0)
            End If
        End If

        ' Closes the reader whenever dbRead opened one, whether or not a row was found.
        If drdMate Is Nothing = False Then
            drdMate.Close()
        End If

        Return intRet

    End Function

End Module
