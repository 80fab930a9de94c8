Partial Class loginForm
    Inherits System.Windows.Forms.Form
    
    'フォームがコンポーネントの一覧をクリーンアップするために dispose をオーバーライドします。
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If components IsNot Nothing Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub
    
    'Windows フォーム デザイナーで必要です。
    Private components As System.ComponentModel.IContainer
    
    'メモ: 以下のプロシージャは Windows フォーム デザイナーで必要です。
    'Windows フォーム デザイナーを使用して変更できます。  
    'コード エディタを使って変更しないでください。
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Me.webBrowser1 = New System.Windows.Forms.WebBrowser
        Me.label1 = New System.Windows.Forms.Label
        Me.okbtn = New System.Windows.Forms.Button
        Me.cancelbtn = New System.Windows.Forms.Button
        Me.timer = New System.Windows.Forms.Timer(Me.components)
        Me.autolbl = New System.Windows.Forms.Label
        Me.SuspendLayout()
        '
        'webBrowser1
        '
        Me.webBrowser1.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.webBrowser1.Location = New System.Drawing.Point(0, 102)
        Me.webBrowser1.MinimumSize = New System.Drawing.Size(20, 20)
        Me.webBrowser1.Name = "webBrowser1"
        Me.webBrowser1.Size = New System.Drawing.Size(784, 460)
        Me.webBrowser1.TabIndex = 0
        AddHandler Me.webBrowser1.DocumentCompleted, AddressOf Me.WebBrowser1DocumentCompleted
        '
        'label1
        '
        Me.label1.AutoSize = True
        Me.label1.Font = New System.Drawing.Font("MS UI Gothic", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.label1.Location = New System.Drawing.Point(23, 17)
        Me.label1.Name = "label1"
        Me.label1.Size = New System.Drawing.Size(452, 32)
        Me.label1.TabIndex = 1
        Me.label1.Text = "ログイン、または、アダルトカテゴリに入ることを許可してください。" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "既に操作が済んでいる場合はそのまま継続ボタンを押し" & _
            "てください。"
        '
        'okbtn
        '
        Me.okbtn.AutoSize = True
        Me.okbtn.Location = New System.Drawing.Point(23, 64)
        Me.okbtn.Name = "okbtn"
        Me.okbtn.Size = New System.Drawing.Size(103, 23)
        Me.okbtn.TabIndex = 2
        Me.okbtn.Text = "継続"
        Me.okbtn.UseVisualStyleBackColor = True
        AddHandler Me.okbtn.Click, AddressOf Me.OkbtnClick
        '
        'cancelbtn
        '
        Me.cancelbtn.AutoSize = True
        Me.cancelbtn.Location = New System.Drawing.Point(163, 64)
        Me.cancelbtn.Name = "cancelbtn"
        Me.cancelbtn.Size = New System.Drawing.Size(302, 23)
        Me.cancelbtn.TabIndex = 3
        Me.cancelbtn.Text = "ログイン、または、許可をしません（このカテゴリをスキップします）"
        Me.cancelbtn.UseVisualStyleBackColor = True
        AddHandler Me.cancelbtn.Click, AddressOf Me.CancelbtnClick
        '
        'timer
        '
        Me.timer.Interval = 1000
        AddHandler Me.timer.Tick, AddressOf Me.TimerTick
        '
        'autolbl
        '
        Me.autolbl.Font = New System.Drawing.Font("MS UI Gothic", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.autolbl.ForeColor = System.Drawing.Color.Red
        Me.autolbl.Location = New System.Drawing.Point(495, 24)
        Me.autolbl.Name = "autolbl"
        Me.autolbl.Size = New System.Drawing.Size(233, 25)
        Me.autolbl.TabIndex = 4
        '
        'loginForm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(784, 562)
        Me.ControlBox = False
        Me.Controls.Add(Me.autolbl)
        Me.Controls.Add(Me.cancelbtn)
        Me.Controls.Add(Me.okbtn)
        Me.Controls.Add(Me.label1)
        Me.Controls.Add(Me.webBrowser1)
        Me.Name = "loginForm"
        Me.Text = "ログイン or アダルト許可"
        Me.TopMost = True
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Private autolbl As System.Windows.Forms.Label
    Private timer As System.Windows.Forms.Timer
    Private cancelbtn As System.Windows.Forms.Button
    Private okbtn As System.Windows.Forms.Button
    Private label1 As System.Windows.Forms.Label
    Private webBrowser1 As System.Windows.Forms.WebBrowser
    
End Class
