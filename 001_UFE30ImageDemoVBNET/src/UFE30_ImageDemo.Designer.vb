<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class UFE30_ImageDemo
    Inherits System.Windows.Forms.Form

    Private components As System.ComponentModel.IContainer

    Private WithEvents cbMode As System.Windows.Forms.ComboBox
    Private WithEvents label1 As System.Windows.Forms.Label
    Private WithEvents btnMatch As System.Windows.Forms.Button
    Private WithEvents btnExtract As System.Windows.Forms.Button
    Private WithEvents tbxMessage As System.Windows.Forms.TextBox

    ''' <summary>
    ''' Clean up any resources being used.
    ''' </summary>
    ''' <param name="disposing">true if managed resources should be disposed; otherwise, false.</param>
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(disposing As Boolean)
        If disposing AndAlso (components IsNot Nothing) Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    ''' <summary>
    ''' Required method for Designer support - do not modify
    ''' the contents of this method with the code editor.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.cbMode = New System.Windows.Forms.ComboBox()
        Me.label1 = New System.Windows.Forms.Label()
        Me.btnMatch = New System.Windows.Forms.Button()
        Me.btnExtract = New System.Windows.Forms.Button()
        Me.tbxMessage = New System.Windows.Forms.TextBox()
        Me.SuspendLayout()
        '
        'cbMode
        '
        Me.cbMode.FormattingEnabled = True
        Me.cbMode.Items.AddRange(New Object() {"SFR200", "SFR300", "SFR300v2", "GENERAL*"})
        Me.cbMode.Location = New System.Drawing.Point(277, 35)
        Me.cbMode.Name = "cbMode"
        Me.cbMode.Size = New System.Drawing.Size(112, 20)
        Me.cbMode.TabIndex = 9
        '
        'label1
        '
        Me.label1.AutoSize = True
        Me.label1.Location = New System.Drawing.Point(257, 15)
        Me.label1.Name = "label1"
        Me.label1.Size = New System.Drawing.Size(131, 12)
        Me.label1.TabIndex = 8
        Me.label1.Text = "Mode (Scanner Type)"
        '
        'btnMatch
        '
        Me.btnMatch.Location = New System.Drawing.Point(13, 43)
        Me.btnMatch.Name = "btnMatch"
        Me.btnMatch.Size = New System.Drawing.Size(180, 24)
        Me.btnMatch.TabIndex = 7
        Me.btnMatch.Text = "Match using two images"
        Me.btnMatch.UseVisualStyleBackColor = True
        '
        'btnExtract
        '
        Me.btnExtract.Location = New System.Drawing.Point(13, 11)
        Me.btnExtract.Name = "btnExtract"
        Me.btnExtract.Size = New System.Drawing.Size(180, 24)
        Me.btnExtract.TabIndex = 6
        Me.btnExtract.Text = "Extract from an image"
        Me.btnExtract.UseVisualStyleBackColor = True
        '
        'tbxMessage
        '
        Me.tbxMessage.Location = New System.Drawing.Point(13, 79)
        Me.tbxMessage.Multiline = True
        Me.tbxMessage.Name = "tbxMessage"
        Me.tbxMessage.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.tbxMessage.Size = New System.Drawing.Size(396, 84)
        Me.tbxMessage.TabIndex = 5
        Me.tbxMessage.WordWrap = False
        '
        'UFE30_ImageDemo
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0F, 12.0F)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(422, 175)
        Me.Controls.Add(Me.cbMode)
        Me.Controls.Add(Me.label1)
        Me.Controls.Add(Me.btnMatch)
        Me.Controls.Add(Me.btnExtract)
        Me.Controls.Add(Me.tbxMessage)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.Name = "UFE30_ImageDemo"
        Me.Text = "UniFinger Engine SDK 3.0 Image Demo (VB .NET)"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
End Class
