Imports System.Reflection
Imports System.Runtime.ExceptionServices
Imports MySql.Data.MySqlClient

''' <summary>
''' Runs the installer's window on a thread of its own, answers the dialogs it opens, and fills
''' cpm.uclickfiles through the program's own CompressByte.
''' </summary>
Friend Module Harness
    ''' <summary>
    ''' The tests treat this as the program's own folder: files placed here, such as the settings
    ''' file or the connector setup, stand beside the installer's exe.
    ''' </summary>
    Friend ReadOnly ProgramFolder As String = Application.StartupPath

    Friend Function ProgramModule(name As String) As Type
        ' Assembly.GetType gives Nothing for a name it does not know, so a misspelt module name
        ' fails only at the caller's next member access. Nested names such as "My.MyProject" are
        ' written with dots, as the tests use them.
        Return GetType(ucpInstall.frmInstall).Assembly.GetType("ucpInstall." & name)
    End Function

    Friend Function CallModule(moduleName As String, method As String, ParamArray args As Object()) As Object
        ' Both public and private static methods are found, since the program's modules keep most
        ' members private. An exception raised inside the method reaches the test wrapped in a
        ' TargetInvocationException.
        Return ProgramModule(moduleName).GetMethod(method, BindingFlags.Public Or BindingFlags.NonPublic Or BindingFlags.Static).Invoke(Nothing, args)
    End Function

    ''' <summary>
    ''' The body runs on a fresh STA thread, as WinForms dialogs need. An exception there is
    ''' captured and rethrown on the calling thread with its original stack, so assertions made
    ''' inside the window fail the test normally.
    ''' </summary>
    Friend Sub OnUiThread(body As Action)
        Dim failure As ExceptionDispatchInfo = Nothing
        Dim ui As New Threading.Thread(Sub()
                                           Try
                                               body()
                                           Catch ex As Exception
                                               failure = ExceptionDispatchInfo.Capture(ex)
                                           End Try
                                       End Sub)
        ui.SetApartmentState(Threading.ApartmentState.STA)
        ui.Start()
        ' After two minutes the test fails, but the UI thread is not stopped and may keep running.
        If Not ui.Join(TimeSpan.FromMinutes(2)) Then Throw New TimeoutException("The window did not finish.")
        ' The failure is read only after Join has returned, so the write made on the other thread
        ' is seen.
        failure?.Throw()
    End Sub

    ''' <summary>Opens the installer window as the program does, runs body on it, then closes it.</summary>
    Friend Sub WithForm(body As Action(Of ucpInstall.frmInstall))
        OnUiThread(Sub()
                       Dim form As New ucpInstall.frmInstall
                       form.Show()
                       ' DoEvents lets the Load handler and the messages that Show queued run
                       ' before the body looks at the window.
                       Application.DoEvents()
                       Try
                           body(form)
                       Finally
                           ' Disposing in Finally closes the window even when an assertion in the
                           ' body throws. That exception then travels on to OnUiThread.
                           form.Dispose()
                       End Try
                   End Sub)
    End Sub

    Friend Function Find(Of T As Control)(form As Form, name As String) As T
        ' Find searches nested children as well, and Single makes the test fail when no control,
        ' or more than one control, has that name.
        Return CType(form.Controls.Find(name, True).Single(), T)
    End Function

    Friend Sub ClickButton(form As Form, name As String)
        ' PerformClick runs the Click handlers at once on this thread. A modal dialog they open
        ' blocks here until a Dialogs timer answers it.
        Find(Of Button)(form, name).PerformClick()
    End Sub

    Friend Function NewFolder() As String
        ' The "N" format gives 32 hex digits without dashes, so each call makes a new, empty
        ' folder under the temp path.
        Dim path = IO.Path.Combine(IO.Path.GetTempPath(), "ucpInstall-" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(path)
        Return path
    End Function

    Friend Function ConnectDb() As MySqlConnection
        Dim con As New MySqlConnection("SERVER=127.0.0.1;PORT=3306;UID=ucpinstall;PWD=ucpinstall;DATABASE=cpm")
        con.Open()
        Return con
    End Function

    ''' <summary>Empties cpm.uclickfiles and stores the given files, gzipped as the server keeps them.</summary>
    Friend Sub StoreFiles(ParamArray files As (Path As String, Name As String, Version As String, Content As String, Written As Date)())
        Using con = ConnectDb()
            ' Every call starts from an empty table, so each test sees only the rows it stores.
            Call New MySqlCommand("DELETE FROM uclickfiles", con).ExecuteNonQuery()
            For Each file In files
                Dim raw = Text.Encoding.UTF8.GetBytes(file.Content)
                Dim cmd As New MySqlCommand("INSERT INTO uclickfiles VALUES (@name, @path, @version, '1.0.0.0', @written, @file, @size)", con)
                cmd.Parameters.AddWithValue("@name", file.Name)
                cmd.Parameters.AddWithValue("@path", file.Path)
                cmd.Parameters.AddWithValue("@version", file.Version)
                cmd.Parameters.AddWithValue("@written", file.Written)
                ' The blob is compressed by the program's own CompressByte, so the install reads
                ' it back with the routine that matches it.
                cmd.Parameters.AddWithValue("@file", CallModule("ModUpdate", "CompressByte", raw))
                ' The size is the uncompressed UTF-8 byte count; for example "도움말" is 9 bytes,
                ' although it is 3 characters.
                cmd.Parameters.AddWithValue("@size", raw.Length)
                cmd.ExecuteNonQuery()
            Next
        End Using
    End Sub
End Module

''' <summary>
''' Answers each modal dialog that opens on this thread, in turn, and keeps the text of the
''' message boxes among them.
''' </summary>
Friend Class Dialogs
    Implements IDisposable

    ''' <summary>
    ''' Message box texts are collected in the order their boxes opened.
    ''' </summary>
    Public ReadOnly Messages As New List(Of String)
    ''' <summary>
    ''' Runs on each dialog before its reply is set, so a test can change the dialog first, as Job6
    ''' does.
    ''' </summary>
    Public Property BeforeReply As Action(Of Form)
    Private ReadOnly replies As Queue(Of DialogResult)
    ''' <summary>
    ''' A WinForms timer ticks on the thread that created it, and only while that thread pumps
    ''' messages. A modal dialog's own message loop does that pumping, so Answer runs while the
    ''' dialog is up.
    ''' </summary>
    Private ReadOnly timer As New Timer With {.Interval = 50}

    Public Sub New(ParamArray replies As DialogResult())
        ' Replies are used in the order the dialogs appear. Once the queue is empty, every further
        ' dialog gets OK.
        Me.replies = New Queue(Of DialogResult)(replies)
        AddHandler timer.Tick, AddressOf Answer
        timer.Start()
    End Sub

    Private Sub Answer(sender As Object, e As EventArgs)
        ' Not InvokeRequired keeps only the forms of this thread. ToList takes a copy first,
        ' because setting DialogResult closes the dialog and so changes OpenForms during the loop.
        For Each dialog In Application.OpenForms.Cast(Of Form)().Where(Function(f) f.Modal AndAlso f.Visible AndAlso Not f.InvokeRequired).ToList()
            If dialog.GetType().Name = "MessageBoxForm" Then
                ' Texts are read from the private msgbox_text field of the MessageBoxForm type
                ' used by Mono's WinForms. A message box of any other type is still answered, but
                ' its text is not recorded.
                Messages.Add(CStr(dialog.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(dialog)))
            End If
            BeforeReply?.Invoke(dialog)
            ' Setting DialogResult on a modal form ends its modal loop and returns that value to
            ' the code that showed it.
            dialog.DialogResult = If(replies.Count > 0, replies.Dequeue(), DialogResult.OK)
        Next
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Once the timer is disposed, dialogs opened later are no longer answered.
        timer.Dispose()
    End Sub
End Class
