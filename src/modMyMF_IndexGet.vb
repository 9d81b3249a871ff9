' Builds and caches code-to-name lookup tables for shops, suppliers, departments, makers and other
' name categories, and turns a code back into its name. Each loader creates its module-level
' DataTable on first use, with an Integer primary key CD and a String NM column. It then sets the
' company from gintIni会社 on a shared master object, asks that object to fill the table, and binds
' the table to a ComboBox when one is passed. fncGetNM_MyTable reads names from whichever table a
' loader has prepared, so the loader must run before lookups against its table.
Option Explicit On
Imports H0601MH.modH0601MT
Module modMyMF_IndexGet


    ''' <summary>
    ''' Once created, each table lasts for the whole program and later loader calls reuse the same
    ''' instance, so every ComboBox bound to it shows the same rows.
    ''' </summary>
    Public gdtbTENPO As DataTable
    Public gdtbSIIRE As DataTable
    Public gdtbTANTO As DataTable
    Public gdtbBUMON As DataTable

    Public gdtbCOLOR As DataTable
    Public gdtb季節 As DataTable
    Public gdtbSIZE As DataTable


    ''' <summary>
    ''' Returned by fncGetNM_MyTable when the table exists but holds no row for the requested code.
    ''' </summary>
    Public Const C_NM_NG As String = "未登録"


    Public gdtbMAKER As DataTable

    ''' <summary>
    ''' 店Indexの生成・指定がある場合設定
    ''' </summary>
    ''' <param name="ctrl"></param>
    Public Sub subMF_Index_Get_Tenpo(Optional ByRef ctrl As ComboBox = Nothing)
        Dim aryColumns(0) As DataColumn


        ' The schema is built only once. CD must be the primary key because fncGetNM_MyTable finds
        ' rows with Rows.Find, which needs one.
        If gdtbTENPO Is Nothing Then
            gdtbTENPO = New DataTable
            '主キー CD
            aryColumns(0) = gdtbTENPO.Columns.Add("CD", GetType(Integer))
            gdtbTENPO.PrimaryKey = aryColumns
            gdtbTENPO.Columns.Add("NM", GetType(String))
        End If
        With gobjTENPO
            ' The company is set on the shared object before each fill rather than once, so each
            ' reload uses the value gintIni会社 holds at that moment.
            .mintKAISYA = gintIni会社
            .fncSQL_DataTable_Index_Get(gdtbTENPO)
        End With
        If Not (ctrl Is Nothing) Then
            With ctrl
                ' Only DisplayMember is set, so the list shows NM text and no ValueMember is
                ' defined for the code.
                .DataSource = gdtbTENPO
                .DisplayMember = "NM"
            End With
        End If
    End Sub

    ''' <summary>
    ''' 仕入Indexの生成・指定がある場合設定
    ''' </summary>
    ''' <param name="ctrl"></param>
    Public Sub subMF_Index_Get_Siire(Optional ByRef ctrl As ComboBox = Nothing)
        Dim aryColumns(0) As DataColumn


        If gdtbSIIRE Is Nothing Then
            gdtbSIIRE = New DataTable
            '主キー CD
            aryColumns(0) = gdtbSIIRE.Columns.Add("CD", GetType(Integer))
            gdtbSIIRE.PrimaryKey = aryColumns
            gdtbSIIRE.Columns.Add("NM", GetType(String))
        End If
        With gobjSIIRE
            .mintKAISYA = gintIni会社
            .fncSQL_DataTable_Index_Get(gdtbSIIRE)
        End With

        If Not (ctrl Is Nothing) Then
            With ctrl
                .DataSource = gdtbSIIRE
                .DisplayMember = "NM"
            End With
        End If
    End Sub
    ''' <summary>
    ''' 部門Indexの生成・指定がある場合設定
    ''' </summary>
    ''' <param name="ctrl"></param>
    Public Sub subMF_Index_Get_Bumon(Optional ByRef ctrl As ComboBox = Nothing)
        Dim aryColumns(0) As DataColumn

        If gdtbBUMON Is Nothing Then
            gdtbBUMON = New DataTable
            '主キー CD
            aryColumns(0) = gdtbBUMON.Columns.Add("CD", GetType(Integer))
            gdtbBUMON.PrimaryKey = aryColumns
            gdtbBUMON.Columns.Add("NM", GetType(String))
        End If
        With gobjBUMON
            .mintKaisya = gintIni会社
            .fncSQL_DataTable_Index_Get(gdtbBUMON)
        End With
        If Not ctrl Is Nothing Then
            With ctrl
                .DataSource = gdtbBUMON
                .DisplayMember = "NM"
            End With
        End If
    End Sub

    ''' <summary>
    ''' メーカーインデックス生成
    ''' </summary>
    ''' <param name="ctrl"></param>
    Public Sub subMF_Index_Get_Maker(Optional ByRef ctrl As ComboBox = Nothing)
        Dim aryColumns(0) As DataColumn

        If gdtbMAKER Is Nothing Then
            gdtbMAKER = New DataTable
            '主キー CD
            aryColumns(0) = gdtbMAKER.Columns.Add("CD", GetType(Integer))
            gdtbMAKER.PrimaryKey = aryColumns
            gdtbMAKER.Columns.Add("NM", GetType(String))
        End If
        With gobjMaker
            .mintKaisya = gintIni会社
            .fncSQL_DataTable_Index_Get(gdtbMAKER)
        End With
        If Not ctrl Is Nothing Then
            With ctrl
                .DataSource = gdtbMAKER
                .DisplayMember = "NM"
            End With
        End If
    End Sub

    ''' <summary>
    ''' 種別コードから種名取得
    ''' </summary>
    ''' <param name="dtb"></param>
    Public Sub subMF_Index_Get_その他名(ByRef dtb As DataTable, ByVal intMainKey As Integer, Optional ByRef ctrl As ComboBox = Nothing)
        ' dtb is passed ByRef so that a table created here is handed back to the caller's
        ' variable, which can be one of this module's tables such as gdtbCOLOR. A table that
        ' already exists is reused with its current schema.
        Dim aryColumns(0) As DataColumn
        ' These two fixed values are passed unchanged to fncMainDBTable together with intMainKey.
        Dim intGetMeisyoCode As Long = 1
        Dim lngListCode As Long = 0

        If dtb Is Nothing Then
            dtb = New DataTable
            '主キー CD
            aryColumns(0) = dtb.Columns.Add("CD", GetType(Integer))
            dtb.PrimaryKey = aryColumns
            dtb.Columns.Add("NM", GetType(String))
        End If

        With gobjSName
            .mintKaisya = gintIni会社
            .fncMainDBTable(dtb, intMainKey, intGetMeisyoCode, lngListCode)
        End With
        If Not ctrl Is Nothing Then
            With ctrl
                .DataSource = dtb
                .DisplayMember = "NM"
            End With
        End If

    End Sub


    Public Function fncGetNM_MyTable(ByVal dtb As DataTable, ByVal objCD As Object) As String
        '戻り値
        Dim strNM As String = C_NM_NG
        Dim aryFind(0) As Object
        Dim drw As DataRow

        ' A table that was never loaded yields an empty string, while a loaded table without the
        ' code yields C_NM_NG, so callers can tell the two cases apart.
        If dtb Is Nothing Then
            Return ""
        End If

        ' The key goes into a one-element array to match the single-column CD primary key used by
        ' Rows.Find.
        aryFind(0) = objCD
        drw = dtb.Rows.Find(aryFind)
        If Not (drw Is Nothing) Then
            strNM = drw("NM").ToString
        End If
        Return strNM
    End Function
End Module
