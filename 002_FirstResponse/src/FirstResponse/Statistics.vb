' Collects OS, game, mod and CPU details into a StatisticsObject, serializes it to JSON and sends
' it as a URL-encoded query on a thread-pool thread, logging the outcome. prepareStatistics fills
' the shared QueueToSend before it queues SendStatistics, and the worker sends whatever that field
' holds when it runs.
#Region "Imports"

Imports System.Net
Imports System.IO
Imports System.Web
Imports System.Runtime.Serialization.Json
Imports System.Threading

#End Region

Namespace FirstResponse
Public Class Statistics

#Region "Variables"
    Private Shared QueueToSend As String
#End Region

#Region "GenerateStatisticObject"
    Private Shared Function GenerateStatisticObject() As StatisticsObject
        Dim statObject As New StatisticsObject()
        statObject.WinVersion = System.Environment.OSVersion.VersionString
        statObject.LCPDVersion = LCPDVersion
        statObject.CPUCount = Environment.ProcessorCount
        statObject.GTAVersion = GTA.Game.Version
        statObject.LCPDGUID = lcpdFunc.GetGuid().ToString
        Return statObject
    End Function
#End Region

#Region "Send Statistics"
    Private Shared Sub SendStatistics()
        Dim statToSend As String = QueueToSend
        lcpdFunc.AppendLog("Sending: " & statToSend, "ASTATS")
        Dim request As HttpWebRequest
        request = CType(WebRequest.Create("http://stats.example/statistics_send.php?json=" & HttpUtility.UrlEncode(statToSend)), HttpWebRequest)
        Dim response As HttpWebResponse
        Try
            ' Any failure to get a response, including an HTTP error status, is only logged, and
            ' the method returns without reading a body.
            response = CType(request.GetResponse, HttpWebResponse)
        Catch ex As Exception
            lcpdFunc.AppendLog("Anonymous usage stats not sent: possible server failure or no connectivity.", "ASTATS")
            Return
        End Try
        Dim sr As New StreamReader(response.GetResponseStream())
        Dim output As String = sr.ReadToEnd()
        response.Close()
        ' Success requires the body to be exactly OK. Any other text is logged as an error.
        If output = "OK" Then
            lcpdFunc.AppendLog("Anonymous usage statistics sent!", "ASTATS")
        Else
            lcpdFunc.AppendLog("Error sending anonymous usage stats!", "ASTATS")
        End If

    End Sub
#End Region

#Region "Prepare Statistics"
    Public Shared Sub prepareStatistics()
        Dim statObject As StatisticsObject = GenerateStatisticObject()
        Dim ms As MemoryStream = New MemoryStream()
        Dim ser As DataContractJsonSerializer = New DataContractJsonSerializer(statObject.[GetType]())
        ser.WriteObject(ms, statObject)
        ' WriteObject leaves the stream positioned at its end, so without this rewind ReadToEnd
        ' would read nothing.
        ms.Position = 0
        Dim sr As StreamReader = New StreamReader(ms)
        QueueToSend = sr.ReadToEnd()
        ThreadPool.QueueUserWorkItem(New WaitCallback(AddressOf SendStatistics))
    End Sub
#End Region

End Class

<Serializable()> _
Public Class StatisticsObject
    Public LCPDVersion As String
    Public LCPDGUID As String
    Public GTAVersion As GTA.GameVersion
    Public WinVersion As String
    Public CPUCount As Integer
    Public RAMCount As Double
End Class
End Namespace
