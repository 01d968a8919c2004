<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Match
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
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(Match))
        Me.TabControl1 = New System.Windows.Forms.TabControl
        Me.TabPage1 = New System.Windows.Forms.TabPage
        Me.Button103 = New System.Windows.Forms.Button
        Me.Label101 = New System.Windows.Forms.Label
        Me.WebBrowser101 = New System.Windows.Forms.WebBrowser
        Me.DataGridView101 = New System.Windows.Forms.DataGridView
        Me.Button101 = New System.Windows.Forms.Button
        Me.Button102 = New System.Windows.Forms.Button
        Me.TabPage2 = New System.Windows.Forms.TabPage
        Me.Button201 = New System.Windows.Forms.Button
        Me.DataGridView201 = New System.Windows.Forms.DataGridView
        Me.Label201 = New System.Windows.Forms.Label
        Me.TabPage3 = New System.Windows.Forms.TabPage
        Me.GroupBox302 = New System.Windows.Forms.GroupBox
        Me.Label321 = New System.Windows.Forms.Label
        Me.ComboBox321 = New System.Windows.Forms.ComboBox
        Me.Label322 = New System.Windows.Forms.Label
        Me.GroupBox301 = New System.Windows.Forms.GroupBox
        Me.TextBox311 = New System.Windows.Forms.TextBox
        Me.TextBox312 = New System.Windows.Forms.TextBox
        Me.TextBox315 = New System.Windows.Forms.TextBox
        Me.TextBox313 = New System.Windows.Forms.TextBox
        Me.Label313 = New System.Windows.Forms.Label
        Me.TextBox314 = New System.Windows.Forms.TextBox
        Me.Label312 = New System.Windows.Forms.Label
        Me.Label311 = New System.Windows.Forms.Label
        Me.Button302 = New System.Windows.Forms.Button
        Me.Button301 = New System.Windows.Forms.Button
        Me.StatusStrip1 = New System.Windows.Forms.StatusStrip
        Me.ToolStripStatusLabel1 = New System.Windows.Forms.ToolStripStatusLabel
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.TabControl1.SuspendLayout()
        Me.TabPage1.SuspendLayout()
        CType(Me.DataGridView101, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.TabPage2.SuspendLayout()
        CType(Me.DataGridView201, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.TabPage3.SuspendLayout()
        Me.GroupBox302.SuspendLayout()
        Me.GroupBox301.SuspendLayout()
        Me.StatusStrip1.SuspendLayout()
        Me.SuspendLayout()
        '
        'TabControl1
        '
        Me.TabControl1.Controls.Add(Me.TabPage1)
        Me.TabControl1.Controls.Add(Me.TabPage2)
        Me.TabControl1.Controls.Add(Me.TabPage3)
        Me.TabControl1.Location = New System.Drawing.Point(10, 10)
        Me.TabControl1.Name = "TabControl1"
        Me.TabControl1.SelectedIndex = 0
        Me.TabControl1.Size = New System.Drawing.Size(505, 295)
        Me.TabControl1.TabIndex = 1
        '
        'TabPage1
        '
        Me.TabPage1.Controls.Add(Me.Button103)
        Me.TabPage1.Controls.Add(Me.Label101)
        Me.TabPage1.Controls.Add(Me.WebBrowser101)
        Me.TabPage1.Controls.Add(Me.DataGridView101)
        Me.TabPage1.Controls.Add(Me.Button101)
        Me.TabPage1.Controls.Add(Me.Button102)
        Me.TabPage1.Location = New System.Drawing.Point(4, 22)
        Me.TabPage1.Name = "TabPage1"
        Me.TabPage1.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage1.Size = New System.Drawing.Size(497, 269)
        Me.TabPage1.TabIndex = 0
        Me.TabPage1.Text = "Fußzeile"
        Me.TabPage1.UseVisualStyleBackColor = True
        '
        'Button103
        '
        Me.Button103.Location = New System.Drawing.Point(265, 235)
        Me.Button103.Name = "Button103"
        Me.Button103.Size = New System.Drawing.Size(70, 25)
        Me.Button103.TabIndex = 14
        Me.Button103.Text = "Browser"
        Me.Button103.UseVisualStyleBackColor = True
        '
        'Label101
        '
        Me.Label101.AutoSize = True
        Me.Label101.Location = New System.Drawing.Point(10, 5)
        Me.Label101.Name = "Label101"
        Me.Label101.Size = New System.Drawing.Size(201, 13)
        Me.Label101.TabIndex = 13
        Me.Label101.Text = "Ordnen Sie jeder Domain eine Vorlage zu"
        '
        'WebBrowser101
        '
        Me.WebBrowser101.Location = New System.Drawing.Point(10, 125)
        Me.WebBrowser101.Margin = New System.Windows.Forms.Padding(1)
        Me.WebBrowser101.MinimumSize = New System.Drawing.Size(20, 20)
        Me.WebBrowser101.Name = "WebBrowser101"
        Me.WebBrowser101.Size = New System.Drawing.Size(475, 100)
        Me.WebBrowser101.TabIndex = 11
        '
        'DataGridView101
        '
        Me.DataGridView101.AllowUserToAddRows = False
        Me.DataGridView101.AllowUserToDeleteRows = False
        Me.DataGridView101.AllowUserToResizeColumns = False
        Me.DataGridView101.AllowUserToResizeRows = False
        Me.DataGridView101.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.DataGridView101.Location = New System.Drawing.Point(10, 25)
        Me.DataGridView101.Name = "DataGridView101"
        Me.DataGridView101.RowHeadersVisible = False
        Me.DataGridView101.Size = New System.Drawing.Size(475, 90)
        Me.DataGridView101.TabIndex = 10
        '
        'Button101
        '
        Me.Button101.Location = New System.Drawing.Point(340, 235)
        Me.Button101.Name = "Button101"
        Me.Button101.Size = New System.Drawing.Size(70, 25)
        Me.Button101.TabIndex = 8
        Me.Button101.Text = "Felder"
        Me.Button101.UseVisualStyleBackColor = True
        '
        'Button102
        '
        Me.Button102.Location = New System.Drawing.Point(415, 235)
        Me.Button102.Name = "Button102"
        Me.Button102.Size = New System.Drawing.Size(70, 25)
        Me.Button102.TabIndex = 9
        Me.Button102.Text = "Ok"
        Me.Button102.UseVisualStyleBackColor = True
        '
        'TabPage2
        '
        Me.TabPage2.Controls.Add(Me.Button201)
        Me.TabPage2.Controls.Add(Me.DataGridView201)
        Me.TabPage2.Controls.Add(Me.Label201)
        Me.TabPage2.Location = New System.Drawing.Point(4, 22)
        Me.TabPage2.Name = "TabPage2"
        Me.TabPage2.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage2.Size = New System.Drawing.Size(497, 269)
        Me.TabPage2.TabIndex = 2
        Me.TabPage2.Text = "Felder"
        Me.TabPage2.UseVisualStyleBackColor = True
        '
        'Button201
        '
        Me.Button201.Location = New System.Drawing.Point(415, 235)
        Me.Button201.Name = "Button201"
        Me.Button201.Size = New System.Drawing.Size(70, 25)
        Me.Button201.TabIndex = 16
        Me.Button201.Text = "Ok"
        Me.Button201.UseVisualStyleBackColor = True
        '
        'DataGridView201
        '
        Me.DataGridView201.AllowUserToAddRows = False
        Me.DataGridView201.AllowUserToDeleteRows = False
        Me.DataGridView201.AllowUserToResizeColumns = False
        Me.DataGridView201.AllowUserToResizeRows = False
        Me.DataGridView201.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.DataGridView201.Location = New System.Drawing.Point(10, 25)
        Me.DataGridView201.Name = "DataGridView201"
        Me.DataGridView201.RowHeadersVisible = False
        Me.DataGridView201.Size = New System.Drawing.Size(475, 205)
        Me.DataGridView201.TabIndex = 15
        '
        'Label201
        '
        Me.Label201.AutoSize = True
        Me.Label201.Location = New System.Drawing.Point(10, 5)
        Me.Label201.Name = "Label201"
        Me.Label201.Size = New System.Drawing.Size(179, 13)
        Me.Label201.TabIndex = 14
        Me.Label201.Text = "Ordnen Sie die Benutzervariablen zu"
        '
        'TabPage3
        '
        Me.TabPage3.Controls.Add(Me.GroupBox302)
        Me.TabPage3.Controls.Add(Me.GroupBox301)
        Me.TabPage3.Controls.Add(Me.Button302)
        Me.TabPage3.Controls.Add(Me.Button301)
        Me.TabPage3.Location = New System.Drawing.Point(4, 22)
        Me.TabPage3.Name = "TabPage3"
        Me.TabPage3.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage3.Size = New System.Drawing.Size(497, 269)
        Me.TabPage3.TabIndex = 1
        Me.TabPage3.Text = "Benutzer"
        Me.TabPage3.UseVisualStyleBackColor = True
        '
        'GroupBox302
        '
        Me.GroupBox302.Controls.Add(Me.Label321)
        Me.GroupBox302.Controls.Add(Me.ComboBox321)
        Me.GroupBox302.Controls.Add(Me.Label322)
        Me.GroupBox302.Location = New System.Drawing.Point(10, 130)
        Me.GroupBox302.Name = "GroupBox302"
        Me.GroupBox302.Size = New System.Drawing.Size(475, 80)
        Me.GroupBox302.TabIndex = 17
        Me.GroupBox302.TabStop = False
        Me.GroupBox302.Text = "Ziel"
        '
        'Label321
        '
        Me.Label321.AutoSize = True
        Me.Label321.Location = New System.Drawing.Point(20, 35)
        Me.Label321.Name = "Label321"
        Me.Label321.Size = New System.Drawing.Size(56, 13)
        Me.Label321.TabIndex = 15
        Me.Label321.Text = "Kerio User"
        '
        'ComboBox321
        '
        Me.ComboBox321.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ComboBox321.FormattingEnabled = True
        Me.ComboBox321.Location = New System.Drawing.Point(110, 30)
        Me.ComboBox321.Name = "ComboBox321"
        Me.ComboBox321.Size = New System.Drawing.Size(220, 21)
        Me.ComboBox321.TabIndex = 6
        '
        'Label322
        '
        Me.Label322.AutoSize = True
        Me.Label322.Location = New System.Drawing.Point(340, 35)
        Me.Label322.Name = "Label322"
        Me.Label322.Size = New System.Drawing.Size(39, 13)
        Me.Label322.TabIndex = 7
        Me.Label322.Text = "Anzahl"
        '
        'GroupBox301
        '
        Me.GroupBox301.Controls.Add(Me.TextBox311)
        Me.GroupBox301.Controls.Add(Me.TextBox312)
        Me.GroupBox301.Controls.Add(Me.TextBox315)
        Me.GroupBox301.Controls.Add(Me.TextBox313)
        Me.GroupBox301.Controls.Add(Me.Label313)
        Me.GroupBox301.Controls.Add(Me.TextBox314)
        Me.GroupBox301.Controls.Add(Me.Label312)
        Me.GroupBox301.Controls.Add(Me.Label311)
        Me.GroupBox301.Location = New System.Drawing.Point(10, 15)
        Me.GroupBox301.Name = "GroupBox301"
        Me.GroupBox301.Size = New System.Drawing.Size(475, 110)
        Me.GroupBox301.TabIndex = 16
        Me.GroupBox301.TabStop = False
        Me.GroupBox301.Text = "Quelle"
        '
        'TextBox311
        '
        Me.TextBox311.Location = New System.Drawing.Point(110, 20)
        Me.TextBox311.Name = "TextBox311"
        Me.TextBox311.ReadOnly = True
        Me.TextBox311.Size = New System.Drawing.Size(220, 20)
        Me.TextBox311.TabIndex = 4
        '
        'TextBox312
        '
        Me.TextBox312.Location = New System.Drawing.Point(340, 20)
        Me.TextBox312.Name = "TextBox312"
        Me.TextBox312.ReadOnly = True
        Me.TextBox312.Size = New System.Drawing.Size(110, 20)
        Me.TextBox312.TabIndex = 8
        '
        'TextBox315
        '
        Me.TextBox315.Location = New System.Drawing.Point(285, 70)
        Me.TextBox315.Name = "TextBox315"
        Me.TextBox315.ReadOnly = True
        Me.TextBox315.Size = New System.Drawing.Size(165, 20)
        Me.TextBox315.TabIndex = 14
        '
        'TextBox313
        '
        Me.TextBox313.Location = New System.Drawing.Point(110, 45)
        Me.TextBox313.Name = "TextBox313"
        Me.TextBox313.ReadOnly = True
        Me.TextBox313.Size = New System.Drawing.Size(220, 20)
        Me.TextBox313.TabIndex = 9
        '
        'Label313
        '
        Me.Label313.AutoSize = True
        Me.Label313.Location = New System.Drawing.Point(20, 75)
        Me.Label313.Name = "Label313"
        Me.Label313.Size = New System.Drawing.Size(79, 13)
        Me.Label313.TabIndex = 13
        Me.Label313.Text = "Telefon / Mobil"
        '
        'TextBox314
        '
        Me.TextBox314.Location = New System.Drawing.Point(110, 70)
        Me.TextBox314.Name = "TextBox314"
        Me.TextBox314.ReadOnly = True
        Me.TextBox314.Size = New System.Drawing.Size(165, 20)
        Me.TextBox314.TabIndex = 10
        '
        'Label312
        '
        Me.Label312.AutoSize = True
        Me.Label312.Location = New System.Drawing.Point(20, 50)
        Me.Label312.Name = "Label312"
        Me.Label312.Size = New System.Drawing.Size(27, 13)
        Me.Label312.TabIndex = 12
        Me.Label312.Text = "Titel"
        '
        'Label311
        '
        Me.Label311.AutoSize = True
        Me.Label311.Location = New System.Drawing.Point(20, 25)
        Me.Label311.Name = "Label311"
        Me.Label311.Size = New System.Drawing.Size(71, 13)
        Me.Label311.TabIndex = 11
        Me.Label311.Text = "Benutzer / ID"
        '
        'Button302
        '
        Me.Button302.Location = New System.Drawing.Point(415, 235)
        Me.Button302.Name = "Button302"
        Me.Button302.Size = New System.Drawing.Size(70, 25)
        Me.Button302.TabIndex = 3
        Me.Button302.Text = "Ok"
        Me.Button302.UseVisualStyleBackColor = True
        '
        'Button301
        '
        Me.Button301.Location = New System.Drawing.Point(340, 235)
        Me.Button301.Name = "Button301"
        Me.Button301.Size = New System.Drawing.Size(70, 25)
        Me.Button301.TabIndex = 2
        Me.Button301.Text = "Text"
        Me.Button301.UseVisualStyleBackColor = True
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
        'Match
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(524, 331)
        Me.Controls.Add(Me.StatusStrip1)
        Me.Controls.Add(Me.TabControl1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.Name = "Match"
        Me.Text = "Zuordnungsassistent"
        Me.TabControl1.ResumeLayout(False)
        Me.TabPage1.ResumeLayout(False)
        Me.TabPage1.PerformLayout()
        CType(Me.DataGridView101, System.ComponentModel.ISupportInitialize).EndInit()
        Me.TabPage2.ResumeLayout(False)
        Me.TabPage2.PerformLayout()
        CType(Me.DataGridView201, System.ComponentModel.ISupportInitialize).EndInit()
        Me.TabPage3.ResumeLayout(False)
        Me.GroupBox302.ResumeLayout(False)
        Me.GroupBox302.PerformLayout()
        Me.GroupBox301.ResumeLayout(False)
        Me.GroupBox301.PerformLayout()
        Me.StatusStrip1.ResumeLayout(False)
        Me.StatusStrip1.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents TabControl1 As System.Windows.Forms.TabControl
    Friend WithEvents TabPage1 As System.Windows.Forms.TabPage
    Friend WithEvents TabPage3 As System.Windows.Forms.TabPage
    Friend WithEvents Button101 As System.Windows.Forms.Button
    Friend WithEvents Button102 As System.Windows.Forms.Button
    Friend WithEvents Button302 As System.Windows.Forms.Button
    Friend WithEvents Button301 As System.Windows.Forms.Button
    Friend WithEvents StatusStrip1 As System.Windows.Forms.StatusStrip
    Friend WithEvents ToolStripStatusLabel1 As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents TextBox311 As System.Windows.Forms.TextBox
    Friend WithEvents ComboBox321 As System.Windows.Forms.ComboBox
    Friend WithEvents Label322 As System.Windows.Forms.Label
    Friend WithEvents WebBrowser101 As System.Windows.Forms.WebBrowser
    Friend WithEvents DataGridView101 As System.Windows.Forms.DataGridView
    Friend WithEvents Label101 As System.Windows.Forms.Label
    Friend WithEvents TabPage2 As System.Windows.Forms.TabPage
    Friend WithEvents DataGridView201 As System.Windows.Forms.DataGridView
    Friend WithEvents Label201 As System.Windows.Forms.Label
    Friend WithEvents Button201 As System.Windows.Forms.Button
    Friend WithEvents Button103 As System.Windows.Forms.Button
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents TextBox314 As System.Windows.Forms.TextBox
    Friend WithEvents TextBox313 As System.Windows.Forms.TextBox
    Friend WithEvents TextBox312 As System.Windows.Forms.TextBox
    Friend WithEvents Label311 As System.Windows.Forms.Label
    Friend WithEvents TextBox315 As System.Windows.Forms.TextBox
    Friend WithEvents Label313 As System.Windows.Forms.Label
    Friend WithEvents Label312 As System.Windows.Forms.Label
    Friend WithEvents GroupBox301 As System.Windows.Forms.GroupBox
    Friend WithEvents Label321 As System.Windows.Forms.Label
    Friend WithEvents GroupBox302 As System.Windows.Forms.GroupBox
End Class
