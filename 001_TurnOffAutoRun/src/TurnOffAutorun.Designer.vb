<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class TurnOffAutorun
    Inherits System.Windows.Forms.Form

    'Форма переопределяет dispose для очистки списка компонентов.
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

    'Является обязательной для конструктора форм Windows Forms
    Private components As System.ComponentModel.IContainer

    'Примечание: следующая процедура является обязательной для конструктора форм Windows Forms
    'Для ее изменения используйте конструктор форм Windows Form.  
    'Не изменяйте ее в редакторе исходного кода.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.Button_TurnOffAutorun = New System.Windows.Forms.Button()
        Me.Button_TurnOnAutorun = New System.Windows.Forms.Button()
        Me.Button_TurnOffAutorunExceptCD = New System.Windows.Forms.Button()
        Me.Button_Exit = New System.Windows.Forms.Button()
        Me.TextBox1 = New System.Windows.Forms.TextBox()
        Me.TextBox2 = New System.Windows.Forms.TextBox()
        Me.Button1 = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'Button_TurnOffAutorun
        '
        Me.Button_TurnOffAutorun.BackColor = System.Drawing.Color.LightGreen
        Me.Button_TurnOffAutorun.Location = New System.Drawing.Point(21, 85)
        Me.Button_TurnOffAutorun.Name = "Button_TurnOffAutorun"
        Me.Button_TurnOffAutorun.Size = New System.Drawing.Size(146, 66)
        Me.Button_TurnOffAutorun.TabIndex = 0
        Me.Button_TurnOffAutorun.Text = "Выключить автозапуск"
        Me.Button_TurnOffAutorun.UseVisualStyleBackColor = False
        '
        'Button_TurnOnAutorun
        '
        Me.Button_TurnOnAutorun.BackColor = System.Drawing.Color.FromArgb(CType(CType(128, Byte), Integer), CType(CType(128, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.Button_TurnOnAutorun.Location = New System.Drawing.Point(21, 157)
        Me.Button_TurnOnAutorun.Name = "Button_TurnOnAutorun"
        Me.Button_TurnOnAutorun.Size = New System.Drawing.Size(146, 56)
        Me.Button_TurnOnAutorun.TabIndex = 1
        Me.Button_TurnOnAutorun.Text = "Включить автозапуск"
        Me.Button_TurnOnAutorun.UseVisualStyleBackColor = False
        '
        'Button_TurnOffAutorunExceptCD
        '
        Me.Button_TurnOffAutorunExceptCD.BackColor = System.Drawing.Color.Yellow
        Me.Button_TurnOffAutorunExceptCD.Location = New System.Drawing.Point(21, 12)
        Me.Button_TurnOffAutorunExceptCD.Name = "Button_TurnOffAutorunExceptCD"
        Me.Button_TurnOffAutorunExceptCD.Size = New System.Drawing.Size(146, 66)
        Me.Button_TurnOffAutorunExceptCD.TabIndex = 2
        Me.Button_TurnOffAutorunExceptCD.Text = "Выключить автозапуск (кроме CD)"
        Me.Button_TurnOffAutorunExceptCD.UseVisualStyleBackColor = False
        '
        'Button_Exit
        '
        Me.Button_Exit.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(128, Byte), Integer), CType(CType(128, Byte), Integer))
        Me.Button_Exit.Location = New System.Drawing.Point(21, 219)
        Me.Button_Exit.Name = "Button_Exit"
        Me.Button_Exit.Size = New System.Drawing.Size(83, 47)
        Me.Button_Exit.TabIndex = 3
        Me.Button_Exit.Text = "Выход"
        Me.Button_Exit.UseVisualStyleBackColor = False
        '
        'TextBox1
        '
        Me.TextBox1.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TextBox1.Location = New System.Drawing.Point(214, 12)
        Me.TextBox1.Multiline = True
        Me.TextBox1.Name = "TextBox1"
        Me.TextBox1.Size = New System.Drawing.Size(197, 117)
        Me.TextBox1.TabIndex = 4
        Me.TextBox1.Text = "Статус: " & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Автозапуск включен"
        '
        'TextBox2
        '
        Me.TextBox2.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TextBox2.Location = New System.Drawing.Point(214, 139)
        Me.TextBox2.Multiline = True
        Me.TextBox2.Name = "TextBox2"
        Me.TextBox2.Size = New System.Drawing.Size(197, 117)
        Me.TextBox2.TabIndex = 5
        Me.TextBox2.Text = "Промокод ""MnogoSaitov"" на скидку 10% при регистрации сайта!для этого зайди на Re" & _
    "g.Ru" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Или нажми кнопку внизу (Регистрация сайта)"
        '
        'Button1
        '
        Me.Button1.BackColor = System.Drawing.Color.SkyBlue
        Me.Button1.Location = New System.Drawing.Point(214, 230)
        Me.Button1.Name = "Button1"
        Me.Button1.Size = New System.Drawing.Size(197, 24)
        Me.Button1.TabIndex = 6
        Me.Button1.Text = "Регистрация сайта"
        Me.Button1.UseVisualStyleBackColor = False
        '
        'TurnOffAutorun
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.Silver
        Me.ClientSize = New System.Drawing.Size(423, 268)
        Me.Controls.Add(Me.Button1)
        Me.Controls.Add(Me.TextBox2)
        Me.Controls.Add(Me.TextBox1)
        Me.Controls.Add(Me.Button_Exit)
        Me.Controls.Add(Me.Button_TurnOffAutorunExceptCD)
        Me.Controls.Add(Me.Button_TurnOnAutorun)
        Me.Controls.Add(Me.Button_TurnOffAutorun)
        Me.Name = "TurnOffAutorun"
        Me.Text = "Form1"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Button_TurnOffAutorun As System.Windows.Forms.Button
    Friend WithEvents Button_TurnOnAutorun As System.Windows.Forms.Button
    Friend WithEvents Button_TurnOffAutorunExceptCD As System.Windows.Forms.Button
    Friend WithEvents Button_Exit As System.Windows.Forms.Button
    Friend WithEvents TextBox1 As System.Windows.Forms.TextBox
    Friend WithEvents TextBox2 As System.Windows.Forms.TextBox
    Friend WithEvents Button1 As System.Windows.Forms.Button

End Class
