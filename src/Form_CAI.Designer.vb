<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class Form_CAI
    Inherits System.Windows.Forms.Form

    'Form 覆寫 Dispose 以清除元件清單。
    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    '為 Windows Form 設計工具的必要項
    Private components As System.ComponentModel.IContainer

    '注意: 以下為 Windows Form 設計工具所需的程序
    '可以使用 Windows Form 設計工具進行修改
    '請不要使用程式碼編輯器進行修改。
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.RichTextBox1 = New System.Windows.Forms.RichTextBox()
        Me.RichTextBox2 = New System.Windows.Forms.RichTextBox()
        Me.Thebox = New System.Windows.Forms.RichTextBox()
        Me.RichTextBox3 = New System.Windows.Forms.RichTextBox()
        Me.MenuStrip1 = New System.Windows.Forms.MenuStrip()
        Me.國語點字ToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.聲符ToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.單韻母ToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.結合韻ToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.單字ToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.標點符號ToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.成語ToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.句字ToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.短句mmToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.英文點字ToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.數學點字ToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.設定ToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.開始題數ToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.隨機出題ToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.MenuStrip1.SuspendLayout()
        Me.SuspendLayout()
        '
        'RichTextBox1
        '
        Me.RichTextBox1.Font = New System.Drawing.Font("新細明體", 48.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.RichTextBox1.Location = New System.Drawing.Point(22, 71)
        Me.RichTextBox1.Name = "RichTextBox1"
        Me.RichTextBox1.Size = New System.Drawing.Size(1027, 131)
        Me.RichTextBox1.TabIndex = 0
        Me.RichTextBox1.Text = ""
        '
        'RichTextBox2
        '
        Me.RichTextBox2.Font = New System.Drawing.Font("SimBraille", 48.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.RichTextBox2.Location = New System.Drawing.Point(22, 411)
        Me.RichTextBox2.Name = "RichTextBox2"
        Me.RichTextBox2.Size = New System.Drawing.Size(1027, 126)
        Me.RichTextBox2.TabIndex = 1
        Me.RichTextBox2.Text = ""
        '
        'Thebox
        '
        Me.Thebox.Font = New System.Drawing.Font("SimBraille", 48.0!)
        Me.Thebox.Location = New System.Drawing.Point(18, 243)
        Me.Thebox.Name = "Thebox"
        Me.Thebox.Size = New System.Drawing.Size(1027, 114)
        Me.Thebox.TabIndex = 2
        Me.Thebox.Text = ""
        '
        'RichTextBox3
        '
        Me.RichTextBox3.Location = New System.Drawing.Point(32, 543)
        Me.RichTextBox3.Name = "RichTextBox3"
        Me.RichTextBox3.Size = New System.Drawing.Size(879, 96)
        Me.RichTextBox3.TabIndex = 3
        Me.RichTextBox3.Text = ""
        Me.RichTextBox3.Visible = False
        '
        'MenuStrip1
        '
        Me.MenuStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.國語點字ToolStripMenuItem, Me.英文點字ToolStripMenuItem, Me.數學點字ToolStripMenuItem, Me.設定ToolStripMenuItem})
        Me.MenuStrip1.Location = New System.Drawing.Point(0, 0)
        Me.MenuStrip1.Name = "MenuStrip1"
        Me.MenuStrip1.Size = New System.Drawing.Size(1045, 27)
        Me.MenuStrip1.TabIndex = 4
        Me.MenuStrip1.Text = "MenuStrip1"
        '
        '國語點字ToolStripMenuItem
        '
        Me.國語點字ToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.聲符ToolStripMenuItem, Me.單韻母ToolStripMenuItem, Me.結合韻ToolStripMenuItem, Me.單字ToolStripMenuItem, Me.標點符號ToolStripMenuItem, Me.成語ToolStripMenuItem, Me.句字ToolStripMenuItem, Me.短句mmToolStripMenuItem})
        Me.國語點字ToolStripMenuItem.Name = "國語點字ToolStripMenuItem"
        Me.國語點字ToolStripMenuItem.Size = New System.Drawing.Size(81, 23)
        Me.國語點字ToolStripMenuItem.Text = "國語點字"
        '
        '聲符ToolStripMenuItem
        '
        Me.聲符ToolStripMenuItem.Name = "聲符ToolStripMenuItem"
        Me.聲符ToolStripMenuItem.Size = New System.Drawing.Size(152, 24)
        Me.聲符ToolStripMenuItem.Text = "聲符"
        '
        '單韻母ToolStripMenuItem
        '
        Me.單韻母ToolStripMenuItem.Name = "單韻母ToolStripMenuItem"
        Me.單韻母ToolStripMenuItem.Size = New System.Drawing.Size(152, 24)
        Me.單韻母ToolStripMenuItem.Text = "單韻母"
        '
        '結合韻ToolStripMenuItem
        '
        Me.結合韻ToolStripMenuItem.Name = "結合韻ToolStripMenuItem"
        Me.結合韻ToolStripMenuItem.Size = New System.Drawing.Size(152, 24)
        Me.結合韻ToolStripMenuItem.Text = "結合韻"
        '
        '單字ToolStripMenuItem
        '
        Me.單字ToolStripMenuItem.Name = "單字ToolStripMenuItem"
        Me.單字ToolStripMenuItem.Size = New System.Drawing.Size(152, 24)
        Me.單字ToolStripMenuItem.Text = "單字"
        '
        '標點符號ToolStripMenuItem
        '
        Me.標點符號ToolStripMenuItem.Name = "標點符號ToolStripMenuItem"
        Me.標點符號ToolStripMenuItem.Size = New System.Drawing.Size(152, 24)
        Me.標點符號ToolStripMenuItem.Text = "標點符號"
        '
        '成語ToolStripMenuItem
        '
        Me.成語ToolStripMenuItem.Name = "成語ToolStripMenuItem"
        Me.成語ToolStripMenuItem.Size = New System.Drawing.Size(152, 24)
        Me.成語ToolStripMenuItem.Text = "成語"
        '
        '句字ToolStripMenuItem
        '
        Me.句字ToolStripMenuItem.Name = "句字ToolStripMenuItem"
        Me.句字ToolStripMenuItem.Size = New System.Drawing.Size(152, 24)
        Me.句字ToolStripMenuItem.Text = "短句一"
        '
        '短句mmToolStripMenuItem
        '
        Me.短句mmToolStripMenuItem.Name = "短句mmToolStripMenuItem"
        Me.短句mmToolStripMenuItem.Size = New System.Drawing.Size(152, 24)
        Me.短句mmToolStripMenuItem.Text = "短句二"
        '
        '英文點字ToolStripMenuItem
        '
        Me.英文點字ToolStripMenuItem.Name = "英文點字ToolStripMenuItem"
        Me.英文點字ToolStripMenuItem.Size = New System.Drawing.Size(81, 23)
        Me.英文點字ToolStripMenuItem.Text = "英文點字"
        '
        '數學點字ToolStripMenuItem
        '
        Me.數學點字ToolStripMenuItem.Name = "數學點字ToolStripMenuItem"
        Me.數學點字ToolStripMenuItem.Size = New System.Drawing.Size(81, 23)
        Me.數學點字ToolStripMenuItem.Text = "數學點字"
        '
        '設定ToolStripMenuItem
        '
        Me.設定ToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.開始題數ToolStripMenuItem, Me.隨機出題ToolStripMenuItem})
        Me.設定ToolStripMenuItem.Name = "設定ToolStripMenuItem"
        Me.設定ToolStripMenuItem.Size = New System.Drawing.Size(51, 23)
        Me.設定ToolStripMenuItem.Text = "設定"
        '
        '開始題數ToolStripMenuItem
        '
        Me.開始題數ToolStripMenuItem.Name = "開始題數ToolStripMenuItem"
        Me.開始題數ToolStripMenuItem.Size = New System.Drawing.Size(152, 24)
        Me.開始題數ToolStripMenuItem.Text = "開始題數"
        '
        '隨機出題ToolStripMenuItem
        '
        Me.隨機出題ToolStripMenuItem.Name = "隨機出題ToolStripMenuItem"
        Me.隨機出題ToolStripMenuItem.Size = New System.Drawing.Size(152, 24)
        Me.隨機出題ToolStripMenuItem.Text = "隨機出題"
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Font = New System.Drawing.Font("新細明體", 13.8!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.Label1.Location = New System.Drawing.Point(12, 44)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(58, 24)
        Me.Label1.TabIndex = 5
        Me.Label1.Text = "題目"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Font = New System.Drawing.Font("新細明體", 13.8!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.Label2.Location = New System.Drawing.Point(12, 216)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(130, 24)
        Me.Label2.TabIndex = 6
        Me.Label2.Text = "請輸入點字"
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Font = New System.Drawing.Font("新細明體", 13.8!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.Label3.Location = New System.Drawing.Point(18, 372)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(106, 24)
        Me.Label3.TabIndex = 7
        Me.Label3.Text = "正確解答"
        '
        'Form_CAI
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(8.0!, 15.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(1045, 621)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.RichTextBox3)
        Me.Controls.Add(Me.Thebox)
        Me.Controls.Add(Me.RichTextBox2)
        Me.Controls.Add(Me.RichTextBox1)
        Me.Controls.Add(Me.MenuStrip1)
        Me.Name = "Form_CAI"
        Me.Text = "點字CAI "
        Me.WindowState = System.Windows.Forms.FormWindowState.Maximized
        Me.MenuStrip1.ResumeLayout(False)
        Me.MenuStrip1.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents RichTextBox1 As RichTextBox
    Friend WithEvents RichTextBox2 As RichTextBox
    Friend WithEvents Thebox As RichTextBox
    Friend WithEvents RichTextBox3 As RichTextBox
    Friend WithEvents MenuStrip1 As MenuStrip
    Friend WithEvents 國語點字ToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents 聲符ToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents 單韻母ToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents 結合韻ToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents 單字ToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents 標點符號ToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents 成語ToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents 句字ToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents 短句mmToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents 英文點字ToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents 數學點字ToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents Label1 As Label
    Friend WithEvents Label2 As Label
    Friend WithEvents Label3 As Label
    Friend WithEvents 設定ToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents 開始題數ToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents 隨機出題ToolStripMenuItem As ToolStripMenuItem
End Class
