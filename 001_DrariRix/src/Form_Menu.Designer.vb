<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Form_Menu
    Inherits System.Windows.Forms.Form

    'フォームがコンポーネントの一覧をクリーンアップするために dispose をオーバーライドします。
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Windows フォーム デザイナーで必要です。
    Private components As System.ComponentModel.IContainer

    'メモ: 以下のプロシージャは Windows フォーム デザイナーで必要です。
    'Windows フォーム デザイナーを使用して変更できます。  
    'コード エディターを使って変更しないでください。
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Me.SerialPort1 = New System.IO.Ports.SerialPort(Me.components)
        Me.Button_Tana = New System.Windows.Forms.Button
        Me.Button_Nyuka = New System.Windows.Forms.Button
        Me.Timer1 = New System.Windows.Forms.Timer
        Me.SuspendLayout()
        '
        'Button_Tana
        '
        Me.Button_Tana.Location = New System.Drawing.Point(20, 20)
        Me.Button_Tana.Name = "Button_Tana"
        Me.Button_Tana.Size = New System.Drawing.Size(200, 40)
        Me.Button_Tana.TabIndex = 0
        Me.Button_Tana.Text = "棚卸"
        '
        'Button_Nyuka
        '
        Me.Button_Nyuka.Location = New System.Drawing.Point(20, 80)
        Me.Button_Nyuka.Name = "Button_Nyuka"
        Me.Button_Nyuka.Size = New System.Drawing.Size(200, 40)
        Me.Button_Nyuka.TabIndex = 1
        Me.Button_Nyuka.Text = "入荷検品"
        '
        'Form_Menu
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.ClientSize = New System.Drawing.Size(240, 140)
        Me.Controls.Add(Me.Button_Tana)
        Me.Controls.Add(Me.Button_Nyuka)
        Me.Name = "Form_Menu"
        Me.Text = "メニュー"
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents SerialPort1 As System.IO.Ports.SerialPort
    Friend WithEvents Button_Tana As System.Windows.Forms.Button
    Friend WithEvents Button_Nyuka As System.Windows.Forms.Button
    Friend WithEvents Timer1 As System.Windows.Forms.Timer

End Class
