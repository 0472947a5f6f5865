Imports System.Net
Imports System.IO
Imports NDde.Client

Public Class frmMarketWatch
    Dim request As Net.WebRequest
    Dim response As Net.HttpWebResponse
    Dim sr As StreamReader    
    Dim st As Stream
    Dim urlstr As String
    Dim newurlstr As String
    Dim answer As String
    Dim headerdata As String
    Dim x1 As Single
    Dim y1 As Single
   
    Dim lines() As String
    ''' <summary>
    ''' b holds the cell values of one grid row (up to 16 cells), rs holds raw server lines placed
    ''' at the index of their symbol in RWS (up to 151 rows), and status keeps each row's per-cell
    ''' status codes from the first build.
    ''' </summary>
    Dim a(15), b(15), d(15), str As String, rs(150) As String, status(150, 150) As Integer
    Dim l, i, j, k, n As Integer
    Dim cols, rows, ltpcol As Integer
    ''' <summary>
    ''' When True, every successful poll also pushes the grid into Excel through DDE; it is cleared
    ''' again when Excel reports it is not connected.
    ''' </summary>
    Dim exl As Boolean
    ''' <summary>
    ''' Set when the server sends a Data header with too few lines; Timer1_Tick reads it together
    ''' with cnt.
    ''' </summary>
    Dim ipchange As Boolean
    ''' <summary>
    ''' Counts such short responses; any full response resets it to 0, so only consecutive short
    ''' responses reach the limit of 5.
    ''' </summary>
    Dim cnt As Integer
    Dim ddeClient_dgv As DdeClient
    Dim match As Boolean
    ''' <summary>
    ''' True until the first full response has built the grid; because it is public, setting it back
    ''' to True from outside makes the next ReadData clear and rebuild all rows and the
    ''' ScrptRowIndex map.
    ''' </summary>
    Public first As Boolean

    ''' <summary>
    ''' Each activation maximizes the form and sizes the shared MainModule.MarketWatch instance to
    ''' the stored screen dimensions, so the grid keeps filling the screen after switching between
    ''' MDI children.
    ''' </summary>
    Private Sub frmMarketWatch_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Activated
        Me.WindowState = FormWindowState.Maximized
       
        MainModule.MarketWatch.Width = MainModule.ScreenW
        MainModule.MarketWatch.Height = MainModule.ScreenH
    End Sub

    ''' <summary>
    ''' Sets up the grid's look, loads the row-order and costing settings, then calls ReadData once
    ''' so the column headers exist before the column-visibility filter from StrCol is applied.
    ''' </summary>
    Private Sub frmMarketWatch_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            ' The Excel export item is taken out of the context menu and disabled here, so
            ' mnuexcel_Click can only run if other code adds it back.
            ContextMenuStrip1.Items.Remove(mnuexcel)
            dgvmarket.Width = MainModule.ScreenW
            dgvmarket.Height = MainModule.ScreenH
            ipchange = False
            cnt = 0

            MDIMain.SettingsMenu.Enabled = True
            dgvmarket.Font = MWFont

            ' Large fonts get a row height of size plus 45 percent, e.g. size 18 gives 18 + 8.1 =
            ' 26.1, stored as 26 because n is an Integer; smaller fonts use a fixed 22.
            If dgvmarket.Font.Size > 16 Then
                n = MainModule.MarketWatch.dgvmarket.Font.Size
                MainModule.MarketWatch.dgvmarket.RowTemplate.Height = n + n * 45 / 100
            Else
                dgvmarket.RowTemplate.Height = 22
            End If
            dgvmarket.RowsDefaultCellStyle.ForeColor = MWFColor
            dgvmarket.RowsDefaultCellStyle.BackColor = MWBColor
            first = True
            exl = False
            mnuexcel.Enabled = False
            ' RowSettings.txt lists one symbol per line; RWS is its split form and fixes the order
            ' of grid rows in ReadData, while RowStr keeps the whole text for a quick contains
            ' test.
            Dim info As New IO.FileInfo(AppPath & "\RowSettings.txt")
            If info.Exists Then
                Dim sr As New System.IO.StreamReader(AppPath & "\RowSettings.txt")

                MainModule.RowStr = sr.ReadToEnd
                MainModule.RWS = Split(RowStr, vbNewLine)
                sr.Close()

            End If
            ReadCostingRate()
            ReadData()
            ' All columns are hidden first, then only those whose header text appears in StrCol
            ' are shown; this depends on ReadData having already named the columns.
            If MainModule.StrCol <> Nothing Then
                For i = 0 To dgvmarket.Columns.Count - 1
                    dgvmarket.Columns(i).Visible = False
                Next
                For i = 0 To dgvmarket.Columns.Count - 1
                    If MainModule.StrCol.Contains(dgvmarket.Columns(i).HeaderText) Then
                        dgvmarket.Columns(i).Visible = True
                    End If
                Next
            End If
        Catch ex As Exception
            MsgBox(ex.Message + vbNewLine + ex.StackTrace, , "Error")           
        End Try
    End Sub
    ''' <summary>
    ''' Reads up to seven costing items from CostSettings.txt, one per line as item name, label and
    ''' formula, into MainModule; lines after the seventh are read but ignored.
    ''' </summary>
    Private Sub ReadCostingRate()
        Dim info As New IO.FileInfo(AppPath & "\CostSettings.txt")
        If info.Exists Then
            Dim sr As New StreamReader(AppPath & "\CostSettings.txt")
            i = 1
            Do While sr.EndOfStream <> True
                str = sr.ReadLine
                ' Each line needs at least three comma-separated fields, otherwise indexing a(2)
                ' throws and the exception reaches the Try in the Load handler.
                a = str.Split(",")
                Select Case i
                    Case 1
                        MainModule.AItem1 = a(0)
                        MainModule.Item1 = a(1)
                        MainModule.ItemVal1 = a(2)
                    Case 2
                        MainModule.AItem2 = a(0)
                        MainModule.Item2 = a(1)
                        MainModule.ItemVal2 = a(2)
                    Case 3
                        MainModule.AItem3 = a(0)
                        MainModule.Item3 = a(1)
                        MainModule.ItemVal3 = a(2)
                    Case 4
                        MainModule.AItem4 = a(0)
                        MainModule.Item4 = a(1)
                        MainModule.ItemVal4 = a(2)
                    Case 5
                        MainModule.AItem5 = a(0)
                        MainModule.Item5 = a(1)
                        MainModule.ItemVal5 = a(2)
                    Case 6
                        MainModule.AItem6 = a(0)
                        MainModule.Item6 = a(1)
                        MainModule.ItemVal6 = a(2)
                    Case 7
                        MainModule.AItem7 = a(0)
                        MainModule.Item7 = a(1)
                        MainModule.ItemVal7 = a(2)
                End Select
                i += 1

            Loop
            sr.Close()
        End If
    End Sub
    ''' <summary>
    ''' Returns a clock time as H:mm:ss, with no leading zero on the hour, taken from date1 shifted
    ''' forward by 5 hours 30 minutes.
    ''' </summary>
    Public Function FindTime(ByVal line0 As String) As String

        Dim date1 As Date
        Dim date2 As Date
        Dim tz As TimeZone
        tz = TimeZone.CurrentTimeZone
        date1 = System.DateTime.UtcNow.AddHours(tz.GetUtcOffset(line0).Hours)
        date1 = System.DateTime.UtcNow.AddMinutes(tz.GetUtcOffset(line0).Minutes)
        date1 = System.DateTime.UtcNow.AddSeconds(tz.GetUtcOffset(line0).Seconds)
        date2 = date1.AddHours(5)
        date2 = date2.AddMinutes(30)
        date2 = date2.AddSeconds(0)

        Return date2.ToString("H:mm:ss")
    End Function
    ''' <summary>
    ''' Polls the server once, builds or updates the grid from the Data response header, recomputes
    ''' the costing values, refreshes the status bars and optionally copies the grid to Excel. Any
    ''' failure, including the 2 second timeout, is swallowed, so a failed poll leaves the grid as
    ''' it was until the next timer tick.
    ''' </summary>
    Private Sub ReadData()
        Try
            'Creating a HttpWebRequest object for the specified URL 

            urlstr = System.Configuration.ConfigurationManager.AppSettings("ServerUrl")
            ' The logged-in user name is passed as a query parameter so the server can answer for
            ' that user.
            newurlstr = urlstr + "?username=" + UName
            request = WebRequest.Create(newurlstr)
            'Setting the Timeout property
            request.Timeout = 2000

            'Sends the HttpWebRequest and waits for the response.

            response = request.GetResponse
            ' The market data comes in the custom Data response header, with rows separated by <br
            ' /> and fields by commas, while the body carries only an alert text.
            headerdata = response.GetResponseHeader("Data")

            'Gets the stream associated with the response.
            st = response.GetResponseStream
            sr = New StreamReader(st)
            'Read the contents.
            answer = sr.ReadLine()
            answer = Trim(answer)
            ' The first body line, trimmed, becomes the pending alert; it is shown and cleared at
            ' the end of this method.
            MainModule.AlertMes = answer
            sr.Close()
            If headerdata <> "" Then
                headerdata = headerdata.Replace("<br />", vbLf)

                lines = headerdata.Split(vbLf)
                l = UBound(lines)
                If l > 1 Then

                    cnt = 0

                    ipchange = False
                    If first = True Then
                        MainModule.ScrptRowIndex.Clear()
                        dgvmarket.Rows.Clear()
                        Dim scrptRow As Integer = 0
                        ' The header line is the symbol column followed by pairs of field name and
                        ' a second value that is skipped. For example, Symbol,Bid,x,LTP,x, plus a
                        ' trailing empty field gives column 0 Symbol, column 1 Bid and column 2
                        ' LTP, with ltpcol 2.
                        a = lines(1).Split(",")
                        k = 0
                        ' The result becomes the last column index used by the Excel export; in
                        ' the example UBound is 5, and 5 / 2 = 2.5 rounds to even, giving 2, so
                        ' columns 0 to 2 are exported.
                        cols = UBound(a) / 2
                        For j = 0 To UBound(a) - 1

                            If j = 0 Then
                                dgvmarket.Columns(k).HeaderText = a(j)
                            Else
                                dgvmarket.Columns(k).HeaderText = a(j)
                                If a(j).ToLower = "ltp" Then


                                    ltpcol = k
                                End If
                                ' The extra step together with the loop's own step moves j by two,
                                ' skipping the second value in each pair.
                                j = j + 1

                            End If
                            k = k + 1

                        Next
                       
                        MainModule.TotItem = 0
                        ' With a saved row order, only symbols listed in RowSettings.txt are kept,
                        ' each stored at its position in RWS, so the grid follows the file's order
                        ' and not the server's. The Contains test is only a quick filter; the loop
                        ' below requires an exact match.
                        If MainModule.RowStr <> Nothing Then
                            For i = 2 To UBound(lines) - 1

                                d = lines(i).Split(",")
                                ' TotalRows records every symbol the server sent, whether shown in
                                ' the grid or not.
                                MainModule.TotalRows(MainModule.TotItem) = d(0)
                                MainModule.TotItem = MainModule.TotItem + 1

                                If MainModule.RowStr.Contains(d(0)) Then
                                    For j = 0 To UBound(MainModule.RWS)
                                        If MainModule.RWS(j) = d(0) Then
                                            match = True
                                            Exit For
                                        Else
                                            match = False
                                        End If
                                    Next
                                    If match = True Then
                                        rs(j) = lines(i)
                                    End If
                                End If
                            Next
                            j = j + 1
                        Else
                            ' Without saved settings, every row is kept in server order and RWS is
                            ' filled from the incoming symbols.
                            j = 0
                            For i = 2 To UBound(lines) - 1

                                d = lines(i).Split(",")
                                MainModule.TotalRows(MainModule.TotItem) = d(0)
                                MainModule.TotItem = MainModule.TotItem + 1
                             
                                rs(j) = lines(i)
                                MainModule.RWS(j) = d(0)
                                j = j + 1
                            Next
                        End If

                        l = UBound(MainModule.RWS)
                       
                        ' Gaps in rs, meaning saved symbols the server did not send, are skipped,
                        ' so grid rows stay contiguous and scrptRow counts only the rows that were
                        ' added.
                        For i = 0 To l
                            If rs(i) Is Nothing Then Continue For
                            a = rs(i).Split(",")
                            k = 0
                            For j = 0 To UBound(a) - 1

                                If j = 0 Then
                                    b(k) = a(j)
                                    k = k + 1

                                Else
                                    ' Data rows use the same pairs as the header, a value and then
                                    ' a status code; the value goes into the cell and the code is
                                    ' stored in status for this row.
                                    b(k) = a(j)
                                    j = j + 1
                                    status(i, k) = a(j)
                                    k = k + 1

                                End If


                            Next
                           
                            ' Whenever a row's symbol is one of the seven configured costing
                            ' items, its LTP text is converted to Single and substituted into that
                            ' item's formula.
                            If MainModule.AItem1 <> "" Then
                                If b(0) = MainModule.AItem1 Then
                                    MainModule.NewVal1 = CalculateCost(MainModule.AItem1, b(ltpcol), MainModule.ItemVal1)
                                End If
                            End If
                            If MainModule.AItem2 <> "" Then
                                If b(0) = MainModule.AItem2 Then
                                    MainModule.NewVal2 = CalculateCost(MainModule.AItem2, b(ltpcol), MainModule.ItemVal2)
                                End If
                            End If
                            If MainModule.AItem3 <> "" Then
                                If b(0) = MainModule.AItem3 Then
                                    MainModule.NewVal3 = CalculateCost(MainModule.AItem3, b(ltpcol), MainModule.ItemVal3)
                                End If
                            End If
                            If MainModule.AItem4 <> "" Then
                                If b(0) = MainModule.AItem4 Then
                                    MainModule.NewVal4 = CalculateCost(MainModule.AItem4, b(ltpcol), MainModule.ItemVal4)
                                End If
                            End If
                            If MainModule.AItem5 <> "" Then
                                If b(0) = MainModule.AItem5 Then
                                    MainModule.NewVal5 = CalculateCost(MainModule.AItem5, b(ltpcol), MainModule.ItemVal5)
                                End If
                            End If
                            If MainModule.AItem6 <> "" Then
                                If b(0) = MainModule.AItem6 Then
                                    MainModule.NewVal6 = CalculateCost(MainModule.AItem6, b(ltpcol), MainModule.ItemVal6)
                                End If
                            End If
                            If MainModule.AItem7 <> "" Then
                                If b(0) = MainModule.AItem7 Then
                                    MainModule.NewVal7 = CalculateCost(MainModule.AItem7, b(ltpcol), MainModule.ItemVal7)
                                End If
                            End If
                            ' Maps each symbol to its grid row index, which is how later polls
                            ' find the row to update without rebuilding the grid.
                            MainModule.ScrptRowIndex(b(0).ToString) = scrptRow
                            scrptRow = scrptRow + 1
                            dgvmarket.Rows.Add(b)


                        Next
                        first = False

                    Else
                        ' Later polls update the cells in place; symbols not present in the first
                        ' build have no row and are ignored.
                        match = False

                        For i = 2 To UBound(lines) - 1
                            a = lines(i).Split(",")
                            If Not MainModule.ScrptRowIndex.ContainsKey(a(0)) Then Continue For
                            k = 0
                            Try


                                For j = 0 To UBound(a) - 1

                                    If j = 0 Then
                                        dgvmarket.Rows(MainModule.ScrptRowIndex(a(0))).Cells(k).Value = a(j)
                                        k = k + 1

                                    Else
                                        dgvmarket.Rows(MainModule.ScrptRowIndex(a(0))).Cells(k).Value = a(j)
                                        j = j + 1
                                        ' The status code after each value picks the cell colours:
                                        ' 0 uses the high colours, 1 the low colours, and 2
                                        ' restores the normal grid colours. Any other code leaves
                                        ' the previous colour in place.
                                        If a(j) = 0 Then
                                            dgvmarket.Rows(MainModule.ScrptRowIndex(a(0))).Cells(k).Style.BackColor = MainModule.HighColor
                                        End If
                                        If a(j) = 0 Then
                                            dgvmarket.Rows(MainModule.ScrptRowIndex(a(0))).Cells(k).Style.ForeColor = MainModule.ForeHigh
                                        End If
                                        If a(j) = 1 Then
                                            dgvmarket.Rows(MainModule.ScrptRowIndex(a(0))).Cells(k).Style.BackColor = MainModule.LowColor
                                        End If
                                        If a(j) = 1 Then
                                            dgvmarket.Rows(MainModule.ScrptRowIndex(a(0))).Cells(k).Style.ForeColor = MainModule.ForeLow
                                        End If
                                        If a(j) = 2 Then
                                            dgvmarket.Rows(MainModule.ScrptRowIndex(a(0))).Cells(k).Style.BackColor = MainModule.MWBColor
                                        End If
                                        If a(j) = 2 Then
                                            dgvmarket.Rows(MainModule.ScrptRowIndex(a(0))).Cells(k).Style.ForeColor = MainModule.MWFColor
                                        End If
                                        k = k + 1

                                    End If
                                Next
                            Catch ex As Exception

                            End Try
                            If MainModule.AItem1 <> "" Then
                                If a(0) = MainModule.AItem1 Then
                                    ' During updates the LTP is read back from the grid cell, so
                                    ' the value used is the one just written for this symbol.
                                    MainModule.NewVal1 = CalculateCost(MainModule.AItem1, dgvmarket.Rows(MainModule.ScrptRowIndex(a(0))).Cells(ltpcol).Value, MainModule.ItemVal1)
                                End If
                            End If
                            If MainModule.AItem2 <> "" Then
                                If a(0) = MainModule.AItem2 Then
                                    MainModule.NewVal2 = CalculateCost(MainModule.AItem2, dgvmarket.Rows(MainModule.ScrptRowIndex(a(0))).Cells(ltpcol).Value, MainModule.ItemVal2)
                                End If
                            End If
                            If MainModule.AItem3 <> "" Then
                                If a(0) = MainModule.AItem3 Then
                                    MainModule.NewVal3 = CalculateCost(MainModule.AItem3, dgvmarket.Rows(MainModule.ScrptRowIndex(a(0))).Cells(ltpcol).Value, MainModule.ItemVal3)
                                End If
                            End If
                            If MainModule.AItem4 <> "" Then
                                If a(0) = MainModule.AItem4 Then
                                    MainModule.NewVal4 = CalculateCost(MainModule.AItem4, dgvmarket.Rows(MainModule.ScrptRowIndex(a(0))).Cells(ltpcol).Value, MainModule.ItemVal4)
                                End If
                            End If
                            If MainModule.AItem5 <> "" Then
                                If a(0) = MainModule.AItem5 Then
                                    MainModule.NewVal5 = CalculateCost(MainModule.AItem5, dgvmarket.Rows(MainModule.ScrptRowIndex(a(0))).Cells(ltpcol).Value, MainModule.ItemVal5)
                                End If
                            End If
                            If MainModule.AItem6 <> "" Then
                                If a(0) = MainModule.AItem6 Then
                                    MainModule.NewVal6 = CalculateCost(MainModule.AItem6, dgvmarket.Rows(MainModule.ScrptRowIndex(a(0))).Cells(ltpcol).Value, MainModule.ItemVal6)
                                End If
                            End If
                            If MainModule.AItem7 <> "" Then
                                If a(0) = MainModule.AItem7 Then
                                    MainModule.NewVal7 = CalculateCost(MainModule.AItem7, dgvmarket.Rows(MainModule.ScrptRowIndex(a(0))).Cells(ltpcol).Value, MainModule.ItemVal7)
                                End If
                            End If

                        Next
                    End If

                    dgvmarket.Refresh()


                    ' Items 1 and 2 go to StatusStrip and items 3 to 7 to StatusStrip1, each shown
                    ' as label plus computed value, and cleared when the item is not configured.
                    If MainModule.AItem1 <> "" Then
                        MDIMain.StatusStrip.Items(1).Text = MainModule.Item1 + CType(MainModule.NewVal1, String)
                    Else
                        MDIMain.StatusStrip.Items(1).Text = ""
                    End If
                    If MainModule.AItem2 <> "" Then
                        MDIMain.StatusStrip.Items(2).Text = MainModule.Item2 + CType(MainModule.NewVal2, String)
                    Else
                        MDIMain.StatusStrip.Items(2).Text = ""
                    End If
                    If MainModule.AItem3 <> "" Then
                        MDIMain.StatusStrip1.Items(0).Text = MainModule.Item3 + CType(MainModule.NewVal3, String)
                    Else
                        MDIMain.StatusStrip1.Items(0).Text = ""
                    End If
                    If MainModule.AItem4 <> "" Then
                        MDIMain.StatusStrip1.Items(1).Text = MainModule.Item4 + CType(MainModule.NewVal4, String)
                    Else
                        MDIMain.StatusStrip1.Items(1).Text = ""
                    End If
                    If MainModule.AItem5 <> "" Then
                        MDIMain.StatusStrip1.Items(2).Text = MainModule.Item5 + CType(MainModule.NewVal5, String)
                    Else
                        MDIMain.StatusStrip1.Items(2).Text = ""
                    End If
                    If MainModule.AItem6 <> "" Then
                        MDIMain.StatusStrip1.Items(3).Text = MainModule.Item6 + CType(MainModule.NewVal6, String)
                    Else
                        MDIMain.StatusStrip1.Items(3).Text = ""
                    End If
                    If MainModule.AItem7 <> "" Then
                        MDIMain.StatusStrip1.Items(4).Text = MainModule.Item7 + CType(MainModule.NewVal7, String)
                    Else
                        MDIMain.StatusStrip1.Items(4).Text = ""
                    End If

                    ' Copies the grid cell by cell into the DDE sheet; the sheet row is the grid
                    ' row plus 2 and the column plus 1, e.g. grid cell (0,0) goes to R2C1. The
                    ' loop stops before the grid's last row.
                    If exl = True Then

                        rows = dgvmarket.Rows.Count
                        For i = 0 To rows - 2

                            For j = 0 To cols

                                Try
                                    ddeClient_dgv.Poke("R" & i + 2 & "C" & j + 1, dgvmarket.Rows(i).Cells(j).Value.ToString(), 1000)
                                Catch ex As Exception
                                    ' Losing the Excel connection switches the export off and
                                    ' unchecks the menu item, and the remaining pokes of this pass
                                    ' still run and fail.
                                    If ex.Message.Contains("not connected") Then
                                        exl = False
                                        mnuexcel.Checked = False
                                    End If

                                End Try
                            Next
                        Next

                    End If



                Else
                    ipchange = True

                    cnt = cnt + 1
                End If
            End If
            If MainModule.AlertMes <> "" Then

                ' The alert is copied and cleared before MsgBox so a message is shown once even
                ' though the timer keeps polling while the box is open.
                Dim msg As String = AlertMes
                AlertMes = ""
                MsgBox(msg, , "Alert")
            End If

        Catch ex As Exception

        End Try

    End Sub
    ''' <summary>
    ''' Substitutes the price for every occurrence of the item name in the formula and evaluates the
    ''' result with DataTable.Compute. For example, name GOLD, formula GOLD*10/100 and price 2500
    ''' give 2500*10/100, which is 250. When the formula does not contain the name, the function
    ''' returns the default Single, 0.
    ''' </summary>
    Function CalculateCost(ByVal iname As String, ByVal myltp As Single, ByVal formulastr As String) As Single
        If formulastr.Contains(iname) Then

            ' The Single is turned into text using the current culture's number format before it
            ' is placed in the expression.
            formulastr = formulastr.Replace(iname, myltp)

            Dim xDb As New System.Data.DataTable

            Return CSng(xDb.Compute(formulastr, Nothing))
        End If

    End Function
    ''' <summary>
    ''' Each tick runs one poll. After five consecutive short responses, polling stops for good and
    ''' the user is asked to log in again.
    ''' </summary>
    Private Sub Timer1_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles Timer1.Tick
        ReadData()

      
        If ipchange And cnt >= 5 Then
            Timer1.Enabled = False
            MsgBox("Your IP Address Changed. Please Logout and Login again.", , "IP Address Change")
            

        End If

    End Sub
    ''' <summary>
    ''' Connects to the Excel sheet over DDE and turns on export. If the connection fails, the
    ''' client is disposed and the flag and check mark are reset, so the next click tries again from
    ''' the start.
    ''' </summary>
    Private Sub mnuexcel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuexcel.Click

        If exl = False Then
            exl = True
            mnuexcel.Checked = True
            Try
                ddeClient_dgv = New DdeClient("Excel", "Sheet1", dgvmarket)
                ddeClient_dgv.Connect()
                ' StartAdvise on R2C1 is part of the connection setup; if it throws, the same
                ' failure path runs as for a failed Connect.
                ddeClient_dgv.StartAdvise("R2C1", 1, True, 60000)

            Catch ex As Exception
                exl = False
                mnuexcel.Checked = False
                If ddeClient_dgv IsNot Nothing Then ddeClient_dgv.Dispose()
                MsgBox("Excel not Opened.", , "Open Excel")
            End Try
        End If

    End Sub

    ''' <summary>
    ''' Opens the context menu at the last position recorded by MouseMove, given in grid
    ''' coordinates.
    ''' </summary>
    Private Sub dgvmarket_MouseDown(ByVal sender As Object, ByVal e As MouseEventArgs) Handles dgvmarket.MouseDown
        If e.Button = MouseButtons.Right Then
            ContextMenuStrip1.Show(dgvmarket, New Point(x1, y1))
        End If
    End Sub

    ''' <summary>
    ''' Stores the pointer position so the right-click handler can place the context menu there.
    ''' </summary>
    Private Sub dgvmarket_MouseMove(ByVal sender As Object, ByVal e As MouseEventArgs) Handles dgvmarket.MouseMove
        x1 = e.X
        y1 = e.Y

    End Sub
End Class
