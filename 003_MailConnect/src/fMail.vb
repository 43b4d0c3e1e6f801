''' <summary>
''' The storage mask. It shows one labelled entry per storage-mask field of the current
''' configuration, filled with the values BuildIndex computed, and stores the mail and/or its
''' attachments with the values the user checked and completed. The constructor runs the whole
''' mask: modally, or with robotStore storing at once without waiting for the user. DialogResult
''' is OK when a store closed the mask, otherwise Cancel.
''' </summary>
Public Class fMail

   Private myMail As Object
   Private myAddin As AddinModule
   Private bLang As Byte
   Private myBoxes As New List(Of ComboBox)
   Private sEnterText As String = ""

   Public Sub New(ByVal xMail As Object, ByVal robotStore As Boolean, ByVal isoLang As Byte, ByVal addin As AddinModule)
      ' This call is required by the designer.
      InitializeComponent()

      myMail = xMail
      myAddin = addin
      bLang = isoLang
      If isoLang = Language.English Then
         _btnStore.Text = "Store"
         _btnClose.Text = "Close"
         _chkSelective.Text = "Selective lists"
      End If
      Me.Text = "MailConnect - " & _currentConfig._configName
      ' OKCLOSEONLY hides the button that stores without closing the mask.
      _btnStore.Visible = Not _currentConfig._ShowOnlyOkCLose
      _chkSelective.Visible = Not _currentConfig._hideSelective
      _chkSelective.Checked = _currentConfig._onlySelectives.Contains("TRUE")

      ' Without lengths in the configuration, mask, error text, length and type come from the
      ' archive's store dialog.
      If Not _currentConfig._newPropsSet Then
         myDocuWare.Connect()
         myDocuWare.FillNewFieldProps()
      End If
      AddFields()
      ' A query marked SQLONENTER waits until its field is entered, unless nobody will enter it.
      For Each cbx As ComboBox In myBoxes
         Dim f As myDocuWare.DocuWareField = cbx.Tag
         If f._SQLQuery <> "" AndAlso (robotStore OrElse Not f._SQLonEnter) Then RunSQL(cbx)
      Next

      If robotStore Then
         If DoStore() Then
            Me.DialogResult = Windows.Forms.DialogResult.OK
         Else
            Me.DialogResult = Windows.Forms.DialogResult.Cancel
         End If
      Else
         Me.ShowDialog()
      End If
   End Sub

   Private Function T(ByVal sEnglish As String, ByVal sGerman As String) As String
      If bLang = Language.English Then Return sEnglish
      Return sGerman
   End Function

   Private Shared Function FieldTitle(ByVal f As myDocuWare.DocuWareField) As String
      If f._FieldLabel <> "" Then Return f._FieldLabel
      Return f._FieldName
   End Function

   ''' <summary>
   ''' One row per storage-mask field: its label and a combo box named after the archive field,
   ''' disabled when read-only and coloured with BACKCOLOR when it must be filled. Keyword fields
   ''' get a button that opens fKeyWord.
   ''' </summary>
   Private Sub AddFields()
      Dim y As Integer = 6
      For Each f As myDocuWare.DocuWareField In _currentConfig.myFields
         If Not f._IsStorageMask Then Continue For
         Dim lbl As New Label With {.Name = "lbl" & f._FieldName, .Text = FieldTitle(f), .Location = New Point(6, y + 3), .Size = New Size(150, 20)}
         Dim cbx As New ComboBox With {.Name = f._FieldName, .Tag = f, .Sorted = _currentConfig._AutoSort, .Enabled = Not f._IsReadOnly,
            .Location = New Point(160, y), .Width = Panel1.ClientSize.Width - 200, .Anchor = AnchorStyles.Top Or AnchorStyles.Left Or AnchorStyles.Right}
         cbx.Text = f._FieldValue
         If f._IsMustBeFilled Then
            Try
               cbx.BackColor = ColorTranslator.FromHtml(_currentConfig._colorOnMandatory)
            Catch ex As Exception
               cbx.BackColor = Color.White
            End Try
         End If
         AddHandler cbx.DropDown, AddressOf LoadList
         AddHandler cbx.Enter, AddressOf FieldEnter
         AddHandler cbx.Leave, AddressOf FieldLeave
         Panel1.Controls.Add(lbl)
         Panel1.Controls.Add(cbx)
         If f._IsKeyWord Then
            Dim btn As New Button With {.Name = "btn" & f._FieldName, .Text = "...", .Tag = cbx, .Enabled = Not f._IsReadOnly,
               .Location = New Point(cbx.Right + 4, y - 1), .Size = New Size(28, 23), .Anchor = AnchorStyles.Top Or AnchorStyles.Right}
            AddHandler btn.Click, AddressOf KeyWordClick
            Panel1.Controls.Add(btn)
         End If
         myBoxes.Add(cbx)
         y += 27
      Next
      Me.ClientSize = New Size(Me.ClientSize.Width, Math.Min(y, 540) + 45)
   End Sub

   ''' <summary>
   ''' Fills a drop-down with the values stored in the archive (not with PREVENTSELECTION, nor for a
   ''' query field with NODWRLONSQL, which keeps its query results). A selective list is narrowed by
   ''' the other selective fields' entries, any other list by the field's own entry.
   ''' </summary>
   Private Sub LoadList(ByVal sender As Object, ByVal e As EventArgs)
      Dim cbx As ComboBox = sender
      Dim f As myDocuWare.DocuWareField = cbx.Tag
      If _currentConfig._preventSelection Then Return
      If f._SQLQuery <> "" AndAlso _currentConfig._disableResultListOnSql Then Return

      Dim cond As New myDocuWare.DocuWareFields
      For Each other As ComboBox In myBoxes
         Dim o As myDocuWare.DocuWareField = other.Tag
         If other.Text = "" Then Continue For
         If (_chkSelective.Checked AndAlso o IsNot f AndAlso Not o._IsNotSelektiv) OrElse (Not _chkSelective.Checked AndAlso o Is f) Then
            cond.Add(New myDocuWare.DocuWareField With {._FieldName = o._FieldName, ._FieldValue = other.Text})
         End If
      Next
      Dim sText As String = cbx.Text
      cbx.Items.Clear()
      For Each s As String In myDocuWare.GetSelectList(f._FieldName, cond, _chkSelective.Checked)
         cbx.Items.Add(s)
      Next
      cbx.Text = sText
   End Sub

   Private Sub FieldEnter(ByVal sender As Object, ByVal e As EventArgs)
      Dim cbx As ComboBox = sender
      sEnterText = cbx.Text
      If CType(cbx.Tag, myDocuWare.DocuWareField)._SQLonEnter Then RunSQL(cbx)
   End Sub

   ''' <summary>
   ''' A changed entry reloads the queries that name the field as {FIELD}, or all queries with
   ''' RELOADALLSQL.
   ''' </summary>
   Private Sub FieldLeave(ByVal sender As Object, ByVal e As EventArgs)
      Dim cbx As ComboBox = sender
      If cbx.Text = sEnterText Then Return
      Dim sKey As String = "{" & CType(cbx.Tag, myDocuWare.DocuWareField)._FieldName.ToUpper & "}"
      For Each other As ComboBox In myBoxes
         Dim o As myDocuWare.DocuWareField = other.Tag
         If other IsNot cbx AndAlso o._SQLQuery <> "" AndAlso (_currentConfig._reloadAllSql OrElse o._SQLQuery.ToUpper.Contains(sKey)) Then RunSQL(other)
      Next
   End Sub

   ''' <summary>
   ''' Runs the field's query on the connection of its SQLTYPE (0 SQL Server, 1 MySQL, 2 ODBC, 3 OLE
   ''' DB). {FIELD}, {@EmailAddress} and {@EmailDomain} (of the sender, or of the recipient of a sent
   ''' mail) and %USERNAME% are passed as parameters. The rows become the drop-down; the first row
   ''' becomes the value unless the value is among them.
   ''' </summary>
   Private Sub RunSQL(ByVal cbx As ComboBox)
      Dim f As myDocuWare.DocuWareField = cbx.Tag
      Dim iType As Integer = Val(f._SQLType)
      Dim values As New ArrayList
      ' The admin program's test pastes the values into the text, so a query may quote them: a
      ' quoted literal that holds placeholders, such as '%@{@EmailDomain}', becomes one parameter.
      Dim sQuery As String = System.Text.RegularExpressions.Regex.Replace(f._SQLQuery, "'(?:[^']|'')*'|\{[^{}]+\}|%USERNAME%",
         Function(m As System.Text.RegularExpressions.Match) SqlParam(m.Value, values, iType < 2))

      Dim res As ArrayList
      Select Case iType
         Case 1 : res = cSQL.executeSQLmysql(f._SQLConnection, sQuery, False, values)
         Case 2 : res = cSQL.executeSQLODbc(f._SQLConnection, sQuery, False, values)
         Case 3 : res = cSQL.executeSQLOleDb(f._SQLConnection, sQuery, False, values)
         Case Else : res = cSQL.executeSQLsql(f._SQLConnection, sQuery, False, values)
      End Select
      If res Is Nothing OrElse res.Count = 0 Then Return
      cbx.Items.Clear()
      cbx.Items.AddRange(res.ToArray)
      If Not res.Contains(cbx.Text) Then cbx.Text = res(0)
   End Sub

   ''' <summary>
   ''' Fills the values into a placeholder or a quoted literal, adds the text to values and returns
   ''' its marker, @pN for SQL Server and MySQL, ? for ODBC and OLE DB. Text without a known
   ''' placeholder stays as written.
   ''' </summary>
   Private Function SqlParam(ByVal sText As String, ByVal values As ArrayList, ByVal bNamed As Boolean) As String
      Dim bFilled As Boolean = False
      Dim sValue As String = sText
      If sText.StartsWith("'") Then sValue = Replace(Mid(sText, 2, sText.Length - 2), "''", "'")
      sValue = System.Text.RegularExpressions.Regex.Replace(sValue, "\{[^{}]+\}|%USERNAME%",
         Function(m As System.Text.RegularExpressions.Match)
            Dim s As String = PlaceholderValue(m.Value)
            If s Is Nothing Then Return m.Value
            bFilled = True
            Return s
         End Function)
      If Not bFilled Then Return sText
      values.Add(sValue)
      If bNamed Then Return "@p" & (values.Count - 1)
      Return "?"
   End Function

   ''' <summary>The value of a placeholder; Nothing for an unknown one.</summary>
   Private Function PlaceholderValue(ByVal sName As String) As String
      Dim sValue As String = Nothing
      Select Case sName.ToUpper
         Case "%USERNAME%" : sValue = My.User.Name
         Case "{@EMAILADDRESS}" : sValue = _MailUserAddress
         Case "{@EMAILDOMAIN}" : sValue = Mid(_MailUserAddress, InStr(_MailUserAddress, "@") + 1)
         Case Else
            For Each f As myDocuWare.DocuWareField In _currentConfig.myFields
               If "{" & f._FieldName.ToUpper & "}" = sName.ToUpper Then
                  sValue = f._FieldValue
                  Dim cbx As ComboBox = myBoxes.Find(Function(b) b.Tag Is f)
                  If cbx IsNot Nothing Then sValue = cbx.Text
                  Exit For
               End If
            Next
      End Select
      Return sValue
   End Function

   ''' <summary>
   ''' fKeyWord writes keyWords only when its list is taken over, so its Cancel leaves the old
   ''' value.
   ''' </summary>
   Private Sub KeyWordClick(ByVal sender As Object, ByVal e As EventArgs)
      Dim cbx As ComboBox = sender.Tag
      keyWords = cbx.Text
      Using fk As New fKeyWord(cbx.Text, CType(cbx.Tag, myDocuWare.DocuWareField)._FieldName, bLang)
         fk.ShowDialog(Me)
      End Using
      cbx.Text = keyWords
   End Sub

   ''' <summary>
   ''' Checks every entry and stops at the first fault with a message: mandatory, a date in the
   ''' configured culture, the dialog's mask with its error text, the field length and, with
   ''' ONLYSELECTLIST, a value of the archive's select list.
   ''' </summary>
   Private Function CheckFields() As Boolean
      For Each cbx As ComboBox In myBoxes
         Dim f As myDocuWare.DocuWareField = cbx.Tag
         Dim s As String = cbx.Text
         Dim sErr As String = ""
         Dim d As Date
         Dim iLen As Integer = f._fieldLength
         If iLen <= 0 Then iLen = myDocuWare.GetFieldLength(f._FieldName)

         If s = "" Then
            If f._IsMustBeFilled Then sErr = T("Please fill in the field ""{0}"".", "Bitte füllen Sie das Feld ""{0}"" aus.")
         ElseIf f._IsDate OrElse f._dwFieldType = DocuWare.Platform.ServerClient.DWFieldType.Date OrElse f._dwFieldType = DocuWare.Platform.ServerClient.DWFieldType.DateTime Then
            If Not Date.TryParse(s, myCult, Globalization.DateTimeStyles.None, d) Then sErr = T("The field ""{0}"" needs a valid date.", "Das Feld ""{0}"" benötigt ein gültiges Datum.")
         ElseIf f._RegEx <> "" AndAlso Not System.Text.RegularExpressions.Regex.IsMatch(s, "^(?:" & f._RegEx & ")$") Then
            sErr = f._RegExError
            If sErr = "" Then sErr = T("The value of ""{0}"" does not match its mask.", "Der Wert im Feld ""{0}"" entspricht nicht der Maske.")
         ElseIf iLen > 0 AndAlso s.Length > iLen Then
            sErr = T("The field ""{0}"" takes at most {1} characters.", "Das Feld ""{0}"" erlaubt höchstens {1} Zeichen.")
         ElseIf f._IsOnlySelectList AndAlso Not InSelectList(f, s) Then
            sErr = T("The field ""{0}"" only takes values of its select list.", "Das Feld ""{0}"" erlaubt nur Werte aus der Auswahlliste.")
         End If

         If sErr <> "" Then
            TopMostMsgBox.Show(String.Format(sErr, FieldTitle(f), iLen), "MailConnect")
            cbx.Focus()
            Return False
         End If
      Next
      Return True
   End Function

   Private Shared Function InSelectList(ByVal f As myDocuWare.DocuWareField, ByVal s As String) As Boolean
      Dim cond As New myDocuWare.DocuWareFields
      cond.Add(New myDocuWare.DocuWareField With {._FieldName = f._FieldName, ._FieldValue = s})
      For Each v As String In myDocuWare.GetSelectList(f._FieldName, cond, False)
         If v = s Then Return True
      Next
      Return False
   End Function

   ''' <summary>
   ''' Checks the entries, takes them over into the fields (in upper case where the file cabinet
   ''' wants it; read-only fields keep their value) and stores.
   ''' </summary>
   Private Function DoStore() As Boolean
      If Not CheckFields() Then Return False
      Dim bUpper As Boolean = False
      Try
         bUpper = myDocuWare.IndexAllUpper()
      Catch ex As Exception
      End Try
      For Each cbx As ComboBox In myBoxes
         Dim f As myDocuWare.DocuWareField = cbx.Tag
         If f._IsReadOnly Then Continue For
         If bUpper Then cbx.Text = cbx.Text.ToUpper
         f._FieldValue = cbx.Text
      Next
      ' Stored as the automatic store does: each part as its own document with SEPERATEFILES.
      Dim bOK As Boolean
      If _currentConfig._storeSeperate Then
         bOK = myAddin.SaveMailSingle(myMail)
      Else
         bOK = myAddin.SaveMail(myMail)
      End If
      If bOK Then wasStored = True
      Return bOK
   End Function

   Private Sub _btnOK_Click(sender As Object, e As EventArgs) Handles _btnOK.Click
      If DoStore() Then Me.DialogResult = Windows.Forms.DialogResult.OK
   End Sub

   Private Sub _btnStore_Click(sender As Object, e As EventArgs) Handles _btnStore.Click
      DoStore()
   End Sub

End Class
