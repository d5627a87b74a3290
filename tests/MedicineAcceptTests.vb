' Drives the started site over HTTP as a browser does, on the sample data loaded fresh before each test.
Public Class MedicineAcceptTests
    ''' <summary>
    ''' The port comes from PORT, else 8080; page methods are posted to this URL plus a slash and
    ''' the method name.
    ''' </summary>
    Private ReadOnly _site As String = "http://127.0.0.1:" & If(Environment.GetEnvironmentVariable("PORT"), "8080") & "/NSMedicineAccept.aspx"
    Private ReadOnly _client As New HttpClient
    ''' <summary>
    ''' Remembers the last page opened, query string included, so PostBack posts to the same
    ''' address.
    ''' </summary>
    Private _url As String

    Public Sub New()
        ' xUnit builds a new instance per test, so the schema and sample scripts are reloaded
        ' through mysql before every test, relative to the test binary's folder.
        Dim load As New ProcessStartInfo("bash", "-c ""cat db/schema.sql db/sample.sql | mysql -unsmed -pnsmed nsmed""") With {
            .UseShellExecute = False, .WorkingDirectory = AppDomain.CurrentDomain.BaseDirectory}
        Using process As Process = Process.Start(load)
            process.WaitForExit()
            Assert.Equal(0, process.ExitCode)
        End Using
    End Sub

    Private Shared Function Day(offset As Integer) As String
        ' Written as dd/MM/yyyy, the form the page's date boxes hold; Day(-2) is two days before
        ' today.
        Return Date.Today.AddDays(offset).ToString("dd/MM/yyyy", Globalization.CultureInfo.InvariantCulture)
    End Function

    Private Function Open(Optional query As String = "") As String
        _url = _site & query
        Return _client.GetStringAsync(_url).Result
    End Function

    ' Posts the form back as the browser does: its inputs, with the event target and the given changes.
    Private Function PostBack(html As String, target As String, ParamArray changes As String()) As String
        Dim fields As New Dictionary(Of String, String)
        ' Checkboxes and buttons are skipped, so a box counts as ticked only when named in
        ' changes, as a browser omits unticked ones.
        For Each tag As Match In Regex.Matches(html, "<input [^>]*>")
            Dim type As String = Attribute(tag.Value, "type")
            If type <> "checkbox" AndAlso type <> "button" Then fields(Attribute(tag.Value, "name")) = Attribute(tag.Value, "value")
        Next
        ' Names the control that raised the postback, in place of posting the button itself.
        fields("__EVENTTARGET") = target
        ' changes holds name/value pairs that override what the page held; ("txtReqFrom", "")
        ' clears the From date.
        For i As Integer = 0 To changes.Length - 1 Step 2
            fields(changes(i)) = changes(i + 1)
        Next
        Return _client.PostAsync(_url, New FormUrlEncodedContent(fields)).Result.Content.ReadAsStringAsync().Result
    End Function

    Private Shared Function Attribute(tag As String, name As String) As String
        ' Takes the first double-quoted attribute of that name, HTML-decoded; a missing one gives
        ' "".
        Return Net.WebUtility.HtmlDecode(Regex.Match(tag, " " & name & "=""([^""]*)""").Groups(1).Value)
    End Function

    Private Shared Function FieldValue(html As String, id As String) As String
        Return Attribute(Regex.Match(html, "<input [^>]*id=""" & id & """[^>]*>").Value, "value")
    End Function

    ' The bill numbers of the rows in the list's table.
    Private Shared Function Bills(html As String) As String()
        Dim list As String = Regex.Match(html, "<table id='tblmedAcc'.*?</table>", RegexOptions.Singleline).Value
        ' A row counts when its first cell is a serial number; the second cell, the bill number,
        ' is captured.
        Return Regex.Matches(list, "<tr class='RwData'>\s*<td[^>]*>\s*\d+\s*</td>\s*<td>\s*(\S+)\s*</td>").Cast(Of Match)().Select(Function(m) m.Groups(1).Value).ToArray()
    End Function

    <Fact>
    Public Sub OpensOnTheLastTwoDaysWithTheOutletsPendingBills()
        Dim html As String = Open()
        Assert.Equal(Day(-2), FieldValue(html, "txtReqFrom"))
        Assert.Equal(Day(0), FieldValue(html, "txtReqTo"))
        ' B1002 is billed at 23:00 today: the To day counts whole.
        Assert.Equal({"B1001", "B1002"}, Bills(html))
        Assert.Contains("DispMedbillDetl('101');", html)
    End Sub

    <Fact>
    Public Sub OpenedForAPatientListsThatPatientsBillsUnderTheStoredNumber()
        Dim html As String = Open("?PT_NO=1001")
        Assert.Equal({"B1001"}, Bills(html))
        ' 1001 is all digits, so it is padded to ten characters before the search.
        Assert.Equal("0000001001", FieldValue(html, "txtPatientID"))
    End Sub

    <Fact>
    Public Sub ShowListsTheBillsOfAPatientOrOfADateRange()
        Dim html As String = Open()
        ' With no dates, the patient's bills from any day are listed, oldest first.
        Assert.Equal({"B1003", "B1001"}, Bills(PostBack(html, "btnShow", "txtPatientID", "1001", "txtReqFrom", "", "txtReqTo", "")))
        Assert.Equal({"B1003"}, Bills(PostBack(html, "btnShow", "txtReqFrom", Day(-12), "txtReqTo", Day(-5))))
        ' Any entry that is not all digits is only trimmed and upper-cased.
        html = PostBack(html, "btnShow", "txtPatientID", " b1001 ", "txtReqFrom", "", "txtReqTo", "")
        Assert.Equal("B1001", FieldValue(html, "txtPatientID"))
        ' The unpadded entry matches no stored number, so nothing is listed.
        Assert.Empty(Bills(html))
    End Sub

    <Theory>
    <InlineData("31/02/2026", "", "ShowError('Error','Invalid From Date');")>
    <InlineData("", "", "ShowError('Warning','Please select any one of the criteria');")>
    <InlineData("", "today", "ShowError('Warning','Select From Date');")>
    <InlineData("today", "yesterday", "ShowError('Warning','To date must be greater than from date')")>
    Public Sub ShowNamesWhatIsWrongWithTheSearch(fromDate As String, toDate As String, message As String)
        ' Dates relative to today keep the cases valid on any run day; 31/02/2026 is passed as
        ' text that cannot parse.
        Dim days As New Dictionary(Of String, String) From {{"", ""}, {"31/02/2026", "31/02/2026"}, {"today", Day(0)}, {"yesterday", Day(-1)}}
        Assert.Contains(message, PostBack(Open(), "btnShow", "txtReqFrom", days(fromDate), "txtReqTo", days(toDate)))
    End Sub

    <Fact>
    Public Sub PageMethodReturnsABillsItems()
        Dim items As Func(Of String, String) = Function(bmcslno) New Web.Script.Serialization.JavaScriptSerializer().Deserialize(Of Dictionary(Of String, String))(
            _client.PostAsync(_site & "/DispMedbillDetl", New StringContent("{""paramData"":{""bmcslno"":""" & bmcslno & """}}", Text.Encoding.UTF8, "application/json")).Result.Content.ReadAsStringAsync().Result)("d")
        Dim table As String = items("101")
        ' The expiry, quantity, loose count and MRP cells of one item row.
        Assert.Contains("<td style='white-space:normal'>31/03/2027</td><td style='text-align:center'>2</td><td style='text-align:center'>4</td><td style='text-align:right;padding-right:30px'>12.50</td>", table)
        Assert.Contains("<td style='white-space:normal'>GR01</td><td style='white-space:normal'></td>", table)
        ' Stored text is shown as text.
        Assert.Contains(">Gauze &amp; Cotton Roll<", table)
        Assert.Contains("No data available in table", items("102"))
    End Sub

    <Fact>
    Public Sub SaveRecordsAcceptanceAndThenDelivery()
        Dim html As String = Open()
        Assert.Contains("ShowError('Warning','Please select any request');", PostBack(html, "btSave"))
        ' Ticking row ctl01 accepts B1001, which leaves the pending list.
        html = PostBack(html, "btSave", "RptMedAccept$ctl01$chkConfirm", "on")
        Assert.Contains("ShowError('Info','Data updated successfully');", html)
        Assert.Equal({"B1002"}, Bills(html))

        html = Open("?callfrom=MEDDEL")
        ' MEDDEL lists accepted, undelivered bills, so B1001 now appears.
        Assert.Equal({"B1001", "B1005"}, Bills(html))
        html = PostBack(html, "btSave", "RptMedAccept$ctl02$chkConfirm", "on")
        Assert.Contains("ShowError('Info','Data updated successfully');", html)
        Assert.Equal({"B1001"}, Bills(html))
    End Sub

    <Fact>
    Public Sub SaveThatFailsSaysSoAndKeepsTheBill()
        ' The request id x fails conversion, so the transaction rolls back and both bills stay
        ' pending.
        Dim html As String = PostBack(Open(), "btSave", "RptMedAccept$ctl01$chkConfirm", "on", "RptMedAccept$ctl01$hidDrslno", "x")
        Assert.Contains("ShowError('Error','Failed to save');", html)
        Assert.Equal({"B1001", "B1002"}, Bills(html))
    End Sub
End Class
