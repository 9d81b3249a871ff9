' Stand-in for ODP.NET (Oracle.DataAccess.Client) and the Oracle head-office server.
' Neither can be had here: every statement is handed on to a MariaDB server (sql_mode ORACLE,
' EMPTY_STRING_IS_NULL) through MySqlConnector, and the part of an Oracle server's work that
' MariaDB lacks is done here: (+) outer joins, :name binds, matched-row counts, readers that
' outlive their command, several open readers and commands joining the open transaction.
Imports System.Text.RegularExpressions
Imports MySqlConnector

Namespace Oracle.DataAccess.Client

    ''' <summary>Stand-in for ODP.NET OracleConnection, on a MariaDB connection.</summary>
    Public Class OracleConnection
        Implements IDisposable

        Public Property ConnectionString As String
        Friend mcnnDB As MySqlConnection
        Friend mtrnOpen As OracleTransaction

        Public Sub New()
        End Sub

        Public Sub New(ByVal strConnect As String)
            ConnectionString = strConnect
        End Sub

        Public ReadOnly Property State As ConnectionState
            Get
                If mcnnDB Is Nothing Then Return ConnectionState.Closed
                Return mcnnDB.State
            End Get
        End Property

        ''' <summary>Oracle style "User Id=..;Password=..;Data Source=host[:port]/database" to a MariaDB one.</summary>
        Private Function ToMariaDbConnect() As String
            Dim b As New MySqlConnectionStringBuilder
            For Each strPart As String In ConnectionString.Split(";"c)
                Dim i As Integer = strPart.IndexOf("="c)
                If i <= 0 Then Continue For
                Dim strKey As String = strPart.Substring(0, i).Trim.ToUpperInvariant.Replace(" ", "")
                Dim strVal As String = strPart.Substring(i + 1).Trim
                ' Any other key, such as Pooling or Connection Timeout, is dropped here, whereas
                ' ODP.NET honours it.
                Select Case strKey
                    Case "USERID", "UID", "USER" : b.UserID = strVal
                    Case "PASSWORD", "PWD" : b.Password = strVal
                    ' A Data Source with no "/" is taken whole as a host name, and one with no ":"
                    ' uses MariaDB's default port. ODP.NET would instead resolve a TNS alias or
                    ' use the Oracle listener's port.
                    Case "DATASOURCE"
                        Dim strHost As String = strVal.TrimStart("/"c)
                        Dim j As Integer = strHost.IndexOf("/"c)
                        If j >= 0 Then
                            b.Database = strHost.Substring(j + 1)
                            strHost = strHost.Substring(0, j)
                        End If
                        j = strHost.LastIndexOf(":"c)
                        If j >= 0 Then
                            b.Port = CUInt(strHost.Substring(j + 1))
                            strHost = strHost.Substring(0, j)
                        End If
                        b.Server = strHost
                End Select
            Next
            b.UseAffectedRows = False      ' ExecuteNonQuery gives the rows matched, as Oracle does
            b.AllowUserVariables = True
            b.CharacterSet = "utf8mb4"
            ' Each Open gets a new, unpooled session here, whereas ODP.NET pools connections by
            ' default.
            b.Pooling = False
            Return b.ConnectionString
        End Function

        ''' <summary>
        ''' Each call opens a new MariaDB session and replaces the reference to any earlier one
        ''' without closing it. ODP.NET throws InvalidOperationException when the connection is
        ''' already open.
        ''' </summary>
        Public Sub Open()
            mcnnDB = New MySqlConnection(ToMariaDbConnect())
            mcnnDB.Open()
            Using cmd As New MySqlCommand("SET SESSION sql_mode='ORACLE,EMPTY_STRING_IS_NULL'", mcnnDB)
                cmd.ExecuteNonQuery()
            End Using
        End Sub

        Public Sub Close()
            If mcnnDB IsNot Nothing Then mcnnDB.Close()
            mtrnOpen = Nothing
        End Sub

        Public Function BeginTransaction() As OracleTransaction
            mtrnOpen = New OracleTransaction(Me, mcnnDB.BeginTransaction())
            Return mtrnOpen
        End Function

        Public Sub Dispose() Implements IDisposable.Dispose
            Close()
        End Sub
    End Class

    ''' <summary>Stand-in for ODP.NET OracleTransaction.</summary>
    Public Class OracleTransaction
        Implements IDisposable

        Private ReadOnly mcnnOwner As OracleConnection
        Friend ReadOnly mtrnDB As MySqlTransaction

        Friend Sub New(ByVal cnn As OracleConnection, ByVal trn As MySqlTransaction)
            mcnnOwner = cnn
            mtrnDB = trn
        End Sub

        Public ReadOnly Property Connection As OracleConnection
            Get
                Return mcnnOwner
            End Get
        End Property

        Public Sub Commit()
            mtrnDB.Commit()
            If mcnnOwner.mtrnOpen Is Me Then mcnnOwner.mtrnOpen = Nothing
        End Sub

        Public Sub Rollback()
            mtrnDB.Rollback()
            If mcnnOwner.mtrnOpen Is Me Then mcnnOwner.mtrnOpen = Nothing
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            If mcnnOwner.mtrnOpen Is Me Then Rollback()
        End Sub
    End Class

    ''' <summary>Stand-in for ODP.NET OracleParameter (name and value).</summary>
    Public Class OracleParameter
        Public Property ParameterName As String
        Public Property Value As Object

        Public Sub New(ByVal strName As String, ByVal objValue As Object)
            ParameterName = strName
            Value = objValue
        End Sub
    End Class

    ''' <summary>Stand-in for ODP.NET OracleParameterCollection.</summary>
    Public Class OracleParameterCollection
        Inherits List(Of OracleParameter)

        Public Overloads Function Add(ByVal strName As String, ByVal objValue As Object) As OracleParameter
            Dim prm As New OracleParameter(strName, objValue)
            MyBase.Add(prm)
            Return prm
        End Function
    End Class

    ''' <summary>Stand-in for ODP.NET OracleCommand: the statement runs on MariaDB.</summary>
    Public Class OracleCommand
        Implements IDisposable

        Public Property CommandText As String
        ''' <summary>
        ''' This value is kept but never passed to MariaDB, so a StoredProcedure command sends
        ''' CommandText as a plain statement, whereas ODP.NET would call the named procedure.
        ''' </summary>
        Public Property CommandType As CommandType = CommandType.Text
        Public Property Connection As OracleConnection
        Public Property Transaction As OracleTransaction
        Public ReadOnly Property Parameters As New OracleParameterCollection

        Public Sub New()
        End Sub

        Public Sub New(ByVal strSQL As String, ByVal cnn As OracleConnection)
            CommandText = strSQL
            Connection = cnn
        End Sub

        Private Function MakeCommand() As MySqlCommand
            Dim cmd As New MySqlCommand(OracleSql.ToMariaDb(CommandText), Connection.mcnnDB)
            ' As ODP.NET, a command on a connection with an open transaction joins it, whatever .Transaction holds.
            If Connection.mtrnOpen IsNot Nothing Then cmd.Transaction = Connection.mtrnOpen.mtrnDB
            ' Parameters are matched to :name markers by name here, in any order, with a leading
            ' colon dropped. ODP.NET binds by position unless BindByName is set, so there the
            ' order of the list matters.
            For Each prm As OracleParameter In Parameters
                cmd.Parameters.AddWithValue("@" & prm.ParameterName.TrimStart(":"c), prm.Value)
            Next
            Return cmd
        End Function

        Public Function ExecuteNonQuery() As Integer
            Using cmd As MySqlCommand = MakeCommand()
                Return cmd.ExecuteNonQuery()
            End Using
        End Function

        ''' <summary>
        ''' MariaDB's value is returned as is, so, unlike ExecuteReader, a DECIMAL 165.000 keeps its
        ''' scale here.
        ''' </summary>
        Public Function ExecuteScalar() As Object
            Using cmd As MySqlCommand = MakeCommand()
                Return cmd.ExecuteScalar()
            End Using
        End Function

        ''' <summary>The result is read whole, so the reader outlives the command and several may be open.</summary>
        Public Function ExecuteReader() As OracleDataReader
            Using cmd As MySqlCommand = MakeCommand()
                Using rdr As MySqlDataReader = cmd.ExecuteReader()
                    Dim strNames(rdr.FieldCount - 1) As String
                    For i As Integer = 0 To rdr.FieldCount - 1
                        strNames(i) = rdr.GetName(i)
                    Next
                    Dim lstRows As New List(Of Object())
                    While rdr.Read()
                        Dim objRow(rdr.FieldCount - 1) As Object
                        rdr.GetValues(objRow)
                        For i As Integer = 0 To objRow.Length - 1
                            ' Oracle's NUMBER keeps no scale: a DECIMAL 165.000 comes back as 165
                            If TypeOf objRow(i) Is Decimal Then objRow(i) = DirectCast(objRow(i), Decimal) / 1.0000000000000000000000000000D
                        Next
                        lstRows.Add(objRow)
                    End While
                    Return New OracleDataReader(strNames, lstRows)
                End Using
            End Using
        End Function

        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub
    End Class

    ''' <summary>Stand-in for ODP.NET OracleDataReader over a result read whole.</summary>
    Public Class OracleDataReader
        Implements IDisposable

        Private ReadOnly mstrNames() As String
        Private ReadOnly mlstRows As List(Of Object())
        Private mintRow As Integer = -1

        Friend Sub New(ByVal strNames() As String, ByVal lstRows As List(Of Object()))
            mstrNames = strNames
            mlstRows = lstRows
        End Sub

        Public Function Read() As Boolean
            If mintRow < mlstRows.Count Then mintRow += 1
            Return mintRow < mlstRows.Count
        End Function

        Public ReadOnly Property HasRows As Boolean
            Get
                Return mlstRows.Count > 0
            End Get
        End Property

        Public ReadOnly Property FieldCount As Integer
            Get
                Return mstrNames.Length
            End Get
        End Property

        Public Function GetName(ByVal i As Integer) As String
            Return mstrNames(i)
        End Function

        Public Function GetOrdinal(ByVal strName As String) As Integer
            For i As Integer = 0 To mstrNames.Length - 1
                If String.Equals(mstrNames(i), strName, StringComparison.OrdinalIgnoreCase) Then Return i
            Next
            Throw New IndexOutOfRangeException(strName)
        End Function

        Public Function GetValue(ByVal i As Integer) As Object
            Return mlstRows(mintRow)(i)
        End Function

        Public Function IsDBNull(ByVal i As Integer) As Boolean
            Return TypeOf GetValue(i) Is DBNull
        End Function

        Default Public ReadOnly Property Item(ByVal i As Integer) As Object
            Get
                Return GetValue(i)
            End Get
        End Property

        Default Public ReadOnly Property Item(ByVal strName As String) As Object
            Get
                Return GetValue(GetOrdinal(strName))
            End Get
        End Property

        ''' <summary>
        ''' Does nothing here: Read and GetValue still work afterwards, whereas an ODP.NET reader
        ''' cannot be read once it is closed.
        ''' </summary>
        Public Sub Close()
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub
    End Class

    ''' <summary>What the Oracle server understands and MariaDB does not.</summary>
    Friend Module OracleSql

        Private ReadOnly mrgxPlus As New Regex("\(\s*\+\s*\)")

        ''' <summary>(+) outer joins become LEFT JOINs; :name binds become @name (outside quoted text).</summary>
        Friend Function ToMariaDb(ByVal strSQL As String) As String
            If mrgxPlus.IsMatch(strSQL) Then strSQL = fncOuterJoin(strSQL)
            Dim parts() As String = strSQL.Split("'"c)
            For i As Integer = 0 To parts.Length - 1 Step 2
                parts(i) = Regex.Replace(parts(i), "(?<![\w:]):(?=[A-Za-z_])", "@")
            Next
            Return String.Join("'", parts)
        End Function

        ''' <summary>
        ''' FROM A, B, C WHERE ... A.x = B.y(+) ... を FROM A CROSS JOIN C LEFT JOIN B ON (B(+) の条件) WHERE (残り) に。
        ''' 括弧の中（副問合せ）を先に書き換える。
        ''' </summary>
        Private Function fncOuterJoin(ByVal strSQL As String) As String
            Dim strTop As String = fncTop(strSQL, True)
            ' 深さ1の括弧を右から
            Dim intClose As Integer = -1
            Dim intDepth As Integer = 0
            For i As Integer = strTop.Length - 1 To 0 Step -1
                If strTop(i) = ")"c Then
                    If intDepth = 0 Then intClose = i
                    intDepth += 1
                ElseIf strTop(i) = "("c Then
                    intDepth -= 1
                    If intDepth = 0 Then
                        Dim strIn As String = strSQL.Substring(i + 1, intClose - i - 1)
                        If mrgxPlus.IsMatch(strIn) Then strSQL = strSQL.Substring(0, i + 1) & fncOuterJoin(strIn) & strSQL.Substring(intClose)
                    End If
                End If
            Next

            strTop = fncTop(strSQL, False)
            Dim mFrom As Match = Regex.Match(strTop, "\bFROM\b", RegexOptions.IgnoreCase)
            If Not mFrom.Success OrElse strTop.IndexOf("{"c) < 0 Then Return strSQL
            Dim mWhere As Match = New Regex("\bWHERE\b", RegexOptions.IgnoreCase).Match(strTop, mFrom.Index)
            If Not mWhere.Success Then Return strSQL
            ' Text from the first of these keywords after WHERE is appended unchanged. A (+) in a
            ' later UNION, INTERSECT or MINUS branch therefore reaches MariaDB as written, whereas
            ' an Oracle server applies the outer join in every branch.
            Dim mEnd As Match = New Regex("\b(ORDER\s+BY|GROUP\s+BY|HAVING|UNION|INTERSECT|MINUS|CONNECT\s+BY|START\s+WITH|FOR\s+UPDATE)\b", RegexOptions.IgnoreCase).Match(strTop, mWhere.Index)
            Dim intEnd As Integer = If(mEnd.Success, mEnd.Index, strSQL.Length)

            ' FROM の表（カンマ区切り）と別名
            Dim lstTbl As New List(Of String)
            Dim lstAlias As New List(Of String)
            Dim intPos As Integer = mFrom.Index + mFrom.Length
            For Each strItem As String In strTop.Substring(intPos, mWhere.Index - intPos).Split(","c)
                lstTbl.Add(strSQL.Substring(intPos, strItem.Length).Trim)
                lstAlias.Add(Regex.Match(strItem, "(\w+)\s*$").Groups(1).Value.ToUpperInvariant)
                intPos += strItem.Length + 1
            Next

            ' WHERE の条件（AND 区切り、BETWEEN の AND は除く）を (+) の表ごとに
            Dim lstWhere As New List(Of String)
            Dim dicOn As New Dictionary(Of String, List(Of String))
            Dim intStart As Integer = mWhere.Index + mWhere.Length
            Dim blnBetween As Boolean = False
            Dim lstCut As New List(Of Integer)
            For Each m As Match In New Regex("\b(AND|BETWEEN)\b", RegexOptions.IgnoreCase).Matches(strTop.Substring(0, intEnd), intStart)
                If m.Value.ToUpperInvariant = "BETWEEN" Then
                    blnBetween = True
                ElseIf blnBetween Then
                    blnBetween = False
                Else
                    lstCut.Add(m.Index)
                End If
            Next
            lstCut.Add(intEnd)
            For Each intCut As Integer In lstCut
                Dim strCond As String = strSQL.Substring(intStart, intCut - intStart)
                Dim strCondTop As String = strTop.Substring(intStart, intCut - intStart)
                Dim mOuter As Match = Regex.Match(strCondTop, "(\w+)\s*\.\s*\w+\s*\{")
                If mOuter.Success Then
                    Dim mcPlus As MatchCollection = Regex.Matches(strCondTop, "\{[^}]*\}")
                    For i As Integer = mcPlus.Count - 1 To 0 Step -1
                        strCond = strCond.Remove(mcPlus(i).Index, mcPlus(i).Length)
                    Next
                    Dim strAlias As String = mOuter.Groups(1).Value.ToUpperInvariant
                    If Not dicOn.ContainsKey(strAlias) Then dicOn.Add(strAlias, New List(Of String))
                    dicOn(strAlias).Add(strCond.Trim)
                Else
                    lstWhere.Add(strCond)
                End If
                intStart = intCut + 3
            Next

            Dim lstInner As New List(Of String)
            Dim strOuter As String = ""
            For i As Integer = 0 To lstTbl.Count - 1
                If dicOn.ContainsKey(lstAlias(i)) Then
                    strOuter &= " LEFT JOIN " & lstTbl(i) & " ON (" & String.Join(" AND ", dicOn(lstAlias(i))) & ")"
                Else
                    lstInner.Add(lstTbl(i))
                End If
            Next
            Dim strSQLNew As String = strSQL.Substring(0, mFrom.Index + mFrom.Length) & " " & String.Join(" CROSS JOIN ", lstInner) & strOuter
            If lstWhere.Count > 0 Then strSQLNew &= " WHERE" & String.Join("AND", lstWhere)
            Return strSQLNew & " " & strSQL.Substring(intEnd)
        End Function

        ''' <summary>
        ''' 同じ長さの写し：文字列・注釈は空白、(+) は {+}。blnParen = False なら括弧の中も空白（最上位だけ残す）。
        ''' </summary>
        Private Function fncTop(ByVal strSQL As String, ByVal blnParen As Boolean) As String
            Dim strMask As String = Regex.Replace(strSQL, "'(?:[^']|'')*'|""[^""]*""|/\*.*?\*/|--[^\r\n]*", Function(m) New String(" "c, m.Length), RegexOptions.Singleline)
            strMask = mrgxPlus.Replace(strMask, Function(m) "{" & m.Value.Substring(1, m.Length - 2) & "}")
            If blnParen Then Return strMask
            Dim chrMask() As Char = strMask.ToCharArray
            Dim intDepth As Integer = 0
            For i As Integer = 0 To chrMask.Length - 1
                If chrMask(i) = "("c Then intDepth += 1
                If intDepth > 0 Then
                    If chrMask(i) = ")"c Then intDepth -= 1
                    chrMask(i) = " "c
                End If
            Next
            Return New String(chrMask)
        End Function
    End Module
End Namespace
