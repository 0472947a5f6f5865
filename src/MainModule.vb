''' <summary>
''' Holds the state that the program's forms share, and starts the program. Sub Main takes the first
''' command-line argument, if there is one, as the user name, and records the primary screen's
''' working area. It then reads ColSettings.txt from AppPath into StrCol when that file exists, and
''' runs the message loop on the MDIMain default instance. So StrCol is read once, before any window
''' opens. Other fields hold the market watch form, two 151-slot row buffers (indexes 0 to 150), the
''' item-to-row map, and the grid's font and colours.
''' </summary>
Module MainModule
    Public MarketWatch As frmMarketWatch
    Public ScreenW, ScreenH As Integer
    Public AppPath As String = Application.StartupPath
    Public UName As String
    Public RowStr As String
    Public RWS(150) As String
    Public StrCol As String
    Public TotItem As Integer
    Public TotalRows(150) As String
    Public ScrptRowIndex As New Dictionary(Of String, Integer)
    Public AItem1, AItem2, AItem3, AItem4, AItem5, AItem6, AItem7 As String
    Public Item1, Item2, Item3, Item4, Item5, Item6, Item7 As String
    Public ItemVal1, ItemVal2, ItemVal3, ItemVal4, ItemVal5, ItemVal6, ItemVal7 As String
    Public NewVal1, NewVal2, NewVal3, NewVal4, NewVal5, NewVal6, NewVal7 As Single
    Public AlertMes As String
    Public MWFont As New Font("Verdana", 12.0!)
    Public MWFColor As Color = Color.Black
    Public MWBColor As Color = Color.White
    Public HighColor As Color = Color.Blue
    Public ForeHigh As Color = Color.White
    Public LowColor As Color = Color.Red
    Public ForeLow As Color = Color.White

    Sub Main()
        Dim args() As String = Environment.GetCommandLineArgs()
        If args.Length > 1 Then UName = args(1)
        ScreenW = Screen.PrimaryScreen.WorkingArea.Width
        ScreenH = Screen.PrimaryScreen.WorkingArea.Height
        If IO.File.Exists(AppPath & "\ColSettings.txt") Then
            StrCol = IO.File.ReadAllText(AppPath & "\ColSettings.txt")
        End If
        Application.Run(MDIMain)
    End Sub
End Module
