<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Form1
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub
    Private components As System.ComponentModel.IContainer
    Friend WithEvents TextBox1 As System.Windows.Forms.TextBox
    Friend WithEvents txtChatMsg As System.Windows.Forms.TextBox

    'Riguardare NOTA: può essere modificata la procedura che segue mediante l'utilizzo dell'editor Windows Form. 
    'Non modificarla mediante l'editor del codice.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(Form1))
        Me.TextBox1 = New System.Windows.Forms.TextBox()
        Me.txtChatMsg = New System.Windows.Forms.TextBox()
        Me.lstUsers = New System.Windows.Forms.ListBox()
        Me.btnInvia = New System.Windows.Forms.Button()
        Me.label2 = New System.Windows.Forms.Label()
        Me.picDormeLix = New System.Windows.Forms.PictureBox()
        Me.label1 = New System.Windows.Forms.Label()
        Me.picPassword = New System.Windows.Forms.PictureBox()
        Me.label4 = New System.Windows.Forms.Label()
        Me.label3 = New System.Windows.Forms.Label()
        Me.Timer1 = New System.Windows.Forms.Timer(Me.components)
        CType(Me.picDormeLix, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.picPassword, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'TextBox1
        '
        Me.TextBox1.BackColor = System.Drawing.Color.FromArgb(CType(CType(222, Byte), Integer), CType(CType(225, Byte), Integer), CType(CType(231, Byte), Integer))
        Me.TextBox1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TextBox1.Location = New System.Drawing.Point(6, 22)
        Me.TextBox1.Multiline = True
        Me.TextBox1.Name = "TextBox1"
        Me.TextBox1.ReadOnly = True
        Me.TextBox1.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.TextBox1.Size = New System.Drawing.Size(566, 277)
        Me.TextBox1.TabIndex = 3
        '
        'txtChatMsg
        '
        Me.txtChatMsg.Location = New System.Drawing.Point(5, 305)
        Me.txtChatMsg.Name = "txtChatMsg"
        Me.txtChatMsg.Size = New System.Drawing.Size(486, 20)
        Me.txtChatMsg.TabIndex = 0
        '
        'lstUsers
        '
        Me.lstUsers.ForeColor = System.Drawing.Color.FromArgb(CType(CType(41, Byte), Integer), CType(CType(57, Byte), Integer), CType(CType(85, Byte), Integer))
        Me.lstUsers.FormattingEnabled = True
        Me.lstUsers.Location = New System.Drawing.Point(578, 22)
        Me.lstUsers.Name = "lstUsers"
        Me.lstUsers.Size = New System.Drawing.Size(240, 277)
        Me.lstUsers.TabIndex = 2
        '
        'btnInvia
        '
        Me.btnInvia.ForeColor = System.Drawing.Color.FromArgb(CType(CType(41, Byte), Integer), CType(CType(57, Byte), Integer), CType(CType(85, Byte), Integer))
        Me.btnInvia.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.btnInvia.Location = New System.Drawing.Point(497, 305)
        Me.btnInvia.Name = "btnInvia"
        Me.btnInvia.Size = New System.Drawing.Size(75, 21)
        Me.btnInvia.TabIndex = 1
        Me.btnInvia.Text = "&Invia"
        Me.btnInvia.UseVisualStyleBackColor = True
        '
        'label2
        '
        Me.label2.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.label2.ForeColor = System.Drawing.Color.FromArgb(CType(CType(41, Byte), Integer), CType(CType(57, Byte), Integer), CType(CType(85, Byte), Integer))
        Me.label2.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.label2.Location = New System.Drawing.Point(583, 300)
        Me.label2.Name = "label2"
        Me.label2.Size = New System.Drawing.Size(235, 26)
        Me.label2.TabIndex = 47
        Me.label2.Text = "Per avviare una sessione di chat privata fare doppio click sul nome dell'utente n" & _
            "ell'elenco."
        '
        'picDormeLix
        '
        Me.picDormeLix.Image = CType(resources.GetObject("picDormeLix.Image"), System.Drawing.Image)
        Me.picDormeLix.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.picDormeLix.Location = New System.Drawing.Point(734, 331)
        Me.picDormeLix.Name = "picDormeLix"
        Me.picDormeLix.Size = New System.Drawing.Size(86, 26)
        Me.picDormeLix.TabIndex = 46
        Me.picDormeLix.TabStop = False
        '
        'label1
        '
        Me.label1.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.label1.ForeColor = System.Drawing.Color.FromArgb(CType(CType(41, Byte), Integer), CType(CType(57, Byte), Integer), CType(CType(85, Byte), Integer))
        Me.label1.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.label1.Location = New System.Drawing.Point(139, 330)
        Me.label1.Name = "label1"
        Me.label1.Size = New System.Drawing.Size(399, 26)
        Me.label1.TabIndex = 45
        Me.label1.Text = "La Fabrikam sas non si ritiene in alcun modo responsabile dei contenuti della chat.   " & _
            "                Si invita a mantenere un codice di comportamento consono ed a" & _
            "deguato al comune buon senso!"
        '
        'picPassword
        '
        Me.picPassword.Image = CType(resources.GetObject("picPassword.Image"), System.Drawing.Image)
        Me.picPassword.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.picPassword.Location = New System.Drawing.Point(5, 333)
        Me.picPassword.Name = "picPassword"
        Me.picPassword.Size = New System.Drawing.Size(128, 23)
        Me.picPassword.TabIndex = 44
        Me.picPassword.TabStop = False
        '
        'label4
        '
        Me.label4.ForeColor = System.Drawing.Color.FromArgb(CType(CType(41, Byte), Integer), CType(CType(57, Byte), Integer), CType(CType(85, Byte), Integer))
        Me.label4.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.label4.Location = New System.Drawing.Point(578, 5)
        Me.label4.Name = "label4"
        Me.label4.Size = New System.Drawing.Size(77, 17)
        Me.label4.TabIndex = 49
        Me.label4.Text = "Utenti"
        '
        'label3
        '
        Me.label3.ForeColor = System.Drawing.Color.FromArgb(CType(CType(41, Byte), Integer), CType(CType(57, Byte), Integer), CType(CType(85, Byte), Integer))
        Me.label3.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.label3.Location = New System.Drawing.Point(3, 5)
        Me.label3.Name = "label3"
        Me.label3.Size = New System.Drawing.Size(77, 17)
        Me.label3.TabIndex = 48
        Me.label3.Text = "Chat Pubblica"
        '
        'Timer1
        '
        Me.Timer1.Enabled = True
        '
        'Form1
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.BackColor = System.Drawing.Color.FromArgb(CType(CType(173, Byte), Integer), CType(CType(185, Byte), Integer), CType(CType(205, Byte), Integer))
        Me.ClientSize = New System.Drawing.Size(822, 359)
        Me.Controls.Add(Me.label4)
        Me.Controls.Add(Me.label3)
        Me.Controls.Add(Me.label2)
        Me.Controls.Add(Me.picDormeLix)
        Me.Controls.Add(Me.label1)
        Me.Controls.Add(Me.picPassword)
        Me.Controls.Add(Me.btnInvia)
        Me.Controls.Add(Me.lstUsers)
        Me.Controls.Add(Me.txtChatMsg)
        Me.Controls.Add(Me.TextBox1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "Form1"
        Me.Text = "BraleVex Chat"
        CType(Me.picDormeLix, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.picPassword, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents lstUsers As System.Windows.Forms.ListBox
    Private WithEvents btnInvia As System.Windows.Forms.Button
    Private WithEvents label2 As System.Windows.Forms.Label
    Friend WithEvents picDormeLix As System.Windows.Forms.PictureBox
    Private WithEvents label1 As System.Windows.Forms.Label
    Friend WithEvents picPassword As System.Windows.Forms.PictureBox
    Private WithEvents label4 As System.Windows.Forms.Label
    Friend WithEvents Timer1 As System.Windows.Forms.Timer
    Private WithEvents label3 As System.Windows.Forms.Label

End Class
