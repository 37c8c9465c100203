<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

' Ogni test avvia il vero Form1 come fa Sub Main; un TcpListener su 127.0.0.2 fa da server IRC.
Public Class ChatTest
    Implements IDisposable

    ''' <summary>
    ''' The nick is handed to the form through the module field, and is expected back in the NICK,
    ''' USER and PRIVMSG lines.
    ''' </summary>
    Private Const strNick As String = "mario_3331234567"
    Private listener As TcpListener
    Private server As TcpClient
    ''' <summary>
    ''' Lines received by the reader thread, consumed in order by Riga and AttendiRiga; the queue is
    ''' concurrent because producer and consumer run on different threads.
    ''' </summary>
    Private righe As New Concurrent.ConcurrentQueue(Of String)
    Private frm As Form1

    ''' <summary>
    ''' Sets the module globals that Form1 reads, then starts the listener before creating the form
    ''' so its connect attempt finds something listening. After that it accepts the connection and
    ''' checks the three registration lines in order. With bolServer False nothing listens, so the
    ''' client's connect is expected to fail.
    ''' </summary>
    Private Sub Avvia(Optional ByVal bolServer As Boolean = True)
        nick = strNick
        strServer = "127.0.0.2"
        bolChiudiForm = False
        If bolServer Then
            listener = New TcpListener(IPAddress.Parse(strServer), 6667)
            listener.Start()
        End If
        frm = New Form1
        frmChat = frm
        frm.Show()
        If bolServer Then
            ' The accept is awaited by pumping window messages rather than blocking, so the form's
            ' UI thread keeps being serviced while it connects.
            Dim accetta = listener.AcceptTcpClientAsync()
            Pompa(Function() accetta.IsCompleted, "connessione")
            server = accetta.Result
            Dim t As New Thread(AddressOf Leggi)
            t.IsBackground = True
            t.Start()
            Assert.Equal("NICK " & strNick, Riga())
            Assert.StartsWith("USER " & strNick & " ", Riga())
            Assert.Equal("JOIN #BraleVex", Riga())
        End If
    End Sub

    ' Righe ricevute dal server, divise solo su LF: un CR in piu' resta visibile
    Private Sub Leggi()
        Dim buffer(4095) As Byte, n As Integer, resto As String = ""
        ' Any read error, such as the socket being closed by Dispose, just ends this thread.
        Try
            Do
                n = server.GetStream().Read(buffer, 0, buffer.Length)
                If n = 0 Then Exit Do
                ' Incomplete data carries over in resto: reads of "PI" and then "NG :x" plus CRLF
                ' yield the single line "PING :x".
                resto &= Text.Encoding.UTF8.GetString(buffer, 0, n)
                Do While resto.Contains(vbLf)
                    Dim riga As String = resto.Substring(0, resto.IndexOf(vbLf))
                    resto = resto.Substring(riga.Length + 1)
                    ' Only one trailing CR is stripped, so a line ending in CR CR LF arrives with
                    ' a CR left and fails an equality assertion.
                    righe.Enqueue(If(riga.EndsWith(vbCr), riga.Substring(0, riga.Length - 1), riga))
                Loop
            Loop
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Polls finito while processing window messages every 10 ms, so work queued to the UI thread
    ''' by the client, such as Invoke calls and timers, can run. After 10 seconds it throws a
    ''' TimeoutException naming cosa.
    ''' </summary>
    Private Sub Pompa(ByVal finito As Func(Of Boolean), ByVal cosa As String)
        Dim limite As DateTime = DateTime.Now.AddSeconds(10)
        Do Until finito()
            If DateTime.Now > limite Then Throw New TimeoutException("Atteso: " & cosa)
            Application.DoEvents()
            Thread.Sleep(10)
        Loop
    End Sub

    ' La prossima riga che arriva al server
    Private Function Riga() As String
        Dim r As String = Nothing
        ' TryDequeue fills r through the closure, so the line taken by the successful check is the
        ' one returned.
        Pompa(Function() righe.TryDequeue(r), "una riga al server")
        Return r
    End Function

    Private Sub AttendiRiga(ByVal inizio As String)
        Dim r As String = Nothing
        ' Lines that do not start with inizio are dequeued and discarded, so this skips ahead
        ' instead of checking only the next line.
        Pompa(Function() righe.TryDequeue(r) AndAlso r.StartsWith(inizio), inizio)
    End Sub

    Private Sub Invia(ByVal riga As String)
        ' CRLF ends the IRC line; a riga with embedded CRLFs sends several lines in one write, as
        ' MessaggioPrivatoRicevuto relies on.
        Dim dati() As Byte = Text.Encoding.UTF8.GetBytes(riga & vbCrLf)
        server.GetStream().Write(dati, 0, dati.Length)
    End Sub

    Private Sub AttendiTesto(ByVal f As Form, ByVal testo As String)
        ' A substring match, so text already in the box from earlier also satisfies the wait.
        Pompa(Function() f.Controls("TextBox1").Text.Contains(testo), testo)
    End Sub

    Private Function Utenti() As String
        ' Join keeps the ListBox order, so the expected strings check both contents and order. A
        ' NAMES reply with @ and + prefixes in arbitrary order must appear prefix-free and
        ' alphabetical.
        Return String.Join(",", CType(frm.Controls("lstUsers"), ListBox).Items.Cast(Of String)())
    End Function

    Private Function Privata(ByVal nome As String) As Form
        ' Matches an open private window by form Name and title; returns Nothing when none is
        ' open.
        Return Application.OpenForms.Cast(Of Form)().FirstOrDefault(Function(f) f.Name = "Privata" AndAlso f.Text = nome)
    End Function

    ' alice scrive in privato: la sua finestra Privata
    Private Function MessaggioPrivato(ByVal testo As String) As Form
        ' The sender carries a full nick!user@host mask, while the window is looked up by the bare
        ' nick, so the title is expected to be the part before '!'.
        Invia(":alice_3339998888!~a@h PRIVMSG " & strNick & " :" & testo)
        Pompa(Function() Privata("alice_3339998888") IsNot Nothing, "la finestra Privata")
        Return Privata("alice_3339998888")
    End Function

    ' Genera un evento come farebbe l'utente (OnKeyDown, OnDoubleClick)
    Private Sub Evento(ByVal c As Control, ByVal metodo As String, ByVal e As EventArgs)
        ' Invokes Control's protected On* method by reflection, which raises the matching event
        ' and runs handlers such as KeyDown or DoubleClick without real input.
        GetType(Control).GetMethod(metodo, Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(c, New Object() {e})
    End Sub

    Private Sub Scrivi(ByVal f As Form, ByVal testo As String, ByVal bolInvio As Boolean)
        f.Controls("txtChatMsg").Text = testo
        If bolInvio Then
            ' Enter goes through OnKeyDown so the KeyDown handler runs; the other branch exercises
            ' the button's Click handler.
            Evento(f.Controls("txtChatMsg"), "OnKeyDown", New KeyEventArgs(Keys.Enter))
        Else
            CType(f.Controls("btnInvia"), Button).PerformClick()
        End If
    End Sub

    ' Enter e "Invia" mandano il testo al destinatario e lo mostrano; una casella vuota non manda nulla
    Private Sub ProvaScrittura(ByVal f As Form, ByVal strDestinatario As String)
        Scrivi(f, "prima", True)
        Assert.Equal("PRIVMSG " & strDestinatario & " :prima", Riga())
        AttendiTesto(f, ">> prima")
        ' A blank message must send nothing, so the next line the server reads has to be the one
        ' for "seconda".
        Scrivi(f, "   ", False)
        Scrivi(f, "seconda", False)
        Assert.Equal("PRIVMSG " & strDestinatario & " :seconda", Riga())
        Assert.Equal("", f.Controls("txtChatMsg").Text)
    End Sub

    ''' <summary>
    ''' Closes private windows first, iterating over a ToList copy because closing changes
    ''' OpenForms. bolChiudiForm is set before frm.Close, since Chiusura shows that Close alone
    ''' leaves the form open. The server side is closed last.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        For Each f As Form In Application.OpenForms.Cast(Of Form)().ToList()
            If f.Name = "Privata" Then f.Close()
        Next
        bolChiudiForm = True
        If frm IsNot Nothing AndAlso Not frm.IsDisposed Then frm.Close()
        If server IsNot Nothing Then server.Close()
        If listener IsNot Nothing Then listener.Stop()
    End Sub

    <Fact>
    Public Sub AvvioEIngresso()
        Avvia()
        Assert.Equal("BraleVex Chat", frm.Text)
        Assert.Contains(strNick & " in attesa di connessione...", frm.Controls("TextBox1").Text)
        AttendiTesto(frm, strNick & " connesso al server.")
        ' Reply 001 produces the greeting, and end-of-MOTD 376 must trigger another JOIN after the
        ' one sent at registration.
        Invia(":irc.localhost 001 " & strNick & " :Welcome")
        AttendiTesto(frm, "Benvenuto in BraleVex.")
        Invia(":irc.localhost 376 " & strNick & " :End of MOTD command")
        Assert.Equal("JOIN #BraleVex", Riga())
    End Sub

    <Fact>
    Public Sub ErroreSenzaServer()
        Avvia(False)
        ' With no listener the connect fails, and the resulting onError message shows up as an
        ' error line.
        AttendiTesto(frm, "Errore: ")
    End Sub

    <Fact>
    Public Sub ErroreSeIlServerChiude()
        Avvia()
        ' Closing the server side makes the client's read return 0, which SocketsClient turns into
        ' onError.
        server.Close()
        AttendiTesto(frm, "Errore: ")
    End Sub

    <Fact>
    Public Sub PingPong()
        Avvia()
        Invia("PING :irc.localhost")
        Assert.Equal("PONG :irc.localhost", Riga())
    End Sub

    <Fact>
    Public Sub LetturaChatPubblica()
        Avvia()
        Invia(":alice!~a@h PRIVMSG #BraleVex :ciao a tutti, perché no?")
        AttendiTesto(frm, "< alice >  ciao a tutti, perché no?")
        Invia(":alice!~a@h PRIVMSG #altro :altrove")
        AttendiTesto(frm, "(!!!) <alice> ")
        Invia(":alice!~a@h TOPIC #BraleVex :nuovo topic")
        AttendiTesto(frm, "TOPIC MESSAGE:")
        AttendiTesto(frm, "nuovo topic")
        ' Reply 331 means the channel has no topic set.
        Invia(":irc.localhost 331 " & strNick & " #BraleVex :No topic is set")
        AttendiTesto(frm, "Topic non settato in #BraleVex")
    End Sub

    <Fact>
    Public Sub ScritturaChatPubblica()
        Avvia()
        ProvaScrittura(frm, "#BraleVex")
    End Sub

    <Fact>
    Public Sub ListaUtenti()
        Avvia()
        Invia(":irc.localhost 353 " & strNick & " = #BraleVex :@carlo +dario " & strNick & " bob")
        Pompa(Function() Utenti() = "bob,carlo,dario," & strNick, "la lista dei NAMES")
        Invia(":alice!~a@h JOIN :#BraleVex")
        Invia(":bob!~b@h JOIN :#BraleVex")
        AttendiTesto(frm, "** alice è entrato in BraleVex **")
        AttendiTesto(frm, "** bob è entrato in BraleVex **")
        ' A JOIN from a nick already in the list must not add it a second time.
        Pompa(Function() Utenti() = "alice,bob,carlo,dario," & strNick, "alice aggiunta una volta")
        Invia(":bob!~b@h QUIT :Client Quit")
        AttendiTesto(frm, "** bob è uscito da BraleVex (Client Quit) **")
        Pompa(Function() Utenti() = "alice,carlo,dario," & strNick, "bob tolto")
        Invia(":carlo!~c@h PART #BraleVex")
        AttendiTesto(frm, "** carlo è uscito #BraleVex **")
        Pompa(Function() Utenti() = "alice,dario," & strNick, "carlo tolto")
        Invia(":dario!~d@h NICK :elena")
        AttendiTesto(frm, "** dario ha cambiato nick in elena **")
        ' A NICK change replaces the old entry and keeps the list ordered.
        Pompa(Function() Utenti() = "alice,elena," & strNick, "dario rinominato")
    End Sub

    <Fact>
    Public Sub NickRifiutato()
        Avvia()
        ' The nick is changed as if a rename were pending; reply 433 must put the previous nick
        ' back.
        nick = "mario_nuovo"
        Invia(":irc.localhost 433 " & strNick & " mario_nuovo :Nickname already in use")
        AttendiTesto(frm, "<!> Impossibile cambiare nick")
        Assert.Equal(strNick, nick)
    End Sub

    <Fact>
    Public Sub MessaggioPrivatoRicevuto()
        Avvia()
        AttendiTesto(MessaggioPrivato("ciao mario"), "<alice> ciao mario")
        AttendiTesto(MessaggioPrivato("ancora"), "<alice> ancora")
        Assert.Equal(1, Application.OpenForms.Cast(Of Form)().Count(Function(f) f.Name = "Privata" AndAlso f.Visible))
        ' Piu' messaggi da mittenti nuovi prima del tick del timer: nessuno va perso, una finestra per mittente
        Invia(":bea!~b@h PRIVMSG " & strNick & " :uno" & vbCrLf & ":bea!~b@h PRIVMSG " & strNick & " :due" & vbCrLf & ":carla!~c@h PRIVMSG " & strNick & " :tre")
        ' Waits for the last sender's window, then checks that each line landed in its own
        ' sender's window.
        Pompa(Function() Privata("carla") IsNot Nothing, "la finestra di carla")
        AttendiTesto(Privata("bea"), "<bea> uno")
        AttendiTesto(Privata("bea"), "<bea> due")
        AttendiTesto(Privata("carla"), "<carla> tre")
        ' Three windows: the first sender's, plus one for each of the two new senders.
        Assert.Equal(3, Application.OpenForms.Cast(Of Form)().Count(Function(f) f.Name = "Privata"))
    End Sub

    <Fact>
    Public Sub PrivataDaDoppioClick()
        Avvia()
        Invia(":irc.localhost 353 " & strNick & " = #BraleVex :alice " & strNick)
        Pompa(Function() Utenti() = "alice," & strNick, "la lista dei NAMES")
        Dim lst As ListBox = frm.Controls("lstUsers")
        lst.SelectedItem = "alice"
        Evento(lst, "OnDoubleClick", EventArgs.Empty)
        ' A second double-click on the same nick must not open another visible window.
        Evento(lst, "OnDoubleClick", EventArgs.Empty)
        Assert.Equal(1, Application.OpenForms.Cast(Of Form)().Count(Function(f) f.Name = "Privata" AndAlso f.Visible AndAlso f.Text = "alice"))

        ' Sul proprio nick compare l'avviso, che il timer chiude
        Dim strAvviso As String = Nothing
        ' The warning dialog keeps OnDoubleClick from returning until it closes. This timer ticks
        ' inside that dialog's message loop, reads its private msgbox_text field and closes it so
        ' the call can return.
        Dim tmr As New Windows.Forms.Timer With {.Interval = 100, .Enabled = True}
        AddHandler tmr.Tick, Sub()
                                 For Each f As Form In Application.OpenForms.Cast(Of Form)().ToList()
                                     ' Any open form other than the main form and private windows
                                     ' is taken to be the warning.
                                     If f IsNot frm AndAlso f.Name <> "Privata" Then
                                         strAvviso = f.GetType().GetField("msgbox_text", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(f)
                                         f.Close()
                                     End If
                                 Next
                             End Sub
        lst.SelectedItem = strNick
        Evento(lst, "OnDoubleClick", EventArgs.Empty)
        tmr.Dispose()
        Assert.Equal("Impossibile Inviare Messaggi privati a se stesso!", strAvviso)
        Assert.Null(Privata(strNick))
    End Sub

    <Fact>
    Public Sub ScritturaPrivata()
        Avvia()
        ProvaScrittura(MessaggioPrivato("ciao mario"), "alice_3339998888")
    End Sub

    <Fact>
    Public Sub Chiusura()
        Avvia()
        frm.Close()
        ' Senza window manager (Xvfb) Mono non riporta lo stato Minimized: basta che resti aperta
        Assert.False(frm.IsDisposed)
        Assert.True(frm.Visible)
        ' A CHIUDICHAT.TXT file next to the executable is the close signal; the form must delete
        ' it, close itself and send QUIT.
        Dim strFile As String = Path.Combine(Path.GetDirectoryName(Application.ExecutablePath), "CHIUDICHAT.TXT")
        File.WriteAllText(strFile, "")
        Pompa(Function() frm.IsDisposed, "la chiusura")
        Assert.False(File.Exists(strFile))
        AttendiRiga("QUIT")
    End Sub

End Class
