' Stand-in for the VISA COM library (Ivi.Visa.Interop), which has no COM or registry here.
' It holds only the members the program calls and opens raw TCP sessions for
' TCPIP[board]::host::port::SOCKET resources; the instrument itself is not rebuilt.
Imports System.Net.Sockets
Imports System.Text
Imports System.Text.RegularExpressions

Namespace Ivi.Visa.Interop

    Public Enum AccessMode
        NO_LOCK = 0
    End Enum

    Public Interface IMessage
        Sub WriteString(ByVal data As String)
        Sub Close()
    End Interface

    Public Class ResourceManager
        ''' <summary>
        ''' Connects to a VISA socket resource within openTimeout ms; any other resource, or a
        ''' connection that fails, throws.
        ''' </summary>
        Public Function Open(ByVal ResourceName As String, ByVal mode As AccessMode, ByVal openTimeout As Integer, ByVal OptionString As String) As IMessage
            Dim m = Regex.Match(ResourceName, "^TCPIP\d*::([^:]+)::(\d+)::SOCKET$", RegexOptions.IgnoreCase)
            If Not m.Success Then Throw New ArgumentException("Unsupported VISA resource: " & ResourceName)
            Dim client As New TcpClient()
            Try
                If Not client.ConnectAsync(m.Groups(1).Value, Integer.Parse(m.Groups(2).Value)).Wait(openTimeout) Then
                    Throw New TimeoutException("Open timed out on " & ResourceName)
                End If
            Catch
                client.Close()
                Throw
            End Try
            Return New SocketSession(client)
        End Function
    End Class

    Friend Class SocketSession
        Implements IMessage
        Private ReadOnly client As TcpClient

        Public Sub New(ByVal client As TcpClient)
            Me.client = client
        End Sub

        Public Sub WriteString(ByVal data As String) Implements IMessage.WriteString
            Dim bytes = Encoding.ASCII.GetBytes(data)
            client.GetStream().Write(bytes, 0, bytes.Length)
        End Sub

        Public Sub Close() Implements IMessage.Close
            client.Close()
        End Sub
    End Class

    Public Class FormattedIO488
        Public Property IO As IMessage

        ''' <summary>Sends the text and a newline through IO.</summary>
        Public Sub WriteString(ByVal data As String)
            IO.WriteString(data & vbLf)
        End Sub
    End Class

End Namespace
