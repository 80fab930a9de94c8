Partial Class MainForm
	Inherits System.Windows.Forms.Form

	''' <summary>
	''' Designer variable used to keep track of non-visual components.
	''' </summary>
	Private components As System.ComponentModel.IContainer

	''' <summary>
	''' Disposes resources used by the form.
	''' </summary>
	''' <param name="disposing">true if managed resources should be disposed; otherwise, false.</param>
	Protected Overrides Sub Dispose(disposing As Boolean)
		If disposing Then
			If components IsNot Nothing Then
				components.Dispose()
			End If
		End If
		MyBase.Dispose(disposing)
	End Sub

	''' <summary>
	''' This method is required for Windows Forms designer support.
	''' Do not change the method contents inside the source code editor. The Forms designer might
	''' not be able to load this method if it was changed manually.
	''' </summary>
	Private Sub InitializeComponent()
        Me.button1 = New System.Windows.Forms.Button()
        Me.urlBox = New System.Windows.Forms.TextBox()
        Me.label1 = New System.Windows.Forms.Label()
        Me.label2 = New System.Windows.Forms.Label()
        Me.pathBox = New System.Windows.Forms.TextBox()
        Me.webkb = New WebKit.WebKitBrowser()
        Me.button2 = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'button1
        '
        Me.button1.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.button1.Location = New System.Drawing.Point(294, 87)
        Me.button1.Name = "button1"
        Me.button1.Size = New System.Drawing.Size(75, 23)
        Me.button1.TabIndex = 0
        Me.button1.Text = "DOWN"
        Me.button1.UseVisualStyleBackColor = True
        AddHandler Me.button1.Click, AddressOf Me.Button1Click
        '
        'urlBox
        '
        Me.urlBox.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.urlBox.Location = New System.Drawing.Point(4, 24)
        Me.urlBox.Name = "urlBox"
        Me.urlBox.Size = New System.Drawing.Size(365, 19)
        Me.urlBox.TabIndex = 1
        '
        'label1
        '
        Me.label1.Location = New System.Drawing.Point(4, 9)
        Me.label1.Name = "label1"
        Me.label1.Size = New System.Drawing.Size(30, 12)
        Me.label1.TabIndex = 2
        Me.label1.Text = "URL"
        '
        'label2
        '
        Me.label2.Location = New System.Drawing.Point(4, 46)
        Me.label2.Name = "label2"
        Me.label2.Size = New System.Drawing.Size(40, 13)
        Me.label2.TabIndex = 3
        Me.label2.Text = "PATH"
        '
        'pathBox
        '
        Me.pathBox.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.pathBox.Location = New System.Drawing.Point(4, 62)
        Me.pathBox.Name = "pathBox"
        Me.pathBox.Size = New System.Drawing.Size(365, 19)
        Me.pathBox.TabIndex = 4
        '
        'webkb
        '
        Me.webkb.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.webkb.BackColor = System.Drawing.Color.White
        Me.webkb.Location = New System.Drawing.Point(10, 116)
        Me.webkb.Name = "webkb"
        Me.webkb.Size = New System.Drawing.Size(358, 122)
        Me.webkb.TabIndex = 5
        Me.webkb.Url = Nothing
        AddHandler Me.webkb.DocumentCompleted, AddressOf Me.WebkbDocumentCompleted
        AddHandler Me.webkb.Navigated, AddressOf Me.WebkbNavigated
        AddHandler Me.webkb.Navigating, AddressOf Me.WebkbNavigating
        AddHandler Me.webkb.Error, AddressOf Me.WebkbError
        AddHandler Me.webkb.DownloadBegin, AddressOf Me.WebkbDownloadBegin
        '
        'button2
        '
        Me.button2.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.button2.Location = New System.Drawing.Point(213, 87)
        Me.button2.Name = "button2"
        Me.button2.Size = New System.Drawing.Size(75, 23)
        Me.button2.TabIndex = 6
        Me.button2.Text = "stop!"
        Me.button2.UseVisualStyleBackColor = True
        AddHandler Me.button2.Click, AddressOf Me.Button2Click
        '
        'MainForm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(377, 247)
        Me.Controls.Add(Me.button2)
        Me.Controls.Add(Me.webkb)
        Me.Controls.Add(Me.pathBox)
        Me.Controls.Add(Me.label2)
        Me.Controls.Add(Me.label1)
        Me.Controls.Add(Me.urlBox)
        Me.Controls.Add(Me.button1)
        Me.Name = "MainForm"
        Me.Text = "sd_mod_sv"
        AddHandler Load, AddressOf Me.MainFormLoad
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Private button1 As System.Windows.Forms.Button
	Private urlBox As System.Windows.Forms.TextBox
	Private label1 As System.Windows.Forms.Label
	Private label2 As System.Windows.Forms.Label
	Private pathBox As System.Windows.Forms.TextBox
	Private webkb As WebKit.WebKitBrowser
	Private button2 As System.Windows.Forms.Button
End Class
