Imports MySql.Data.MySqlClient
Imports POSMySQL.POSControl

Namespace POSDBSQLFront

    Public Module POSUtilSQL

        'Reads the texts of one group from an XML file of <Text> rows holding GroupID, TextID and one column a language.
        Public Function GetLanguageDataTable(ByVal phyPath As String, ByVal fileName As String, ByVal groupID As Integer, ByVal langID As Integer) As DataTable
            Dim ds As New DataSet
            ds.ReadXml(IO.Path.Combine(phyPath, fileName))
            ' Clone copies only the columns of Text, so dt starts empty and receives only the rows
            ' imported below.
            Dim dt As DataTable = ds.Tables("Text").Clone()
            ' Without a schema, ReadXml reads columns as strings, hence the quoted GroupID
            ' comparison.
            For Each row As DataRow In ds.Tables("Text").Select("GroupID = '" & groupID & "'")
                dt.ImportRow(row)
            Next
            Return dt
        End Function

        Public Function GetLanguageText(ByVal dtLang As DataTable, ByVal textID As Integer, ByVal columnName As String, ByVal defaultText As String) As String
            ' A missing table or a language column absent from the file falls back to defaultText.
            If dtLang Is Nothing OrElse Not dtLang.Columns.Contains(columnName) Then Return defaultText
            For Each row As DataRow In dtLang.Select("TextID = '" & textID & "'")
                ' The first row for the TextID with non-empty text wins; rows with DBNull or ""
                ' are skipped, and defaultText is returned if none remains.
                If Not IsDBNull(row(columnName)) AndAlso row(columnName) <> "" Then Return row(columnName)
            Next
            Return defaultText
        End Function

        Public Function GetServerCurrentDateTime(ByVal dbUtil As CDBUtil, ByVal objCnn As MySqlConnection) As Date
            ' The time comes from the database server's clock, read from the single row and column
            ' of SELECT NOW().
            Return dbUtil.List("SELECT NOW()", objCnn).Rows(0)(0)
        End Function

    End Module

End Namespace
