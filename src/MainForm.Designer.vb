<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class MainForm
    Inherits System.Windows.Forms.Form

    'フォームがコンポーネントの一覧をクリーンアップするために dispose をオーバーライドします。
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Windows フォーム デザイナーで必要です。
    Private components As System.ComponentModel.IContainer

    'メモ: 以下のプロシージャは Windows フォーム デザイナーで必要です。
    'Windows フォーム デザイナーを使用して変更できます。  
    'コード エディターを使って変更しないでください。
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(MainForm))
        Me.ContextMenuStrip1 = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.MMLText = New System.Windows.Forms.TextBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.LoadBtn = New System.Windows.Forms.Button()
        Me.SaveBtn = New System.Windows.Forms.Button()
        Me.MakeToneData = New System.Windows.Forms.Button()
        Me.MakeToneSketch = New System.Windows.Forms.Button()
        Me.ClearBtn = New System.Windows.Forms.Button()
        Me.ToneText = New System.Windows.Forms.TextBox()
        Me.SaveTone = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'ContextMenuStrip1
        '
        Me.ContextMenuStrip1.ImageScalingSize = New System.Drawing.Size(32, 32)
        Me.ContextMenuStrip1.Name = "ContextMenuStrip1"
        Me.ContextMenuStrip1.Size = New System.Drawing.Size(61, 4)
        '
        'MMLText
        '
        Me.MMLText.Location = New System.Drawing.Point(6, 78)
        Me.MMLText.Multiline = True
        Me.MMLText.Name = "MMLText"
        Me.MMLText.ScrollBars = System.Windows.Forms.ScrollBars.Both
        Me.MMLText.Size = New System.Drawing.Size(1449, 400)
        Me.MMLText.TabIndex = 1
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Font = New System.Drawing.Font("MS UI Gothic", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.Label1.Location = New System.Drawing.Point(30, 20)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(156, 27)
        Me.Label1.TabIndex = 2
        Me.Label1.Text = "テンポ ♩= 120"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Font = New System.Drawing.Font("MS UI Gothic", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.Label2.Location = New System.Drawing.Point(204, 20)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(132, 27)
        Me.Label2.TabIndex = 4
        Me.Label2.Text = "省略時 = ♩"
        '
        'LoadBtn
        '
        Me.LoadBtn.Location = New System.Drawing.Point(576, 12)
        Me.LoadBtn.Name = "LoadBtn"
        Me.LoadBtn.Size = New System.Drawing.Size(173, 45)
        Me.LoadBtn.TabIndex = 5
        Me.LoadBtn.Text = "Load MML"
        Me.LoadBtn.UseVisualStyleBackColor = True
        '
        'SaveBtn
        '
        Me.SaveBtn.Location = New System.Drawing.Point(767, 12)
        Me.SaveBtn.Name = "SaveBtn"
        Me.SaveBtn.Size = New System.Drawing.Size(173, 45)
        Me.SaveBtn.TabIndex = 6
        Me.SaveBtn.Text = "Save MML"
        Me.SaveBtn.UseVisualStyleBackColor = True
        '
        'MakeToneData
        '
        Me.MakeToneData.Location = New System.Drawing.Point(466, 494)
        Me.MakeToneData.Name = "MakeToneData"
        Me.MakeToneData.Size = New System.Drawing.Size(225, 45)
        Me.MakeToneData.TabIndex = 7
        Me.MakeToneData.Text = "Make Tone Data"
        Me.MakeToneData.UseVisualStyleBackColor = True
        '
        'MakeToneSketch
        '
        Me.MakeToneSketch.Location = New System.Drawing.Point(739, 494)
        Me.MakeToneSketch.Name = "MakeToneSketch"
        Me.MakeToneSketch.Size = New System.Drawing.Size(246, 45)
        Me.MakeToneSketch.TabIndex = 8
        Me.MakeToneSketch.Text = "Make Tone Sketch"
        Me.MakeToneSketch.UseVisualStyleBackColor = True
        '
        'ClearBtn
        '
        Me.ClearBtn.Location = New System.Drawing.Point(364, 12)
        Me.ClearBtn.Name = "ClearBtn"
        Me.ClearBtn.Size = New System.Drawing.Size(173, 45)
        Me.ClearBtn.TabIndex = 9
        Me.ClearBtn.Text = "Clear"
        Me.ClearBtn.UseVisualStyleBackColor = True
        '
        'ToneText
        '
        Me.ToneText.Location = New System.Drawing.Point(6, 560)
        Me.ToneText.Multiline = True
        Me.ToneText.Name = "ToneText"
        Me.ToneText.ScrollBars = System.Windows.Forms.ScrollBars.Both
        Me.ToneText.Size = New System.Drawing.Size(1449, 400)
        Me.ToneText.TabIndex = 10
        '
        'SaveTone
        '
        Me.SaveTone.Location = New System.Drawing.Point(654, 993)
        Me.SaveTone.Name = "SaveTone"
        Me.SaveTone.Size = New System.Drawing.Size(173, 45)
        Me.SaveTone.TabIndex = 11
        Me.SaveTone.Text = "Save Tone"
        Me.SaveTone.UseVisualStyleBackColor = True
        '
        'MainForm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(13.0!, 24.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.AutoSize = True
        Me.ClientSize = New System.Drawing.Size(1467, 1050)
        Me.Controls.Add(Me.SaveTone)
        Me.Controls.Add(Me.ToneText)
        Me.Controls.Add(Me.ClearBtn)
        Me.Controls.Add(Me.MakeToneSketch)
        Me.Controls.Add(Me.MakeToneData)
        Me.Controls.Add(Me.SaveBtn)
        Me.Controls.Add(Me.LoadBtn)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.MMLText)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "MainForm"
        Me.Text = "ToneMake"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents ContextMenuStrip1 As ContextMenuStrip
    Friend WithEvents MMLText As TextBox
    Friend WithEvents Label1 As Label
    Friend WithEvents Label2 As Label
    Friend WithEvents LoadBtn As Button
    Friend WithEvents SaveBtn As Button
    Friend WithEvents MakeToneData As Button
    Friend WithEvents MakeToneSketch As Button
    Friend WithEvents ClearBtn As Button
    Friend WithEvents ToneText As TextBox
    Friend WithEvents SaveTone As Button
End Class
