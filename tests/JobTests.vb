Imports System.Reflection

Public Class JobTests

    ''' <summary>
    ''' Both jobs upload exactly these customer rows.
    ''' </summary>
    Private ReadOnly Customers() As String = {
        "1001|입원|홍길동|123/4567/90|19800102|M|01012345678|021234567|1500",
        "1002|입원|김영희|987/6543/10|19750505|F|0112223333||0"}
    ''' <summary>
    ''' Receipts dated one and two days ago; the daily job uploads only these.
    ''' </summary>
    Private ReadOnly ReceiptsOfTheLastMonth() As String = {
        "100|1001|홍길동|@d1|@d1|@d1|10000|현금||0",
        "101|1002|김영희|@d1|@d1|@d1|30000|카드|카드승인|0",
        "102|1002|김영희|@d2|@d2|@d2|20000|현금+카드|+카드승인|1000"}
    Private ReadOnly AdmissionsOfTheLastMonth() As String = {
        "2|1001|홍길동|123/4567/90|@d1|@d1||내과|이의사",
        "3|1002|김영희|987/6543/10|@d5|@d5||내과|이의사"}

    <Fact>
    Sub LoadConnectsAndOffersTheTwoJobs()
        ' dbCon is private, so it is read by reflection; the lambda serves both forms.
        Dim dbCon = Function(shown As frmCallCenter) CType(GetType(frmCallCenter).GetField("dbCon", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(shown), MySqlConnection)
        Dim form As frmCallCenter = ShowForm()
        Dim cmbJob = CType(form.Controls("cmbJob"), ComboBox)

        Assert.Equal(ConnectionState.Open, dbCon(form).State)
        ' Items are compared by their shown text, whatever object each item is.
        Assert.Equal({"1 초기세팅", "2 Daily Data"}, cmbJob.Items.Cast(Of Object).Select(Function(item) cmbJob.GetItemText(item)))
        Assert.Equal(0, cmbJob.SelectedIndex)

        form.Close()

        ' The password is the one in SuClient.ini.
        form.clientSetupSave("0002", "PWD", "not the password")
        ' Load reads the saved password during Show, so this form connects with the wrong one.
        Dim refused As frmCallCenter = ShowForm()
        ' Restored before asserting, so a failed assert still leaves the ini usable for later
        ' tests.
        form.clientSetupSave("0002", "PWD", "YOUR_DB_PASSWORD")
        Assert.NotEqual(ConnectionState.Open, dbCon(refused).State)
        refused.Close()
    End Sub

    <Fact>
    Sub CreateWithInitialSetupExportsEverything()
        ' Seed reloads the database and empties the FTP folder, so Uploaded sees only this run's
        ' files.
        Seed()
        Dim form As frmCallCenter = ShowForm()
        ' Load selects index 0, so this runs the initial setup.
        Click(form, "btnCreate")
        form.Close()

        AssertLines(Customers, Uploaded("customer"))
        ' Initial setup also exports receipt 103 from 60 days ago, which the daily job leaves out.
        AssertLines(ReceiptsOfTheLastMonth.Append("103|1001|홍길동|@d60|@d60|@d60|7000|현금|현금승인|0"), Uploaded("receipt"))
        AssertLines(AdmissionsOfTheLastMonth.Append("1|1001|홍길동|123/4567/90|@d90|@d90|@d80|내과|이의사"), Uploaded("enter_hospital"))
    End Sub

    <Fact>
    Sub CreateWithDailyDataKeepsTheLastMonthAndAppendsBsh()
        Seed()
        Dim form As frmCallCenter = ShowForm()
        ' Index 1 is "2 Daily Data".
        CType(form.Controls("cmbJob"), ComboBox).SelectedIndex = 1
        Click(form, "btnCreate")
        form.Close()

        AssertLines(Customers, Uploaded("customer"))
        AssertLines(ReceiptsOfTheLastMonth, Uploaded("receipt"))
        AssertLines(AdmissionsOfTheLastMonth.Append("1|1001|홍길동|123/4567/90|@d90|@d90|@d80|내과|이의사"), Uploaded("enter_hospital"))
        ' AssertLines ignores order, so this separately checks that admission 1 comes last.
        Assert.StartsWith("1|1001|", Uploaded("enter_hospital").Last())
    End Sub

    <Fact>
    Sub DailyFlagRunsUnattendedUploadsLogsAndExits()
        Seed()
        Dim logFile As String = IO.Path.Combine(Application.StartupPath, "Log", Now.ToString("yyyy"), Now.ToString("yyyyMMdd"), "cspCallCenter.txt")
        ' Deleted first so the Contains checks see only this run's log.
        If IO.File.Exists(logFile) Then IO.File.Delete(logFile)

        ' A separate mono process with argument "1"; the wait allows 120000 ms, two minutes.
        Dim run = Process.Start(New ProcessStartInfo("mono", "cspCallCenter.exe 1") With {.WorkingDirectory = Application.StartupPath, .UseShellExecute = False})

        Assert.True(run.WaitForExit(120000))
        Assert.Equal(2, Uploaded("customer").Length)
        Assert.Equal(3, Uploaded("receipt").Length)
        Assert.Equal(3, Uploaded("enter_hospital").Length)
        Dim log As String = IO.File.ReadAllText(logFile)
        ' Each log line holds the method name, a tab, then the message.
        Assert.Contains("frmCallCenter.frmCallCenter_Load" & vbTab & "DailyJob", log)
        Assert.Contains("frmCallCenter.SendFTP" & vbTab & "sendftp", log)
    End Sub

    <Fact>
    Sub ExitButtonClosesTheForm()
        Dim form As frmCallCenter = ShowForm()
        Click(form, "btnExit")
        ' Closing a form shown without a dialog disposes it.
        Assert.True(form.IsDisposed)
    End Sub

End Class
