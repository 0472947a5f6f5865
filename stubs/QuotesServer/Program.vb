' Stand-in for the quotes server that the market watch polls (GET /web/M/ViewInfo.aspx?username=...).
' The real server is not to be had here; this one serves the same answer from a data folder, read
' afresh on every request:
'   quotes.csv  header "Item,Bid,Ask,LTP", then one line of values per item
'   users.csv   "user,address": only a listed user asking from that address gets the quotes
'   alerts.txt  "user,message" (may be missing): the next answer to that user carries the first
'               such message as its body, and the line is removed
' The answer's "Data" header holds lines joined by "<br />": the date and time, the column header,
' then one line per item with each value followed by its status against the value last sent to
' that user (0 higher, 1 lower, 2 unchanged). A user that is not accepted gets the date line only.
' Usage: QuotesServer.exe PORT DATAFOLDER
Imports System.IO
Imports System.Net

Module Program
    Private ReadOnly lastSent As New Dictionary(Of String, Double)

    Sub Main(ByVal args() As String)
        Dim listener As New HttpListener()
        listener.Prefixes.Add("http://127.0.0.1:" & args(0) & "/web/M/")
        listener.Start()
        Console.WriteLine("Quotes server stand-in on port " & args(0) & ", data in " & args(1))
        Do
            Dim context As HttpListenerContext = listener.GetContext()
            Try
                Answer(context, args(1))
            Catch ex As Exception
                Console.WriteLine(ex.Message)
                context.Response.StatusCode = 500
            End Try
            context.Response.Close()
        Loop
    End Sub

    Private Sub Answer(ByVal context As HttpListenerContext, ByVal folder As String)
        Dim user As String = context.Request.QueryString("username")
        Dim address As String = context.Request.RemoteEndPoint.Address.ToString()
        Dim data As New List(Of String) From {DateTime.Now.ToString("dd/MM/yyyy HH:mm:ss")}
        If File.ReadAllLines(Path.Combine(folder, "users.csv")).Contains(user & "," & address) Then
            Dim quotes() As String = File.ReadAllLines(Path.Combine(folder, "quotes.csv"))
            Dim columns() As String = quotes(0).Split(","c)
            data.Add(columns(0) & "," & String.Concat(columns.Skip(1).Select(Function(c) c & ",2,")))
            For Each line As String In quotes.Skip(1).Where(Function(q) q.Trim() <> "")
                Dim values() As String = line.Split(","c)
                Dim row As String = values(0) & ","
                For c As Integer = 1 To values.Length - 1
                    row &= values(c) & "," & Status(user & "|" & values(0) & "|" & columns(c), Double.Parse(values(c))) & ","
                Next
                data.Add(row)
            Next
        End If
        context.Response.AddHeader("Data", String.Join("<br />", data) & "<br />")
        Dim body() As Byte = Text.Encoding.UTF8.GetBytes(TakeAlert(Path.Combine(folder, "alerts.txt"), user))
        context.Response.OutputStream.Write(body, 0, body.Length)
    End Sub

    Private Function Status(ByVal key As String, ByVal value As Double) As Integer
        Dim last As Double
        Dim known As Boolean = lastSent.TryGetValue(key, last)
        lastSent(key) = value
        If known AndAlso value > last Then Return 0
        If known AndAlso value < last Then Return 1
        Return 2
    End Function

    Private Function TakeAlert(ByVal file As String, ByVal user As String) As String
        If Not IO.File.Exists(file) Then Return ""
        Dim lines As List(Of String) = IO.File.ReadAllLines(file).ToList()
        Dim index As Integer = lines.FindIndex(Function(l) l.StartsWith(user & ","))
        If index < 0 Then Return ""
        Dim message As String = lines(index).Substring(user.Length + 1)
        lines.RemoveAt(index)
        IO.File.WriteAllLines(file, lines)
        Return message
    End Function
End Module
