''' <summary>
''' Runs the tests' bodies one after another on one thread, as the program runs, so that fSQL and
''' fWC reach the same default fMain. Home is a new folder for the tests' files, and DW_ARCHIVES a
''' copy of the sample archive in which the account running the tests may also log on with
''' Windows authentication.
''' </summary>
Friend Module Gui

    Friend ReadOnly Home As String = Path.Combine(Path.GetTempPath(), "mcadmin-" & Guid.NewGuid().ToString("N"))
    ''' <summary>The text of each message box answered (or the name of each other dialog).</summary>
    Friend ReadOnly Seen As New List(Of String)
    Private ReadOnly work As New Collections.Concurrent.BlockingCollection(Of Action)

    Sub New()
        Dim archives = Path.Combine(Home, "archives")
        Directory.CreateDirectory(archives)
        Dim sample = XDocument.Load(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "archives", "localhost.xml"))
        sample.Descendants("User").First().SetAttributeValue("NetworkId", Environment.UserName)
        sample.Save(Path.Combine(archives, "localhost.xml"))
        Environment.SetEnvironmentVariable("DW_ARCHIVES", archives)
        Dim ui As New Threading.Thread(Sub()
                                           For Each a In work.GetConsumingEnumerable()
                                               a()
                                           Next
                                       End Sub)
        ui.IsBackground = True
        ui.SetApartmentState(Threading.ApartmentState.STA)
        ui.Start()
    End Sub

    Sub Run(body As Action)
        Dim failure As Exception = Nothing
        Using done As New Threading.ManualResetEventSlim
            work.Add(Sub()
                         Try
                             body()
                         Catch ex As Exception
                             failure = ex
                         Finally
                             For Each f In Application.OpenForms.Cast(Of Form).ToList()
                                 f.Dispose()
                             Next
                             done.Set()
                         End Try
                     End Sub)
            done.Wait()
        End Using
        If failure IsNot Nothing Then Runtime.ExceptionServices.ExceptionDispatchInfo.Capture(failure).Throw()
    End Sub

    ''' <summary>Opens the default fMain as the start does, in English without automatic updates,
    ''' and enables its tabs, which the refused licence leaves disabled.</summary>
    Function Start(Optional language As String = "1") As fMain
        Registry.CurrentUser.DeleteSubKeyTree("SOFTWARE\MailConnect3", False)
        Dim key = Registry.CurrentUser.CreateSubKey("SOFTWARE\MailConnect")
        key.SetValue("Language", language)
        key.SetValue("AutoUpdate", "False")
        key.Close()
        Dim f = Global.MailConnectAdministration.My.MyProject.Forms.fMain
        f.Show()
        Pump()
        f.TabControl1.Enabled = True
        Return f
    End Function

    Sub Connect(f As fMain)
        f._UseWinAuth.Checked = False
        f._DWServer.Text = "localhost"
        f._User.Text = "demo"
        f._Pass.Text = "demo"
        f._btnConnect.PerformClick()
    End Sub

    Sub Pump(Optional until As Func(Of Boolean) = Nothing)
        Dim timeout = Date.Now.AddSeconds(20)
        Do
            Application.DoEvents()
            Threading.Thread.Sleep(20)
        Loop Until If(until Is Nothing, Date.Now > timeout.AddSeconds(-19.7), until() OrElse Date.Now > timeout)
    End Sub

    Function Items(box As Object) As String()
        Return CType(box.Items, IEnumerable).Cast(Of Object).Select(Function(i) i.ToString()).ToArray()
    End Function

    ''' <summary>Answers the next modal dialogs in turn: a string clicks the message box button of
    ''' that text, an Action(Of Form) does what the user would in any other dialog.</summary>
    Sub Answer(ParamArray replies As Object())
        Dim pending As New Queue(Of Object)(replies)
        Dim answered As New HashSet(Of Form)
        Dim timer As New Timer With {.Interval = 100}
        AddHandler timer.Tick,
            Sub()
                If pending.Count = 0 Then
                    timer.Stop()
                    Return
                End If
                Dim dialog = Application.OpenForms.Cast(Of Form).FirstOrDefault(Function(d) d.Modal AndAlso d.Visible AndAlso Not answered.Contains(d))
                If dialog Is Nothing Then Return
                answered.Add(dialog)
                Dim reply = pending.Dequeue()
                Dim text = dialog.GetType().GetField("msgbox_text", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
                Seen.Add(If(text Is Nothing, dialog.GetType().Name, CStr(text.GetValue(dialog))))
                If TypeOf reply Is String Then
                    dialog.Controls.OfType(Of Button)().First(Function(b) b.Text.Replace("&", "") = CStr(reply)).PerformClick()
                Else
                    CType(reply, Action(Of Form))(dialog)
                End If
            End Sub
        timer.Start()
    End Sub

    ''' <summary>Types a path into the open or save dialog of Mono's Windows Forms and confirms it.</summary>
    Function ChooseFile(dialog As FileDialog, file As String) As Action(Of Form)
        Return Sub(form)
                   Dim flags = Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance
                   CType(GetType(FileDialog).GetField("fileNameComboBox", flags).GetValue(dialog), ComboBox).Text = file
                   CType(GetType(FileDialog).GetField("openSaveButton", flags).GetValue(dialog), Button).PerformClick()
               End Sub
    End Function
End Module
