<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FingerSetup
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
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

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FingerSetup))
        Me.Label1 = New System.Windows.Forms.Label
        Me.TextBoxCodLakoah = New System.Windows.Forms.TextBox
        Me.CheckBoxSendToServer = New System.Windows.Forms.CheckBox
        Me.Label2 = New System.Windows.Forms.Label
        Me.TextBoxEDIT_ZMAN_BEIN_SHIDURIM = New System.Windows.Forms.TextBox
        Me.Label3 = New System.Windows.Forms.Label
        Me.TextBoxEDIT_HAAVAROT_BEIN_SHIDURIM = New System.Windows.Forms.TextBox
        Me.Label4 = New System.Windows.Forms.Label
        Me.Label5 = New System.Windows.Forms.Label
        Me.TextBoxEDIT_SIFRIAT_NETUNIM_LE_SHIDUR = New System.Windows.Forms.TextBox
        Me.btnShmor = New System.Windows.Forms.Button
        Me.PasswordTextBox = New System.Windows.Forms.TextBox
        Me.LblPassword = New System.Windows.Forms.Label
        Me.CheckBoxGetTimeFromJBServer = New System.Windows.Forms.CheckBox
        Me.comboBoxSecuLevel_V = New System.Windows.Forms.ComboBox
        Me.label14 = New System.Windows.Forms.Label
        Me.Label6 = New System.Windows.Forms.Label
        Me.comboBoxSecuLevel_R = New System.Windows.Forms.ComboBox
        Me.SuspendLayout()
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(349, 24)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(58, 13)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "קוד לקוח:"
        Me.Label1.Visible = False
        '
        'TextBoxCodLakoah
        '
        Me.TextBoxCodLakoah.Location = New System.Drawing.Point(289, 21)
        Me.TextBoxCodLakoah.Name = "TextBoxCodLakoah"
        Me.TextBoxCodLakoah.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.TextBoxCodLakoah.Size = New System.Drawing.Size(56, 20)
        Me.TextBoxCodLakoah.TabIndex = 1
        Me.TextBoxCodLakoah.Visible = False
        '
        'CheckBoxSendToServer
        '
        Me.CheckBoxSendToServer.AutoSize = True
        Me.CheckBoxSendToServer.Location = New System.Drawing.Point(226, 56)
        Me.CheckBoxSendToServer.Name = "CheckBoxSendToServer"
        Me.CheckBoxSendToServer.Size = New System.Drawing.Size(160, 17)
        Me.CheckBoxSendToServer.TabIndex = 2
        Me.CheckBoxSendToServer.Text = "שידור נתונים לשרת מרכזי"
        Me.CheckBoxSendToServer.UseVisualStyleBackColor = True
        Me.CheckBoxSendToServer.Visible = False
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(271, 80)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(103, 13)
        Me.Label2.TabIndex = 3
        Me.Label2.Text = "דקות בין שידורים:"
        Me.Label2.Visible = False
        '
        'TextBoxEDIT_ZMAN_BEIN_SHIDURIM
        '
        Me.TextBoxEDIT_ZMAN_BEIN_SHIDURIM.Location = New System.Drawing.Point(219, 77)
        Me.TextBoxEDIT_ZMAN_BEIN_SHIDURIM.Name = "TextBoxEDIT_ZMAN_BEIN_SHIDURIM"
        Me.TextBoxEDIT_ZMAN_BEIN_SHIDURIM.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.TextBoxEDIT_ZMAN_BEIN_SHIDURIM.Size = New System.Drawing.Size(46, 20)
        Me.TextBoxEDIT_ZMAN_BEIN_SHIDURIM.TabIndex = 4
        Me.TextBoxEDIT_ZMAN_BEIN_SHIDURIM.Visible = False
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Label3.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(177, Byte))
        Me.Label3.Location = New System.Drawing.Point(318, 108)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(56, 13)
        Me.Label3.TabIndex = 5
        Me.Label3.Text = "שידור כל"
        Me.Label3.Visible = False
        '
        'TextBoxEDIT_HAAVAROT_BEIN_SHIDURIM
        '
        Me.TextBoxEDIT_HAAVAROT_BEIN_SHIDURIM.Location = New System.Drawing.Point(271, 105)
        Me.TextBoxEDIT_HAAVAROT_BEIN_SHIDURIM.Name = "TextBoxEDIT_HAAVAROT_BEIN_SHIDURIM"
        Me.TextBoxEDIT_HAAVAROT_BEIN_SHIDURIM.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.TextBoxEDIT_HAAVAROT_BEIN_SHIDURIM.Size = New System.Drawing.Size(41, 20)
        Me.TextBoxEDIT_HAAVAROT_BEIN_SHIDURIM.TabIndex = 6
        Me.TextBoxEDIT_HAAVAROT_BEIN_SHIDURIM.Visible = False
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(219, 108)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(46, 13)
        Me.Label4.TabIndex = 7
        Me.Label4.Text = "העברות"
        Me.Label4.Visible = False
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(253, 136)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(121, 13)
        Me.Label5.TabIndex = 8
        Me.Label5.Text = "ספרית נתונים לשידור:"
        Me.Label5.Visible = False
        '
        'TextBoxEDIT_SIFRIAT_NETUNIM_LE_SHIDUR
        '
        Me.TextBoxEDIT_SIFRIAT_NETUNIM_LE_SHIDUR.Location = New System.Drawing.Point(12, 133)
        Me.TextBoxEDIT_SIFRIAT_NETUNIM_LE_SHIDUR.Name = "TextBoxEDIT_SIFRIAT_NETUNIM_LE_SHIDUR"
        Me.TextBoxEDIT_SIFRIAT_NETUNIM_LE_SHIDUR.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.TextBoxEDIT_SIFRIAT_NETUNIM_LE_SHIDUR.Size = New System.Drawing.Size(235, 20)
        Me.TextBoxEDIT_SIFRIAT_NETUNIM_LE_SHIDUR.TabIndex = 9
        Me.TextBoxEDIT_SIFRIAT_NETUNIM_LE_SHIDUR.Visible = False
        '
        'btnShmor
        '
        Me.btnShmor.Font = New System.Drawing.Font("Arial", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(177, Byte))
        Me.btnShmor.Location = New System.Drawing.Point(163, 240)
        Me.btnShmor.Name = "btnShmor"
        Me.btnShmor.Size = New System.Drawing.Size(99, 27)
        Me.btnShmor.TabIndex = 10
        Me.btnShmor.Text = "שמור/המשך"
        Me.btnShmor.UseVisualStyleBackColor = True
        '
        'PasswordTextBox
        '
        Me.PasswordTextBox.Font = New System.Drawing.Font("Arial", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(177, Byte))
        Me.PasswordTextBox.Location = New System.Drawing.Point(170, 68)
        Me.PasswordTextBox.Name = "PasswordTextBox"
        Me.PasswordTextBox.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.PasswordTextBox.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.PasswordTextBox.Size = New System.Drawing.Size(77, 29)
        Me.PasswordTextBox.TabIndex = 12
        Me.PasswordTextBox.UseSystemPasswordChar = True
        '
        'LblPassword
        '
        Me.LblPassword.AutoSize = True
        Me.LblPassword.Font = New System.Drawing.Font("Arial", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(177, Byte))
        Me.LblPassword.Location = New System.Drawing.Point(253, 71)
        Me.LblPassword.Name = "LblPassword"
        Me.LblPassword.Size = New System.Drawing.Size(63, 22)
        Me.LblPassword.TabIndex = 11
        Me.LblPassword.Text = "סיסמה:"
        '
        'CheckBoxGetTimeFromJBServer
        '
        Me.CheckBoxGetTimeFromJBServer.AutoSize = True
        Me.CheckBoxGetTimeFromJBServer.Location = New System.Drawing.Point(216, 169)
        Me.CheckBoxGetTimeFromJBServer.Name = "CheckBoxGetTimeFromJBServer"
        Me.CheckBoxGetTimeFromJBServer.Size = New System.Drawing.Size(170, 17)
        Me.CheckBoxGetTimeFromJBServer.TabIndex = 13
        Me.CheckBoxGetTimeFromJBServer.Text = "קריאת תאריך/שעה משרת TORVIRIA"
        Me.CheckBoxGetTimeFromJBServer.UseVisualStyleBackColor = True
        Me.CheckBoxGetTimeFromJBServer.Visible = False
        '
        'comboBoxSecuLevel_V
        '
        Me.comboBoxSecuLevel_V.Items.AddRange(New Object() {"LOWEST", "LOWER", "LOW", "BELOW_NORMAL", "NORMAL", "ABOVE_NORMAL", "HIGH", "HIGHER", "HIGHEST"})
        Me.comboBoxSecuLevel_V.Location = New System.Drawing.Point(204, 204)
        Me.comboBoxSecuLevel_V.Name = "comboBoxSecuLevel_V"
        Me.comboBoxSecuLevel_V.Size = New System.Drawing.Size(112, 21)
        Me.comboBoxSecuLevel_V.TabIndex = 28
        Me.comboBoxSecuLevel_V.Text = "NORMAL"
        '
        'label14
        '
        Me.label14.Location = New System.Drawing.Point(318, 207)
        Me.label14.Name = "label14"
        Me.label14.Size = New System.Drawing.Size(62, 15)
        Me.label14.TabIndex = 27
        Me.label14.Text = "רמת זיהוי:"
        '
        'Label6
        '
        Me.Label6.Location = New System.Drawing.Point(130, 207)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(64, 21)
        Me.Label6.TabIndex = 26
        Me.Label6.Text = "רמת לימוד:"
        '
        'comboBoxSecuLevel_R
        '
        Me.comboBoxSecuLevel_R.Items.AddRange(New Object() {"LOWEST", "LOWER", "LOW", "BELOW_NORMAL", "NORMAL", "ABOVE_NORMAL", "HIGH", "HIGHER", "HIGHEST"})
        Me.comboBoxSecuLevel_R.Location = New System.Drawing.Point(12, 204)
        Me.comboBoxSecuLevel_R.Name = "comboBoxSecuLevel_R"
        Me.comboBoxSecuLevel_R.Size = New System.Drawing.Size(112, 21)
        Me.comboBoxSecuLevel_R.TabIndex = 25
        Me.comboBoxSecuLevel_R.Text = "NORMAL"
        '
        'FingerSetup
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(430, 279)
        Me.Controls.Add(Me.comboBoxSecuLevel_V)
        Me.Controls.Add(Me.label14)
        Me.Controls.Add(Me.Label6)
        Me.Controls.Add(Me.comboBoxSecuLevel_R)
        Me.Controls.Add(Me.CheckBoxGetTimeFromJBServer)
        Me.Controls.Add(Me.PasswordTextBox)
        Me.Controls.Add(Me.LblPassword)
        Me.Controls.Add(Me.btnShmor)
        Me.Controls.Add(Me.TextBoxEDIT_SIFRIAT_NETUNIM_LE_SHIDUR)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.TextBoxEDIT_HAAVAROT_BEIN_SHIDURIM)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.TextBoxEDIT_ZMAN_BEIN_SHIDURIM)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.CheckBoxSendToServer)
        Me.Controls.Add(Me.TextBoxCodLakoah)
        Me.Controls.Add(Me.Label1)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "FingerSetup"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.Text = "הגדרות JBClock Finger Tray"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents TextBoxCodLakoah As System.Windows.Forms.TextBox
    Friend WithEvents CheckBoxSendToServer As System.Windows.Forms.CheckBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents TextBoxEDIT_ZMAN_BEIN_SHIDURIM As System.Windows.Forms.TextBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents TextBoxEDIT_HAAVAROT_BEIN_SHIDURIM As System.Windows.Forms.TextBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents TextBoxEDIT_SIFRIAT_NETUNIM_LE_SHIDUR As System.Windows.Forms.TextBox
    Friend WithEvents btnShmor As System.Windows.Forms.Button
    Friend WithEvents PasswordTextBox As System.Windows.Forms.TextBox
    Friend WithEvents LblPassword As System.Windows.Forms.Label
    Friend WithEvents CheckBoxGetTimeFromJBServer As System.Windows.Forms.CheckBox
    Friend WithEvents comboBoxSecuLevel_V As System.Windows.Forms.ComboBox
    Friend WithEvents label14 As System.Windows.Forms.Label
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents comboBoxSecuLevel_R As System.Windows.Forms.ComboBox
End Class
