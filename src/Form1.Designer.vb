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
        Me.Connectbutton = New System.Windows.Forms.Button()
        Me.TestButton = New System.Windows.Forms.Button()
        Me.TrackBar1 = New System.Windows.Forms.TrackBar()
        Me.Vitesse = New System.Windows.Forms.Label()
        Me.ButNord = New System.Windows.Forms.Button()
        Me.ButSud = New System.Windows.Forms.Button()
        Me.ButEst = New System.Windows.Forms.Button()
        Me.ButOuest = New System.Windows.Forms.Button()
        Me.LabStatus = New System.Windows.Forms.Label()
        CType(Me.TrackBar1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'Connectbutton
        '
        Me.Connectbutton.Location = New System.Drawing.Point(12, 12)
        Me.Connectbutton.Name = "Connectbutton"
        Me.Connectbutton.Size = New System.Drawing.Size(75, 23)
        Me.Connectbutton.TabIndex = 0
        Me.Connectbutton.Text = "Connect"
        Me.Connectbutton.UseVisualStyleBackColor = True
        '
        'TestButton
        '
        Me.TestButton.Location = New System.Drawing.Point(197, 12)
        Me.TestButton.Name = "TestButton"
        Me.TestButton.Size = New System.Drawing.Size(75, 23)
        Me.TestButton.TabIndex = 1
        Me.TestButton.Text = "Test"
        Me.TestButton.UseVisualStyleBackColor = True
        '
        'TrackBar1
        '
        Me.TrackBar1.Location = New System.Drawing.Point(12, 132)
        Me.TrackBar1.Minimum = 1
        Me.TrackBar1.Name = "TrackBar1"
        Me.TrackBar1.Size = New System.Drawing.Size(260, 45)
        Me.TrackBar1.TabIndex = 2
        Me.TrackBar1.Value = 1
        '
        'Vitesse
        '
        Me.Vitesse.AutoSize = True
        Me.Vitesse.Location = New System.Drawing.Point(12, 113)
        Me.Vitesse.Name = "Vitesse"
        Me.Vitesse.Size = New System.Drawing.Size(41, 13)
        Me.Vitesse.TabIndex = 3
        Me.Vitesse.Text = "Vitesse"
        '
        'ButNord
        '
        Me.ButNord.Location = New System.Drawing.Point(112, 41)
        Me.ButNord.Name = "ButNord"
        Me.ButNord.Size = New System.Drawing.Size(75, 23)
        Me.ButNord.TabIndex = 4
        Me.ButNord.Text = "Nord"
        Me.ButNord.UseVisualStyleBackColor = True
        '
        'ButSud
        '
        Me.ButSud.Location = New System.Drawing.Point(112, 103)
        Me.ButSud.Name = "ButSud"
        Me.ButSud.Size = New System.Drawing.Size(75, 23)
        Me.ButSud.TabIndex = 5
        Me.ButSud.Text = "Sud"
        Me.ButSud.UseVisualStyleBackColor = True
        '
        'ButEst
        '
        Me.ButEst.Location = New System.Drawing.Point(29, 70)
        Me.ButEst.Name = "ButEst"
        Me.ButEst.Size = New System.Drawing.Size(75, 23)
        Me.ButEst.TabIndex = 6
        Me.ButEst.Text = "Est"
        Me.ButEst.UseVisualStyleBackColor = True
        '
        'ButOuest
        '
        Me.ButOuest.Location = New System.Drawing.Point(197, 70)
        Me.ButOuest.Name = "ButOuest"
        Me.ButOuest.Size = New System.Drawing.Size(75, 23)
        Me.ButOuest.TabIndex = 7
        Me.ButOuest.Text = "Ouest"
        Me.ButOuest.UseVisualStyleBackColor = True
        '
        'LabStatus
        '
        Me.LabStatus.AutoSize = True
        Me.LabStatus.Location = New System.Drawing.Point(12, 164)
        Me.LabStatus.Name = "LabStatus"
        Me.LabStatus.Size = New System.Drawing.Size(37, 13)
        Me.LabStatus.TabIndex = 8
        Me.LabStatus.Text = "Status"
        '
        'Form1
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(284, 186)
        Me.Controls.Add(Me.LabStatus)
        Me.Controls.Add(Me.ButOuest)
        Me.Controls.Add(Me.ButEst)
        Me.Controls.Add(Me.ButSud)
        Me.Controls.Add(Me.ButNord)
        Me.Controls.Add(Me.Vitesse)
        Me.Controls.Add(Me.TrackBar1)
        Me.Controls.Add(Me.TestButton)
        Me.Controls.Add(Me.Connectbutton)
        Me.Name = "Form1"
        Me.Text = "Usb Guider Tester 1.0"
        CType(Me.TrackBar1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Connectbutton As System.Windows.Forms.Button
    Friend WithEvents TestButton As System.Windows.Forms.Button
    Friend WithEvents TrackBar1 As System.Windows.Forms.TrackBar
    Friend WithEvents Vitesse As System.Windows.Forms.Label
    Friend WithEvents ButNord As System.Windows.Forms.Button
    Friend WithEvents ButSud As System.Windows.Forms.Button
    Friend WithEvents ButEst As System.Windows.Forms.Button
    Friend WithEvents ButOuest As System.Windows.Forms.Button
    Friend WithEvents LabStatus As System.Windows.Forms.Label

End Class
