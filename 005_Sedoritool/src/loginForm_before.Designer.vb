Partial Class loginForm_before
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
        Me.splitContainer1 = New System.Windows.Forms.SplitContainer
        Me.cancel_btn = New System.Windows.Forms.Button
        Me.label5 = New System.Windows.Forms.Label
        Me.label4 = New System.Windows.Forms.Label
        Me.label3 = New System.Windows.Forms.Label
        Me.label2 = New System.Windows.Forms.Label
        Me.label1 = New System.Windows.Forms.Label
        Me.cmake_btn = New System.Windows.Forms.Button
        Me.adult2_btn = New System.Windows.Forms.Button
        Me.adult1_btn = New System.Windows.Forms.Button
        Me.webBrowser1 = New System.Windows.Forms.WebBrowser
        Me.splitContainer1.Panel1.SuspendLayout()
        Me.splitContainer1.Panel2.SuspendLayout()
        Me.splitContainer1.SuspendLayout()
        Me.SuspendLayout()
        '
        'splitContainer1
        '
        Me.splitContainer1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.splitContainer1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.splitContainer1.Location = New System.Drawing.Point(0, 0)
        Me.splitContainer1.Name = "splitContainer1"
        Me.splitContainer1.Orientation = System.Windows.Forms.Orientation.Horizontal
        '
        'splitContainer1.Panel1
        '
        Me.splitContainer1.Panel1.Controls.Add(Me.cancel_btn)
        Me.splitContainer1.Panel1.Controls.Add(Me.label5)
        Me.splitContainer1.Panel1.Controls.Add(Me.label4)
        Me.splitContainer1.Panel1.Controls.Add(Me.label3)
        Me.splitContainer1.Panel1.Controls.Add(Me.label2)
        Me.splitContainer1.Panel1.Controls.Add(Me.label1)
        Me.splitContainer1.Panel1.Controls.Add(Me.cmake_btn)
        Me.splitContainer1.Panel1.Controls.Add(Me.adult2_btn)
        Me.splitContainer1.Panel1.Controls.Add(Me.adult1_btn)
        '
        'splitContainer1.Panel2
        '
        Me.splitContainer1.Panel2.Controls.Add(Me.webBrowser1)
        Me.splitContainer1.Size = New System.Drawing.Size(599, 535)
        Me.splitContainer1.SplitterDistance = 200
        Me.splitContainer1.TabIndex = 0
        '
        'cancel_btn
        '
        Me.cancel_btn.Location = New System.Drawing.Point(475, 8)
        Me.cancel_btn.Name = "cancel_btn"
        Me.cancel_btn.Size = New System.Drawing.Size(111, 23)
        Me.cancel_btn.TabIndex = 8
        Me.cancel_btn.Text = "何もせず閉じる"
        Me.cancel_btn.UseVisualStyleBackColor = True
        AddHandler Me.cancel_btn.Click, AddressOf Me.Cancel_btnClick
        '
        'label5
        '
        Me.label5.AutoSize = True
        Me.label5.Font = New System.Drawing.Font("MS UI Gothic", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.label5.Location = New System.Drawing.Point(11, 156)
        Me.label5.Name = "label5"
        Me.label5.Size = New System.Drawing.Size(249, 15)
        Me.label5.TabIndex = 7
        Me.label5.Text = "５．クッキーファイルを作成し閉じます。　→"
        '
        'label4
        '
        Me.label4.AutoSize = True
        Me.label4.Font = New System.Drawing.Font("MS UI Gothic", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.label4.Location = New System.Drawing.Point(11, 113)
        Me.label4.Name = "label4"
        Me.label4.Size = New System.Drawing.Size(396, 15)
        Me.label4.TabIndex = 6
        Me.label4.Text = "４．商品が見えるか確認し、見えない場合はログインをしてください。"
        '
        'label3
        '
        Me.label3.AutoSize = True
        Me.label3.Font = New System.Drawing.Font("MS UI Gothic", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.label3.Location = New System.Drawing.Point(11, 81)
        Me.label3.Name = "label3"
        Me.label3.Size = New System.Drawing.Size(206, 15)
        Me.label3.TabIndex = 5
        Me.label3.Text = "３．アダルトカテゴリ２にアクセス　→"
        '
        'label2
        '
        Me.label2.AutoSize = True
        Me.label2.Font = New System.Drawing.Font("MS UI Gothic", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.label2.Location = New System.Drawing.Point(11, 43)
        Me.label2.Name = "label2"
        Me.label2.Size = New System.Drawing.Size(411, 15)
        Me.label2.TabIndex = 4
        Me.label2.Text = "２．商品が見えるか確認し、見えない場合は許可操作をしてください。"
        '
        'label1
        '
        Me.label1.AutoSize = True
        Me.label1.Font = New System.Drawing.Font("MS UI Gothic", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.label1.Location = New System.Drawing.Point(11, 16)
        Me.label1.Name = "label1"
        Me.label1.Size = New System.Drawing.Size(206, 15)
        Me.label1.TabIndex = 3
        Me.label1.Text = "１．アダルトカテゴリ１にアクセス　→"
        '
        'cmake_btn
        '
        Me.cmake_btn.Location = New System.Drawing.Point(266, 148)
        Me.cmake_btn.Name = "cmake_btn"
        Me.cmake_btn.Size = New System.Drawing.Size(92, 23)
        Me.cmake_btn.TabIndex = 2
        Me.cmake_btn.Text = "クッキー作成"
        Me.cmake_btn.UseVisualStyleBackColor = True
        AddHandler Me.cmake_btn.Click, AddressOf Me.Cmake_btnClick
        '
        'adult2_btn
        '
        Me.adult2_btn.Location = New System.Drawing.Point(233, 73)
        Me.adult2_btn.Name = "adult2_btn"
        Me.adult2_btn.Size = New System.Drawing.Size(86, 23)
        Me.adult2_btn.TabIndex = 1
        Me.adult2_btn.Text = "アダルト２"
        Me.adult2_btn.UseVisualStyleBackColor = True
        AddHandler Me.adult2_btn.Click, AddressOf Me.Adult2_btnClick
        '
        'adult1_btn
        '
        Me.adult1_btn.Location = New System.Drawing.Point(233, 11)
        Me.adult1_btn.Name = "adult1_btn"
        Me.adult1_btn.Size = New System.Drawing.Size(86, 23)
        Me.adult1_btn.TabIndex = 0
        Me.adult1_btn.Text = "アダルト１"
        Me.adult1_btn.UseVisualStyleBackColor = True
        AddHandler Me.adult1_btn.Click, AddressOf Me.Adult1_btnClick
        '
        'webBrowser1
        '
        Me.webBrowser1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.webBrowser1.Location = New System.Drawing.Point(0, 0)
        Me.webBrowser1.MinimumSize = New System.Drawing.Size(20, 20)
        Me.webBrowser1.Name = "webBrowser1"
        Me.webBrowser1.ScriptErrorsSuppressed = True
        Me.webBrowser1.Size = New System.Drawing.Size(597, 329)
        Me.webBrowser1.TabIndex = 0
        '
        'loginForm_before
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(599, 535)
        Me.ControlBox = False
        Me.Controls.Add(Me.splitContainer1)
        Me.Name = "loginForm_before"
        Me.Text = "事前ログインクッキー作成"
        Me.splitContainer1.Panel1.ResumeLayout(False)
        Me.splitContainer1.Panel1.PerformLayout()
        Me.splitContainer1.Panel2.ResumeLayout(False)
        Me.splitContainer1.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Private label1 As System.Windows.Forms.Label
    Private label2 As System.Windows.Forms.Label
    Private label3 As System.Windows.Forms.Label
    Private label4 As System.Windows.Forms.Label
    Private label5 As System.Windows.Forms.Label
    Private adult1_btn As System.Windows.Forms.Button
    Private adult2_btn As System.Windows.Forms.Button
    Private cmake_btn As System.Windows.Forms.Button
    Private cancel_btn As System.Windows.Forms.Button
    Private splitContainer1 As System.Windows.Forms.SplitContainer
    Private webBrowser1 As System.Windows.Forms.WebBrowser
    
End Class
