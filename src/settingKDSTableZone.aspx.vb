Imports POSDBSQLFront.POSUtilSQL

Imports POSBackOfficeReport.BackOfficeReport
Imports BackOfficeSettingSQL.KDSSettingSQL
Imports MySql.Data.MySqlClient
Imports POSMySQL.POSControl

Imports System.Text
Imports System.Configuration
Imports System.Web.UI.WebControls

Partial Public Class Preferences_settingKDSTableZone
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' The helper object and connection are fields so that every method on this page shares the one
    ''' connection that Page_Load opens for the request and Page_Unload closes.
    ''' </summary>
    Dim dbUtil As New CDBUtil
    Dim objCnn As New MySqlConnection
    Dim staffID As Integer = 1

    ''' <summary>
    ''' dtLangData is filled on each request by SetLangaugeDataTable, and strLangColumnName is
    ''' overwritten there with "lang" plus the session language, so this initial value is replaced
    ''' before any text lookup.
    ''' </summary>
    Dim dtLangData As DataTable
    Dim strLangColumnName As String = "Lang2"
    Dim FormatObject As New FormatClass

    ''' <summary>
    ''' The connection and language table are set up on every request, postbacks included, because
    ''' the save and shop-change handlers run after Page_Load and depend on both; only the first
    ''' load sets labels, fills the shop list and draws the grid.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' And binds tighter than Or, so the request is admitted either when the first two parts
        ' both hold or when the ForTestData setting is "1" on its own.
        If User.Identity.IsAuthenticated <= 0 And Session("KDSSettingTableZone") Or ConfigurationManager.AppSettings("ForTestData") = "1" Then
            Try

                objCnn = dbUtil.EstablishConnection()

                SetLangaugeDataTable()

                If Me.Page.IsPostBack = False Then

                    SetTextInLabel()

                    dvUpdateText.InnerHtml = ""
                    dvErrorMsg.InnerHtml = ""

                    ' The shop list must be filled before the grid is drawn, since
                    ' DisplayKDSTableZoneSetting reads the selected value and every item of
                    ' cboShopName.
                    LoadShopIntoCombo()
                    DisplayKDSTableZoneSetting()
                End If
            Catch ex As Exception
                dvErrorMsg.InnerHtml = ex.ToString()
            End Try
        Else
            dvAccessDenied.InnerText = "Access Denied."
        End If
    End Sub

    Protected Sub Page_Unload(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Unload
        objCnn.Close()
    End Sub
    ''' <summary>
    ''' If no language is stored in the session it defaults to 1, giving column "lang1"; with LangID
    ''' 2 the lookups use "lang2". The group identifier picks the rows of the XML file that belong
    ''' to this page.
    ''' </summary>
    Private Sub SetLangaugeDataTable()
        Dim phyPath As String
        Dim fileName As String
        Dim groupID As Integer
        Dim langColumnName As String

        phyPath = Request.PhysicalApplicationPath
        fileName = "Language09.xml"
        groupID = 9015

        If Session("LangID") Is Nothing Then Session("LangID") = 1
        langColumnName = "lang" & Session("LangID").ToString
        strLangColumnName = langColumnName

        dtLangData = GetLanguageDataTable(phyPath, fileName, groupID, Session("LangID"))

    End Sub
    ''' <summary>
    ''' The first item has value 0 and means every shop; each shop after it uses ProductLevelID as
    ''' its value and "code : name" as its text. Selecting index 0 makes the first display cover all
    ''' shops.
    ''' </summary>
    Private Sub LoadShopIntoCombo()
        Dim dt As DataTable
        Dim i As Integer
        Dim item As ListItem

        dt = ListAllShop(dbUtil, objCnn, True)

        cboShopName.Items.Clear()

        item = New ListItem
        item.Text = GetLanguageText(dtLangData, 3, strLangColumnName, "--- All Shop ---")


        item.Value = 0
        cboShopName.Items.Add(item)

        For i = 0 To dt.Rows.Count - 1
            item = New ListItem
            item.Text = dt.Rows(i)("ProductLevelCode") & " : " & dt.Rows(i)("ProductLevelName")
            item.Value = dt.Rows(i)("ProductLevelID")
            cboShopName.Items.Add(item)
        Next
        cboShopName.SelectedIndex = 0

    End Sub
    ''' <summary>
    ''' With "all shops" chosen, every item value is joined, the 0 of the all item included. Items
    ''' 0, 3 and 7 give "0, 3, 7" once Mid drops the trailing ", ". The "-1" branch covers a combo
    ''' with no items.
    ''' </summary>
    Private Sub DisplayKDSTableZoneSetting()
        Dim strGroupProductLevelID As String
        Dim dtComputerKDS As DataTable
        Dim dt As DataTable
        Dim i As Integer
        Dim preProductLevelID As Integer
        Dim rowNo As Integer
        Dim sb As StringBuilder
        Dim element As String


        If cboShopName.SelectedValue = 0 Then
            strGroupProductLevelID = ""
            For i = 0 To cboShopName.Items.Count - 1
                strGroupProductLevelID = strGroupProductLevelID & cboShopName.Items(i).Value & ", "
            Next
            If strGroupProductLevelID <> "" Then
                strGroupProductLevelID = Mid(strGroupProductLevelID, 1, Len(strGroupProductLevelID) - 2)
            Else
                strGroupProductLevelID = "-1"
            End If
        Else
            strGroupProductLevelID = cboShopName.SelectedValue
        End If

        ' dtComputerKDS supplies the options for every select in the grid, while dt holds one row
        ' per zone together with its current from and to KDS.
        dtComputerKDS = ListAllComputerKDSID(dbUtil, objCnn)
        dt = ListKDSIDByTableZone(dbUtil, objCnn, strGroupProductLevelID, 0)

        sb = New StringBuilder

        element = "<table id=""DisplayTable"" class=""blue"" width=""80%""> "
        sb.Append(element)

        element = "<thead><tr>"
        sb.Append(element)

        element = "#"
        sb.Append("<th align=""center"" width=""5%"">" & element & "</th>")

        element = GetLanguageText(dtLangData, 4, strLangColumnName, "ชื่อโซน")
        sb.Append("<th align=""center"" >" & element & "</th>")

        element = GetLanguageText(dtLangData, 5, strLangColumnName, "จาก KDS")
        sb.Append("<th align=""center"" width=""20%"">" & element & "</th>")

        element = GetLanguageText(dtLangData, 6, strLangColumnName, "ไปยัง KDS")
        sb.Append("<th align=""center"" width=""20%"">" & element & "</th>")

        element = "</tr></thead>"
        sb.Append(element)

        ' Starting at -1 makes the first row open a shop header. A header is written whenever
        ' ProductLevelID differs from the previous row, so rows must arrive grouped by shop to get
        ' one header per shop.
        preProductLevelID = -1
        For i = 0 To dt.Rows.Count - 1
            If preProductLevelID <> dt.Rows(i)("ProductLevelID") Then
                element = "<tr>"
                sb.Append(element)

                element = dt.Rows(i)("ProductLevelCode") & " : " & dt.Rows(i)("ProductLevelName")
                sb.Append("<td align=""left"" class=""boldText"" colspan=""4"" >" & element & "</td>")

                element = "</tr>"
                sb.Append(element)

                ' Numbering restarts at 1 under each shop header.
                rowNo = 0

            End If

            preProductLevelID = dt.Rows(i)("ProductLevelID")
            rowNo = rowNo + 1

            ' Every zone row emits one hidden hdZoneID holding "ProductLevelID:ZoneID" and one
            ' select each for cboFromKDS and cboToKDS. The browser posts same-named fields as
            ' comma-joined lists, so SaveData matches the three lists by position.
            element = "<tr><td align=""center"">" & rowNo & "." _
                                & "<input type=""hidden"" id=""hdZoneID_" & i & """ name=""hdZoneID"" " _
                                & " value=""" & dt.Rows(i)("ProductLevelID") & ":" & dt.Rows(i)("ZoneID") & """ /></td>"
            sb.Append(element)

            element = dt.Rows(i)("ZoneName")
            sb.Append("<td align=""left"" >" & element & "</td>")

            ' A missing KDS becomes -1 so it can pass as the Integer argument; unless some KDSID
            ' equals -1, no option gets selected and the placeholder shows.
            If IsDBNull(dt.Rows(i)("FromKDSID")) Then dt.Rows(i)("FromKDSID") = -1
            element = CreateSelectElementForKDSID("cboFromKDS", dtComputerKDS, dt.Rows(i)("FromKDSID"))
            sb.Append("<td align=""center"" valign=""top"" >" & element & "</td>")

            If IsDBNull(dt.Rows(i)("ToKDSID")) Then dt.Rows(i)("ToKDSID") = -1
            element = CreateSelectElementForKDSID("cboToKDS", dtComputerKDS, dt.Rows(i)("ToKDSID"))
            sb.Append("<td align=""left"" valign=""top"" >" & element & "</td>")

            element = "</tr>"
            sb.Append(element)

        Next
        element = "</table> "
        sb.Append(element)

        dvDisplaySetting.InnerHtml = sb.ToString

    End Sub
    ''' <summary>
    ''' Builds a select whose first option carries -99, the value SaveData reads as "nothing
    ''' chosen"; an option is marked selected when its KDSID equals selKDSID.
    ''' </summary>
    Private Function CreateSelectElementForKDSID(ByVal selectControlName As String _
                                          , ByVal dtKDS As DataTable _
                                          , ByVal selKDSID As Integer) As String
        Dim i As Integer
        Dim sb As New StringBuilder
        Dim str As String
        Dim t As String

        sb.Append("<select name='" & selectControlName & "' style=""width: 160px;"">")

        t = GetLanguageText(dtLangData, 7, strLangColumnName, "---- Select KDS ----")
        sb.Append("<option value='-99'>" & t & "</option>")



        For i = 0 To dtKDS.Rows.Count - 1
            t = dtKDS.Rows(i)("ComputerName")
            If selKDSID = dtKDS.Rows(i)("KDSID") Then
                str = "selected"
            Else
                str = ""
            End If
            sb.Append("<option value='" & dtKDS.Rows(i)("KDSID") & "' " & str & " >" & t & "</option>")
        Next
        sb.Append("</select>")

        CreateSelectElementForKDSID = sb.ToString
    End Function
    ''' <summary>
    ''' Both save buttons share text entry 2, as they run the same save.
    ''' </summary>
    Private Sub SetTextInLabel()
        lblHeader.Text = GetLanguageText(dtLangData, 1, strLangColumnName, "KDS Setting Table Zone")

        cmdSaveData.Text = GetLanguageText(dtLangData, 2, strLangColumnName, "Save")
        cmdSaveData2.Text = GetLanguageText(dtLangData, 2, strLangColumnName, "Save")

    End Sub
    ''' <summary>
    ''' Posted list "3:10,3:11,7:4" yields shop list "3, 7" and zoneIDs 10, 11, 4, which line up by
    ''' index with the posted from and to values.
    ''' </summary>
    Private Sub SaveData()
        Dim dtt As Date
        Dim tran As MySqlTransaction
        Dim i, j, k, preProductLevelID As Integer
        Dim strGroupProductLevelID, v() As String, Value As String
        Dim ProductLevelID_ZoneIDs() As String
        Dim FromKDSID() As String
        Dim ToKDSID() As String
        Dim fromKDSIDValue As Integer
        Dim toKDSIDValue As Integer
        Dim sb As StringBuilder
        Dim isMaxRow As Boolean
        Dim zoneIDs() As Integer

        dvUpdateText.InnerText = ""
        dvErrorMsg.InnerHtml = ""

        ' An absent field becomes "" and Split returns one empty element. Its zone is then -1 and
        ' both KDS values -99, so nothing is inserted.
        If Request.Form("hdZoneID") Is Nothing = True Then
            Value = ""
        Else
            Value = Request.Form("hdZoneID")
        End If
        ProductLevelID_ZoneIDs = Split(Value, ",")

        If Request.Form("cboFromKDS") Is Nothing = True Then
            Value = ""
        Else
            Value = Request.Form("cboFromKDS")
        End If
        FromKDSID = Split(Value, ",")

        If Request.Form("cboToKDS") Is Nothing = True Then
            Value = ""
        Else
            Value = Request.Form("cboToKDS")
        End If
        ToKDSID = Split(Value, ",")

        strGroupProductLevelID = ""
        preProductLevelID = -1

        ReDim zoneIDs(-1)
        For i = 0 To ProductLevelID_ZoneIDs.Length - 1
            v = Split(ProductLevelID_ZoneIDs(i), ":")

            If IsNumeric(v(0)) Then
                ' Only consecutive repeats are removed, which is enough while hidden fields are
                ' posted in the grouped order the grid renders.
                If preProductLevelID <> CInt(v(0)) Then
                    preProductLevelID = v(0)
                    strGroupProductLevelID = strGroupProductLevelID & preProductLevelID & ", "
                End If

            End If

            ' The array grows on every entry, numeric or not, so zoneIDs(k) stays aligned with
            ' FromKDSID(k) and ToKDSID(k).
            ReDim Preserve zoneIDs(i)
            If v.Length > 1 AndAlso IsNumeric(v(1)) Then
                zoneIDs(i) = v(1)

            Else
                zoneIDs(i) = -1

            End If

        Next

        sb = New StringBuilder
        ' The delete and all insert batches run in one serializable transaction, so either the
        ' whole new mapping is committed or none of it.
        tran = objCnn.BeginTransaction(IsolationLevel.Serializable)

        Try

            If strGroupProductLevelID <> "" Then
                strGroupProductLevelID = Mid(strGroupProductLevelID, 1, Len(strGroupProductLevelID) - 2)
            Else
                strGroupProductLevelID = "-1"
            End If
            ' Existing mappings for every posted shop are removed first, so a zone left on the
            ' placeholder ends with no mapping rather than its old one.
            DeleteKDSIDByTableZoneFromGroupOfShop(dbUtil, objCnn, tran, strGroupProductLevelID)

            j = 0
            ' The loop runs one step past the last zone so that step can flush the final batch. A
            ' batch is also flushed once j exceeds 300, at the start of the next step and before
            ' that row is added. With two chosen rows, k = 2 inserts "a, b".
            For k = 0 To zoneIDs.Length
                If k = 0 Then
                    isMaxRow = False
                ElseIf k = zoneIDs.Length Then
                    isMaxRow = True
                ElseIf j > 300 Then
                    isMaxRow = True
                Else
                    isMaxRow = False
                End If
                If isMaxRow = True Then

                    Value = sb.ToString
                    If Value <> "" Then
                        ' Drops the trailing ", " left by the last appended fragment.
                        Value = Mid(Value, 1, Len(Value) - 2)

                        InsertKDSIDByTableZone(dbUtil, objCnn, tran, Value)
                    End If

                    sb = New StringBuilder
                    j = 0

                End If
                ' After the final flush, leave the loop before zoneIDs(k) is read past its end.
                If k = zoneIDs.Length Then Exit For


                If FromKDSID.Length > k Then
                    If IsNumeric(FromKDSID(k)) = True Then
                        fromKDSIDValue = FromKDSID(k)
                    Else
                        fromKDSIDValue = -99
                    End If
                Else
                    fromKDSIDValue = -99
                End If

                If ToKDSID.Length > k Then
                    If IsNumeric(ToKDSID(k)) = True Then
                        toKDSIDValue = ToKDSID(k)
                    Else
                        toKDSIDValue = -99
                    End If
                Else
                    toKDSIDValue = -99
                End If

                ' A zone is saved only when both selects hold a real KDS. If only one is chosen,
                ' the zone gets no row, and its earlier mapping is already deleted.
                If fromKDSIDValue <> -99 And toKDSIDValue <> -99 Then
                    ' Each saved zone adds one fragment, and the fragments are joined with ", "
                    ' into a single value passed to InsertKDSIDByTableZone.
                    sb.Append(StringForAddKDSIDByTableZone(zoneIDs(k), fromKDSIDValue, toKDSIDValue) & ", ")
                    j = j + 1
                End If

            Next


            tran.Commit()

        Catch ex As Exception
            ' On any failure the transaction is undone, the error text is shown, and the success
            ' message and redisplay are skipped.
            tran.Rollback()
            dvErrorMsg.InnerHtml = ex.ToString()
            Exit Sub
        End Try

        ' The time comes from the database server and is shown with the "F" full date and time
        ' pattern.
        dtt = GetServerCurrentDateTime(dbUtil, objCnn)
        dvUpdateText.InnerHtml = "Updated " & dtt.ToString("F") _
                                    & "<hr size=""0"">"

        ' Redrawing after commit makes the grid show what was stored; zones saved with no KDS
        ' reappear on the placeholder.
        DisplayKDSTableZoneSetting()
    End Sub

    Protected Sub cmdSaveData_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdSaveData.Click
        SaveData()
    End Sub

    ''' <summary>
    ''' The second button runs the same save as the first.
    ''' </summary>
    Protected Sub cmdSaveData2_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdSaveData2.Click
        SaveData()
    End Sub

    ''' <summary>
    ''' Only the grid is redrawn for the newly chosen shop; the shop list keeps its items.
    ''' </summary>
    Protected Sub cboShopName_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles cboShopName.SelectedIndexChanged
        DisplayKDSTableZoneSetting()
    End Sub
End Class
