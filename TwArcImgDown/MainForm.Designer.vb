Partial Class MainForm
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Designer 変数です。
    ''' </summary>
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' 使用されているすべてのリソースをクリーンアップします。
    ''' </summary>
    ''' <param name="disposing">マネージ リソースを破棄する場合は True を指定します。その他の場合は False を指定します。</param>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso (Not components Is Nothing) Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(MainForm))
        Me.textBoxEx1 = New ixnono.mb.TextBoxEx()
        Me.button1 = New System.Windows.Forms.Button()
        Me.folderBrowserDialog1 = New System.Windows.Forms.FolderBrowserDialog()
        Me.buttonex1 = New ixnono.mb.buttonex()
        Me.contextMenuStrip1 = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.fullToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.aranalzeToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.downloadToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator()
        Me.結合ToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ProgressBarEx1 = New ixnono.mb.ProgressBarEx()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.BackgroundWorker1 = New System.ComponentModel.BackgroundWorker()
        Me.BackgroundWorker2 = New System.ComponentModel.BackgroundWorker()
        Me.BackgroundWorker3 = New System.ComponentModel.BackgroundWorker()
        Me.Button2 = New System.Windows.Forms.Button()
        Me.BackgroundWorker4 = New System.ComponentModel.BackgroundWorker()
        Me.TextBoxEx2 = New ixnono.mb.TextBoxEx()
        Me.Button3 = New System.Windows.Forms.Button()
        Me.BackgroundWorker5 = New System.ComponentModel.BackgroundWorker()
        Me.contextMenuStrip1.SuspendLayout()
        Me.Panel1.SuspendLayout()
        Me.SuspendLayout()
        '
        'textBoxEx1
        '
        Me.textBoxEx1.AllowDrop = True
        Me.textBoxEx1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.textBoxEx1.AutoCompleteMode = System.Windows.Forms.AutoCompleteMode.Suggest
        Me.textBoxEx1.AutoCompleteSource = System.Windows.Forms.AutoCompleteSource.FileSystemDirectories
        Me.textBoxEx1.CueBanner = "全ツイート履歴を展開したフォルダを指定します。"
        Me.textBoxEx1.Location = New System.Drawing.Point(12, 15)
        Me.textBoxEx1.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.textBoxEx1.Name = "textBoxEx1"
        Me.textBoxEx1.Size = New System.Drawing.Size(554, 23)
        Me.textBoxEx1.TabIndex = 0
        '
        'button1
        '
        Me.button1.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.button1.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.button1.Location = New System.Drawing.Point(572, 15)
        Me.button1.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.button1.Name = "button1"
        Me.button1.Size = New System.Drawing.Size(29, 23)
        Me.button1.TabIndex = 1
        Me.button1.Text = "..."
        Me.button1.UseVisualStyleBackColor = True
        '
        'folderBrowserDialog1
        '
        Me.folderBrowserDialog1.ShowNewFolderButton = False
        '
        'buttonex1
        '
        Me.buttonex1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.buttonex1.ContextMenuStrip = Me.contextMenuStrip1
        Me.buttonex1.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.buttonex1.Location = New System.Drawing.Point(12, 79)
        Me.buttonex1.Name = "buttonex1"
        Me.buttonex1.Size = New System.Drawing.Size(589, 77)
        Me.buttonex1.SplitButton = True
        Me.buttonex1.TabIndex = 4
        Me.buttonex1.Text = "ダウンロード"
        Me.buttonex1.UseContextMenuStripinSplitButton = True
        Me.buttonex1.UseVisualStyleBackColor = True
        '
        'contextMenuStrip1
        '
        Me.contextMenuStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.fullToolStripMenuItem, Me.aranalzeToolStripMenuItem, Me.downloadToolStripMenuItem, Me.ToolStripSeparator1, Me.結合ToolStripMenuItem})
        Me.contextMenuStrip1.Name = "contextMenuStrip1"
        Me.contextMenuStrip1.Size = New System.Drawing.Size(171, 98)
        '
        'fullToolStripMenuItem
        '
        Me.fullToolStripMenuItem.Name = "fullToolStripMenuItem"
        Me.fullToolStripMenuItem.Size = New System.Drawing.Size(170, 22)
        Me.fullToolStripMenuItem.Text = "解析してダウンロード"
        '
        'aranalzeToolStripMenuItem
        '
        Me.aranalzeToolStripMenuItem.Name = "aranalzeToolStripMenuItem"
        Me.aranalzeToolStripMenuItem.Size = New System.Drawing.Size(170, 22)
        Me.aranalzeToolStripMenuItem.Text = "解析のみ"
        '
        'downloadToolStripMenuItem
        '
        Me.downloadToolStripMenuItem.Name = "downloadToolStripMenuItem"
        Me.downloadToolStripMenuItem.Size = New System.Drawing.Size(170, 22)
        Me.downloadToolStripMenuItem.Text = "ダウンロードのみ"
        '
        'ToolStripSeparator1
        '
        Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
        Me.ToolStripSeparator1.Size = New System.Drawing.Size(167, 6)
        '
        '結合ToolStripMenuItem
        '
        Me.結合ToolStripMenuItem.Name = "結合ToolStripMenuItem"
        Me.結合ToolStripMenuItem.Size = New System.Drawing.Size(170, 22)
        Me.結合ToolStripMenuItem.Text = "結合(試験運用版)"
        '
        'ProgressBarEx1
        '
        Me.ProgressBarEx1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ProgressBarEx1.Location = New System.Drawing.Point(0, 25)
        Me.ProgressBarEx1.Name = "ProgressBarEx1"
        Me.ProgressBarEx1.Size = New System.Drawing.Size(589, 23)
        Me.ProgressBarEx1.TabIndex = 3
        Me.ProgressBarEx1.UseHen = False
        '
        'Label1
        '
        Me.Label1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label1.Location = New System.Drawing.Point(3, 7)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(583, 15)
        Me.Label1.TabIndex = 4
        '
        'Panel1
        '
        Me.Panel1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Panel1.Controls.Add(Me.ProgressBarEx1)
        Me.Panel1.Controls.Add(Me.Label1)
        Me.Panel1.Location = New System.Drawing.Point(12, 198)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(589, 48)
        Me.Panel1.TabIndex = 6
        '
        'BackgroundWorker1
        '
        Me.BackgroundWorker1.WorkerReportsProgress = True
        '
        'BackgroundWorker2
        '
        Me.BackgroundWorker2.WorkerReportsProgress = True
        Me.BackgroundWorker2.WorkerSupportsCancellation = True
        '
        'BackgroundWorker3
        '
        Me.BackgroundWorker3.WorkerReportsProgress = True
        '
        'Button2
        '
        Me.Button2.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Button2.Enabled = False
        Me.Button2.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.Button2.Location = New System.Drawing.Point(12, 162)
        Me.Button2.Name = "Button2"
        Me.Button2.Size = New System.Drawing.Size(589, 30)
        Me.Button2.TabIndex = 5
        Me.Button2.Text = "ダウンロードの停止"
        Me.Button2.UseVisualStyleBackColor = True
        Me.Button2.Visible = False
        '
        'BackgroundWorker4
        '
        Me.BackgroundWorker4.WorkerReportsProgress = True
        '
        'TextBoxEx2
        '
        Me.TextBoxEx2.AllowDrop = True
        Me.TextBoxEx2.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TextBoxEx2.AutoCompleteMode = System.Windows.Forms.AutoCompleteMode.Suggest
        Me.TextBoxEx2.AutoCompleteSource = System.Windows.Forms.AutoCompleteSource.FileSystemDirectories
        Me.TextBoxEx2.CueBanner = "新しいデータがあるフォルダを指定します。"
        Me.TextBoxEx2.Location = New System.Drawing.Point(12, 46)
        Me.TextBoxEx2.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.TextBoxEx2.Name = "TextBoxEx2"
        Me.TextBoxEx2.Size = New System.Drawing.Size(554, 23)
        Me.TextBoxEx2.TabIndex = 2
        '
        'Button3
        '
        Me.Button3.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Button3.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.Button3.Location = New System.Drawing.Point(572, 46)
        Me.Button3.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.Button3.Name = "Button3"
        Me.Button3.Size = New System.Drawing.Size(29, 23)
        Me.Button3.TabIndex = 3
        Me.Button3.Text = "..."
        Me.Button3.UseVisualStyleBackColor = True
        '
        'BackgroundWorker5
        '
        Me.BackgroundWorker5.WorkerReportsProgress = True
        '
        'MainForm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 15.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(613, 258)
        Me.Controls.Add(Me.Button2)
        Me.Controls.Add(Me.buttonex1)
        Me.Controls.Add(Me.Button3)
        Me.Controls.Add(Me.button1)
        Me.Controls.Add(Me.TextBoxEx2)
        Me.Controls.Add(Me.textBoxEx1)
        Me.Controls.Add(Me.Panel1)
        Me.Font = New System.Drawing.Font("Meiryo UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.MaximizeBox = False
        Me.Name = "MainForm"
        Me.Text = "全ツイート履歴の画像データをダウンロード"
        Me.contextMenuStrip1.ResumeLayout(False)
        Me.Panel1.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Private WithEvents downloadToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Private WithEvents aranalzeToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Private WithEvents fullToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Private WithEvents contextMenuStrip1 As System.Windows.Forms.ContextMenuStrip
    Private WithEvents buttonex1 As ixnono.mb.buttonex
    Private WithEvents folderBrowserDialog1 As System.Windows.Forms.FolderBrowserDialog
    Private WithEvents button1 As System.Windows.Forms.Button
    Private WithEvents textBoxEx1 As ixnono.mb.TextBoxEx
    Friend WithEvents ProgressBarEx1 As ixnono.mb.ProgressBarEx
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents BackgroundWorker1 As System.ComponentModel.BackgroundWorker
    Friend WithEvents BackgroundWorker2 As System.ComponentModel.BackgroundWorker
    Friend WithEvents BackgroundWorker3 As System.ComponentModel.BackgroundWorker
    Friend WithEvents Button2 As System.Windows.Forms.Button
    Friend WithEvents BackgroundWorker4 As System.ComponentModel.BackgroundWorker
    Private WithEvents TextBoxEx2 As ixnono.mb.TextBoxEx
    Private WithEvents Button3 As System.Windows.Forms.Button
    Friend WithEvents ToolStripSeparator1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents 結合ToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents BackgroundWorker5 As System.ComponentModel.BackgroundWorker
End Class
