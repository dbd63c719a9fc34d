Partial Class WinForm
    Inherits System.Windows.Forms.Form

    'Formulář přepisuje metodu Dispose a čistí seznam komponent
    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    Private button1 As System.Windows.Forms.Button
    Private richTextBox1 As System.Windows.Forms.RichTextBox

    'Vyžaduje Návrháře Windows Form
    Private components As System.ComponentModel.Container

    'POZNÁMKA: Následující procedura je vyžadována Návrhářem Windows Form
    'Při použití Designer ji neupravujte.  
    'Stiskem kláves Ctrl+M, Ctrl+L, Ctrl+S do ni můžete přejít.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(WinForm))
        Me.button1 = New System.Windows.Forms.Button()
        Me.richTextBox1 = New System.Windows.Forms.RichTextBox()
        Me.SuspendLayout()
        '
        'button1
        '
        Me.button1.Location = New System.Drawing.Point(206, 281)
        Me.button1.Name = "button1"
        Me.button1.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.button1.Size = New System.Drawing.Size(75, 23)
        Me.button1.TabIndex = 0
        Me.button1.Text = "OK"
        Me.button1.UseVisualStyleBackColor = True
        AddHandler Me.button1.Click, New System.EventHandler(AddressOf Me.button1_Click)
        '
        'richTextBox1
        '
        Me.richTextBox1.AccessibleRole = System.Windows.Forms.AccessibleRole.Text
        Me.richTextBox1.BackColor = System.Drawing.SystemColors.Control
        Me.richTextBox1.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.richTextBox1.Location = New System.Drawing.Point(23, 12)
        Me.richTextBox1.Name = "richTextBox1"
        Me.richTextBox1.ReadOnly = True
        Me.richTextBox1.Size = New System.Drawing.Size(428, 252)
        Me.richTextBox1.TabIndex = 1
        Me.richTextBox1.Text = resources.GetString("richTextBox1.Text")
        AddHandler Me.richTextBox1.TextChanged, New System.EventHandler(AddressOf Me.richTextBox1_TextChanged)
        '
        'WinForm
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(474, 316)
        Me.Controls.Add(Me.richTextBox1)
        Me.Controls.Add(Me.button1)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.ImeMode = System.Windows.Forms.ImeMode.Off
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "WinForm"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "ortoPhoto"
        AddHandler Me.Load, New System.EventHandler(AddressOf Me.WinForm_Load)
        Me.ResumeLayout(False)

    End Sub

End Class
