Imports System.IO
Imports System.Net
Imports System.Reflection
Imports System.Threading

' Each test starts the program's main window as Sub Main does, against an HTTP listener on the
' address that App.config names, answering with the Data header and body that the test sets.
Public Class MarketWatchTests
    Implements IDisposable

    ''' <summary>
    ''' The first two lines of an answer, a date line and then the column header, with each value
    ''' column followed by a status field as the quotes server writes them; tests append item lines
    ''' to this.
    ''' </summary>
    Private Const Header As String = "16/12/2026 10:00:00<br />Item,Bid,2,Ask,2,LTP,2,<br />"
    Private ReadOnly server As New HttpListener()
    ''' <summary>
    ''' The default answer has two items, with every status 2 (unchanged), so the first load has no
    ''' highlights.
    ''' </summary>
    Private data As String = Header & "GOLD,101.5,2,102,2,101.75,2,<br />SILVER,24.1,2,24.3,2,24.2,2,<br />"
    ''' <summary>
    ''' Serve sends this once and then clears it, so a message reaches only the next poll.
    ''' </summary>
    Private body As String = ""
    ''' <summary>
    ''' Serve runs on a thread-pool callback, so the count is raised with Interlocked.
    ''' </summary>
    Private requests As Integer
    ''' <summary>
    ''' Gathers "caption: text" for every message box that CloseMessageBoxes shuts.
    ''' </summary>
    Private ReadOnly boxes As New List(Of String)
    ''' <summary>
    ''' A fresh temp folder for each test becomes AppPath, so settings files written by one test
    ''' never reach another.
    ''' </summary>
    Private ReadOnly folder As String = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())

    Public Sub New()
        server.Prefixes.Add("http://127.0.0.1:8765/web/M/")
        server.Start()
        ' The accept is armed before any window opens, so the first poll, made during Load, finds
        ' a listener.
        server.BeginGetContext(AddressOf Serve, Nothing)
        Directory.CreateDirectory(folder)
        ' Module fields live for the whole test process, so each one that a test or the market
        ' watch may change is reset here; RWS gets a new empty 151-slot array.
        MainModule.AppPath = folder
        MainModule.UName = "alice"
        MainModule.RowStr = Nothing
        MainModule.RWS = New String(150) {}
        MainModule.StrCol = Nothing
        MainModule.AItem1 = Nothing
        MainModule.AItem2 = Nothing
        MainModule.AItem3 = Nothing
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Global.Client_Application.My.MyProject.Forms.MDIMain = Nothing ' disposes the window and its market watch
        server.Close()
        ' The recursive delete also removes any RowSettings.txt or CostSettings.txt that the test
        ' wrote.
        Directory.Delete(folder, True)
    End Sub

    Private Sub Serve(ByVal result As IAsyncResult)
        Dim context As HttpListenerContext
        Try
            ' EndGetContext throws once Dispose has closed the listener; returning then ends the
            ' chain of accepts.
            context = server.EndGetContext(result)
        Catch ex As Exception
            Return
        End Try
        ' The next accept is armed before this request is answered, so a poll that comes in
        ' meanwhile is not lost.
        server.BeginGetContext(AddressOf Serve, Nothing)
        Interlocked.Increment(requests)
        context.Response.AddHeader("Data", data)
        Dim bytes() As Byte = Text.Encoding.UTF8.GetBytes(body)
        ' The body is cleared after it is read, so later answers carry an empty body.
        body = ""
        context.Response.OutputStream.Write(bytes, 0, bytes.Length)
        context.Response.Close()
    End Sub

    ' The program's own MDIMain, the default instance that Sub Main runs and the market watch writes to.
    Private ReadOnly Property MainWindow As MDIMain
        Get
            ' My.Forms makes a new instance on first access after Dispose sets it to Nothing, so
            ' each test gets a fresh window.
            Return Global.Client_Application.My.MyProject.Forms.MDIMain
        End Get
    End Property

    ' Shows the main window; its Load opens the market watch, whose Load reads the first answer.
    Private Function Start() As frmMarketWatch
        MainWindow.Show()
        ' Load runs during Show, so MarketWatch is already set when Show returns.
        Return MainModule.MarketWatch
    End Function

    ' Runs the message loop (the market watch's timer polls every second) until the condition holds;
    ' a timer of its own closes the message boxes, which run loops of their own, keeping "caption: text".
    Private Function Pump(ByVal condition As Func(Of Boolean), Optional ByVal seconds As Integer = 5) As Boolean
        ' With the default of 5, the loop gives up about five seconds after it starts, even if the
        ' condition never holds.
        Dim until As DateTime = DateTime.Now.AddSeconds(seconds)
        ' Disposing the timer at End Using stops it, so it cannot close boxes during a later Pump.
        Using closer As New Windows.Forms.Timer With {.Interval = 1500, .Enabled = True}
            AddHandler closer.Tick, AddressOf CloseMessageBoxes
            Do Until condition() OrElse DateTime.Now > until
                ' DoEvents lets the watch's timer fire and its answers be handled; the short sleep
                ' keeps the loop from spinning.
                Application.DoEvents()
                Thread.Sleep(20)
            Loop
        End Using
        ' The condition is checked again, so the result is false only if it still fails at the
        ' deadline.
        Return condition()
    End Function

    Private Sub CloseMessageBoxes(ByVal sender As Object, ByVal e As EventArgs)
        ' The message box form is found by its type name, and its text is read from a private
        ' field by reflection; ToList copies the list first, because closing a form changes
        ' OpenForms.
        For Each box As Form In Application.OpenForms.Cast(Of Form)().Where(Function(f) f.GetType().Name = "MessageBoxForm").ToList()
            boxes.Add(box.Text & ": " & box.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(box))
            box.Close()
        Next
    End Sub

    Private Function Cells(ByVal watch As frmMarketWatch, ByVal row As Integer) As String
        ' Joins the values of the first four cells, e.g. "GOLD,101.5,102,101.75" for row 0 of the
        ' default answer.
        Return String.Join(",", watch.dgvmarket.Rows(row).Cells.Cast(Of DataGridViewCell)().Take(4).Select(Function(c) c.Value))
    End Function

    <Fact>
    Public Sub StartShowsMarketWatchInsideMainWindow()
        Dim watch As frmMarketWatch = Start()
        Assert.Same(MainWindow, watch.MdiParent)
        Assert.True(watch.Visible)
        Assert.True(MainWindow.SettingsMenu.Enabled)
    End Sub

    <Fact>
    Public Sub FindTimeGivesIndianStandardTime()
        Dim watch As New frmMarketWatch
        Dim expected As DateTime = DateTime.UtcNow.AddHours(5.5)
        ' The expected time is built from UTC, so the check does not depend on the machine's time
        ' zone; the 2-second range covers a second that may tick over during the call.
        Dim time As DateTime = DateTime.ParseExact(watch.FindTime(DateTime.Now.ToString()), "H:mm:ss", Nothing)
        Assert.InRange(Math.Abs((time.TimeOfDay - expected.TimeOfDay).TotalSeconds), 0, 2)
    End Sub

    <Fact>
    Public Sub FirstLoadFillsHeadersAndRows()
        Dim watch As frmMarketWatch = Start()
        Assert.Equal({"Item", "Bid", "Ask", "LTP"}, watch.dgvmarket.Columns.Cast(Of DataGridViewColumn)().Take(4).Select(Function(c) c.HeaderText))
        Assert.Equal("GOLD,101.5,102,101.75", Cells(watch, 0))
        Assert.Equal("SILVER,24.1,24.3,24.2", Cells(watch, 1))
        Assert.Equal(0, MainModule.ScrptRowIndex("GOLD"))
        Assert.Equal(1, MainModule.ScrptRowIndex("SILVER"))
    End Sub

    <Fact>
    Public Sub FirstLoadIsBuiltAgainAfterAMalformedAnswer()
        ' The first answer has "x" in a status field of SILVER.
        data = Header & "GOLD,101.5,2,102,2,101.75,2,<br />SILVER,24.1,x,24.3,2,24.2,2,<br />"
        Dim watch As frmMarketWatch = Start()
        data = Header & "GOLD,101.5,2,102,2,101.75,2,<br />SILVER,24.1,2,24.3,2,24.2,2,<br />"
        ' More than two rows, with SILVER's cells right, means the grid was built again from the
        ' later, well-formed answer.
        Assert.True(Pump(Function() watch.dgvmarket.Rows.Count > 2 AndAlso Cells(watch, 1) = "SILVER,24.1,24.3,24.2"))
    End Sub

    <Fact>
    Public Sub UpdateSetsValuesAndColoursByStatus()
        Dim watch As frmMarketWatch = Start()
        ' Items come in a different order from the grid, so rows must be found through
        ' ScrptRowIndex; UNKNOWN has no row and has to be skipped. GOLD's Bid has status 0 and
        ' SILVER's Bid has status 1.
        data = Header & "SILVER,24,1,24.3,2,24.2,2,<br />GOLD,102,0,102,2,101.75,2,<br />UNKNOWN,1,0,1,0,1,0,<br />"
        ' SILVER's Bid of 24 shows that a poll after the change has been applied.
        Assert.True(Pump(Function() Cells(watch, 1) = "SILVER,24,24.3,24.2"))
        Dim gold As DataGridViewRow = watch.dgvmarket.Rows(0)
        Assert.Equal("GOLD,102,102,101.75", Cells(watch, 0))
        Assert.Equal({MainModule.HighColor, MainModule.ForeHigh}, {gold.Cells(1).Style.BackColor, gold.Cells(1).Style.ForeColor})
        ' A cell with status 2 keeps the normal colours.
        Assert.Equal({MainModule.MWBColor, MainModule.MWFColor}, {gold.Cells(2).Style.BackColor, gold.Cells(2).Style.ForeColor})
        Dim silver As DataGridViewRow = watch.dgvmarket.Rows(1)
        Assert.Equal({MainModule.LowColor, MainModule.ForeLow}, {silver.Cells(1).Style.BackColor, silver.Cells(1).Style.ForeColor})
    End Sub

    ' The last line may lack its line end, and an item that the server doesn't send is left out.
    <Theory>
    <InlineData("SILVER" & vbCrLf & "GOLD" & vbCrLf)>
    <InlineData("SILVER" & vbCrLf & "NICKEL" & vbCrLf & "GOLD")>
    Public Sub RowSettingsChooseRowsAndOrder(ByVal rowSettings As String)
        File.WriteAllText(Path.Combine(folder, "RowSettings.txt"), rowSettings)
        ' For "SILVER, GOLD", the answer's order GOLD, COPPER, SILVER becomes SILVER then GOLD;
        ' COPPER is not listed and NICKEL is never sent, so neither gets a row.
        data = Header & "GOLD,101.5,2,102,2,101.75,2,<br />COPPER,8.45,2,8.5,2,8.48,2,<br />SILVER,24.1,2,24.3,2,24.2,2,<br />"
        Dim watch As frmMarketWatch = Start()
        Assert.Equal("SILVER,24.1,24.3,24.2", Cells(watch, 0))
        Assert.Equal("GOLD,101.5,102,101.75", Cells(watch, 1))
        Assert.Equal(2, watch.dgvmarket.Rows.Cast(Of DataGridViewRow)().Count(Function(r) Not r.IsNewRow))
    End Sub

    <Fact>
    Public Sub ColSettingsHideOtherColumns()
        ' Set directly, because Sub Main, which reads ColSettings.txt, is not run here; the file
        ' has one header per line.
        MainModule.StrCol = "Item" & vbCrLf & "LTP" & vbCrLf
        Dim watch As frmMarketWatch = Start()
        Assert.Equal({"Item", "LTP"}, watch.dgvmarket.Columns.Cast(Of DataGridViewColumn)().Where(Function(c) c.Visible).Select(Function(c) c.HeaderText))
    End Sub

    <Fact>
    Public Sub CostSettingsComputeFromLtpIntoStatusBars()
        File.WriteAllText(Path.Combine(folder, "RowSettings.txt"), "GOLD" & vbCrLf & "SILVER" & vbCrLf)
        ' Each line is item, label, and an expression on the item's LTP: GOLD gives 102.5*10 =
        ' 1025 and SILVER gives 24.2*1000-200 = 24000. COPPER is not in RowSettings.txt, so its
        ' label shows 0.
        File.WriteAllText(Path.Combine(folder, "CostSettings.txt"), "GOLD,Gold 10g: ,GOLD*10" & vbCrLf & "COPPER,Hidden: ,COPPER+1" & vbCrLf & "SILVER,Silver kg: ,SILVER*1000-200" & vbCrLf)
        Start()
        data = Header & "COPPER,8.45,2,8.5,2,8.48,2,<br />GOLD,101.5,2,102,2,102.5,0,<br />SILVER,24.1,2,24.3,2,24.2,2,<br />"
        Dim main As MDIMain = MainWindow
        Assert.True(Pump(Function() main.StatusStrip.Items(1).Text = "Gold 10g: 1025"))
        Assert.Equal("Hidden: 0", main.StatusStrip.Items(2).Text)
        Assert.Equal("Silver kg: 24000", main.StatusStrip1.Items(0).Text)
        ' With only three cost lines, the next slot stays empty.
        Assert.Equal("", main.StatusStrip1.Items(1).Text)
    End Sub

    <Fact>
    Public Sub FiveRejectedAnswersInARowStopPolling()
        ' A date line alone is what the quotes server sends to a user it does not accept.
        data = "16/12/2026 10:00:00<br />"
        Dim watch As frmMarketWatch = Start()
        ' Ten seconds leaves room for five polls about a second apart.
        Assert.True(Pump(Function() boxes.Count > 0, 10))
        Assert.Equal(5, requests)
        Assert.False(watch.Timer1.Enabled)
        ' Pumping a little longer shows that only one box comes of the five rejections.
        Pump(Function() False, 2)
        Assert.Equal({"IP Address Change: Your IP Address Changed. Please Logout and Login again."}, boxes)
    End Sub

    <Fact>
    Public Sub AlertFromServerShowsOnce()
        Start()
        body = "Market closes early today" & vbCrLf
        ' Three seconds covers several polls, but the body goes out once, so one alert is
        ' expected, without its line end.
        Pump(Function() False, 3)
        Assert.Equal({"Alert: Market closes early today"}, boxes)
    End Sub
End Class
