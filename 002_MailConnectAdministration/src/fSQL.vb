' Lets the user set up and check a database query for fMain. A connection string is typed in or
' built from the server, database, user and password boxes, then tested; for type indexes 0 and 1
' a successful test also fills a context menu with tables and their columns. Menu entries and
' _dwFields items are inserted at the caret of _txtQuery, with fields written as {name}
' placeholders. Testing the query asks for a value for each placeholder, runs the query through
' the cSQL method chosen by _txtType.SelectedIndex, and enables saving only when a result comes
' back.
Imports System.Windows.Forms
Imports MySql.Data.MySqlClient
Imports CleanCodeControls
Imports System.Text.Encoding
Imports System.Math

Public Class fSQL
    ''' <summary>
    ''' Copies the connection string, query text and type index into fMain, so the item order of
    ''' _txtType must match fMain._sqlType. The query is stored with its placeholders, not with the
    ''' values typed during the test.
    ''' </summary>
    Private Sub _btnSave_Click(sender As Object, e As EventArgs) Handles _btnSave.Click
        fMain._sqlConnection.Text = _txtConnectionString.Text
        fMain._sqlQuery.Text = _txtQuery.Text
        fMain._sqlType.SelectedIndex = _txtType.SelectedIndex
        Me.Close()
    End Sub

    ''' <summary>
    ''' Lists table names through information_schema, but only for type index 0 (catalog filter) and
    ''' index 1 (schema filter). Any other index returns the empty list it starts with, not Nothing,
    ''' so LoadSQLFields then just clears the menu.
    ''' </summary>
    Private Function LoadSQLTables() As ArrayList
        Dim tables As New ArrayList
        If _txtType.SelectedIndex = 0 Then
            ' The database name is spliced into the SQL text, so single quotes are doubled to keep
            ' the string literal closed.
            tables = cSQL.executeSQLsql(_txtConnectionString.Text, "select distinct table_name from information_schema.tables where table_catalog = '" & Replace(_txtDatabase.Text, "'", "''") & "' order by table_name", False)
        Else
            If _txtType.SelectedIndex = 1 Then
                ' MySQL also treats a backslash as an escape inside string literals, so
                ' backslashes are doubled before the quotes are.
                tables = cSQL.executeSQLmysql(_txtConnectionString.Text, "select distinct table_name from information_schema.tables where table_schema = '" & Replace(Replace(_txtDatabase.Text, "\", "\\"), "'", "''") & "' order by table_name", False)
            End If
        End If
        LoadSQLTables = tables
    End Function

    ''' <summary>
    ''' Rebuilds ContextMenuStrip1 with one entry per table, each holding a submenu of its columns.
    ''' Each table costs one extra query, and clicks on columns are wired to
    ''' SubToolStripMenuItem_Click. Any exception is swallowed, leaving the menu as far as it was
    ''' built.
    ''' </summary>
    Private Sub LoadSQLFields()
        Try
            Dim tables As ArrayList = LoadSQLTables()
            ' A Nothing result means the table query failed; the old menu is kept untouched in
            ' that case.
            If tables Is Nothing Then Exit Sub
            ContextMenuStrip1.Items.Clear()
            For Each item As String In tables
                Dim itemTable As New ToolStripMenuItem(item)
                Dim FieldList As New ArrayList
                If _txtType.SelectedIndex = 0 Then
                    FieldList = cSQL.executeSQLsql(_txtConnectionString.Text, "select column_name, data_type from information_schema.columns where table_catalog = '" & Replace(_txtDatabase.Text, "'", "''") & "' and table_name = '" & Replace(item, "'", "''") & "' order by column_name", True)
                Else
                    If _txtType.SelectedIndex = 1 Then
                        FieldList = cSQL.executeSQLmysql(_txtConnectionString.Text, "select column_name, data_type from information_schema.columns where table_schema = '" & Replace(Replace(_txtDatabase.Text, "\", "\\"), "'", "''") & "' and table_name = '" & Replace(Replace(item, "\", "\\"), "'", "''") & "' order by column_name", True)
                    End If
                End If
                ' The column query passes True as the last argument, unlike the table query, and
                ' the click handlers strip a parenthesised suffix from these entries.
                For Each f As String In FieldList
                    Dim itemField As ToolStripMenuItem = New ToolStripMenuItem(f)
                    AddHandler itemField.Click, AddressOf SubToolStripMenuItem_Click
                    itemTable.DropDownItems.Add(itemField)
                Next
                ContextMenuStrip1.Items.Add(itemTable)
            Next
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' An empty query is sent, so only the connection itself is exercised, for all four type
    ''' indexes. A Nothing result counts as failure, and the same result also switches G2 on or off.
    ''' </summary>
    Private Function TestSQLConnection() As Boolean
        Dim tables As ArrayList = Nothing
        If _txtType.SelectedIndex = 0 Then
            tables = cSQL.executeSQLsql(_txtConnectionString.Text, "", False)
        Else
            If _txtType.SelectedIndex = 1 Then
                tables = cSQL.executeSQLmysql(_txtConnectionString.Text, "", False)
            Else
                If _txtType.SelectedIndex = 2 Then
                    tables = cSQL.executeSQLODbc(_txtConnectionString.Text, "", False)
                Else
                    If _txtType.SelectedIndex = 3 Then
                        tables = cSQL.executeSQLOleDb(_txtConnectionString.Text, "", False)
                    End If
                End If
            End If
        End If
        If Not tables Is Nothing Then
            G2.Enabled = True
            TestSQLConnection = True
        Else
            G2.Enabled = False
            TestSQLConnection = False
        End If
    End Function

    ''' <summary>
    ''' Works on a copy of the query so that the placeholders survive in _txtQuery for saving.
    ''' </summary>
    Private Sub TestSQLQuery()
        Dim tables As ArrayList = Nothing
        Dim sQuery As String = _txtQuery.Text
        ' Placeholders are only searched when both braces occur somewhere in the text. Each known
        ' field, then {@EmailAddress} and {@EmailDomain}, gets one prompt, and Replace fills every
        ' occurrence.
        If sQuery.Contains("{") And sQuery.Contains("}") Then
            For i = 0 To _dwFields.Items.Count - 1
                If sQuery.Contains("{" & _dwFields.Items(i) & "}") Then
                    Dim sAnswer As String
                    If fMain.isoLang = 1 Then
                        sAnswer = InputBox("Please enter a value for {" & _dwFields.Items(i) & "} ein")
                    Else
                        sAnswer = InputBox("Geben Sie einen Wert für {" & _dwFields.Items(i) & "} ein")
                    End If
                    ' An empty answer, which is also what InputBox returns on Cancel, leaves the
                    ' placeholder in the query sent to the database.
                    If sAnswer <> "" Then sQuery = Replace(sQuery, "{" & _dwFields.Items(i) & "}", sAnswer)
                End If
            Next
            If sQuery.Contains("{@EmailAddress}") Then
                Dim sAnswer As String
                If fMain.isoLang = 1 Then
                    sAnswer = InputBox("Please enter a value for {@EmailAddress} ein")
                Else
                    sAnswer = InputBox("Geben Sie einen Wert für {@EmailAddress} ein")
                End If
                If sAnswer <> "" Then sQuery = Replace(sQuery, "{@EmailAddress}", sAnswer)
            End If
            If sQuery.Contains("{@EmailDomain}") Then
                Dim sAnswer As String
                If fMain.isoLang = 1 Then
                    sAnswer = InputBox("Please enter a value for {@EmailDomain} ein")
                Else
                    sAnswer = InputBox("Geben Sie einen Wert für {@EmailDomain} ein")
                End If
                If sAnswer <> "" Then sQuery = Replace(sQuery, "{@EmailDomain}", sAnswer)
            End If
        End If
        If _txtType.SelectedIndex = 0 Then
            tables = cSQL.executeSQLsql(_txtConnectionString.Text, sQuery, False)
        Else
            If _txtType.SelectedIndex = 1 Then
                tables = cSQL.executeSQLmysql(_txtConnectionString.Text, sQuery, False)
            Else
                If _txtType.SelectedIndex = 2 Then
                    tables = cSQL.executeSQLODbc(_txtConnectionString.Text, sQuery, False)
                Else
                    If _txtType.SelectedIndex = 3 Then
                        tables = cSQL.executeSQLOleDb(_txtConnectionString.Text, sQuery, False)
                    End If
                End If
            End If
        End If
        ' Save is enabled only after a query returned a result, so any failed test disables it
        ' again.
        If Not tables Is Nothing Then
            If fMain.isoLang = 1 Then
                MsgBox("The query syntax ist valid")
            Else
                MsgBox("Die Query Syntax ist korrekt")
            End If
            _btnSave.Enabled = True
        Else
            _btnSave.Enabled = False
        End If
    End Sub

    ''' <summary>
    ''' The table menu is loaded only after the connection test succeeds.
    ''' </summary>
    Private Sub _btnTestConnect_Click(sender As Object, e As EventArgs) Handles _btnTestConnect.Click
        If TestSQLConnection() Then
            LoadSQLFields()
        End If
    End Sub

    Private Sub _btnQuery_Click(sender As Object, e As EventArgs) Handles _btnQuery.Click
        TestSQLQuery()
    End Sub

    ''' <summary>
    ''' Fires for top-level entries, which are table names; column entries in the submenus are
    ''' handled by SubToolStripMenuItem_Click.
    ''' </summary>
    Private Sub ContextMenuStrip1_ItemClicked(sender As Object, e As ToolStripItemClickedEventArgs) Handles ContextMenuStrip1.ItemClicked
        Dim sc As Integer = _txtQuery.SelectionStart
        Dim sText As String
        If e.ClickedItem.Text.Contains("(") Then
            ' For a text such as "Name (varchar)", InStr returns 6 and Mid keeps 4 characters,
            ' "Name", dropping the space and the bracketed part.
            sText = Mid(e.ClickedItem.Text, 1, InStr(e.ClickedItem.Text, "(") - 2)
        Else
            sText = e.ClickedItem.Text
        End If
        ' Replaces the current selection, or inserts at the caret if nothing is selected.
        _txtQuery.Text = _txtQuery.Text.Substring(0, _txtQuery.SelectionStart) & sText & _txtQuery.Text.Substring(_txtQuery.SelectionStart + _txtQuery.SelectionLength)
        ' The caret is saved in sc beforehand because assigning Text resets the selection; it is
        ' then placed after the inserted text.
        _txtQuery.SelectionStart = sc + sText.Length
    End Sub

    ''' <summary>
    ''' Same insertion as the ItemClicked handler, but sender is used late-bound because it is the
    ''' clicked column item itself.
    ''' </summary>
    Private Sub SubToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles TestToolStripMenuItem.Click
        Dim sc As Integer = _txtQuery.SelectionStart
        Dim sText As String
        If sender.Text.Contains("(") Then
            sText = Mid(sender.Text, 1, InStr(sender.Text, "(") - 2)
        Else
            sText = sender.Text
        End If
        _txtQuery.Text = _txtQuery.Text.Substring(0, _txtQuery.SelectionStart) & sText & _txtQuery.Text.Substring(_txtQuery.SelectionStart + _txtQuery.SelectionLength)
        _txtQuery.SelectionStart = sc + sText.Length
    End Sub

    Private Sub fSQL_Load(sender As Object, e As EventArgs) Handles MyBase.Load
    End Sub

    ''' <summary>
    ''' Fills a template for the selected type with the values from the boxes. With no type selected
    ''' the string stays empty, which clears the box and, through its TextChanged handler, disables
    ''' the connection test.
    ''' </summary>
    Private Sub _btnGenerate_Click(sender As Object, e As EventArgs) Handles _btnGenerate.Click
        Dim sConnection As String = ""
        If _txtType.SelectedIndex = 0 Then
            sConnection = "Data Source=myServerAddress;Initial Catalog=myDataBase;User Id=myUsername;Password=myPassword;"
        ElseIf _txtType.SelectedIndex = 1 Then
            sConnection = "Server=myServerAddress;Database=myDataBase;Uid=myUsername;Pwd=myPassword;"
        ElseIf _txtType.SelectedIndex = 2 Then
            If fMain.isoLang = 1 Then
                sConnection = "DSN=<Name of Datasource>;Uid=myUsername;Pwd=myPassword;"
            Else
                sConnection = "DSN=<Name der Datenquelle>;Uid=myUsername;Pwd=myPassword;"
            End If
        ElseIf _txtType.SelectedIndex = 3 Then
            If fMain.isoLang = 1 Then
                sConnection = "Provider=<Name of OLE Provider>;Server=myServerAddress;Database=myDataBase;Uid=myUsername; Pwd=myPassword;"
            Else
                sConnection = "Provider=<Name of OLE Provider>;Server=myServerAddress;Database=myDataBase;Uid=myUsername; Pwd=myPassword;"
            End If
        End If
        ' CompareMethod.Text makes the match case-insensitive, so "myServeraddress" still finds
        ' "myServerAddress" and "myUserName" finds "myUsername". Type 2 has no server or database
        ' placeholder, so only user and password are filled and the DSN part is left for the user.
        sConnection = Replace(sConnection, "myServeraddress", _txtServer.Text, , , CompareMethod.Text)
        sConnection = Replace(sConnection, "myDataBase", _txtDatabase.Text, , , CompareMethod.Text)
        sConnection = Replace(sConnection, "myUserName", _txtUser.Text, , , CompareMethod.Text)
        sConnection = Replace(sConnection, "myPassword", _txtPassword.Text, , , CompareMethod.Text)
        _txtConnectionString.Text = sConnection
    End Sub

    ''' <summary>
    ''' Inserts the chosen field as "{field}" at the caret; TestSQLQuery later prompts for it.
    ''' </summary>
    Private Sub _dwFields_SelectedIndexChanged(sender As Object, e As EventArgs) Handles _dwFields.SelectedIndexChanged
        Dim sc As Integer = _txtQuery.SelectionStart
        Dim sField As String = _dwFields.Text
        _txtQuery.Text = _txtQuery.Text.Substring(0, _txtQuery.SelectionStart) & "{" & sField & "}" & _txtQuery.Text.Substring(_txtQuery.SelectionStart + _txtQuery.SelectionLength)
        ' The 2 accounts for the two braces, so the caret lands after the closing brace: for field
        ' "Id" at position 10 it ends at 14.
        _txtQuery.SelectionStart = sc + sField.Length + 2
    End Sub

    ''' <summary>
    ''' The connection test is only possible with a non-empty connection string.
    ''' </summary>
    Private Sub _txtConnectionString_TextChanged(sender As Object, e As EventArgs) Handles _txtConnectionString.TextChanged
        If _txtConnectionString.Text <> "" Then
            _btnTestConnect.Enabled = True
        Else
            _btnTestConnect.Enabled = False
        End If
    End Sub

    Private Sub _txtQuery_TextChanged(sender As Object, e As EventArgs) Handles _txtQuery.TextChanged
        If _txtQuery.Text <> "" Then
            _btnQuery.Enabled = True
        Else
            _btnQuery.Enabled = False
        End If
    End Sub

    ''' <summary>
    ''' Closes without copying anything back to fMain, unlike _btnSave_Click.
    ''' </summary>
    Private Sub Button1_Click_1(sender As Object, e As EventArgs) Handles Button1.Click
        Me.Close()
    End Sub
End Class
