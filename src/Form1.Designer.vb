<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Form1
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
      Me.components = New System.ComponentModel.Container
      Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(Form1))
      Me.ButtonStatus = New System.Windows.Forms.Button
      Me.ButtonSetup = New System.Windows.Forms.Button
      Me.StatusBar = New System.Windows.Forms.StatusBar
      Me.Timer1 = New System.Windows.Forms.Timer(Me.components)
      Me.Timer2 = New System.Windows.Forms.Timer(Me.components)
      Me.SuspendLayout()
      '
      'ButtonStatus
      '
      Me.ButtonStatus.Location = New System.Drawing.Point(24, 24)
      Me.ButtonStatus.Name = "ButtonStatus"
      Me.ButtonStatus.Size = New System.Drawing.Size(120, 23)
      Me.ButtonStatus.TabIndex = 0
      Me.ButtonStatus.Text = "סטטוס עובדים"
      Me.ButtonStatus.UseVisualStyleBackColor = True
      '
      'ButtonSetup
      '
      Me.ButtonSetup.Location = New System.Drawing.Point(160, 24)
      Me.ButtonSetup.Name = "ButtonSetup"
      Me.ButtonSetup.Size = New System.Drawing.Size(120, 23)
      Me.ButtonSetup.TabIndex = 1
      Me.ButtonSetup.Text = "הגדרות"
      Me.ButtonSetup.UseVisualStyleBackColor = True
      '
      'StatusBar
      '
      Me.StatusBar.Location = New System.Drawing.Point(0, 72)
      Me.StatusBar.Name = "StatusBar"
      Me.StatusBar.Size = New System.Drawing.Size(304, 22)
      Me.StatusBar.TabIndex = 2
      '
      'Timer1
      '
      Me.Timer1.Interval = 200
      '
      'Timer2
      '
      Me.Timer2.Interval = 1500
      '
      'Form1
      '
      Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
      Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
      Me.ClientSize = New System.Drawing.Size(304, 94)
      Me.Controls.Add(Me.StatusBar)
      Me.Controls.Add(Me.ButtonSetup)
      Me.Controls.Add(Me.ButtonStatus)
      Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
      Me.Name = "Form1"
      Me.RightToLeft = System.Windows.Forms.RightToLeft.Yes
      Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
      Me.Text = "JBClock Finger"
      Me.ResumeLayout(False)

   End Sub
   Friend WithEvents ButtonStatus As System.Windows.Forms.Button
   Friend WithEvents ButtonSetup As System.Windows.Forms.Button
   Friend WithEvents StatusBar As System.Windows.Forms.StatusBar
   Friend WithEvents Timer1 As System.Windows.Forms.Timer
   Friend WithEvents Timer2 As System.Windows.Forms.Timer
End Class
