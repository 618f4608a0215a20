<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Form1
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(Form1))
        Me.urltext = New System.Windows.Forms.TextBox()
        Me.Button1 = New System.Windows.Forms.Button()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.buffaweb = New System.Windows.Forms.WebBrowser()
        Me.f5t = New System.Windows.Forms.Timer(Me.components)
        Me.Button2 = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'urltext
        '
        Me.urltext.Location = New System.Drawing.Point(7, 12)
        Me.urltext.Name = "urltext"
        Me.urltext.Size = New System.Drawing.Size(159, 19)
        Me.urltext.TabIndex = 0
        '
        'Button1
        '
        Me.Button1.Location = New System.Drawing.Point(13, 40)
        Me.Button1.Name = "Button1"
        Me.Button1.Size = New System.Drawing.Size(32, 21)
        Me.Button1.TabIndex = 2
        Me.Button1.Text = "--"
        Me.Button1.UseVisualStyleBackColor = True
        '
        'Label1
        '
        Me.Label1.Location = New System.Drawing.Point(5, 208)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(176, 102)
        Me.Label1.TabIndex = 3
        Me.Label1.Text = resources.GetString("Label1.Text")
        '
        'buffaweb
        '
        Me.buffaweb.Location = New System.Drawing.Point(12, 85)
        Me.buffaweb.MinimumSize = New System.Drawing.Size(20, 20)
        Me.buffaweb.Name = "buffaweb"
        Me.buffaweb.ScriptErrorsSuppressed = True
        Me.buffaweb.Size = New System.Drawing.Size(157, 120)
        Me.buffaweb.TabIndex = 4
        '
        'f5t
        '
        Me.f5t.Interval = 18000
        '
        'Button2
        '
        Me.Button2.Location = New System.Drawing.Point(51, 40)
        Me.Button2.Name = "Button2"
        Me.Button2.Size = New System.Drawing.Size(29, 21)
        Me.Button2.TabIndex = 5
        Me.Button2.Text = "//"
        Me.Button2.UseVisualStyleBackColor = True
        '
        'Form1
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(181, 313)
        Me.Controls.Add(Me.Button2)
        Me.Controls.Add(Me.buffaweb)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.Button1)
        Me.Controls.Add(Me.urltext)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "Form1"
        Me.Text = "飴風呂"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents urltext As System.Windows.Forms.TextBox
    Friend WithEvents Button1 As System.Windows.Forms.Button
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents buffaweb As System.Windows.Forms.WebBrowser
    Friend WithEvents f5t As System.Windows.Forms.Timer
    Friend WithEvents Button2 As System.Windows.Forms.Button

End Class
