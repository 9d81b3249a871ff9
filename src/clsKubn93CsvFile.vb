' Builds a CSV of products whose category field is "93", taken from a text file of fixed-format
' records. MakeFile splits each line with subToArrayHtFormat and turns each matching product code
' into a clsKubn93CsvData, which runs one database query per line. The rows, under a header, are
' appended to the destination file. Contains scans the same source file only to report whether any
' such line exists. Failures in MakeFile are turned into ErrMessage rather than thrown.
Imports System.IO
Imports System.Text
Public Class clsKubn93CsvFile

    Private _fileHtAll As String

    Private _errMessage As String

    Public Property ErrMessage As String
        Get
            Return _errMessage
        End Get
        Protected Set(value As String)
            _errMessage = value
        End Set
    End Property

    Public Sub New(fileHtAll As String)

        _fileHtAll = fileHtAll

        _errMessage = String.Empty

    End Sub

    ''' <summary>
    ''' CSV作成
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function MakeFile(DestFile As String) As Boolean

        Dim kubn93List As List(Of String) = New List(Of String)

        Try
            Using reader As StreamReader = New StreamReader(_fileHtAll, Encoding.Default)

                While Not reader.EndOfStream

                    ' Holds 14 fields, indexes 0 to 13, filled by subToArrayHtFormat.
                    Dim str(13) As String
                    Dim data As clsKubn93CsvData
                    Dim cd As Long

                    subToArrayHtFormat(reader.ReadLine(), str)

                    If str(HtFldNum.区分).CompareTo("93") = 0 Then
                        ' A product code that is not numeric throws here, and the outer Catch then
                        ' stops the whole file.
                        cd = CType(str(HtFldNum.商品), Long)
                        ' Passes the global start date as the issue date, so only sales ending
                        ' after it appear.
                        data = New clsKubn93CsvData(gintSTART_Date, gintIni店舗, cd, gobjCommDB)
                        kubn93List.Add(data.ToString())
                    End If

                End While
            End Using

            If kubn93List.Count > 0 Then

                '項目名
                kubn93List.Insert(0, "商品ｺｰﾄﾞ,商品名,売価,特売1開始,特売1終了,特売1売価,特売2開始,特売2終了,特売2売価")

                ' The lines are appended to any existing content, so running this twice on one
                ' file adds a second header and a second set of rows.
                File.AppendAllLines(DestFile, kubn93List, Encoding.Default)

                ErrMessage = String.Empty

                Return True
            Else
                ErrMessage = "対象データが在りません。"

                Return False
            End If


        Catch ex As Exception

            ErrMessage = "ＣＳＶファイルの作成に失敗しました。 " & ex.Message

            Return False
        End Try

    End Function

    ''' <summary>
    ''' Returns as soon as one category-93 line is found. If none is found, the function ends
    ''' without a Return and so gives False.
    ''' </summary>
    Public Function Contains() As Boolean

        If File.Exists(_fileHtAll) Then
            Using reader As StreamReader = New StreamReader(_fileHtAll, Encoding.Default)

                While Not reader.EndOfStream

                    Dim str(13) As String

                    subToArrayHtFormat(reader.ReadLine(), str)

                    If str(HtFldNum.区分).CompareTo("93") = 0 Then
                        Return True
                    End If

                End While
            End Using
        Else
            Return False
        End If

    End Function

End Class
