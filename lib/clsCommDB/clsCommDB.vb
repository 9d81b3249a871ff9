' clsCommDB.clsCommDB: the name that clsHTTZM imports; the class itself is mclsCommDB.
Public Class clsCommDB
    Public Const C_VERSION As String = "2.0.5.0"
End Class
