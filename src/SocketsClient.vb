''' <summary>
''' Wraps a TcpClient with a background reader thread. Connect returns at once; that thread
''' connects, raises onConnect, then raises onDataArrival for every read until the stream ends or
''' fails, when onError fires unless Disconnect set bolChiuso first. Every event therefore runs on
''' the reader thread, not the UI thread. SendData writes on the caller's thread and needs stream,
''' which is set only once the connect succeeds.
''' </summary>
Public Class SocketsClient

    Private tcpClient As TcpClient
    Private stream As NetworkStream
    Private bolChiuso As Boolean

    Public Event onConnect()
    Public Event onError(ByVal Description As String)
    Public Event onDataArrival(ByVal Data() As Byte, ByVal totBytes As Integer)

    Public ReadOnly Property Connected() As Boolean
        Get
            Return tcpClient IsNot Nothing AndAlso tcpClient.Connected
        End Get
    End Property

    ' Ritorna subito: connessione e lettura avvengono in un thread separato
    Public Sub Connect(ByVal host As String, ByVal port As Integer)
        bolChiuso = False
        tcpClient = New TcpClient()
        Dim t As New Thread(Sub() Ricevi(host, port))
        t.IsBackground = True
        t.Start()
    End Sub

    Private Sub Ricevi(ByVal host As String, ByVal port As Integer)
        Dim buffer(4095) As Byte
        Dim n As Integer
        Try
            tcpClient.Connect(host, port)
            stream = tcpClient.GetStream()
            RaiseEvent onConnect()
            Do
                n = stream.Read(buffer, 0, buffer.Length)
                ' A zero-byte read means the peer closed; throwing sends it down the same onError
                ' path as a network failure.
                If n = 0 Then Throw New IOException("Connessione chiusa dal server")
                ' Each event gets its own copy of the n bytes, because buffer is overwritten by
                ' the next read; for n = 3, Data holds indices 0 to 2.
                Dim Data(n - 1) As Byte
                Array.Copy(buffer, Data, n)
                RaiseEvent onDataArrival(Data, n)
            Loop
        Catch ex As Exception
            ' Dopo Disconnect la lettura interrotta non e' un errore
            If Not bolChiuso Then
                ' An exception thrown by a handler is swallowed here, so the reader thread ends
                ' without an unhandled exception.
                Try
                    RaiseEvent onError(ex.Message)
                Catch
                End Try
            End If
        End Try
    End Sub

    Public Sub SendData(ByVal Data() As Byte)
        Try
            stream.Write(Data, 0, Data.Length)
        Catch ex As Exception
            RaiseEvent onError(ex.Message)
        End Try
    End Sub

    Public Sub Disconnect()
        bolChiuso = True
        tcpClient.Close()
    End Sub

    Public Function StringToBytes(ByVal str As String) As Byte()
        Return Encoding.UTF8.GetBytes(str)
    End Function

    Public Function BytestoString(ByVal Data() As Byte) As String
        Return Encoding.UTF8.GetString(Data)
    End Function

End Class
