<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial NotInheritable Class SplashScreen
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
        Me.LBVersion = New System.Windows.Forms.Label()
        Me.SplashMessage = New System.Windows.Forms.Label()
        Me.SuspendLayout()
        '
        'LBVersion
        '
        Me.LBVersion.AutoSize = True
        Me.LBVersion.BackColor = System.Drawing.Color.Transparent
        Me.LBVersion.ForeColor = System.Drawing.Color.White
        Me.LBVersion.Location = New System.Drawing.Point(308, -1)
        Me.LBVersion.Name = "LBVersion"
        Me.LBVersion.Size = New System.Drawing.Size(42, 13)
        Me.LBVersion.TabIndex = 0
        Me.LBVersion.Text = "Version"
        '
        'SplashMessage
        '
        Me.SplashMessage.AutoSize = True
        Me.SplashMessage.BackColor = System.Drawing.Color.Transparent
        Me.SplashMessage.ForeColor = System.Drawing.Color.White
        Me.SplashMessage.Location = New System.Drawing.Point(192, 42)
        Me.SplashMessage.Name = "SplashMessage"
        Me.SplashMessage.Size = New System.Drawing.Size(0, 13)
        Me.SplashMessage.TabIndex = 1
        '
        'SplashScreen
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.BackgroundImage = My.Resources.Resources.splash
        Me.ClientSize = New System.Drawing.Size(359, 57)
        Me.ControlBox = False
        Me.Controls.Add(Me.SplashMessage)
        Me.Controls.Add(Me.LBVersion)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "SplashScreen"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents LBVersion As System.Windows.Forms.Label
    Friend WithEvents SplashMessage As System.Windows.Forms.Label

End Class
