<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FormStatus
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
      Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FormStatus))
      Me.Button1 = New System.Windows.Forms.Button
      Me.Button2 = New System.Windows.Forms.Button
      Me.Label1 = New System.Windows.Forms.Label
      Me.StatusStrip1 = New System.Windows.Forms.StatusStrip
      Me.ToolStripStatusLabel1 = New System.Windows.Forms.ToolStripStatusLabel
      Me.AxMSFlexGrid1 = New AxMSFlexGridLib.AxMSFlexGrid
      Me.StatusProgressBar = New System.Windows.Forms.ProgressBar
      Me.StatusPicBox = New System.Windows.Forms.PictureBox
      Me.edQualityLevel = New System.Windows.Forms.TextBox
      Me.label14 = New System.Windows.Forms.Label
      Me.StatusStrip1.SuspendLayout()
      CType(Me.AxMSFlexGrid1, System.ComponentModel.ISupportInitialize).BeginInit()
      CType(Me.StatusPicBox, System.ComponentModel.ISupportInitialize).BeginInit()
      Me.SuspendLayout()
      '
      'Button1
      '
      Me.Button1.Location = New System.Drawing.Point(216, 305)
      Me.Button1.Name = "Button1"
      Me.Button1.Size = New System.Drawing.Size(96, 23)
      Me.Button1.TabIndex = 1
      Me.Button1.Text = "יציאה"
      Me.Button1.UseVisualStyleBackColor = True
      '
      'Button2
      '
      Me.Button2.Location = New System.Drawing.Point(413, 305)
      Me.Button2.Name = "Button2"
      Me.Button2.Size = New System.Drawing.Size(75, 23)
      Me.Button2.TabIndex = 2
      Me.Button2.Text = "רענון"
      Me.Button2.UseVisualStyleBackColor = True
      Me.Button2.Visible = False
      '
      'Label1
      '
      Me.Label1.AutoSize = True
      Me.Label1.Location = New System.Drawing.Point(12, 202)
      Me.Label1.Name = "Label1"
      Me.Label1.Size = New System.Drawing.Size(0, 13)
      Me.Label1.TabIndex = 3
      '
      'StatusStrip1
      '
      Me.StatusStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripStatusLabel1})
      Me.StatusStrip1.Location = New System.Drawing.Point(0, 341)
      Me.StatusStrip1.Name = "StatusStrip1"
      Me.StatusStrip1.Size = New System.Drawing.Size(758, 22)
      Me.StatusStrip1.TabIndex = 4
      Me.StatusStrip1.Text = "StatusStrip1"
      '
      'ToolStripStatusLabel1
      '
      Me.ToolStripStatusLabel1.Name = "ToolStripStatusLabel1"
      Me.ToolStripStatusLabel1.Size = New System.Drawing.Size(0, 17)
      '
      'AxMSFlexGrid1
      '
      Me.AxMSFlexGrid1.Location = New System.Drawing.Point(122, 12)
      Me.AxMSFlexGrid1.Name = "AxMSFlexGrid1"
      Me.AxMSFlexGrid1.Size = New System.Drawing.Size(630, 276)
      Me.AxMSFlexGrid1.TabIndex = 0
      '
      'StatusProgressBar
      '
      Me.StatusProgressBar.Location = New System.Drawing.Point(12, 145)
      Me.StatusProgressBar.Name = "StatusProgressBar"
      Me.StatusProgressBar.Size = New System.Drawing.Size(104, 12)
      Me.StatusProgressBar.TabIndex = 30
      '
      'StatusPicBox
      '
      Me.StatusPicBox.BackColor = System.Drawing.SystemColors.Window
      Me.StatusPicBox.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
      Me.StatusPicBox.Location = New System.Drawing.Point(12, 12)
      Me.StatusPicBox.Name = "StatusPicBox"
      Me.StatusPicBox.Size = New System.Drawing.Size(104, 128)
      Me.StatusPicBox.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
      Me.StatusPicBox.TabIndex = 29
      Me.StatusPicBox.TabStop = False
      '
      'edQualityLevel
      '
      Me.edQualityLevel.Location = New System.Drawing.Point(12, 163)
      Me.edQualityLevel.Name = "edQualityLevel"
      Me.edQualityLevel.ReadOnly = True
      Me.edQualityLevel.Size = New System.Drawing.Size(31, 20)
      Me.edQualityLevel.TabIndex = 31
      Me.edQualityLevel.Text = "0"
      '
      'label14
      '
      Me.label14.Location = New System.Drawing.Point(48, 166)
      Me.label14.Margin = New System.Windows.Forms.Padding(0)
      Me.label14.Name = "label14"
      Me.label14.Size = New System.Drawing.Size(72, 15)
      Me.label14.TabIndex = 32
      Me.label14.Text = "איכות זיהוי:"
      '
      'FormStatus
      '
      Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
      Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
      Me.ClientSize = New System.Drawing.Size(758, 363)
      Me.Controls.Add(Me.label14)
      Me.Controls.Add(Me.edQualityLevel)
      Me.Controls.Add(Me.StatusProgressBar)
      Me.Controls.Add(Me.StatusPicBox)
      Me.Controls.Add(Me.StatusStrip1)
      Me.Controls.Add(Me.Label1)
      Me.Controls.Add(Me.Button2)
      Me.Controls.Add(Me.Button1)
      Me.Controls.Add(Me.AxMSFlexGrid1)
      Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
      Me.Name = "FormStatus"
      Me.RightToLeft = System.Windows.Forms.RightToLeft.Yes
      Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
      Me.StatusStrip1.ResumeLayout(False)
      Me.StatusStrip1.PerformLayout()
      CType(Me.AxMSFlexGrid1, System.ComponentModel.ISupportInitialize).EndInit()
      CType(Me.StatusPicBox, System.ComponentModel.ISupportInitialize).EndInit()
      Me.ResumeLayout(False)
      Me.PerformLayout()

   End Sub
   Friend WithEvents Button1 As System.Windows.Forms.Button
   Friend WithEvents Button2 As System.Windows.Forms.Button
   Friend WithEvents Label1 As System.Windows.Forms.Label
   Friend WithEvents AxMSFlexGrid1 As AxMSFlexGridLib.AxMSFlexGrid
   Friend WithEvents StatusStrip1 As System.Windows.Forms.StatusStrip
   Friend WithEvents ToolStripStatusLabel1 As System.Windows.Forms.ToolStripStatusLabel
   Friend WithEvents StatusProgressBar As System.Windows.Forms.ProgressBar
   Friend WithEvents StatusPicBox As System.Windows.Forms.PictureBox
   Friend WithEvents edQualityLevel As System.Windows.Forms.TextBox
   Friend WithEvents label14 As System.Windows.Forms.Label
End Class
