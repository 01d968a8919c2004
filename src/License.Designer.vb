<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class License
    Inherits System.Windows.Forms.Form

    'Das Formular überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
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

    'Wird vom Windows Form-Designer benötigt.
    Private components As System.ComponentModel.IContainer

    'Hinweis: Die folgende Prozedur ist für den Windows Form-Designer erforderlich.
    'Das Bearbeiten ist mit dem Windows Form-Designer möglich.  
    'Das Bearbeiten mit dem Code-Editor ist nicht möglich.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(License))
        Me.TabControl1 = New System.Windows.Forms.TabControl()
        Me.TabPage1 = New System.Windows.Forms.TabPage()
        Me.GroupBox103 = New System.Windows.Forms.GroupBox()
        Me.Label133 = New System.Windows.Forms.Label()
        Me.Label132 = New System.Windows.Forms.Label()
        Me.Label131 = New System.Windows.Forms.Label()
        Me.GroupBox102 = New System.Windows.Forms.GroupBox()
        Me.Label123 = New System.Windows.Forms.Label()
        Me.TextBox123 = New System.Windows.Forms.TextBox()
        Me.Label122 = New System.Windows.Forms.Label()
        Me.TextBox122 = New System.Windows.Forms.TextBox()
        Me.Label121 = New System.Windows.Forms.Label()
        Me.TextBox121 = New System.Windows.Forms.TextBox()
        Me.Button101 = New System.Windows.Forms.Button()
        Me.Button102 = New System.Windows.Forms.Button()
        Me.Button103 = New System.Windows.Forms.Button()
        Me.GroupBox101 = New System.Windows.Forms.GroupBox()
        Me.TextBox112 = New System.Windows.Forms.TextBox()
        Me.Label112 = New System.Windows.Forms.Label()
        Me.TextBox113 = New System.Windows.Forms.TextBox()
        Me.Label111 = New System.Windows.Forms.Label()
        Me.TextBox111 = New System.Windows.Forms.TextBox()
        Me.TabPage2 = New System.Windows.Forms.TabPage()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.WebBrowser1 = New System.Windows.Forms.WebBrowser()
        Me.Button202 = New System.Windows.Forms.Button()
        Me.Button201 = New System.Windows.Forms.Button()
        Me.StatusStrip1 = New System.Windows.Forms.StatusStrip()
        Me.ToolStripStatusLabel1 = New System.Windows.Forms.ToolStripStatusLabel()
        Me.TabControl1.SuspendLayout()
        Me.TabPage1.SuspendLayout()
        Me.GroupBox103.SuspendLayout()
        Me.GroupBox102.SuspendLayout()
        Me.GroupBox101.SuspendLayout()
        Me.TabPage2.SuspendLayout()
        Me.Panel1.SuspendLayout()
        Me.StatusStrip1.SuspendLayout()
        Me.SuspendLayout()
        '
        'TabControl1
        '
        Me.TabControl1.Controls.Add(Me.TabPage1)
        Me.TabControl1.Controls.Add(Me.TabPage2)
        Me.TabControl1.Location = New System.Drawing.Point(10, 10)
        Me.TabControl1.Name = "TabControl1"
        Me.TabControl1.SelectedIndex = 0
        Me.TabControl1.Size = New System.Drawing.Size(505, 295)
        Me.TabControl1.TabIndex = 1
        '
        'TabPage1
        '
        Me.TabPage1.Controls.Add(Me.GroupBox103)
        Me.TabPage1.Controls.Add(Me.GroupBox102)
        Me.TabPage1.Controls.Add(Me.Button101)
        Me.TabPage1.Controls.Add(Me.Button102)
        Me.TabPage1.Controls.Add(Me.Button103)
        Me.TabPage1.Controls.Add(Me.GroupBox101)
        Me.TabPage1.Location = New System.Drawing.Point(4, 22)
        Me.TabPage1.Name = "TabPage1"
        Me.TabPage1.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage1.Size = New System.Drawing.Size(497, 269)
        Me.TabPage1.TabIndex = 0
        Me.TabPage1.Text = "Lizenz"
        Me.TabPage1.UseVisualStyleBackColor = True
        '
        'GroupBox103
        '
        Me.GroupBox103.Controls.Add(Me.Label133)
        Me.GroupBox103.Controls.Add(Me.Label132)
        Me.GroupBox103.Controls.Add(Me.Label131)
        Me.GroupBox103.Location = New System.Drawing.Point(315, 100)
        Me.GroupBox103.Name = "GroupBox103"
        Me.GroupBox103.Size = New System.Drawing.Size(170, 105)
        Me.GroupBox103.TabIndex = 0
        Me.GroupBox103.TabStop = False
        Me.GroupBox103.Text = "Information"
        '
        'Label133
        '
        Me.Label133.AutoSize = True
        Me.Label133.Location = New System.Drawing.Point(15, 70)
        Me.Label133.Name = "Label133"
        Me.Label133.Size = New System.Drawing.Size(34, 13)
        Me.Label133.TabIndex = 0
        Me.Label133.Text = "Gültig"
        '
        'Label132
        '
        Me.Label132.AutoSize = True
        Me.Label132.Location = New System.Drawing.Point(15, 50)
        Me.Label132.Name = "Label132"
        Me.Label132.Size = New System.Drawing.Size(31, 13)
        Me.Label132.TabIndex = 0
        Me.Label132.Text = "Aktiv"
        '
        'Label131
        '
        Me.Label131.AutoSize = True
        Me.Label131.Location = New System.Drawing.Point(15, 30)
        Me.Label131.Name = "Label131"
        Me.Label131.Size = New System.Drawing.Size(49, 13)
        Me.Label131.TabIndex = 0
        Me.Label131.Text = "Lizenzart"
        '
        'GroupBox102
        '
        Me.GroupBox102.Controls.Add(Me.Label123)
        Me.GroupBox102.Controls.Add(Me.TextBox123)
        Me.GroupBox102.Controls.Add(Me.Label122)
        Me.GroupBox102.Controls.Add(Me.TextBox122)
        Me.GroupBox102.Controls.Add(Me.Label121)
        Me.GroupBox102.Controls.Add(Me.TextBox121)
        Me.GroupBox102.Location = New System.Drawing.Point(10, 100)
        Me.GroupBox102.Name = "GroupBox102"
        Me.GroupBox102.Size = New System.Drawing.Size(300, 105)
        Me.GroupBox102.TabIndex = 0
        Me.GroupBox102.TabStop = False
        Me.GroupBox102.Text = "Inhaber"
        '
        'Label123
        '
        Me.Label123.AutoSize = True
        Me.Label123.Location = New System.Drawing.Point(10, 75)
        Me.Label123.Name = "Label123"
        Me.Label123.Size = New System.Drawing.Size(73, 13)
        Me.Label123.TabIndex = 0
        Me.Label123.Text = "eMail Adresse"
        '
        'TextBox123
        '
        Me.TextBox123.Location = New System.Drawing.Point(121, 70)
        Me.TextBox123.Name = "TextBox123"
        Me.TextBox123.Size = New System.Drawing.Size(165, 20)
        Me.TextBox123.TabIndex = 7
        '
        'Label122
        '
        Me.Label122.AutoSize = True
        Me.Label122.Location = New System.Drawing.Point(10, 50)
        Me.Label122.Name = "Label122"
        Me.Label122.Size = New System.Drawing.Size(85, 13)
        Me.Label122.TabIndex = 0
        Me.Label122.Text = "Ansprechpartner"
        '
        'TextBox122
        '
        Me.TextBox122.Location = New System.Drawing.Point(121, 45)
        Me.TextBox122.Name = "TextBox122"
        Me.TextBox122.Size = New System.Drawing.Size(165, 20)
        Me.TextBox122.TabIndex = 6
        '
        'Label121
        '
        Me.Label121.AutoSize = True
        Me.Label121.Location = New System.Drawing.Point(10, 25)
        Me.Label121.Name = "Label121"
        Me.Label121.Size = New System.Drawing.Size(32, 13)
        Me.Label121.TabIndex = 0
        Me.Label121.Text = "Firma"
        '
        'TextBox121
        '
        Me.TextBox121.Location = New System.Drawing.Point(121, 20)
        Me.TextBox121.Name = "TextBox121"
        Me.TextBox121.Size = New System.Drawing.Size(165, 20)
        Me.TextBox121.TabIndex = 5
        '
        'Button101
        '
        Me.Button101.Location = New System.Drawing.Point(265, 235)
        Me.Button101.Name = "Button101"
        Me.Button101.Size = New System.Drawing.Size(70, 25)
        Me.Button101.TabIndex = 8
        Me.Button101.Text = "Anfordern"
        Me.Button101.UseVisualStyleBackColor = True
        '
        'Button102
        '
        Me.Button102.Location = New System.Drawing.Point(340, 235)
        Me.Button102.Name = "Button102"
        Me.Button102.Size = New System.Drawing.Size(70, 25)
        Me.Button102.TabIndex = 9
        Me.Button102.Text = "Prüfen"
        Me.Button102.UseVisualStyleBackColor = True
        '
        'Button103
        '
        Me.Button103.Location = New System.Drawing.Point(415, 235)
        Me.Button103.Name = "Button103"
        Me.Button103.Size = New System.Drawing.Size(70, 25)
        Me.Button103.TabIndex = 10
        Me.Button103.Text = "Schließen"
        Me.Button103.UseVisualStyleBackColor = True
        '
        'GroupBox101
        '
        Me.GroupBox101.Controls.Add(Me.TextBox112)
        Me.GroupBox101.Controls.Add(Me.Label112)
        Me.GroupBox101.Controls.Add(Me.TextBox113)
        Me.GroupBox101.Controls.Add(Me.Label111)
        Me.GroupBox101.Controls.Add(Me.TextBox111)
        Me.GroupBox101.Location = New System.Drawing.Point(10, 15)
        Me.GroupBox101.Name = "GroupBox101"
        Me.GroupBox101.Size = New System.Drawing.Size(475, 80)
        Me.GroupBox101.TabIndex = 0
        Me.GroupBox101.TabStop = False
        Me.GroupBox101.Text = "Daten"
        '
        'TextBox112
        '
        Me.TextBox112.Location = New System.Drawing.Point(205, 20)
        Me.TextBox112.Name = "TextBox112"
        Me.TextBox112.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.TextBox112.Size = New System.Drawing.Size(81, 20)
        Me.TextBox112.TabIndex = 3
        '
        'Label112
        '
        Me.Label112.AutoSize = True
        Me.Label112.Location = New System.Drawing.Point(10, 50)
        Me.Label112.Name = "Label112"
        Me.Label112.Size = New System.Drawing.Size(89, 13)
        Me.Label112.TabIndex = 0
        Me.Label112.Text = "Aktivierungscode"
        '
        'TextBox113
        '
        Me.TextBox113.Location = New System.Drawing.Point(121, 45)
        Me.TextBox113.Name = "TextBox113"
        Me.TextBox113.Size = New System.Drawing.Size(324, 20)
        Me.TextBox113.TabIndex = 4
        '
        'Label111
        '
        Me.Label111.AutoSize = True
        Me.Label111.Location = New System.Drawing.Point(10, 25)
        Me.Label111.Name = "Label111"
        Me.Label111.Size = New System.Drawing.Size(103, 13)
        Me.Label111.TabIndex = 0
        Me.Label111.Text = "Lizenznummer / PIN"
        '
        'TextBox111
        '
        Me.TextBox111.Location = New System.Drawing.Point(121, 20)
        Me.TextBox111.Name = "TextBox111"
        Me.TextBox111.Size = New System.Drawing.Size(81, 20)
        Me.TextBox111.TabIndex = 2
        '
        'TabPage2
        '
        Me.TabPage2.Controls.Add(Me.Panel1)
        Me.TabPage2.Controls.Add(Me.Button202)
        Me.TabPage2.Controls.Add(Me.Button201)
        Me.TabPage2.Location = New System.Drawing.Point(4, 22)
        Me.TabPage2.Name = "TabPage2"
        Me.TabPage2.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage2.Size = New System.Drawing.Size(497, 269)
        Me.TabPage2.TabIndex = 1
        Me.TabPage2.Text = "Aktivierung"
        Me.TabPage2.UseVisualStyleBackColor = True
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.WebBrowser1)
        Me.Panel1.Location = New System.Drawing.Point(3, 6)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(488, 210)
        Me.Panel1.TabIndex = 0
        '
        'WebBrowser1
        '
        Me.WebBrowser1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.WebBrowser1.IsWebBrowserContextMenuEnabled = False
        Me.WebBrowser1.Location = New System.Drawing.Point(0, 0)
        Me.WebBrowser1.MinimumSize = New System.Drawing.Size(20, 20)
        Me.WebBrowser1.Name = "WebBrowser1"
        Me.WebBrowser1.ScrollBarsEnabled = False
        Me.WebBrowser1.Size = New System.Drawing.Size(488, 210)
        Me.WebBrowser1.TabIndex = 0
        Me.WebBrowser1.TabStop = False
        '
        'Button202
        '
        Me.Button202.Location = New System.Drawing.Point(415, 235)
        Me.Button202.Name = "Button202"
        Me.Button202.Size = New System.Drawing.Size(70, 25)
        Me.Button202.TabIndex = 3
        Me.Button202.Text = "Schließen"
        Me.Button202.UseVisualStyleBackColor = True
        '
        'Button201
        '
        Me.Button201.Location = New System.Drawing.Point(340, 235)
        Me.Button201.Name = "Button201"
        Me.Button201.Size = New System.Drawing.Size(70, 25)
        Me.Button201.TabIndex = 2
        Me.Button201.Text = "Absenden"
        Me.Button201.UseVisualStyleBackColor = True
        '
        'StatusStrip1
        '
        Me.StatusStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripStatusLabel1})
        Me.StatusStrip1.Location = New System.Drawing.Point(0, 309)
        Me.StatusStrip1.Name = "StatusStrip1"
        Me.StatusStrip1.Size = New System.Drawing.Size(524, 22)
        Me.StatusStrip1.TabIndex = 1
        Me.StatusStrip1.Text = "StatusStrip1"
        '
        'ToolStripStatusLabel1
        '
        Me.ToolStripStatusLabel1.Name = "ToolStripStatusLabel1"
        Me.ToolStripStatusLabel1.Size = New System.Drawing.Size(121, 17)
        Me.ToolStripStatusLabel1.Text = "ToolStripStatusLabel1"
        '
        'License
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(524, 331)
        Me.Controls.Add(Me.StatusStrip1)
        Me.Controls.Add(Me.TabControl1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.Name = "License"
        Me.Text = "Lizensierung"
        Me.TabControl1.ResumeLayout(False)
        Me.TabPage1.ResumeLayout(False)
        Me.GroupBox103.ResumeLayout(False)
        Me.GroupBox103.PerformLayout()
        Me.GroupBox102.ResumeLayout(False)
        Me.GroupBox102.PerformLayout()
        Me.GroupBox101.ResumeLayout(False)
        Me.GroupBox101.PerformLayout()
        Me.TabPage2.ResumeLayout(False)
        Me.Panel1.ResumeLayout(False)
        Me.StatusStrip1.ResumeLayout(False)
        Me.StatusStrip1.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents TabControl1 As System.Windows.Forms.TabControl
    Friend WithEvents TabPage1 As System.Windows.Forms.TabPage
    Friend WithEvents TabPage2 As System.Windows.Forms.TabPage
    Friend WithEvents GroupBox103 As System.Windows.Forms.GroupBox
    Friend WithEvents Label133 As System.Windows.Forms.Label
    Friend WithEvents Label132 As System.Windows.Forms.Label
    Friend WithEvents Label131 As System.Windows.Forms.Label
    Friend WithEvents GroupBox102 As System.Windows.Forms.GroupBox
    Friend WithEvents Label123 As System.Windows.Forms.Label
    Friend WithEvents TextBox123 As System.Windows.Forms.TextBox
    Friend WithEvents Label122 As System.Windows.Forms.Label
    Friend WithEvents TextBox122 As System.Windows.Forms.TextBox
    Friend WithEvents Label121 As System.Windows.Forms.Label
    Friend WithEvents TextBox121 As System.Windows.Forms.TextBox
    Friend WithEvents Button101 As System.Windows.Forms.Button
    Friend WithEvents Button102 As System.Windows.Forms.Button
    Friend WithEvents Button103 As System.Windows.Forms.Button
    Friend WithEvents GroupBox101 As System.Windows.Forms.GroupBox
    Friend WithEvents TextBox112 As System.Windows.Forms.TextBox
    Friend WithEvents Label112 As System.Windows.Forms.Label
    Friend WithEvents TextBox113 As System.Windows.Forms.TextBox
    Friend WithEvents Label111 As System.Windows.Forms.Label
    Friend WithEvents TextBox111 As System.Windows.Forms.TextBox
    Friend WithEvents Button202 As System.Windows.Forms.Button
    Friend WithEvents Button201 As System.Windows.Forms.Button
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents WebBrowser1 As System.Windows.Forms.WebBrowser
    Friend WithEvents StatusStrip1 As System.Windows.Forms.StatusStrip
    Friend WithEvents ToolStripStatusLabel1 As System.Windows.Forms.ToolStripStatusLabel
End Class
