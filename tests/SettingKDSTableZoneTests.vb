Imports System.Net.Http
Imports System.Text.RegularExpressions
Imports Xunit

' Runs against the site that run.sh starts (SITE_URL, SITE_DIR); each test begins from testdata.sql.
Public Class SettingKDSTableZoneTests
    Private ReadOnly siteUrl As String = Environment.GetEnvironmentVariable("SITE_URL")
    Private ReadOnly client As New HttpClient()

    Public Sub New()
        ' This pipes testdata.sql into the mariadb client for the kdssetting database; xUnit
        ' builds a new instance for each test, so every test starts from the same data.
        Dim info As New ProcessStartInfo("mariadb", "kdssetting") With {.RedirectStandardInput = True}
        Using p As Process = Process.Start(info)
            p.StandardInput.Write(IO.File.ReadAllText(IO.Path.Combine(AppContext.BaseDirectory, "testdata.sql")))
            p.StandardInput.Close()
            p.WaitForExit()
            ' A failed load stops the test here instead of letting it run on stale data.
            Assert.Equal(0, p.ExitCode)
        End Using
    End Sub

    <Fact>
    Public Sub OpensWithShopsZonesAndKDSLists()
        Dim page = GetPage()
        Assert.Contains("<span id=""lblHeader"">KDS Setting Table Zone</span>", page)
        ' Shop options follow ProductLevelID order after the "0" all-shops entry, each shown as
        ' "code : name".
        Assert.Matches("value=""0"">--- All Shop ---</option>\s*<option value=""1"">S01 : Main Shop</option>\s*<option value=""2"">S02 : River Shop</option>", page)
        ' Zone rows are grouped under their shop in the order given by ListKDSIDByTableZone.
        Assert.Matches(">S01 : Main Shop</td>.*>Garden</td>.*>Hall</td>.*>S02 : River Shop</td>.*>Terrace</td>", page)
        Assert.Contains(">Kitchen KDS</option>", page)
        Assert.Contains(">Dessert KDS</option>", page)
        ' In the test data, zone 1 is set from KDS 1 to KDS 2, and zone 2 has no setting.
        Assert.Equal("1:2", Selected(page, 1))
        Assert.Equal("none:none", Selected(page, 2))
    End Sub

    <Fact>
    Public Sub ChoosingAShopShowsOnlyItsZones()
        Dim page = GetPage()
        ' The shop list posts back when it changes, which ChooseShop imitates.
        Assert.Matches("<select name=""cboShopName"" onchange=""[^""]*__doPostBack", page)
        page = ChooseShop(page, "2")
        Assert.Contains(">Terrace</td>", page)
        ' Zone 3 belongs to shop 2 and starts with from 3 and to 1.
        Assert.Equal("3:1", Selected(page, 3))
        Assert.DoesNotContain("S01 : Main Shop</td>", page)
        Assert.DoesNotContain(">Garden</td>", page)

        page = ChooseShop(page, "0")
        Assert.Contains(">Garden</td>", page)
        Assert.Contains(">Terrace</td>", page)
    End Sub

    <Fact>
    Public Sub SavedChoicesComeBackSelected()
        ' With all shops chosen, the page shows zones 1, 2 and 3 in that order; -99 is the value
        ' for a KDS that is not chosen.
        Dim page = Save(GetPage(), "0", "cmdSaveData2", "3:3", "2:1", "1:-99")
        ' The success text carries a timestamp, matched loosely by its year digits.
        Assert.Matches("<div id=""dvUpdateText"">Updated .*20\d\d", page)

        page = GetPage()
        Assert.Equal("3:3", Selected(page, 1))
        Assert.Equal("2:1", Selected(page, 2))
        ' Only its from KDS was chosen: nothing is stored.
        Assert.Equal("none:none", Selected(page, 3))
    End Sub

    <Fact>
    Public Sub SavingOneShopLeavesOtherShops()
        ' Shop 1 shows zones 1 and 2; -99 on both sides clears zone 1.
        Dim page = Save(ChooseShop(GetPage(), "1"), "1", "cmdSaveData", "-99:-99", "1:1")
        Assert.Contains(">Updated ", page)

        page = GetPage()
        Assert.Equal("none:none", Selected(page, 1))
        Assert.Equal("1:1", Selected(page, 2))
        ' Zone 3 of shop 2 is unchanged, so the delete reached only the chosen shop's zones.
        Assert.Equal("3:1", Selected(page, 3))
    End Sub

    <Fact>
    Public Sub FailedSaveRollsBackAndShowsTheError()
        ' Zone 1 is posted twice, so the database rejects the second inserted row as a duplicate
        ' entry.
        Dim fields = New String() {"cboShopName", "0", "cmdSaveData", "Save",
                                   "hdZoneID", "1:1", "cboFromKDS", "2", "cboToKDS", "2",
                                   "hdZoneID", "1:1", "cboFromKDS", "3", "cboToKDS", "3"}
        Dim page = Post(GetPage(), fields)
        Assert.Matches("<div id=""dvErrorMsg"">[^<]*Duplicate entry", page)
        ' When the save fails, no success text appears.
        Assert.Contains("<div id=""dvUpdateText""></div>", page)

        page = GetPage()
        ' Zones 1 and 3 keep their starting values, which shows the delete was rolled back along
        ' with the failed insert.
        Assert.Equal("1:2", Selected(page, 1))
        Assert.Equal("3:1", Selected(page, 3))
    End Sub

    <Fact>
    Public Sub ForTestDataOffDeniesAccess()
        Dim config = IO.Path.Combine(Environment.GetEnvironmentVariable("SITE_DIR"), "web.config")
        Dim original = IO.File.ReadAllText(config)
        Try
            ' This edits the running site's web.config; ASP.NET restarts the application when that
            ' file changes, hence the wait for the new page.
            IO.File.WriteAllText(config, original.Replace("key=""ForTestData"" value=""1""", "key=""ForTestData"" value=""0"""))
            Dim page = WaitForPage("Access Denied.")
            Assert.Contains("<div id=""dvAccessDenied"">Access Denied.</div>", page)
            Assert.DoesNotContain("Main Shop", page)
            Assert.DoesNotContain("Garden", page)
        Finally
            ' The file is restored, and the test waits for the shop list to reappear so later
            ' tests see the normal page.
            IO.File.WriteAllText(config, original)
            WaitForPage("Main Shop")
        End Try
    End Sub

    Private Function GetPage() As String
        ' The status code is not checked, so an error page comes back as ordinary text.
        Return client.GetAsync(siteUrl).Result.Content.ReadAsStringAsync().Result
    End Function

    Private Function WaitForPage(ByVal text As String) As String
        Dim page = ""
        ' The page is polled once a second for up to 60 tries, and the last page is returned even
        ' if the text never appeared, leaving the assertion to the caller.
        For i = 1 To 60
            page = GetPage()
            If page.Contains(text) Then Exit For
            Threading.Thread.Sleep(1000)
        Next
        Return page
    End Function

    ' Posts the form as a browser does: its view state, then the given names and values.
    Private Function Post(ByVal page As String, ByVal fields() As String) As String
        Dim form As New List(Of KeyValuePair(Of String, String))
        ' The view state and event validation of the page just fetched are copied, so the post
        ' continues that page's state.
        For Each m As Match In Regex.Matches(page, "<input type=""hidden"" name=""(__VIEWSTATE|__EVENTVALIDATION)"" id=""\w+"" value=""([^""]*)""")
            form.Add(New KeyValuePair(Of String, String)(m.Groups(1).Value, m.Groups(2).Value))
        Next
        ' fields holds name, value pairs; repeated names such as hdZoneID are sent as repeated
        ' keys, one per grid row.
        For i = 0 To fields.Length - 1 Step 2
            form.Add(New KeyValuePair(Of String, String)(fields(i), fields(i + 1)))
        Next
        Return client.PostAsync(siteUrl, New FormUrlEncodedContent(form)).Result.Content.ReadAsStringAsync().Result
    End Function

    Private Function ChooseShop(ByVal page As String, ByVal shopID As String) As String
        ' __EVENTTARGET names the control that caused the postback, as the list's onchange script
        ' does.
        Return Post(page, {"__EVENTTARGET", "cboShopName", "cboShopName", shopID})
    End Function

    ' choices: "from:to" for each zone that the page shows, in order.
    Private Function Save(ByVal page As String, ByVal shopID As String, ByVal button As String, ByVal ParamArray choices() As String) As String
        Dim fields As New List(Of String) From {"cboShopName", shopID, button, "Save"}
        Dim zones = Regex.Matches(page, "name=""hdZoneID""\s+value=""([^""]+)""")
        ' The number of choices must equal the number of zones the page shows.
        Assert.Equal(choices.Length, zones.Count)
        For i = 0 To zones.Count - 1
            ' Each zone's hidden value is sent back unchanged, followed by that row's from and to
            ' choice, in page order.
            fields.AddRange({"hdZoneID", zones(i).Groups(1).Value, "cboFromKDS", choices(i).Split(":")(0), "cboToKDS", choices(i).Split(":")(1)})
        Next
        Return Post(page, fields.ToArray())
    End Function

    ' The selected "from:to" KDSIDs of a zone's row, "none" where nothing is selected.
    Private Function Selected(ByVal page As String, ByVal zoneID As Integer) As String
        Dim row = Regex.Match(page, "value=""\d+:" & zoneID & """ />.*?(<select name='cboFromKDS'.*?</select>).*?(<select name='cboToKDS'.*?</select>)")
        Assert.True(row.Success, "zone " & zoneID & " is not shown")
        ' A list with no option marked selected yields "none" for that side, so zone 2 in the test
        ' data reads "none:none".
        Dim kdsIDs = From g In {row.Groups(1), row.Groups(2)}
                     Let m = Regex.Match(g.Value, "value='(-?\d+)' selected")
                     Select If(m.Success, m.Groups(1).Value, "none")
        Return String.Join(":", kdsIDs)
    End Function
End Class
