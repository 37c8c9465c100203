Public Module Avvio

    Public nick As String
    Public oldnick As String
    Public bolChiudiForm As Boolean
    Public strServer As String = "irc.azzurra.org"
    Public frmChat As Form1

    Public Sub Main(ByVal args() As String)
        ' Il programma che avvia la chat passa il nick (es. Mario_3331234567) e, se vuole, il server
        nick = args(0)
        If args.Length > 1 Then strServer = args(1)
        frmChat = New Form1
        Application.Run(frmChat)
    End Sub

End Module
