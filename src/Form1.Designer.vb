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
        Me.LEvents = New System.Windows.Forms.Label()
        Me.BCommand = New System.Windows.Forms.Button()
        Me.BDisconnect = New System.Windows.Forms.Button()
        Me.BConnect = New System.Windows.Forms.Button()
        Me.ECommand = New System.Windows.Forms.TextBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.SuspendLayout()
        '
        'LEvents
        '
        Me.LEvents.AutoSize = True
        Me.LEvents.Location = New System.Drawing.Point(13, 139)
        Me.LEvents.Name = "LEvents"
        Me.LEvents.Size = New System.Drawing.Size(55, 13)
        Me.LEvents.TabIndex = 19
        Me.LEvents.Text = "Ereignisse"
        '
        'BCommand
        '
        Me.BCommand.Location = New System.Drawing.Point(16, 80)
        Me.BCommand.Name = "BCommand"
        Me.BCommand.Size = New System.Drawing.Size(91, 23)
        Me.BCommand.TabIndex = 17
        Me.BCommand.Text = "Send Command"
        Me.BCommand.UseVisualStyleBackColor = True
        '
        'BDisconnect
        '
        Me.BDisconnect.Location = New System.Drawing.Point(93, 12)
        Me.BDisconnect.Name = "BDisconnect"
        Me.BDisconnect.Size = New System.Drawing.Size(75, 23)
        Me.BDisconnect.TabIndex = 16
        Me.BDisconnect.Text = "Disconnect"
        Me.BDisconnect.UseVisualStyleBackColor = True
        '
        'BConnect
        '
        Me.BConnect.Location = New System.Drawing.Point(12, 12)
        Me.BConnect.Name = "BConnect"
        Me.BConnect.Size = New System.Drawing.Size(75, 23)
        Me.BConnect.TabIndex = 15
        Me.BConnect.Text = "Connect"
        Me.BConnect.UseVisualStyleBackColor = True
        '
        'ECommand
        '
        Me.ECommand.Location = New System.Drawing.Point(16, 53)
        Me.ECommand.Name = "ECommand"
        Me.ECommand.Size = New System.Drawing.Size(152, 20)
        Me.ECommand.TabIndex = 20
        Me.ECommand.Text = "Kommando eingeben"
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(13, 122)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(117, 13)
        Me.Label1.TabIndex = 21
        Me.Label1.Text = "Einlaufende Ereignisse:"
        '
        'Form1
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(193, 160)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.ECommand)
        Me.Controls.Add(Me.LEvents)
        Me.Controls.Add(Me.BCommand)
        Me.Controls.Add(Me.BDisconnect)
        Me.Controls.Add(Me.BConnect)
        Me.Name = "Form1"
        Me.Text = "Form1"
        Me.TopMost = True
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents LEvents As System.Windows.Forms.Label
    Friend WithEvents BCommand As System.Windows.Forms.Button
    Friend WithEvents BDisconnect As System.Windows.Forms.Button
    Friend WithEvents BConnect As System.Windows.Forms.Button
    Friend WithEvents ECommand As System.Windows.Forms.TextBox
    Friend WithEvents Label1 As System.Windows.Forms.Label

End Class
