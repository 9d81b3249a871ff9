' clsCommDB.clsCommDB: the name that clsHTTZM imports; the class itself is mclsCommDB.
Public Class clsCommDB
End Class
