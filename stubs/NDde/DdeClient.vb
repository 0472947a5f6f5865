' Stand-in for NDde.Client.DdeClient, the client side of a Windows DDE conversation (here: the market
' watch exporting its grid to an Excel sheet). Windows DDE and Excel do not exist on this machine, so
' this keeps only the conversation's state: Connect opens it, Dispose ends it, and StartAdvise and Poke
' refuse, as NDde does, with "The client is not connected." while it is not open. Nothing is sent anywhere.
Imports System.ComponentModel

Public Class DdeClient
    Private connected As Boolean

    Public Sub New(ByVal service As String, ByVal topic As String, ByVal synchronizingObject As ISynchronizeInvoke)
    End Sub

    Public Sub Connect()
        connected = True
    End Sub

    Public Sub StartAdvise(ByVal item As String, ByVal format As Integer, ByVal hot As Boolean, ByVal timeout As Integer)
        CheckConnected()
    End Sub

    Public Sub Dispose()
        connected = False
    End Sub

    Public Sub Poke(ByVal item As String, ByVal data As String, ByVal timeout As Integer)
        CheckConnected()
    End Sub

    Private Sub CheckConnected()
        If Not connected Then Throw New InvalidOperationException("The client is not connected.")
    End Sub
End Class
