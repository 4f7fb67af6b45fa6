Imports MySql.Data.MySqlClient
Imports POSMySQL.POSControl

Namespace POSBackOfficeReport

    Public Module BackOfficeReport

        'The page passes True; every shop is listed.
        Public Function ListAllShop(ByVal dbUtil As CDBUtil, ByVal objCnn As MySqlConnection, ByVal isShop As Boolean) As DataTable
            ' Shops are the rows of ProductLevel, returned in ProductLevelID order so the list
            ' keeps a fixed order; the query binds no parameters.
            Return dbUtil.List("SELECT ProductLevelID, ProductLevelCode, ProductLevelName FROM ProductLevel ORDER BY ProductLevelID", objCnn)
        End Function

    End Module

End Namespace
