' Handles the events behind the form's cabinet, dialog, mail option, monitored folder and field
' definition controls, reading cabinet data from the DocuWare platform client through serviceCon.
' Several values are kept in parallel combo or list boxes, with display text in one and ID or
' database data in another. Their SelectedIndexChanged handlers copy the index across so that
' position i always describes the same item. Choosing a cabinet refills every list that depends on
' it, and choosing a dialog enables the option groups. Adding a field runs its checks in a fixed
' order, stores the field with SetFieldsToMem, adds its label to _lvFields and then clears the
' inputs through ResetFields.
Imports CleanCodeControls.cContextMenu
Imports DocuWare.Platform.ServerClient

Partial Public Class fMain
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Loads everything that depends on the chosen cabinet. The GUID box is set to the same index
    ''' first, because its Text is the ID passed to GetFileCabinet on the next line.
    ''' </summary>
    Private Sub _DWFC_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles _DWFC.SelectedIndexChanged

        _DWFCGUID.SelectedIndex = _DWFC.SelectedIndex

        Dim CurFC As FileCabinet = serviceCon.GetFileCabinet(_DWFCGUID.Text)

        ' These four lists are parallel: entry i in each describes one cabinet field. They are
        ' cleared and filled together so their indexes stay aligned.
        _fDWField.Items.Clear()
        _fDWFieldDB.Items.Clear()
        _fDWFieldType.Items.Clear()
        _fDWFieldLength.Items.Clear()


        For Each f As FileCabinetField In CurFC.Fields
            ' The DWFULLTEXT field is skipped, so it never shows up as a field that can be
            ' assigned.
            If f.DBFieldName <> "DWFULLTEXT" Then
                Me._fDWField.Items.Add(f.DisplayName)
                Me._fDWFieldDB.Items.Add(f.DBFieldName)
                Me._fDWFieldType.Items.Add(f.DWFieldType)
                Me._fDWFieldLength.Items.Add(f.Length)
            End If
        Next

        ' Text is blanked as well as Items, so no dialog of the previously chosen cabinet stays
        ' shown.
        _DWDialog.Items.Clear()
        _DWDialogGUID.Items.Clear()
        _DWDialog.Text = ""
        _DWDialogGUID.Text = ""

        For Each d As DialogInfo In CurFC.GetDialogInfosFromStoresRelation().Dialog
            Dim dialogName As String = ""
            If d.IsDefault Then
                ' isoLang 1 gives the English suffix and any other value gives the German one. The
                ' suffix only goes into the display list, while _DWDialogGUID gets the bare Id.
                dialogName = IIf(Me.isoLang = 1, " (default)", " (Standard)")
            End If
            _DWDialog.Items.Add(d.DisplayName & dialogName)
            _DWDialogGUID.Items.Add(d.Id)
        Next

        ' Fills the info-dialog lists on fWC. The blank first entry is added to both lists, so
        ' they stay aligned and index 0 means no dialog.
        fWC._FC.Items.Clear()
        fWC._FCID.Items.Clear()

        fWC._FC.Items.Add("")
        fWC._FCID.Items.Add("")

        For Each d As DialogInfo In CurFC.GetDialogInfosFromDialogsRelation().Dialog
            ' Only info dialogs are listed. A cabinet with one store dialog and two info dialogs
            ' gives three entries: the blank one plus two named "CabinetName - DialogName".
            If d.Type = DialogTypes.InfoDialog Then
                fWC._FC.Items.Add(CurFC.Name & " - " & d.DisplayName)
                fWC._FCID.Items.Add(d.Id)
            End If
        Next

        _DWSTMPID.Items.Clear()
        _DWSTMPNAME.Items.Clear()
        ' The stamp Name goes into _DWSTMPID and the DisplayName into _DWSTMPNAME at the same
        ' index.
        For Each s As Stamp In CurFC.GetStampsFromStampsRelation().Stamp
            Me._DWSTMPID.Items.Add(s.Name)
            Me._DWSTMPNAME.Items.Add(s.DisplayName)
        Next
        ' Clears the selection so no stamp of the new cabinet is preselected.
        _DWSTMPNAME.SelectedIndex = -1

        ' The stamp checkbox can be used only when the cabinet has at least one stamp.
        If _DWSTMPNAME.Items.Count > 0 Then
            _CBXSTMP.Enabled = True
        Else
            _CBXSTMP.Enabled = False
        End If

    End Sub

    ''' <summary>
    ''' Mirror of _DWFC_SelectedIndexChanged, so picking in either box selects the same cabinet in
    ''' both.
    ''' </summary>
    Private Sub _DWFCGUID_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles _DWFCGUID.SelectedIndexChanged
        _DWFC.SelectedIndex = _DWFCGUID.SelectedIndex
    End Sub

    ''' <summary>
    ''' Keeps the GUID list on the same dialog. Nothing here disables the groups again, so they stay
    ''' enabled when a different dialog is chosen.
    ''' </summary>
    Private Sub _DWDialog_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles _DWDialog.SelectedIndexChanged
        _DWDialogGUID.SelectedIndex = _DWDialog.SelectedIndex

        G3.Enabled = True
        G4.Enabled = True
        G5.Enabled = True
        G6.Enabled = True
        G7.Enabled = True
        G8.Enabled = True
        G9.Enabled = True
        G10.Enabled = True
    End Sub

    Private Sub _DWDialogGUID_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles _DWDialogGUID.SelectedIndexChanged
        _DWDialog.SelectedIndex = _DWDialogGUID.SelectedIndex

    End Sub

    ''' <summary>
    ''' Moves the selected item one step by removing it and inserting it at the neighbouring index.
    ''' With items A, B, C and B selected, moving up gives B, A, C. The method does nothing when
    ''' nothing is selected, when moving up from index 0, or when moving down from the last item.
    ''' </summary>
    Public Sub MoveSelectedItem(ByVal Box As ListBox, Optional ByVal up As Boolean = False)
        Dim idx As Integer = Box.SelectedIndex
        Dim val As Object = Box.SelectedItem
        If up Then
            If idx <> -1 AndAlso idx > 0 Then
                Box.Items.RemoveAt(idx)
                Box.Items.Insert(idx - 1, val)
                ' The selection is restored by value, because RemoveAt drops the selection.
                Box.SelectedItem = val
            End If
        Else
            If idx <> -1 AndAlso idx + 1 < Box.Items.Count Then
                Box.Items.RemoveAt(idx)
                Box.Items.Insert(idx + 1, val)
                Box.SelectedItem = val
            End If
        End If
    End Sub

    Private Sub _btnUp_Click(ByVal sender As Object, ByVal e As EventArgs) Handles _btnUp.Click
        Me.MoveSelectedItem(Me._lvFields, True)
    End Sub

    Private Sub _btnDown_Click(ByVal sender As Object, ByVal e As EventArgs) Handles _btnDown.Click
        Me.MoveSelectedItem(Me._lvFields)
    End Sub

    ''' <summary>
    ''' Delete and strip/mark exclude each other. Checking delete disables strip and mark, and
    ''' _StripMail_CheckedChanged disables delete while strip is checked.
    ''' </summary>
    Private Sub _DeleteMail_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles _DeleteMail.CheckedChanged
        _StripMail.Enabled = Not _DeleteMail.Checked
        _MarkMail.Enabled = Not _DeleteMail.Checked

        Me.CleanForm(sender)
    End Sub

    Private Sub _UseAdressbook_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles _UseAdressbook.CheckedChanged
        _AddressbookPath.Enabled = _UseAdressbook.Checked
        _AddressbookPathLabel.Enabled = _UseAdressbook.Checked
        Me.CleanForm(sender)
    End Sub

    Private Sub _StripMail_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles _StripMail.CheckedChanged
        _DeleteMail.Enabled = Not _StripMail.Checked
        Me.CleanForm(sender)
    End Sub

    Private Sub _StoreAttachment_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles _StoreAttachment.CheckedChanged
        _UseFilter.Enabled = _StoreAttachment.Checked
        _seperateElements.Enabled = _StoreAttachment.Checked
        Me.CleanForm(sender)
    End Sub

    Private Sub _UseFilter_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles _UseFilter.CheckedChanged
        ' The And with Enabled keeps the filter text box disabled when _UseFilter is checked but
        ' was itself disabled by _StoreAttachment.
        _AttachmentFilter.Enabled = _UseFilter.Checked And _UseFilter.Enabled
        Me.CleanForm(sender)
    End Sub

    ''' <summary>
    ''' An empty path is ignored without a message. Otherwise the path must start with \\ or %, or
    ''' an error is set on the text box and nothing is added.
    ''' </summary>
    Private Sub _btnAddFolder_Click(ByVal sender As Object, ByVal e As EventArgs) Handles _btnAddFolder.Click
        ResetErrorProvider()

        If _txtFolderPath.Text <> "" Then
            If Not _txtFolderPath.Text.StartsWith("\\") And Not _txtFolderPath.Text.StartsWith("%") Then
                If isoLang = 1 Then
                    ErrorProvider1.SetError(_txtFolderPath, "The path has to start with \\")
                Else
                    ErrorProvider1.SetError(_txtFolderPath, "Der Ordner Pfad muß mit \\ beginnen")
                End If
            Else
                ' Trailing backslashes are cut off, so "\\srv\share\" is stored as "\\srv\share".
                _lvMonitoredFolders.Items.Add(_txtFolderPath.Text.TrimEnd("\"c))
                _txtFolderPath.Text = ""
            End If
        End If
    End Sub

    Private Sub _btnDeleteAllMonitored_Click(ByVal sender As Object, ByVal e As EventArgs) Handles _btnDeleteAllMonitored.Click
        _lvMonitoredFolders.Items.Clear()
    End Sub

    Private Sub _btnDeleteMonitored_Click(ByVal sender As Object, ByVal e As EventArgs) Handles _btnDeleteMonitored.Click
        If _lvMonitoredFolders.SelectedItems.Count > 0 Then
            ' Only the item at SelectedIndex is removed, even if more than one item is selected.
            _lvMonitoredFolders.Items.RemoveAt(_lvMonitoredFolders.SelectedIndex)
        End If
    End Sub

    ''' <summary>
    ''' Read-only excludes not-empty, select-list-only and SQL. In turn, read-only can be enabled
    ''' only while neither not-empty nor select-list-only is checked.
    ''' </summary>
    Private Sub _fReadOnly_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles _fReadOnly.CheckedChanged
        _fNotEmpty.Enabled = Not _fReadOnly.Checked
        _fOnlySelectlist.Enabled = Not _fReadOnly.Checked
        _fUseSQL.Enabled = Not _fReadOnly.Checked
        CleanForm(sender)
    End Sub

    Private Sub _fNotEmpty_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles _fNotEmpty.CheckedChanged
        ' Both flags are checked, so unchecking not-empty while select-list-only stays checked
        ' keeps read-only disabled.
        _fReadOnly.Enabled = Not _fNotEmpty.Checked And Not _fOnlySelectlist.Checked
        CleanForm(sender)
    End Sub

    Private Sub _fOnlySelectlist_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles _fOnlySelectlist.CheckedChanged
        _fReadOnly.Enabled = Not _fOnlySelectlist.Checked And Not _fNotEmpty.Checked
        CleanForm(sender)
    End Sub

    ''' <summary>
    ''' Choosing a received mail property also moves the sent text and the received value to that
    ''' index. Setting the sent text then triggers its own handler, which syncs the sent value.
    ''' </summary>
    Private Sub _fMailPropTextRec_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles _fMailPropTextRec.SelectedIndexChanged
        _fMailPropTextSent.SelectedIndex = _fMailPropTextRec.SelectedIndex
        _fMailPropValRec.SelectedIndex = _fMailPropTextRec.SelectedIndex
    End Sub

    Private Sub _fMailPropValRec_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles _fMailPropValRec.SelectedIndexChanged
        _fMailPropTextRec.SelectedIndex = _fMailPropValRec.SelectedIndex
    End Sub
    Private Sub _fMailPropTextSent_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles _fMailPropTextSent.SelectedIndexChanged
        _fMailPropValSent.SelectedIndex = _fMailPropTextSent.SelectedIndex
    End Sub

    Private Sub _fMailPropValSent_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles _fMailPropValSent.SelectedIndexChanged
        _fMailPropTextSent.SelectedIndex = _fMailPropValSent.SelectedIndex
    End Sub

    ''' <summary>
    ''' The checks run in order, and the first failure sets an error, focuses the control and exits.
    ''' Only one error is shown per click, and nothing is stored until every check passes.
    ''' </summary>
    Private Sub _btnFieldAdd_Click(ByVal sender As Object, ByVal e As EventArgs) Handles _btnFieldAdd.Click

        ResetErrorProvider()

        If _fLabel.Text = "" Then
            If isoLang = 1 Then
                ErrorProvider1.SetError(Me._fLabel, "Please enter a name for the field")
            Else
                ErrorProvider1.SetError(Me._fLabel, "Bitte geben Sie einen Namen für das Feld ein")
            End If
            Me._fLabel.Focus()
            Exit Sub
        End If

        If _fDWField.Text = "" Then
            If isoLang = 1 Then
                ErrorProvider1.SetError(Me._fDWField, "Please assign a DocuWare field")
            Else
                ErrorProvider1.SetError(Me._fDWField, "Bitte wählen Sie ein DocuWare Feld aus")
            End If
            Me._fDWField.Focus()
            Exit Sub
        End If


        ' SQL type, connection string and query are needed only when _fUseSQL is checked. The type
        ' error is shown on the checkbox, but focus goes to _sqlType.
        If _fUseSQL.Checked Then
            If _sqlType.Text = "" Then
                If isoLang = 1 Then
                    ErrorProvider1.SetError(Me._fUseSQL, "Please choose a SQL type")
                Else
                    ErrorProvider1.SetError(Me._fUseSQL, "Bitte wählen Sie einen SQL Typ aus")
                End If
                Me._sqlType.Focus()
                Exit Sub
            End If
            If _sqlConnection.Text = "" Then
                If isoLang = 1 Then
                    ErrorProvider1.SetError(Me._sqlConnection, "Please enter a SQL connection string")
                Else
                    ErrorProvider1.SetError(Me._sqlConnection, "Bitte geben Sie die SQL Verbindungszeichenfolge ein")
                End If
                Me._sqlConnection.Focus()
                Exit Sub
            End If
            If _sqlQuery.Text = "" Then
                If isoLang = 1 Then
                    ErrorProvider1.SetError(Me._sqlQuery, "Please enter a SQL query")
                Else
                    ErrorProvider1.SetError(Me._sqlQuery, "Bitte geben Sie das SQL Query ein")
                End If
                Me._sqlQuery.Focus()
                Exit Sub
            End If
        End If

        ' ControlChars.Quote adds the double quote to the forbidden set.
        Dim ch As String = "!@#$%^&*()+=-[]\';,./{}|:<>?" & ControlChars.Quote

        ' Each forbidden character is tested in turn. "Net-Amount" fails on '-', while letters,
        ' digits, spaces and underscores pass.
        For i As Integer = 0 To ch.Length - 1
            If Me._fLabel.Text.Contains(ch.Chars(i)) Then
                If isoLang = 1 Then
                    ErrorProvider1.SetError(Me._fLabel, "Special characters are not allowed in the filed label")
                Else
                    ErrorProvider1.SetError(Me._fLabel, "In dem Anzeigenamen sind keine Sonderzeichen erlaubt")
                End If
                Me._fLabel.Focus()
                Exit Sub
            End If
        Next

        Me._fLabel.Text = Replace(Me._fLabel.Text, ";", "")

        ' Names are compared case-insensitively through ToUpper, so "Subject" is rejected when
        ' "SUBJECT" already exists in myFields.
        For Each f As DocuWareField In Me.myFields
            If f._FieldLabel.ToUpper = Me._fLabel.Text.ToUpper Then
                If isoLang = 1 Then
                    ErrorProvider1.SetError(Me._fLabel, "A field with this name already exists. Please choose a different name")
                Else
                    ErrorProvider1.SetError(Me._fLabel, "Ein Feld mit diesem Name ist bereits vorhanden. Bitte verwenden Sie einen anderen Namen")
                End If
                Me._fLabel.Focus()
                Exit Sub
            End If
        Next

        ' This runs while the inputs still hold the entered values, because ResetFields below
        ' blanks the field group.
        SetFieldsToMem()

        ' When currIndex is above -1 the label is inserted at that position, otherwise it is
        ' appended. Resetting currIndex to -1 afterwards makes the next add append.
        If currIndex > -1 Then
            _lvFields.Items.Insert(currIndex, _fLabel.Text)
        Else
            _lvFields.Items.Add(_fLabel.Text)
        End If

        ResetFields()
        ReloadDWFields("")

        currIndex = -1

    End Sub

    ''' <summary>
    ''' Runs the query as a test and returns True only when the chosen provider returns a list that
    ''' is not Nothing, which includes an empty list. An exception, or a type index outside 0 to 3,
    ''' gives False.
    ''' </summary>
    Private Function checkSQL() As Boolean
        Try
            Dim list As ArrayList = Nothing


            Dim SQL As String = _sqlQuery.Text

            ' Each {FieldName} placeholder that matches a field in myFields is asked for once, and
            ' Replace fills in every occurrence. Empty input leaves the placeholder in the query
            ' unchanged.
            If SQL.Contains("{") And SQL.Contains("}") Then
                For i As Integer = 0 To myFields.Count - 1
                    If SQL.Contains("{" & myFields.Item(i)._FieldName & "}") Then
                        Dim input As String = InputBox("Geben Sie einen Wert für {" & myFields.Item(i)._FieldName & "} ein")
                        If input <> "" Then
                            SQL = Replace(SQL, "{" & myFields.Item(i)._FieldName & "}", input)
                        End If
                    End If
                Next
            End If

            ' %USERNAME% becomes the current Windows user name as given by My.User.Name.
            SQL = Replace(SQL, "%USERNAME%", My.User.Name)

            ' The index order of _sqlType picks the provider: 0 SQL Server, 1 MySQL, 2 ODBC, 3 OLE
            ' DB.
            If _sqlType.SelectedIndex = 0 Then
                list = cSQL.executeSQLsql(_sqlConnection.Text, SQL, False)
            ElseIf _sqlType.SelectedIndex = 1 Then
                list = cSQL.executeSQLmysql(_sqlConnection.Text, SQL, False)
            ElseIf _sqlType.SelectedIndex = 2 Then
                list = cSQL.executeSQLODbc(_sqlConnection.Text, SQL, False)
            ElseIf _sqlType.SelectedIndex = 3 Then
                list = cSQL.executeSQLOleDb(_sqlConnection.Text, SQL, False)
            End If

            If Not list Is Nothing Then
                Return True
            Else
                Return False
            End If

        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Always clears the controls in G9. With allGroups it also empties myFields, the lists, and
    ''' the controls of the other groups.
    ''' </summary>
    Private Sub ResetFields(Optional ByVal allGroups As Boolean = False)
        ' obj is typed Object, so .checked, .selectedindex and .text are bound late at run time.
        ' The TypeOf checks make sure each member is only used on a control that has it.
        For Each obj In G9.Controls
            If TypeOf (obj) Is CheckBox Then obj.checked = False
            If TypeOf (obj) Is ComboBox Then obj.selectedindex = -1
            If TypeOf (obj) Is TextBox Then obj.text = ""
        Next

        If allGroups = True Then
            myFields.Clear()

            _lvFields.Items.Clear()
            _lvMonitoredFolders.Items.Clear()
            _DWFC.Items.Clear()
            _DWFCGUID.Items.Clear()
            _DWDialog.Items.Clear()
            _DWDialogGUID.Items.Clear()

            For Each obj In G2.Controls
                If TypeOf (obj) Is CheckBox Then obj.checked = False
                If TypeOf (obj) Is ComboBox Then obj.selectedindex = -1
                If TypeOf (obj) Is TextBox Then obj.text = ""
            Next

            For Each obj In G3.Controls
                If TypeOf (obj) Is CheckBox Then obj.checked = False
                If TypeOf (obj) Is ComboBox Then obj.selectedindex = -1
                If TypeOf (obj) Is TextBox Then obj.text = ""
            Next

            For Each obj In G4.Controls
                If TypeOf (obj) Is CheckBox Then obj.checked = False
                If TypeOf (obj) Is ComboBox Then obj.selectedindex = -1
                If TypeOf (obj) Is TextBox Then obj.text = ""
            Next

            For Each obj In G5.Controls
                If TypeOf (obj) Is CheckBox Then obj.checked = False
                If TypeOf (obj) Is ComboBox Then obj.selectedindex = -1
                If TypeOf (obj) Is TextBox Then obj.text = ""
            Next

            For Each obj In G6.Controls
                If TypeOf (obj) Is CheckBox Then obj.checked = False
                If TypeOf (obj) Is ComboBox Then obj.selectedindex = -1
                If TypeOf (obj) Is TextBox Then obj.text = ""
            Next

            For Each obj In G7.Controls
                If TypeOf (obj) Is CheckBox Then obj.checked = False
                If TypeOf (obj) Is ComboBox Then obj.selectedindex = -1
                If TypeOf (obj) Is TextBox Then obj.text = ""
            Next

            For Each obj In G8.Controls
                If TypeOf (obj) Is CheckBox Then obj.checked = False
                If TypeOf (obj) Is ComboBox Then obj.selectedindex = -1
                If TypeOf (obj) Is TextBox Then obj.text = ""
            Next

            For Each obj In G10.Controls
                If TypeOf (obj) Is CheckBox Then obj.checked = False
                If TypeOf (obj) Is ComboBox Then obj.selectedindex = -1
                If TypeOf (obj) Is TextBox Then obj.text = ""
            Next

            ' Combo boxes in G99 lose their items, not only their selection, unlike the other
            ' groups.
            For Each obj In G99.Controls
                If TypeOf (obj) Is ComboBox Then obj.items.clear()
            Next

        End If


        ' Setting index 0 requires both lists to hold at least one item. Through the handlers
        ' above, this also syncs the matching value lists.
        _fMailPropTextRec.SelectedIndex = 0
        _fMailPropTextSent.SelectedIndex = 0

    End Sub
End Class
