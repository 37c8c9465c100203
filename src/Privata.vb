''' <summary>
''' A private-conversation window titled with the other party's nick. AT is called from the socket's
''' reader thread and marshals each incoming line onto the UI thread through Invoke. Enter or the
''' send button writes a PRIVMSG addressed to this window's Text through the shared frmChat socket,
''' then echoes the text locally.
''' </summary>
Public Class Privata

    Private Delegate Sub DelegateAddText(ByVal str As String) ' Delegato per aggiornamento chat da thread separato
    Private MethodDelegateAddText As New DelegateAddText(AddressOf AddText)

    Private Sub AddText(ByVal str As String)
        TextBox1.Text = TextBox1.Text & str & vbCrLf
        TextBox1.Select(TextBox1.Text.Length - 1, 0)
        TextBox1.ScrollToCaret()
    End Sub

    ' Messaggio ricevuto dal corrispondente (il nick senza la parte "_telefono")
    Public Sub AT(ByVal Text As String)
        ' Invoke blocks the reader thread until AddText has run on the UI thread. The shown sender
        ' is the title up to its first underscore, so a title without one is used whole.
        Me.Invoke(MethodDelegateAddText, New Object() {"<" & Split(Me.Text, "_")(0) & "> " & Text})
    End Sub

    Private Sub txtChatMsg_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtChatMsg.KeyDown
        If e.KeyCode = Keys.Enter Then
            btnInvia_Click(sender, e)
        End If
    End Sub

    Private Sub btnInvia_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnInvia.Click
        If Trim(txtChatMsg.Text) = "" Then txtChatMsg.Focus() : Exit Sub
        frmChat.wsClient.SendData(frmChat.wsClient.StringToBytes("PRIVMSG " & Me.Text & " :" & Trim(txtChatMsg.Text) & vbCrLf))
        AddText(">> " & Trim(txtChatMsg.Text))
        txtChatMsg.Text = ""
        txtChatMsg.Focus()
    End Sub

End Class
