''' <summary>
''' Dialog opened from the main form dv2kerio in one of two modes. ActiveFooter shows a page where
''' each mail domain gets a template and an HTML flag, plus a page mapping old "%(Benutzer ...)"
''' placeholders to "##...##" placeholders. ActiveUserMail shows one user's data and the addresses
''' that match the selected domain. The grids feed tables shared on dv2kerio: SaveUserVars fills
''' dtUserVars, SaveFooter fills dtDomFooter, and BuildFooter combines these with dtTemplates into
''' dtFooter. Both Active methods disable dv2kerio while the form is up, and the buttons hide the
''' form rather than close it, so the grids keep their contents between calls.
''' </summary>
Public Class Match

    ''' <summary>
    ''' Row of dv2kerio.dtUser shown on the user page; set by ActiveUserMail before LoadUserData
    ''' reads it.
    ''' </summary>
    Private UserIndex As Integer

    Private Sub Match_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Places the dialog 30 pixels right of and below the main form's corner.
        Me.Location = New Point(dv2kerio.Location.X + 30, dv2kerio.Location.Y + 30)
        Me.ToolStripStatusLabel1.Text = ""
        Me.ToolTip1.SetToolTip(Me.Button101, "Zuordnung der Textfelder")
        Me.ToolTip1.SetToolTip(Me.Button103, "Zeigt den Inhalt des Vorschaufensters" & vbLf & "im Standardbrowser an.")
        ' DropDownList lets the user pick only listed addresses, with no free text.
        Me.ComboBox321.DropDownStyle = ComboBoxStyle.DropDownList
        Me.Button301.Visible = False
        Me.Button301.Enabled = False
    End Sub
    Private Sub Match_Close(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.FormClosed
        ' Closing the form must re-enable the main form, which both Active methods disable.
        If dv2kerio.Enabled = False Then
            dv2kerio.Enabled = True
        End If
    End Sub

    Private Sub Button101_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button101.Click
        ' The mapping page is added only on demand, and page 1 is locked until Button201 removes
        ' that page again.
        Me.TabControl1.TabPages.Add(Me.TabPage2)
        Me.TabPage1.Enabled = False
        Me.TabControl1.SelectedTab = TabPage2
    End Sub

    Private Sub Button102_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button102.Click
        ' SaveFooter also calls BuildFooter, so dtFooter holds the finished footers before the
        ' main form is enabled again.
        SaveFooter()
        dv2kerio.Enabled = True
        Me.Hide()
    End Sub
    Private Sub Button103_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button103.Click
        ' An empty preview gives only a message; nothing is written or opened.
        If WebBrowser101.DocumentText <> "" Then
            ' File number 8 is the legacy VB file handle. The file is overwritten on each click.
            FileOpen(8, Application.StartupPath & "\tmp\template.html", OpenMode.Output)
            PrintLine(8, "<HTML>")
            PrintLine(8, WebBrowser101.DocumentText)
            PrintLine(8, "</HTML>")
            FileClose(8)
            Try
                ' Opens the file with the system's default handler for .html; any failure ends in
                ' the message box.
                Process.Start(Application.StartupPath & "\tmp\template.html")
            Catch ex As Exception
                MsgBox("Beim Aufruf des Dokuments ist ein Fehler aufgetreten!", MsgBoxStyle.Exclamation)
            End Try
        Else
            MsgBox("Das Vorschaufenster ist noch leer", MsgBoxStyle.Information, "Info")
        End If
    End Sub

    Private Sub Button201_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button201.Click

        ' Rebuilds dtUserVars from the edited mapping grid before that grid's page is removed.
        SaveUserVars()

        Me.TabPage1.Enabled = True
        Me.TabControl1.SelectedTab = TabPage1
        Me.TabControl1.TabPages.Remove(TabPage2)
        Me.Button102.Select()

    End Sub

    Private Sub Button301_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button301.Click

    End Sub

    Private Sub Button302_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button302.Click
        ' Closes the user page without saving anything back.
        dv2kerio.Enabled = True
        Me.Hide()
    End Sub

    Private Sub DataGridView101_CellContentClick(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles DataGridView101.CellContentClick
        ' Column 3 is the "Vorschau" button column created in LoadFooter.
        If e.ColumnIndex = 3 Then

            For Each TmpRow In dv2kerio.dtTemplates.Rows
                ' Finds the template by the name chosen in column 1. "keine" matches no template,
                ' so the preview stays as it was.
                If DataGridView101.Rows(e.RowIndex).Cells(1).Value = TmpRow(0) Then
                    ' The HTML checkbox picks column 2 of the template row (HTML text) over column
                    ' 1 (plain text).
                    If DataGridView101.Rows(e.RowIndex).Cells(2).Value = True Then
                        WebBrowser101.DocumentText = TmpRow(2)
                    Else
                        WebBrowser101.DocumentText = TmpRow(1)
                    End If
                    Exit For
                End If
            Next

        End If

    End Sub

    Public Sub ActiveFooter()

        ' Clears the dataset first so the debug branch of SaveFooter can add dtDomFooter and
        ' dtUserVars to it again; DataTableCollection.Add throws for a table it already holds.
        dv2kerio.dsFooterCfg.Reset()

        ' Only the first call builds both grids, and a new form after closing builds them again.
        ' Later calls keep the grids of the hidden form and only rebuild dtUserVars from
        ' DataGridView201.
        If dv2kerio.dtFooter.Rows.Count = 0 Or DataGridView201.RowCount = 0 Then
            LoadFooter()
            LoadUserVars()
        Else
            SaveUserVars()
        End If

        ' Removing all three pages and adding back just page 1 leaves only the footer page
        ' visible, whatever the previous mode showed.
        TabControl1.TabPages.Remove(TabPage1)
        TabControl1.TabPages.Remove(TabPage2)
        TabControl1.TabPages.Remove(TabPage3)
        TabControl1.TabPages.Add(TabPage1)
        TabControl1.SelectedTab = TabPage1

        ' Disabling the main form makes this dialog behave modally; Button102, Button302 and
        ' FormClosed enable it again.
        dv2kerio.Enabled = False
        Me.Show()
        Me.Button102.Select()

    End Sub

    Public Sub ActiveUserMail(ByVal Index As Integer)

        Me.UserIndex = Index
        ' UserIndex must be set before LoadUserData, which reads it.
        LoadUserData()

        TabControl1.TabPages.Remove(TabPage1)
        TabControl1.TabPages.Remove(TabPage2)
        TabControl1.TabPages.Remove(TabPage3)
        TabControl1.TabPages.Add(TabPage3)
        TabControl1.SelectedTab = TabPage3

        dv2kerio.Enabled = False
        Me.Show()
        Me.Button302.Select()

    End Sub

    Private Sub BuildFooter()

        Dim TmpDomain As String
        Dim TmpFooter As String
        Dim TmpHTML As Boolean
        Dim TmpVar As String
        Dim TmpVal As String

        ' Reset drops the old rows and columns, so dtFooter is rebuilt from scratch on each save.
        dv2kerio.dtFooter.Reset()
        dv2kerio.dtFooter.Columns.Add("Domain", Type.GetType("System.String"))
        dv2kerio.dtFooter.Columns.Add("Footer", Type.GetType("System.String"))
        dv2kerio.dtFooter.Columns.Add("HTML", Type.GetType("System.String"))

        For Each TmpRow In dv2kerio.dtDomFooter.Rows

            TmpDomain = TmpRow(0)
            TmpFooter = TmpRow(1)
            ' The HTML column holds text from SaveFooter; assigning it to a Boolean converts
            ' "True"/"False".
            TmpHTML = TmpRow(2)

            ' "keine" marks a domain without a template. Its row still goes into dtFooter with
            ' "keine" as the footer text.
            If TmpFooter <> "keine" Then

                If TmpHTML = True Then
                    ' SaveFooter stores the zero-based row index of the template in dtTemplates as
                    ' text, so CInt turns it back into a row number.
                    TmpFooter = dv2kerio.dtTemplates.Rows(CInt(TmpRow(1)))(2)
                Else
                    TmpFooter = dv2kerio.dtTemplates.Rows(CInt(TmpRow(1)))(1)
                End If

                'Kerio Variablen füllen
                TmpVar = "%(Benutzer "
                ' Joins a placeholder broken across a line break: "%(Benutzer " followed by CRLF
                ' and spaces loses the whitespace. For example, "%(Benutzer " & vbCrLf & "  Name)"
                ' becomes "%(Benutzer Name)".
                Do Until InStr(TmpFooter, TmpVar & vbCrLf) = 0
                    ' The offset 11 is the length of "%(Benutzer ", so TmpVal starts at the CR and
                    ' holds up to 20 characters.
                    TmpVal = Mid(TmpFooter, InStr(TmpFooter, TmpVar & vbCrLf) + 11, 20)

                    For Idx = 1 To 20
                        ' Cuts TmpVal down to the leading run of spaces, CR and LF; in the example
                        ' that is vbCrLf & "  ". If all 20 characters are whitespace, TmpVal stays
                        ' 20 characters long.
                        If (Mid(TmpVal, Idx, 1) <> " ") And (Mid(TmpVal, Idx, 1) <> vbCr) And (Mid(TmpVal, Idx, 1) <> vbLf) Then
                            TmpVal = Mid(TmpVal, 1, Idx - 1)
                            Exit For
                        End If
                    Next

                    ' Replacing the variable plus its whitespace with the bare variable removes
                    ' that break, so the Do loop moves on to the next occurrence.
                    TmpFooter = Replace(TmpFooter, TmpVar & TmpVal, TmpVar)
                Loop

                'Kerio variablen setzen/ersetzen
                For Each TmpVarRow In dv2kerio.dtUserVars.Rows
                    ' Each old placeholder becomes its mapped "##...##" name. An empty newVar,
                    ' from "keine", deletes the placeholder from the footer.
                    TmpFooter = Replace(TmpFooter, CStr(TmpVarRow(0)), CStr(TmpVarRow(1)))
                Next

            End If

            dv2kerio.dtFooter.Rows.Add(TmpDomain, TmpFooter, TmpHTML)

        Next

        If dv2kerio.Debug = True Then
            dv2kerio.dtFooter.WriteXml(".\log\Footer.xml")
        End If

    End Sub

    Private Sub LoadFooter()

        Dim TmpCol As DataGridViewTextBoxColumn
        Dim TmpCBC As DataGridViewComboBoxColumn
        Dim TmpCkB As DataGridViewCheckBoxColumn
        Dim TmpBtn As DataGridViewButtonColumn

        ' Clearing rows and columns lets the grid be rebuilt from scratch when ActiveFooter calls
        ' this again.
        Me.DataGridView101.Rows.Clear()
        Me.DataGridView101.Columns.Clear()
        Me.WebBrowser101.DocumentText = ""

        '---[Domain Spalte]-------------------------------------------------------------------------------------------------

        TmpCol = New DataGridViewTextBoxColumn()
        TmpCol.Name = "Maildomain"
        TmpCol.ReadOnly = True
        Me.DataGridView101.Columns.Add(TmpCol)

        ' One grid row per domain, taken from column 0 of dtDomain.
        For Each TmpRow In dv2kerio.dtDomain.Rows
            Me.DataGridView101.Rows.Add(TmpRow(0))
        Next

        Me.DataGridView101.Columns(0).Width = 135
        Me.DataGridView101.Columns(0).SortMode = DataGridViewColumnSortMode.NotSortable

        '---[Vorlagen Spalte]-----------------------------------------------------------------------------------------------

        TmpCBC = New DataGridViewComboBoxColumn()
        TmpCBC.Name = "Vorlage"
        TmpCol.ReadOnly = True

        ' "keine" comes first, and the template names follow in dtTemplates row order. SaveFooter
        ' relies on this order to compute indexes.
        TmpCBC.Items.Add("keine")
        For Each TmpRow In dv2kerio.dtTemplates.Rows
            TmpCBC.Items.Add(TmpRow(0))
        Next

        Me.DataGridView101.Columns.Add(TmpCBC)
        Me.DataGridView101.Columns(1).Width = 200

        '---[HTML Spalte]--------------------------------------------------------------------------------------------------

        TmpCkB = New DataGridViewCheckBoxColumn()
        TmpCkB.Name = "HTML"

        Me.DataGridView101.Columns.Add(TmpCkB)
        Me.DataGridView101.Columns(2).Width = 50

        '---[Button Spalte]-------------------------------------------------------------------------------------------------

        TmpBtn = New DataGridViewButtonColumn()
        TmpBtn.Name = ""

        Me.DataGridView101.Columns.Add(TmpBtn)
        Me.DataGridView101.Columns(3).Width = 70

        ' Defaults for each domain: no template, HTML on, and the preview button caption.
        For Idx = 0 To Me.DataGridView101.RowCount - 1
            DataGridView101.Rows(Idx).Cells(1).Value = "keine"
            DataGridView101.Rows(Idx).Cells(2).Value = True
            DataGridView101.Rows(Idx).Cells(3).Value = "Vorschau"
        Next

    End Sub

    Private Sub SaveFooter()

        Dim TmpDomain As String
        Dim TmpTemplate As String
        Dim TmpHTML As Boolean
        Dim TmpIdx As Integer

        ' Rebuilt from the grid on each save, with all values stored as strings.
        dv2kerio.dtDomFooter.Reset()
        dv2kerio.dtDomFooter.Columns.Add("Domain", Type.GetType("System.String"))
        dv2kerio.dtDomFooter.Columns.Add("fIndex", Type.GetType("System.String"))
        dv2kerio.dtDomFooter.Columns.Add("HTML", Type.GetType("System.String"))

        'iteriere durch Viewer

        For TmpRIdx = 0 To Me.DataGridView101.Rows.Count - 1
            TmpDomain = Me.DataGridView101.Rows(TmpRIdx).Cells(0).Value
            TmpTemplate = Me.DataGridView101.Rows(TmpRIdx).Cells(1).Value
            TmpHTML = Me.DataGridView101.Rows(TmpRIdx).Cells(2).Value

            ' Replaces the template name with its position in dtTemplates, such as the third
            ' template giving "2". Trim removes the leading space that Str adds.
            If TmpTemplate <> "keine" Then
                TmpIdx = 0
                For Each TmpRow In dv2kerio.dtTemplates.Rows
                    If TmpTemplate = TmpRow(0) Then
                        TmpTemplate = Trim(Str(TmpIdx))
                        Exit For
                    End If
                    TmpIdx = TmpIdx + 1
                Next
            End If

            dv2kerio.dtDomFooter.Rows.Add(TmpDomain, TmpTemplate, TmpHTML)

        Next

        If dv2kerio.Debug = True Then
            dv2kerio.dsFooterCfg.Tables.Add(dv2kerio.dtDomFooter)
            dv2kerio.dsFooterCfg.Tables.Add(dv2kerio.dtUserVars)
            dv2kerio.dsFooterCfg.WriteXml(".\log\FooterCfg.xml")
        End If

        ' Must run after dtDomFooter is rebuilt, since BuildFooter reads it.
        BuildFooter()

    End Sub

    Private Sub LoadUserVars()

        Dim TmpCol As DataGridViewTextBoxColumn
        Dim TmpCBC As DataGridViewComboBoxColumn

        '[main]############################################################################################################

        Me.DataGridView201.Rows.Clear()
        Me.DataGridView201.Columns.Clear()

        '---[Alt Spalte]----------------------------------------------------------------------------------------------------

        TmpCol = New DataGridViewTextBoxColumn()
        TmpCol.Name = "Alt"
        TmpCol.ReadOnly = True

        Me.DataGridView201.Columns.Add(TmpCol)

        ' Exactly eleven rows. SaveUserVars reads rows 0 to 10 by index.
        Me.DataGridView201.Rows.Add("%(Benutzer Name)")
        Me.DataGridView201.Rows.Add("%(Benutzer Titel)")
        Me.DataGridView201.Rows.Add("%(Benutzer eMail)")
        Me.DataGridView201.Rows.Add("%(Benutzer Tel.)")
        Me.DataGridView201.Rows.Add("%(Benutzer SMS)")
        Me.DataGridView201.Rows.Add("%(Benutzer Kürzel)")
        Me.DataGridView201.Rows.Add("%(Benutzer Fax)")
        Me.DataGridView201.Rows.Add("%(Benutzer Zusatz 1)")
        Me.DataGridView201.Rows.Add("%(Benutzer Zusatz 2)")
        Me.DataGridView201.Rows.Add("%(Benutzer Zusatz 3)")
        Me.DataGridView201.Rows.Add("%(Benutzer Zusatz 4)")

        Me.DataGridView201.Columns(0).Width = 225
        Me.DataGridView201.Columns(0).SortMode = DataGridViewColumnSortMode.NotSortable

        '---[Neu Spalte]----------------------------------------------------------------------------------------------------

        TmpCBC = New DataGridViewComboBoxColumn()
        TmpCBC.Name = "Neu"
        TmpCol.ReadOnly = True

        TmpCBC.Items.Add("keine")
        TmpCBC.Items.Add("##fullname##")
        TmpCBC.Items.Add("##jobtitle##")
        TmpCBC.Items.Add("##email##")
        TmpCBC.Items.Add("##phone##")
        TmpCBC.Items.Add("##mobile##")
        TmpCBC.Items.Add("##description##")
        TmpCBC.Items.Add("##office##")
        TmpCBC.Items.Add("##department##")
        TmpCBC.Items.Add("##company##")
        TmpCBC.Items.Add("##addressstreet##")
        TmpCBC.Items.Add("##addresszipcode##")
        TmpCBC.Items.Add("##addressstate##")
        TmpCBC.Items.Add("##addresscountry##")
        TmpCBC.Items.Add("##url##")

        Me.DataGridView201.Columns.Add(TmpCBC)
        Me.DataGridView201.Columns(1).Width = 225

        ' Only the first five placeholders are mapped by default; rows 5 to 10 start as "keine".
        Me.DataGridView201.Rows(0).Cells(1).Value = "##fullname##"
        Me.DataGridView201.Rows(1).Cells(1).Value = "##jobtitle##"
        Me.DataGridView201.Rows(2).Cells(1).Value = "##email##"
        Me.DataGridView201.Rows(3).Cells(1).Value = "##phone##"
        Me.DataGridView201.Rows(4).Cells(1).Value = "##mobile##"

        For Idx = 5 To 10
            DataGridView201.Rows(Idx).Cells(1).Value = "keine"
        Next

        ' Fills dtUserVars right away so BuildFooter has mappings even if the mapping page is
        ' never opened.
        SaveUserVars()

        ' The mapping can be edited only when dv2kerio.NextGen is set; otherwise the defaults stay
        ' fixed.
        If dv2kerio.NextGen = True Then
            TmpCBC.ReadOnly = False
        Else
            TmpCBC.ReadOnly = True
        End If

    End Sub

    Private Sub SaveUserVars()

        Dim TmpOld As String
        Dim TmpNew As String

        dv2kerio.dtUserVars.Reset()
        dv2kerio.dtUserVars.Columns.Add("oldVar", Type.GetType("System.String"))
        dv2kerio.dtUserVars.Columns.Add("newVar", Type.GetType("System.String"))

        ' Assumes the eleven rows built by LoadUserVars; fewer rows would fail on the index.
        For Idx = 0 To 10

            TmpOld = DataGridView201.Rows(Idx).Cells(0).Value

            ' "keine" is stored as an empty string so BuildFooter's Replace removes the old
            ' placeholder.
            If DataGridView201.Rows(Idx).Cells(1).Value <> "keine" Then
                TmpNew = DataGridView201.Rows(Idx).Cells(1).Value
            Else
                TmpNew = ""
            End If

            dv2kerio.dtUserVars.Rows.Add(TmpOld, TmpNew)

        Next


    End Sub

    Private Sub LoadUserData()

        ' Text boxes show fixed columns of the user row: 1, 0, 6, 8 and 9.
        Me.TextBox311.Text = dv2kerio.dtUser.Rows(UserIndex)(1).ToString
        Me.TextBox312.Text = dv2kerio.dtUser.Rows(UserIndex)(0).ToString
        Me.TextBox313.Text = dv2kerio.dtUser.Rows(UserIndex)(6).ToString
        Me.TextBox314.Text = dv2kerio.dtUser.Rows(UserIndex)(8).ToString
        Me.TextBox315.Text = dv2kerio.dtUser.Rows(UserIndex)(9).ToString

        Me.ComboBox321.Items.Clear()
        ' A DBNull address field leaves the combo box empty.
        If dv2kerio.dtUser.Rows(UserIndex)(3).GetType.ToString <> "System.DBNull" Then

            Dim TmpMail As String = dv2kerio.dtUser.Rows(UserIndex)(3)
            Dim TmpSingle As String

            If InStr(TmpMail, ";") <> 0 Then

                Do Until InStr(TmpMail, ";") = 0

                    TmpSingle = Mid(TmpMail, 1, InStr(TmpMail, ";") - 1)

                    If InStr(LCase(TmpSingle), LCase(dv2kerio.ComboBox221.SelectedItem)) <> 0 Then
                        Me.ComboBox321.Items.Add(TmpSingle)
                    End If

                    TmpMail = Mid(TmpMail, InStr(TmpMail, ";") + 1)

                Loop

                ' The loop stops before the text after the last semicolon, so that last part is
                ' checked here.
                If InStr(LCase(TmpMail), LCase(dv2kerio.ComboBox221.SelectedItem)) <> 0 Then
                    Me.ComboBox321.Items.Add(TmpMail)
                End If

            Else
                ' A single address is added without the domain check.
                Me.ComboBox321.Items.Add(dv2kerio.dtUser.Rows(UserIndex)(3).ToString)
            End If

        End If

        If Me.ComboBox321.Items.Count > 0 Then Me.ComboBox321.SelectedIndex = 0
        ' The box is enabled only when there is a real choice, meaning more than one address; the
        ' label shows the count.
        If Me.ComboBox321.Items.Count > 1 Then
            Me.ComboBox321.Enabled = True
        Else
            Me.ComboBox321.Enabled = False
        End If
        Me.Label322.Text = "(" & ComboBox321.Items.Count & ")"

    End Sub

End Class
