Imports System.IO


Partial Public Class Form1
    Inherits Form

    ''' <summary>
    ''' Set to True on the UI thread when a private message arrives from a sender with no open
    ''' Privata window. Timer1_Tick clears it and opens that window. While it is True, the receive
    ''' handler waits, so a second message cannot overwrite strN and strTesto before the timer has
    ''' used them.
    ''' </summary>
    Private bolApriPrivata As Boolean
    ''' <summary>
    ''' strN and strTesto carry the sender name and message text from the receive handler to
    ''' Timer1_Tick. They are valid only while bolApriPrivata is True.
    ''' </summary>
    Private strN As String
    Private strTesto As String
    ''' <summary>
    ''' Its onConnect, onDataArrival and onError events are handled below. Every visible change they
    ''' cause goes through AT, AL or RL rather than touching controls directly.
    ''' </summary>
    Public WithEvents wsClient As New SocketsClient()
    Private Delegate Sub DelegateAddText(ByVal str As String) ' Delegato per aggiornamento chat da thread separato
    Private Delegate Sub DelegateAddList(ByVal str As String)
    Private Delegate Sub DelegateRemoveList(ByVal x As Integer)
    ''' <summary>
    ''' These three delegate instances are created once with the form and reused by AT, AL and RL
    ''' for every Invoke call.
    ''' </summary>
    Private MethodDelegateAddText As New DelegateAddText(AddressOf AddText)
    Private MethodDelegateAddList As New DelegateAddList(AddressOf AddList)
    Private MethodDelegateRemoveList As New DelegateRemoveList(AddressOf RemoveList)

    ''' <summary>
    ''' Returns the first space-delimited token of an IRC parameter string. If the string starts
    ''' with ':', it returns everything after the colon, spaces included. Examples: "#chan :hi
    ''' there" gives "#chan", ":hi there" gives "hi there", and "bob" gives "bob". A string whose
    ''' first character is a space falls to the Else branch and comes back unchanged.
    ''' </summary>
    Private Function processParam(ByVal msg As String) As String
        If Strings.Left(msg, 1) = ":" Then
            Return Strings.Right(msg, Len(msg) - 1)
        ElseIf InStr(msg, " ") - 1 > 0 Then
            Return Mid(msg, 1, InStr(msg, " ") - 1)
        Else
            Return msg
        End If
    End Function

    ''' <summary>
    ''' Companion to processParam that returns what follows the first token. For example, "#chan :hi
    ''' there" gives ":hi there". A trailing ':' parameter, or a string with no space, yields "". So
    ''' processParam(processRest(x)) extracts the second parameter, such as a message body.
    ''' </summary>
    Private Function processRest(ByVal msg As String) As String
        If Strings.Left(msg, 1) = ":" Then
            Return ""
        ElseIf InStr(msg, " ") > 0 Then
            Return Strings.Right(msg, Len(msg) - InStr(msg, " "))
        Else
            Return ""
        End If
    End Function

    ''' <summary>
    ''' Runs on the UI thread. Input whose trimmed length is 0 or 1 is dropped. Otherwise it appends
    ''' one CRLF-terminated line stamped with the current local time.
    ''' </summary>
    Private Sub AddText(ByVal str As String)
        If Not Len(Trim(str)) > 1 Then Exit Sub
        Dim strTime As String = DateTime.Now.ToString
        TextBox1.Text = TextBox1.Text & strTime & ": " & str & vbCrLf
        ' Putting the caret just before the final newline and scrolling to it keeps the newest
        ' line in view.
        TextBox1.Select(TextBox1.Text.Length - 1, 0)
        TextBox1.ScrollToCaret()
    End Sub

    ''' <summary>
    ''' Invoke blocks the caller until AddText has finished on the UI thread, so lines appear in the
    ''' order the calls were made.
    ''' </summary>
    Private Sub AT(ByVal Text As String)
        Me.Invoke(MethodDelegateAddText, New Object() {Text})
    End Sub

    ''' <summary>
    ''' Setting Sorted after each Add keeps the list alphabetical. The indexes found by the searches
    ''' in the receive handler therefore refer to that sorted order.
    ''' </summary>
    Private Sub AddList(ByVal str As String)
        lstUsers.Items.Add(str)
        lstUsers.Sorted = True
    End Sub

    ''' <summary>
    ''' Names with a trimmed length of 1 or less are filtered out here, before marshalling, so a
    ''' one-character nick never reaches the list.
    ''' </summary>
    Private Sub AL(ByVal Text As String)
        If Not Len(Trim(Text)) > 1 Then Exit Sub
        Me.Invoke(MethodDelegateAddList, New Object() {Text})
    End Sub

    ''' <summary>
    ''' x is an index produced by one of the linear searches in wsClient_onDataArrival, and it is
    ''' used only when that search returned a value above -1.
    ''' </summary>
    Private Sub RemoveList(ByVal x As Integer)
        lstUsers.Items.RemoveAt(x)
        lstUsers.Sorted = True
    End Sub

    Private Sub RL(ByVal x As Integer)
        Me.Invoke(MethodDelegateRemoveList, New Object() {x})
    End Sub

    ''' <summary>
    ''' A close request is turned into a minimize unless bolChiudiForm is set, which Timer1_Tick
    ''' does when it finds the marker file. Only then is QUIT sent and the socket disconnected.
    ''' </summary>
    Private Sub Form1_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        If Not bolChiudiForm Then
            e.Cancel = True
            Me.WindowState = FormWindowState.Minimized
        Else
            If wsClient.Connected Then
                wsClient.SendData(wsClient.StringToBytes("QUIT " & vbCrLf))
                wsClient.Disconnect()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Saves the current nick in oldnick so that a rejected nick (431/433) can be restored. It then
    ''' connects to strServer on the standard IRC port 6667. Registration continues in
    ''' wsClient_onConnect.
    ''' </summary>
    Private Sub Form1_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        bolApriPrivata = False
        oldnick = nick
        AT(nick & " in attesa di connessione...")
        wsClient.Connect(strServer, 6667)
    End Sub

    ''' <summary>
    ''' Registers with NICK and USER and immediately JOINs the channel. The 376 handler sends the
    ''' same JOIN again once the server finishes its message of the day.
    ''' </summary>
    Private Sub wsClient_onConnect() Handles wsClient.onConnect
        AT(nick & " connesso al server. In attesa di entrare in BraleVex...")

        wsClient.SendData(wsClient.StringToBytes("NICK " & nick & vbCrLf))
        ' The USER parameters are the username, mode 0, an unused "*", and the real name after the
        ' colon.
        wsClient.SendData(wsClient.StringToBytes("USER " & nick & " 0 * :guest123" & vbCrLf))
        wsClient.SendData(wsClient.StringToBytes("JOIN " & "#BraleVex" & vbCrLf))
    End Sub

    Private Sub wsClient_onError(ByVal Description As String) Handles wsClient.onError
        AT("Errore: " & Description)
    End Sub

    ''' <summary>
    ''' Decodes the whole received buffer, splits it into IRC lines and handles each one in turn.
    ''' Nothing is carried over between calls, so each buffer's text is parsed on its own.
    ''' </summary>
    Private Sub wsClient_onDataArrival(ByVal Data() As Byte, ByVal totBytes As Integer) Handles wsClient.onDataArrival
        Dim i As Integer
        Dim intIndice As Integer
        Dim strMsgArray() As String

        Dim strRicevuto As String = wsClient.BytestoString(Data)
        Dim arrMsg() As String
        Dim k As Integer
        Dim commonmsg As String
        Dim argomenti As String
        Dim command As String
        Dim params As String
        Dim o As Form
        Dim nomeutente As String

        ' Carriage returns are removed before splitting on LF. A buffer ending in CRLF therefore
        ' leaves a trailing empty element, which contains neither ':' nor "PART" and is skipped.
        arrMsg = Split(Replace(strRicevuto, vbCr, ""), vbLf)

        ' Split returns a zero-based array, so k is the index of the last line.
        k = UBound(arrMsg) - LBound(arrMsg)

        ' Drops the leading ':' prefix marker. For example, ":alice!u@h PRIVMSG #c :hi" becomes
        ' "alice!u@h PRIVMSG #c :hi", so the prefix parsing below starts at the name.
        For i = 0 To k
            If Mid(arrMsg(i), 1, 1) = ":" Then
                arrMsg(i) = Mid(arrMsg(i), 2)
            End If
        Next


        For i = 0 To (k)

            strMsgArray = Split(arrMsg(i), " ")
            ' Padding the word array to 2001 elements means strMsgArray(1) can be read even for a
            ' one-word line.
            ReDim Preserve strMsgArray(2000)
            ' commonmsg keeps the whole line. A PING is answered with PONG echoing its token
            ' without the colon. Other lines are parsed only if they contain ':' or "PART".
            commonmsg = arrMsg(i)

            'Qui devo controllare se e' un messaggio dal server oppure
            'un Ping, il messaggio è composto da :
            ' [:server response number] [destination] [data]
            ' [:server message] [PRIVMSG/NOTICE #channel] [:data]
            'Se e' un Ping dobbiamo ponggare!
            'Format: PING :data
            '        PONG :data

            If strMsgArray(0) = "PING" Then
                'This is a PING
                wsClient.SendData(wsClient.StringToBytes("PONG :" & Mid(strMsgArray(1), 2) & vbCrLf))
            ElseIf InStr(commonmsg, ":") > 0 Or InStr(commonmsg, "PART") > 0 Then
                ' The three results are reset per line so that values from the previous line never
                ' leak into this one.
                nomeutente = ""
                params = ""
                argomenti = ""
                intIndice = InStr(commonmsg, " ")
                If intIndice > 0 Then
                    ' The sender is the text before '!' when '!' comes before the first space;
                    ' otherwise it is the text before the first space. For "alice!u@h PRIVMSG #c
                    ' :hi", '!' is at 6 and the space at 10, giving "alice". For "srv 001 bob
                    ' :Welcome", there is no '!', giving "srv".
                    Dim inttemp As Integer = InStr(commonmsg, "!")
                    If (intIndice < inttemp) Or inttemp <= 0 Then inttemp = intIndice
                    nomeutente = Mid(commonmsg, 1, (inttemp - 1))
                    ' The length passed, Len minus inttemp, is never shorter than the remaining
                    ' text because inttemp is at most intIndice. Mid clamps it, so params is the
                    ' full rest of the line, e.g. "PRIVMSG #c :hi".
                    params = Mid(commonmsg, (intIndice + 1), (Len(commonmsg) - inttemp))
                    intIndice = InStr(params, " ")
                    ' A line whose params contain no space (a command with no arguments) is
                    ' ignored entirely.
                    If intIndice > 0 Then
                        'se ho piu di un parametro leggo il primo word separatamente (comando)
                        command = Strings.Left(params, intIndice - 1)
                        argomenti = Strings.Right(params, (Len(params) - intIndice))
                        ' Dispatches on the IRC command or numeric reply. The numerics handled are
                        ' 001 welcome, 331 no topic, 353 names list, 376 end of MOTD, and 431/433
                        ' nickname errors.
                        Select Case command
                            Case "001"
                                AT(nick & " Benvenuto in BraleVex.")
                            Case "NOTICE"
                            Case "PRIVMSG"
                                ' The first argument is the target. The channel shows in the main
                                ' window, our own nick means a private message, and any other
                                ' target is shown flagged with the raw arguments.
                                If processParam(argomenti) = "#BraleVex" Then
                                    'messaggio sul canale pubblico, lo mostriamo nella finestra 
                                    AT("< " & nomeutente & " >  " & processParam(processRest(argomenti)))
                                ElseIf processParam(argomenti) = nick Then
                                    'è un messaggio privato
                                    'attende che il timer apra la finestra già in attesa, poi cerca tra i form nel thread dell'interfaccia
                                    Do While bolApriPrivata : Thread.Sleep(20) : Loop
                                    ' The Invoke runs on the UI thread and blocks this thread
                                    ' until it is done. It looks for an open Privata titled with
                                    ' the sender's name and appends the text there. If none
                                    ' exists, it stores the name and text and raises
                                    ' bolApriPrivata so Timer1_Tick opens a window on its next
                                    ' tick.
                                    Me.Invoke(New MethodInvoker(Sub()
                                    Dim bolTrovata As Boolean
                                    bolTrovata = False
                                    For Each o In Application.OpenForms
                                        If o.Name = "Privata" Then
                                            If o.Text = nomeutente Then
                                                bolTrovata = True
                                                Dim frmPriv As Privata
                                                frmPriv = o 'Cast del form
                                                frmPriv.AT(processParam(processRest(argomenti)))
                                                Exit For
                                            End If
                                        End If
                                    Next
                                    If bolTrovata = False Then
                                        strN = nomeutente
                                        strTesto = processParam(processRest(argomenti))
                                        bolApriPrivata = True
                                    End If
                                    End Sub))
                                Else
                                    AT("(!!!) <" & nomeutente & "> " & argomenti)
                                End If
                            ' The do-loop leaves lxb at the matching index, or at -1 after
                            ' scanning every item. On an empty list it exits at once, before the
                            ' Loop While reads any item. The name is added only when absent, so no
                            ' duplicates appear.
                            Case "JOIN"
                                'Entra un utente nella chat
                                AT("** " & nomeutente & " è entrato in BraleVex **")
                                'Inserisce utente nella listbox
                                Dim lxb As Integer = -1
                                Do
                                    lxb += 1
                                    If lxb = lstUsers.Items.Count Then
                                        lxb = -1
                                        Exit Do
                                    End If
                                Loop While lstUsers.Items.Item(lxb) <> nomeutente
                                If lxb = -1 Then AL(nomeutente)
                            ' processParam strips the colon from the trailing quit reason. The
                            ' user is removed only if the search found them.
                            Case "QUIT"
                                'Esce un utente dalla chat
                                AT("** " & nomeutente & " è uscito da BraleVex (" & processParam(argomenti) & ") **")
                                Dim lxb As Integer = -1
                                Do
                                    lxb += 1
                                    If lxb = lstUsers.Items.Count Then
                                        lxb = -1
                                        Exit Do
                                    End If
                                Loop While lstUsers.Items.Item(lxb) <> nomeutente
                                If lxb > -1 Then RL(lxb)
                            ' argomenti holds the new nick. The old entry is replaced only if the
                            ' old name was in the list.
                            Case "NICK"
                                'Cambiato nickname
                                AT("** " & nomeutente & " ha cambiato nick in " & processParam(argomenti) & " **")
                                'Rimuove vecchio nome
                                Dim lxb As Integer = -1
                                Do
                                    lxb += 1
                                    If lxb = lstUsers.Items.Count Then
                                        lxb = -1
                                        Exit Do
                                    End If
                                Loop While lstUsers.Items.Item(lxb) <> nomeutente
                                If lxb > -1 Then
                                    RL(lxb)
                                    AL(processParam(argomenti))
                                End If
                            ' The raw arguments (channel plus any comment) are shown unparsed.
                            Case "PART"
                                'Lasciata la chat
                                ' Format: PART #canale [:comment]
                                AT("** " & nomeutente & " è uscito " & argomenti & " **")
                                'Rimuove vecchio nome
                                Dim lxb As Integer = -1
                                Do
                                    lxb += 1
                                    If lxb = lstUsers.Items.Count Then
                                        lxb = -1
                                        Exit Do
                                    End If
                                Loop While lstUsers.Items.Item(lxb) <> nomeutente
                                If lxb > -1 Then RL(lxb)
                            Case "MODE"
                                'Lo stato utente è cambiato
                            Case "TOPIC"
                                'Topic del canale
                                AT("TOPIC MESSAGE:")
                                ' processRest skips the channel, and processParam returns the
                                ' topic text after its colon.
                                AT(processParam(processRest(argomenti)))
                            Case "331"
                                ' Topic non settato
                                AT("Topic non settato in " & processParam(processRest(argomenti)))
                            Case "353"
                                ' Lista dei nicknames del canale
                                Dim nickk As String
                                Dim params1 As String

                                ' A 353 line looks like "me = #chan :alice @bob". Three
                                ' processRest calls skip the nick, type and channel, and
                                ' processParam strips the colon. That leaves "alice @bob", which
                                ' is peeled one nick per pass until params1 is empty.
                                params1 = processParam(processRest(processRest(processRest(argomenti))))
                                Do
                                    nickk = processParam(params1)
                                    params1 = processRest(params1)
                                    ' Repeatedly strips leading '@' or '+' status markers, so
                                    ' "@+bob" becomes "bob" before the lookup.
                                    Do Until Not (Strings.Left(nickk, 1) = "@") And Not (Strings.Left(nickk, 1) = "+")
                                        nickk = Strings.Right(nickk, Len(nickk) - 1)
                                    Loop
                                    Dim lxb As Integer = -1
                                    Do
                                        lxb += 1
                                        If lxb = lstUsers.Items.Count Then
                                            lxb = -1
                                            Exit Do
                                        End If
                                    Loop While lstUsers.Items.Item(lxb) <> nickk
                                    If lxb = -1 Then AL(nickk)
                                Loop Until params1 = ""
                            Case "376"
                                wsClient.SendData(wsClient.StringToBytes("JOIN " & "#BraleVex" & vbCrLf))
                            ' The nick is restored to the value saved in Form1_Load.
                            Case "431", "433"
                                'Nickname già in uso
                                nick = oldnick
                                AT("<!> Impossibile cambiare nick ")
                            Case Else
                        End Select
                    End If
                End If
            End If
        Next
    End Sub

    Private Sub txtChatMsg_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtChatMsg.GotFocus
    End Sub

    ''' <summary>
    ''' Pressing Enter in the input box sends the message exactly as the button does.
    ''' </summary>
    Private Sub txtChatMsg_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtChatMsg.KeyDown
        If e.KeyCode = Keys.Enter Then
            btnInvia_Click(sender, e)
        End If
    End Sub

    ''' <summary>
    ''' Opens or focuses a private window for the selected user and refuses the user's own nick. If
    ''' nothing is selected, SelectedItem.ToString throws and the Catch just returns focus to the
    ''' input.
    ''' </summary>
    Private Sub lstUsers_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstUsers.DoubleClick
        Try
            If lstUsers.Items.Count > 0 Then
                Dim stru As String = lstUsers.SelectedItem.ToString
                If nick = stru Then
                    MessageBox.Show("Impossibile Inviare Messaggi privati a se stesso!", "BraleVex Chat", _
                        MessageBoxButtons.OK, MessageBoxIcon.Error)
                    txtChatMsg.Focus()
                    Exit Sub
                End If
                Dim mo As Form
                Dim bolTrovata As Boolean
                bolTrovata = False
                ' A new Privata is built on every call. When an existing window matches, this
                ' reference is replaced and the new form is never shown.
                Dim frmPriv As New Privata
                For Each mo In Application.OpenForms
                    If mo.Name = "Privata" Then
                        If mo.Text = stru Then
                            bolTrovata = True
                            frmPriv = mo
                            Exit For
                        End If
                    End If
                Next
                If bolTrovata = False Then
                    frmPriv.Text = stru
                    frmPriv.Show()
                End If
                frmPriv.txtChatMsg.Focus()
            Else
                txtChatMsg.Focus()
            End If
        Catch
            txtChatMsg.Focus()
        End Try
    End Sub

    ''' <summary>
    ''' Blank input only refocuses the box. Otherwise the trimmed text is sent as a channel PRIVMSG
    ''' and echoed locally with a "&gt;&gt;" prefix.
    ''' </summary>
    Public Sub btnInvia_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnInvia.Click
        If Trim(txtChatMsg.Text) = "" Then txtChatMsg.Focus() : Exit Sub
        wsClient.SendData(wsClient.StringToBytes("PRIVMSG " & "#BraleVex" & " :" & Trim(txtChatMsg.Text) & vbCrLf))
        AT(">> " & Trim(txtChatMsg.Text))
        txtChatMsg.Text = ""
        txtChatMsg.Focus()
    End Sub

    Private Sub lstUsers_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) _
    Handles lstUsers.SelectedIndexChanged
    End Sub

    Private Sub picDormeLix_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _
    picDormeLix.Click
    End Sub

    Private Sub picDormeLix_DoubleClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _
    picDormeLix.DoubleClick

    End Sub

    ''' <summary>
    ''' Polls two things on each tick: a close-marker file next to the executable, and a pending
    ''' private window requested by the receive handler.
    ''' </summary>
    Private Sub Timer1_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer1.Tick
        ' Builds the marker path in the executable's folder. For "C:\x\app.exe", Substring gives
        ' "\app.exe", Split gives {"", "app.exe"}, and z(1) is replaced to give
        ' "C:\x\CHIUDICHAT.TXT".
        Dim pos As Integer = Application.ExecutablePath.LastIndexOf(Path.DirectorySeparatorChar)
        Dim oldfilename As String = Application.ExecutablePath.Substring(pos)
        Dim z As String() = oldfilename.Split(New Char() {Path.DirectorySeparatorChar})
        Dim filechiudichat As String
        filechiudichat = Application.ExecutablePath
        filechiudichat = filechiudichat.Replace(z(1), "CHIUDICHAT.TXT")
        ' The marker is deleted so that it triggers only once. bolChiudiForm lets
        ' Form1_FormClosing complete the close and send QUIT instead of minimizing.
        If File.Exists(filechiudichat) Then
            File.Delete(filechiudichat)
            bolChiudiForm = True
            Me.Close()
        ElseIf bolApriPrivata Then
            ' Clearing the flag first releases the receive handler waiting in its Do While loop.
            bolApriPrivata = False
            'Devo aprire la finestra di chat privata, ho passato i parametri a tale finestra
            ' nelle variabili strN , strTesto (nomeutente e testo)
            Dim frmPriv As New Privata
            frmPriv.Text = strN
            Dim arrNomi() As String
            Dim strNomeCorrettoConTel As String
            ' Only the text before the first '_' is shown in the message line, while the window
            ' title keeps the full name. For example, "mario_12" appears as "<mario> text".
            arrNomi = Split(strN, "_")
            If UBound(arrNomi) > 0 Then
                strNomeCorrettoConTel = arrNomi(0)
            Else
                strNomeCorrettoConTel = strN
            End If
            frmPriv.TextBox1.Text = frmPriv.TextBox1.Text & "<" & strNomeCorrettoConTel & "> " & strTesto & vbCrLf

            frmPriv.TextBox1.Select(frmPriv.TextBox1.Text.Length - 1, 0)
            frmPriv.TextBox1.ScrollToCaret()
            frmPriv.Show()
            Beep()
        End If
    End Sub

    Private Sub txtChatMsg_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) _
    Handles txtChatMsg.TextChanged

    End Sub
End Class
