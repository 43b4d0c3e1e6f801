''' <summary>
''' The SQL lookups: fSQL opened from fMain's field editor, fMain's SQL test and cSQL's rules, run
''' against the MariaDB database mctest and its ODBC data source that .ci/mariadb lays.
''' </summary>
Public Class SqlTests

    Private Const MySql = "Server=127.0.0.1;Database=mctest;Uid=mctest;Pwd=mctest;"

    ''' <summary>fMain with the field "Subject" mapped and the SQL options of the field editor on.</summary>
    Private Function Prepare() As fMain
        ' Connects with the demo account, picks the first cabinet and dialog, and adds "Subject"
        ' on the fields tab. Ticking the store mask and SQL options enables the edit button that
        ' opens fSQL.
        Dim f = Gui.Start()
        Gui.Connect(f)
        f._DWFC.SelectedIndex = 0
        f._DWDialog.SelectedIndex = 0
        f.TabControl1.SelectedTab = f.TabPage4
        f._fDWField.SelectedItem = "Subject"
        f._btnFieldAdd.PerformClick()
        f._fInStoreMask.Checked = True
        f._fUseSQL.Checked = True
        Return f
    End Function

    ''' <summary>Opens fSQL with fMain's edit button and does the steps in it; they end by closing it.</summary>
    Private Sub InSql(f As fMain, steps As Action(Of fSQL))
        ' Setting the default instance to Nothing makes the edit button create a fresh fSQL.
        ' Whatever a second InSql finds in it therefore comes from fMain, not from an earlier
        ' fSQL.
        Global.MailConnectAdministration.My.MyProject.Forms.fSQL = Nothing
        Dim failure As Exception = Nothing
        ' fSQL opens modally inside the click below, so the steps run in Gui's timer tick. Their
        ' exceptions are kept and rethrown after the click. Finally closes fSQL so that
        ' PerformClick can return.
        Gui.Answer(New Action(Of Form)(Sub(d)
                                           Try
                                               steps(DirectCast(d, fSQL))
                                           Catch ex As Exception
                                               failure = ex
                                           Finally
                                               If d.Visible Then d.Close()
                                           End Try
                                       End Sub))
        f._btnEditConnection.PerformClick()
        ' ExceptionDispatchInfo rethrows the failed assertion with its original stack trace.
        If failure IsNot Nothing Then Runtime.ExceptionServices.ExceptionDispatchInfo.Capture(failure).Throw()
    End Sub

    ''' <summary>The first reply of an answer given while fSQL is open: that dialog is being worked in.</summary>
    Private ReadOnly InFSql As New Action(Of Form)(Sub(d) Return)

    ''' <summary>Types the value into the InputBox and confirms it.</summary>
    Private Function Type(value As String) As Action(Of Form)
        Return Sub(d)
                   Dim all = Function(c As Control) c.Controls.Cast(Of Control)()
                   ' Searches the dialog's controls and their children, two levels deep, for the
                   ' first TextBox.
                   Dim box = all(d).Concat(all(d).SelectMany(all)).OfType(Of TextBox)().FirstOrDefault()
                   ' A dialog without a text box is closed, so an unexpected dialog does not leave
                   ' the run waiting.
                   If box Is Nothing Then d.Close() : Return
                   box.Text = value
                   CType(d.AcceptButton, Button).PerformClick()
               End Sub
    End Function

    <Fact>
    Public Sub Generate_FillsTheTemplateOfTheChosenType()
        Gui.Run(Sub()
                    InSql(Prepare(), Sub(s)
                                         ' Index 1 gives the Server/Database/Uid/Pwd template, and
                                         ' index 0 the Data Source/Initial Catalog/User
                                         ' Id/Password one, from the same four boxes.
                                         s._txtType.SelectedIndex = 1
                                         s._txtServer.Text = "127.0.0.1"
                                         s._txtDatabase.Text = "mctest"
                                         s._txtUser.Text = "mctest"
                                         s._txtPassword.Text = "mctest"
                                         s._btnGenerate.PerformClick()
                                         Assert.Equal(MySql, s._txtConnectionString.Text)
                                         Assert.True(s._btnTestConnect.Enabled)
                                         s._txtType.SelectedIndex = 0
                                         s._btnGenerate.PerformClick()
                                         Assert.Equal("Data Source=127.0.0.1;Initial Catalog=mctest;User Id=mctest;Password=mctest;", s._txtConnectionString.Text)
                                     End Sub)
                End Sub)
    End Sub

    <Fact>
    Public Sub TestConnection_EnablesTheQueryAndListsTablesWithTheirColumns()
        Gui.Run(Sub()
                    InSql(Prepare(), Sub(s)
                                         ' With no type chosen nothing is connected.
                                         s._txtType.SelectedIndex = -1
                                         s._txtConnectionString.Text = MySql
                                         s._btnTestConnect.PerformClick()
                                         ' G2 stays disabled after a failed or skipped connect; it
                                         ' is enabled only after a connect succeeds.
                                         Assert.False(s.G2.Enabled)

                                         s._txtType.SelectedIndex = 1
                                         s._txtDatabase.Text = "mctest"
                                         s._txtConnectionString.Text = MySql.Replace("Pwd=mctest", "Pwd=wrong")
                                         ' While fSQL is open it is itself a visible modal form
                                         ' that this new Answer has not seen, so InFSql takes the
                                         ' first turn. "OK" then clicks the error box, whose text
                                         ' holds the server's message.
                                         Gui.Answer(InFSql, "OK")
                                         s._btnTestConnect.PerformClick()
                                         Assert.Contains("Access denied", Gui.Seen.Last())
                                         Assert.False(s.G2.Enabled)

                                         s._txtConnectionString.Text = MySql
                                         s._btnTestConnect.PerformClick()
                                         Assert.True(s.G2.Enabled)
                                         ' Each table is a menu item, and its drop-down lists the
                                         ' columns as "name (type)".
                                         Dim tables = s.ContextMenuStrip1.Items.Cast(Of ToolStripMenuItem)()
                                         Assert.Equal({"customers"}, tables.Select(Function(t) t.Text))
                                         Assert.Equal({"company (varchar)", "contact (varchar)", "domain (varchar)", "email (varchar)", "id (int)", "note (varchar)"},
                                                      tables.First().DropDownItems.Cast(Of ToolStripItem).Select(Function(c) c.Text))

                                         ' ODBC opens the data source; it lists no tables.
                                         s.G2.Enabled = False
                                         ' G2 was disabled above, so only a successful ODBC
                                         ' connect can enable it again.
                                         s._txtType.SelectedIndex = 2
                                         s._txtConnectionString.Text = "DSN=mctest;"
                                         s._btnTestConnect.PerformClick()
                                         Assert.True(s.G2.Enabled)
                                     End Sub)
                End Sub)
    End Sub

    <Fact>
    Public Sub MenuAndFieldList_InsertAtTheCaret()
        Gui.Run(Sub()
                    InSql(Prepare(), Sub(s)
                                         s._txtType.SelectedIndex = 1
                                         s._txtDatabase.Text = "mctest"
                                         s._txtConnectionString.Text = MySql
                                         s._btnTestConnect.PerformClick()
                                         ' The caret at 7 sits between the two spaces after
                                         ' "select". Inserting "contact", 7 characters, moves the
                                         ' caret to 14, and the " (varchar)" suffix is not
                                         ' inserted. Position 20 is then just after "from ".
                                         s._txtQuery.Text = "select  from  where id = "
                                         s._txtQuery.SelectionStart = 7
                                         Dim table = DirectCast(s.ContextMenuStrip1.Items(0), ToolStripMenuItem)
                                         table.DropDownItems.Cast(Of ToolStripItem).First(Function(c) c.Text = "contact (varchar)").PerformClick()
                                         Assert.Equal("select contact from  where id = ", s._txtQuery.Text)
                                         Assert.Equal(14, s._txtQuery.SelectionStart)
                                         s._txtQuery.SelectionStart = 20
                                         ' Mono raises ItemClicked for a mouse click only, not for PerformClick.
                                         GetType(ToolStrip).GetMethod("OnItemClicked", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).
                                             Invoke(s.ContextMenuStrip1, {New ToolStripItemClickedEventArgs(table)})
                                         Assert.Equal("select contact from customers where id = ", s._txtQuery.Text)
                                         s._txtQuery.SelectionStart = s._txtQuery.Text.Length
                                         ' Choosing a field inserts it in braces at the caret and
                                         ' leaves the caret after it, here at the end.
                                         s._dwFields.SelectedItem = "SUBJECT"
                                         Assert.Equal("select contact from customers where id = {SUBJECT}", s._txtQuery.Text)
                                         Assert.Equal(s._txtQuery.Text.Length, s._txtQuery.SelectionStart)
                                     End Sub)
                End Sub)
    End Sub

    <Fact>
    Public Sub TestQuery_AsksForThePlaceholdersAndOnlyARunQueryIsSaved()
        Gui.Run(Sub()
                    Dim f = Prepare()
                    Const query = "select contact from customers where id = {SUBJECT} and domain = '{@EmailDomain}'"
                    InSql(f, Sub(s)
                                 s._txtType.SelectedIndex = 1
                                 s._txtConnectionString.Text = MySql
                                 s._btnTestConnect.PerformClick()
                                 ' With no type chosen no query runs and nothing is shown; the OK
                                 ' answers the failed query below.
                                 s._txtType.SelectedIndex = -1
                                 s._txtQuery.Text = "select contact from customers"
                                 Gui.Answer(InFSql, "OK")
                                 s._btnQuery.PerformClick()
                                 Assert.False(s._btnSave.Enabled)

                                 s._txtType.SelectedIndex = 1
                                 s._txtQuery.Text = "select nothing from customers"
                                 s._btnQuery.PerformClick()
                                 Assert.Contains("Unknown column", Gui.Seen.Last())
                                 Assert.False(s._btnSave.Enabled)

                                 ' Unanswered, {SUBJECT} would break the query.
                                 s._txtQuery.Text = query
                                 ' After InFSql, the InputBoxes come in placeholder order,
                                 ' {SUBJECT} then {@EmailDomain}, and "OK" closes the success box.
                                 Gui.Answer(InFSql, Type("2"), Type("example.com"), "OK")
                                 s._btnQuery.PerformClick()
                                 ' The text is compared as the program spells it.
                                 Assert.Equal("The query syntax ist valid", Gui.Seen.Last())
                                 Assert.True(s._btnSave.Enabled)
                                 ' Save copies connection, query and type back into fMain's boxes,
                                 ' as the next assertion shows.
                                 s._btnSave.PerformClick()
                             End Sub)
                    Assert.Equal({MySql, query, "MySQL"}, {f._sqlConnection.Text, f._sqlQuery.Text, f._sqlType.Text})

                    InSql(f, Sub(s)
                                 ' The fresh fSQL is filled from fMain's saved query.
                                 Assert.Equal(query, s._txtQuery.Text)
                                 s._txtType.SelectedIndex = 2
                                 s._txtConnectionString.Text = "DSN=mctest;"
                                 ' Changing type and connection and leaving with Button1 does not
                                 ' change fMain, which keeps the MySQL values.
                                 s.Button1.PerformClick()
                             End Sub)
                    Assert.Equal({MySql, "MySQL"}, {f._sqlConnection.Text, f._sqlType.Text})
                End Sub)
    End Sub

    <Fact>
    Public Sub SqlTest_AsksForTheFieldsReplacesTheUserAndSaysWhetherTheSettingsAreValid()
        Gui.Run(Sub()
                    Dim f = Prepare()
                    f._sqlType.SelectedIndex = -1
                    f._sqlConnection.Text = MySql
                    ' The subquery returns three rows, an error, while %USERNAME% stands in the query.
                    f._sqlQuery.Text = "select contact from customers where id = {SUBJECT} and (select 1 from customers where '%USERNAME%' like '\%USERNAME\%') is null"
                    ' With no type chosen no query runs: the field is asked for, and nothing is said to be valid.
                    Gui.Answer(Type("2"), Type("2"), "OK")
                    ' Replies the first run leaves unused stay in the queue and answer the next
                    ' run's prompt and message.
                    f._btnSQLTest.PerformClick()
                    Assert.NotEqual("The SQL settings are valid", Gui.Seen.Last())

                    f._sqlType.SelectedIndex = 1
                    f._btnSQLTest.PerformClick()
                    ' This is valid only because %USERNAME% was replaced before the query ran. The
                    ' escaped pattern is not replaced, since its backslashes break the token, so
                    ' LIKE matches no row. The subquery then yields NULL instead of three rows.
                    Assert.Equal("The SQL settings are valid", Gui.Seen.Last())

                    ' The mctest account may not open this database, so the server refuses it
                    ' after the field prompt.
                    f._sqlConnection.Text = MySql.Replace("Database=mctest", "Database=nothing")
                    Gui.Answer(Type("2"), "OK")
                    f._btnSQLTest.PerformClick()
                    Assert.Contains("Access denied", Gui.Seen.Last())
                End Sub)
    End Sub

    ''' <summary>At most limitSQL rows, DBNull as "", "col0 (col1)", Nothing with the provider's message on failure.</summary>
    Private Sub Rules(run As Func(Of String, Boolean, ArrayList))
        ' limitSQL is shared module state, so it is saved here and restored in Finally even if an
        ' assertion fails.
        Dim limit = mMail.limitSQL
        Try
            ' The row whose note is NULL comes back as "".
            Assert.Equal({"", "key account", "new"}, run("select note from customers order by id", False).ToArray())
            ' With the flag True, two columns are joined as "col0 (col1)", for example "contact
            ' (company)". The row with id 2 is left out.
            Assert.Equal({"Anna Smith (Example Ltd)", "Carl Meier (Sample GmbH)"}, run("select contact, company from customers where id <> 2 order by id", True).ToArray())
            mMail.limitSQL = 2
            Assert.Equal(2, run("select id from customers", False).Count)
            ' A limit of 0 returns no rows; it does not lift the limit.
            mMail.limitSQL = 0
            Assert.Empty(run("select id from customers", False))
            ' The failing query shows a message box, whose text holds the provider's message
            ' naming the column, and returns Nothing.
            Gui.Answer("OK")
            Assert.Null(run("select nothing from customers", False))
            Assert.Contains("nothing", Gui.Seen.Last())
        Finally
            mMail.limitSQL = limit
        End Try
    End Sub

    <Fact>
    Public Sub MySql_Rules()
        Gui.Run(Sub() Rules(Function(q, t) cSQL.executeSQLmysql(MySql, q, t)))
    End Sub

    <Fact>
    Public Sub Odbc_Rules()
        Gui.Run(Sub()
                    Rules(Function(q, t) cSQL.executeSQLODbc("DSN=mctest;", q, t))
                    Gui.Answer("OK")
                    ' An unknown data source also ends in the error path, with one message box.
                    Assert.Null(cSQL.executeSQLODbc("DSN=nowhere;", "", False))
                End Sub)
    End Sub

    ''' <summary>No SQL Server or OLE DB provider can be had here: both end in their error path.</summary>
    <Fact>
    Public Sub SqlServerAndOleDb_ShowTheErrorAndReturnNothing()
        Gui.Run(Sub()
                    Dim shown = Gui.Seen.Count
                    Gui.Answer("OK")
                    ' Port 1 and Connect Timeout=2 make the connection fail quickly instead of
                    ' waiting for the default timeout.
                    Assert.Null(cSQL.executeSQLsql("Data Source=localhost,1;Initial Catalog=mctest;User Id=mctest;Password=mctest;Connect Timeout=2;", "select 1", False))
                    Gui.Answer("OK")
                    Assert.Null(cSQL.executeSQLOleDb("Provider=MSDASQL;DSN=mctest;", "select 1", False))
                    ' Each provider showed exactly one message box.
                    Assert.Equal(shown + 2, Gui.Seen.Count)
                End Sub)
    End Sub
End Class
