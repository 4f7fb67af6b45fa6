Imports MySql.Data.MySqlClient
Imports POSMySQL.POSControl
Imports System.Text.RegularExpressions

Namespace BackOfficeSettingSQL

    Public Module KDSSettingSQL

        Public Function ListAllComputerKDSID(ByVal dbUtil As CDBUtil, ByVal objCnn As MySqlConnection) As DataTable
            Return dbUtil.List("SELECT KDSID, ComputerName FROM ComputerKDS ORDER BY KDSID", objCnn)
        End Function

        'Every table zone of the shops in the comma-separated list, with its from/to KDS (NULL where none). The page passes 0 as listOption.
        Public Function ListKDSIDByTableZone(ByVal dbUtil As CDBUtil, ByVal objCnn As MySqlConnection, ByVal groupProductLevelID As String, ByVal listOption As Integer) As DataTable
            ' Numbers takes every integer out of the text, so "1,2" gives {1, 2}; ParameterNames
            ' then writes "@p0, @p1" to match how List binds them.
            Dim shopIDs() As Object = Numbers(groupProductLevelID)
            ' The LEFT JOIN keeps zones that have no KDSTableZone row, with NULL FromKDSID and
            ' ToKDSID; the ORDER BY groups the zones under their shop.
            Return dbUtil.List("SELECT p.ProductLevelID, p.ProductLevelCode, p.ProductLevelName, z.ZoneID, z.ZoneName, k.FromKDSID, k.ToKDSID " &
                               "FROM TableZone z INNER JOIN ProductLevel p ON p.ProductLevelID = z.ProductLevelID " &
                               "LEFT JOIN KDSTableZone k ON k.ZoneID = z.ZoneID " &
                               "WHERE z.ProductLevelID IN (" & ParameterNames(0, shopIDs.Length) & ") ORDER BY p.ProductLevelID, z.ZoneID", objCnn, shopIDs)
        End Function

        Public Function DeleteKDSIDByTableZoneFromGroupOfShop(ByVal dbUtil As CDBUtil, ByVal objCnn As MySqlConnection, ByVal objTrans As MySqlTransaction, ByVal groupProductLevelID As String) As Integer
            Dim shopIDs() As Object = Numbers(groupProductLevelID)
            ' This removes the settings of every zone of the listed shops, so a following insert
            ' replaces them; passing objTrans lets the delete and insert commit or roll back
            ' together.
            Return dbUtil.sqlExecute("DELETE FROM KDSTableZone WHERE ZoneID IN (SELECT ZoneID FROM TableZone WHERE ProductLevelID IN (" &
                                     ParameterNames(0, shopIDs.Length) & "))", objCnn, objTrans, shopIDs)
        End Function

        Public Function StringForAddKDSIDByTableZone(ByVal zoneID As Integer, ByVal fromKDSID As Integer, ByVal toKDSID As Integer) As String
            ' Zone 5, from 1 and to 2 gives "(5, 1, 2)"; InsertKDSIDByTableZone reads the numbers
            ' back out and does not insert this text.
            Return "(" & zoneID & ", " & fromKDSID & ", " & toKDSID & ")"
        End Function

        'Inserts the rows of pieces from StringForAddKDSIDByTableZone joined with ", ".
        Public Function InsertKDSIDByTableZone(ByVal dbUtil As CDBUtil, ByVal objCnn As MySqlConnection, ByVal objTrans As MySqlTransaction, ByVal rows As String) As Integer
            ' "(5, 1, 2), (6, 3, 3)" flattens to {5, 1, 2, 6, 3, 3}.
            Dim values() As Object = Numbers(rows)
            ' Row r takes parameters r*3 to r*3+2, so the values above give "(@p0, @p1, @p2),
            ' (@p3, @p4, @p5)".
            Dim rowValues = Enumerable.Range(0, values.Length \ 3).Select(Function(r) "(" & ParameterNames(r * 3, 3) & ")")
            Return dbUtil.sqlExecute("INSERT INTO KDSTableZone (ZoneID, FromKDSID, ToKDSID) VALUES " & String.Join(", ", rowValues),
                                     objCnn, objTrans, values)
        End Function

        Private Function Numbers(ByVal text As String) As Object()
            ' The optional minus keeps "-99" as -99; any other text is skipped, and CInt throws
            ' OverflowException for digits beyond Integer range.
            Return (From m As Match In Regex.Matches(text, "-?\d+") Select CObj(CInt(m.Value))).ToArray()
        End Function

        Private Function ParameterNames(ByVal first As Integer, ByVal count As Integer) As String
            ' ParameterNames(3, 3) gives "@p3, @p4, @p5"; a count of 0 gives an empty string.
            Return String.Join(", ", Enumerable.Range(first, count).Select(Function(i) "@p" & i))
        End Function

    End Module

End Namespace
