Imports Xunit

Public Class CancelTests
    ''' <summary>
    ''' A date after the 2026/06/30 row that New writes to adsetup; the tests expect it to be
    ''' accepted, while 6/30/2026 is refused as a posted period.
    ''' </summary>
    Private Const OpenDate As Date = #12/1/2026#
    Private Const Question As String = "Are You Sure, Cancel this document ?", Done As String = "Document Cancelled Seccessfully!"
    Private ReadOnly Tables() As String = {"ictran26", "gltran26", "gltranlink26", "glmast26", "dmmast26"}
    Private ReadOnly Shown As New List(Of String)
    Private Status, Fields As String

    ' Deliveries DC 1001 (qty 5) and DC 1002 (qty 2) of branch 1 against line 3 of invoice IN 500.
    Public Sub New()
        DBFunctions.dsnCompStr = Configuration.ConfigurationManager.AppSettings("dsnCompStr")
        ' xUnit builds a new instance for each test, so every test starts from the same rows. All
        ' statements go to the database as one batch through Exec.
        Dim sql As String = "delete from adsetup; insert into adsetup values ('2026/06/30');"
        For Each t As String In Tables
            sql &= "delete from " & t & "; insert into " & t & " (brancode,vochtype,vochno) values (1,'DC','1001'),(1,'DC','1002');"
        Next
        sql &= "update glmast26 set sinvtype='IN', sinvno='500'; update ictran26 set itemcode='A', sinvtranno=3, qtydsp=if(vochno='1001',5,2);"
        Exec(sql & "insert into ictran26 (brancode,vochtype,vochno,tranno,itemcode,qtydsp) values (1,'IN','500',3,'A',7)")
    End Sub

    Private Shared Sub Exec(ByVal sql As String)
        ' exec_sql returns the database's error text, so a failing statement fails the test with
        ' that text as the message.
        Assert.Equal("", DBFunctions.exec_sql(DBFunctions.dsnCompType, DBFunctions.dsnCompStr, sql))
    End Sub

    ' Starts the program; a timer answers each message box, and clicks the form once it is up.
    Private Sub Run(ByVal answer As DialogResult, ByVal ParamArray clicks() As Object)
        ' The timer ticks on the form's message loop, which modal message boxes keep pumping, so a
        ' box can be answered while it blocks.
        Dim timer As New Timer With {.Interval = 100, .Enabled = True}
        Dim started As Boolean
        AddHandler timer.Tick,
            Sub()
                ' A snapshot is taken so that forms opening or closing during the pass don't
                ' disturb the enumeration.
                For Each f As Form In Application.OpenForms.Cast(Of Form).ToArray()
                    If TypeOf f Is OEUpdtDC_IXVOTIA Then
                        ' BeginInvoke lets this tick return, so later ticks can answer the boxes
                        ' raised by Delete. The started flag keeps the click sequence to one run.
                        If Not started Then f.BeginInvoke(Sub() Click(f, clicks))
                        started = True
                    ElseIf f.DialogResult = DialogResult.None Then
                        ' Mono's message box keeps its text in msgbox_text.
                        Shown.Add(f.GetType().GetField("msgbox_text", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(f))
                        ' Setting DialogResult closes the box, so each box is recorded once. Only
                        ' boxes titled "Question" get the test's answer; all others get OK.
                        f.DialogResult = If(f.Text = "Question", answer, DialogResult.OK)
                    End If
                Next
            End Sub
        ' This returns once Click closes the form.
        modMain.Main()
        timer.Dispose()
    End Sub

    ' Types each (vochno, date) pair into the form and clicks Delete; notes the status and fields left, and closes it.
    Private Sub Click(ByVal f As OEUpdtDC_IXVOTIA, ByVal clicks() As Object)
        ' The clicks come in pairs: a vochno at an even index and its date after it. For example,
        ' ("1002", 6/30, "1001", OpenDate) gives two Delete clicks.
        For c As Integer = 0 To clicks.Length - 1 Step 2
            f.brancode.Text = "1" : f.vochtype.Text = "DC" : f.vochno.Text = clicks(c) : f.sinvtype.Text = "IN" : f.sinvno.Text = "500"
            f.vochdate.Value = clicks(c + 1)
            f.cmdDel.PerformClick()
        Next
        Status = f.txtMessage.Text
        Fields = f.brancode.Text & f.vochtype.Text & f.vochno.Text & f.sinvtype.Text & f.sinvno.Text
        f.Close()
    End Sub

    ' Each table's cancelled vochnos, ";" after each table.
    Private Function Cancelled() As String
        ' group_concat gives NULL where no row matches, and getitem turns that into "", so nothing
        ' cancelled reads ";;;;;".
        Return String.Concat(Tables.Select(Function(t) Item("select group_concat(vochno) from " & t & " where iscancel=1") & ";"))
    End Function

    Private Shared Function Item(ByVal sql As String) As String
        Return DBFunctions.getitem(DBFunctions.dsnCompType, DBFunctions.dsnCompStr, sql)
    End Function

    ' The invoice line's quantity dispatched, as the database writes it.
    Private Shared Function Qty() As String
        ' concat turns the number into text as the database formats it, for example "7.000".
        Return Item("select concat(qtydsp) from ictran26 where vochno='500'")
    End Function

    <Fact>
    Public Sub CancelsTheDocumentInEveryTable()
        Run(DialogResult.Yes, "1001", OpenDate)
        Assert.Equal({Question, Done}, Shown)
        Assert.Equal("1001;1001;1001;1001;1001;", Cancelled())
        Assert.Equal("", Fields)
    End Sub

    <Fact>
    Public Sub RefusesAPostedDocumentThenCancelsAnOpenOne()
        Run(DialogResult.Yes, "1002", #6/30/2026#, "1001", OpenDate)
        Assert.Equal({"Cannot delete transactions in Posted Period", Question, Done}, Shown)
        Assert.Equal("1001;1001;1001;1001;1001;", Cancelled())
    End Sub

    <Fact>
    Public Sub AnsweringNoChangesNothing()
        Run(DialogResult.No, "1001", OpenDate)
        Assert.Equal({Question}, Shown)
        Assert.Equal(";;;;;", Cancelled())
    End Sub

    <Fact>
    Public Sub SumsWhatIsStillDispatchedAndStampsTheTime()
        ' Local time is put at 14:xx, where a 12-hour clock would stamp 02:xx.
        Environment.SetEnvironmentVariable("TZ", "Etc/GMT" & (Date.UtcNow.Hour - 14).ToString("+0;-0"))
        ' Etc/GMT signs are inverted. At 09 UTC, for example, 9-14 gives "Etc/GMT-5", which is
        ' UTC+5, so local time is 14:xx. Clearing the cache makes Now use the new zone.
        TimeZoneInfo.ClearCachedData()
        Dim before As String = Format(Now, "yyyy/MM/dd HH:mm")
        Run(DialogResult.Yes, "1002", OpenDate)
        ' Either minute is accepted, in case the clock rolls over during Run.
        Assert.Contains(Item("select cancdttm from dmmast26 where vochno='1002'"), {before, Format(Now, "yyyy/MM/dd HH:mm")})
        ' Only 1001's 5 is still dispatched once 1002 is cancelled.
        Assert.Equal("5.000", Qty())
        Run(DialogResult.Yes, "1001", OpenDate)
        Assert.Equal("0.000", Qty())
    End Sub

    <Fact>
    Public Sub AFailedUpdateIsReportedAndLeavesTheQuantity()
        ' Renaming the table makes the program's update fail. Finally puts the name back so the
        ' next constructor can reseed the table.
        Exec("rename table dmmast26 to dmmast26x")
        Try
            Run(DialogResult.Yes, "1001", OpenDate)
        Finally
            Exec("rename table dmmast26x to dmmast26")
        End Try
        Assert.Contains("dmmast26", Status)
        Assert.Equal({Question, "Cancellation Failed ...... " & Status}, Shown)
        Assert.Equal("7.000", Qty())
    End Sub
End Class
