Imports System.Net.Security
Imports System.Net.Sockets
Imports System.Reflection
Imports System.Security.Cryptography.X509Certificates
Imports System.Text
Imports Microsoft.Win32
Imports ucpInstall

' The jobs of the installer, each run as the program joins them. They share the server table, the
' desktop and the program's own folder, so they run one at a time.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

Public Class JobTests
    ''' <summary>
    ''' The installer's reinstall check reads this file beside the exe, so tests write it to force a
    ''' reinstall and delete it otherwise.
    ''' </summary>
    Private Shared ReadOnly IniBesideExe As String = Path.Combine(ProgramFolder, "uSuClient.ini")
    Private Shared ReadOnly Desktop As String = Environment.GetFolderPath(Environment.SpecialFolder.Desktop)
    ''' <summary>
    ''' These are the three desktop shortcut names the install can create. The tests check that they
    ''' are present or absent.
    ''' </summary>
    Private Shared ReadOnly Shortcuts As String() = {"uClick.lnk", "uClick 환경설정.lnk", "원격지원요청.lnk"}
    ''' <summary>
    ''' This is the message box text that ends a successful install.
    ''' </summary>
    Private Const Completed = "설치가 완료되었습니다."

    Public Sub New()
        ' xUnit makes a new instance for each test, so this clears the settings file and the
        ' shortcuts that earlier tests left behind. The Desktop folder is created in case the
        ' machine has none.
        File.Delete(IniBesideExe)
        Directory.CreateDirectory(Desktop)
        For Each shortcut In Shortcuts
            File.Delete(Path.Combine(Desktop, shortcut))
        Next
    End Sub

    ''' <summary>Runs the program's Main; once its window is up and idle, calls whileOpen and closes it.</summary>
    Private Shared Function RunMain(whileOpen As Action(Of frmInstall)) As List(Of String)
        ' This is set on the UI thread and read only after OnUiThread has joined that thread.
        Dim messages As List(Of String) = Nothing
        OnUiThread(Sub()
                       Using dialogs As New Dialogs(), watch As New Timer With {.Interval = 100}
                           ' Main runs the window that My.Forms makes for this thread. The watch starts once that
                           ' window's own Load handler has returned: the message boxes that Load shows pump this
                           ' thread's messages, and between two of them the window looks up and idle.
                           Dim forms = ProgramModule("My.MyProject").GetProperty("Forms", BindingFlags.NonPublic Or BindingFlags.Static).GetValue(Nothing)
                           Dim form = CType(forms.GetType().GetProperty("frmInstall").GetValue(forms), frmInstall)
                           ' The frmInstall property creates the default instance when first read,
                           ' so the Load handler is attached before Main shows the window.
                           AddHandler form.Load, Sub() watch.Start()
                           AddHandler watch.Tick, Sub()
                                                      ' The tick waits while the window is hidden or any
                                                      ' modal dialog is open, so whileOpen sees the window
                                                      ' idle.
                                                      If Not form.Visible OrElse Application.OpenForms.Cast(Of Form)().Any(Function(f) f.Modal) Then Exit Sub
                                                      ' The watch is stopped first so that whileOpen runs
                                                      ' only once.
                                                      watch.Stop()
                                                      whileOpen(form)
                                                      ' Closing the window ends Main's message loop, which
                                                      ' lets CallModule return.
                                                      form.Close()
                                                  End Sub
                           ' Main blocks until its window closes. If the window closes on its own,
                           ' as it does when startup fails, whileOpen is never called.
                           CallModule("ModInstall", "Main")
                           ' The list is taken before Dispose stops the dialog timer.
                           messages = dialogs.Messages
                       End Using
                   End Sub)
        Return messages
    End Function

    <Fact>
    Public Sub Job1_MainOpensTheWindowConnectedToTheServer()
        Dim connected As Boolean
        Dim messages = RunMain(Sub(form)
                                   ' svCon is a private static field of ModUpdate; its Open state
                                   ' shows that startup reached the server.
                                   Dim con = CType(ProgramModule("ModUpdate").GetField("svCon", BindingFlags.NonPublic Or BindingFlags.Static).GetValue(Nothing), Data.Common.DbConnection)
                                   connected = con.State = Data.ConnectionState.Open
                               End Sub)
        Assert.True(connected)
        Assert.Empty(messages)
    End Sub

    <Fact>
    Public Sub Job1_WithoutServerShowsBothFailuresAndCloses()
        ' The default settings instance is changed in memory, so Main reads the altered port.
        Dim settings = CType(ProgramModule("My.MySettings").GetProperty("Default").GetValue(Nothing), Configuration.SettingsBase)
        Dim stayedOpen As Boolean
        Try
            ' The test counts on no MySQL server listening at port 9, so both connections fail.
            settings("SVR_PORT") = "9"
            Dim messages = RunMain(Sub(form) stayedOpen = True)
            ' Both failures are reported in this order, and the window closes before the watch
            ' ever finds it idle, so stayedOpen stays False.
            Assert.Equal({"서버연결에 실패하였습니다.", "서버 데이터베이스 연결에 실패하였습니다."}, messages)
            Assert.False(stayedOpen)
        Finally
            ' The port is restored in Finally, so later tests reach the server even when an
            ' assertion fails.
            settings("SVR_PORT") = "3306"
        End Try
    End Sub

    <Fact>
    Public Sub Job2_SettingsBesideTheExeMarkReinstall()
        Dim vm As New SuClientDownLoadViewModel(Nothing)
        Dim raised As New List(Of String)
        ' The view model raises PropertyChanged with the install mode's label as the property
        ' name. The final assertion expects one event for each InstallCheck call.
        AddHandler vm.PropertyChanged, Sub(sender, e) raised.Add(e.PropertyName)
        Try
            ' With no settings file beside the exe, InstallCheck reports a first install.
            vm.InstallCheck()
            Assert.False(vm.isReInstall)
            ' Section and key names are matched without case, and spaces around them are trimmed.
            File.WriteAllText(IniBesideExe, "[FTP]" & vbCrLf & "05=csudata" & vbCrLf & " [client] " & vbCrLf & " 05 = csudata " & vbCrLf)
            vm.InstallCheck()
            Assert.True(vm.isReInstall)
            ' The key must be in the Client section.
            File.WriteAllText(IniBesideExe, "[Client]" & vbCrLf & "06=0" & vbCrLf & "[FTP]" & vbCrLf & "05=csudata" & vbCrLf)
            vm.InstallCheck()
            Assert.False(vm.isReInstall)
            ' Three checks raise three events, in order: first install, reinstall, then first
            ' install again.
            Assert.Equal({"기본설치", "재설치", "기본설치"}, raised)
        Finally
            File.Delete(IniBesideExe)
        End Try
    End Sub

    ''' <summary>Clicks 설치 시작 into folder, answering the dialogs in turn, and returns their texts.</summary>
    Private Shared Function Install(folder As String, shortcuts As Boolean, check As Action(Of frmInstall), ParamArray replies As DialogResult()) As List(Of String)
        Dim messages As List(Of String) = Nothing
        WithForm(Sub(form)
                     ' The path and the shortcut box are set before the click, because the install
                     ' reads them when it starts.
                     form.txtInstallPath.Text = folder
                     Find(Of CheckBox)(form, "chkShortCutFile").Checked = shortcuts
                     ' The Dialogs are created before the click so that their timer answers the
                     ' dialogs the click handler opens.
                     Using dialogs As New Dialogs(replies)
                         ClickButton(form, "btnInstall")
                         messages = dialogs.Messages
                     End Using
                     ' check runs after the dialogs are disposed, while the window is still open,
                     ' so it sees the final list, counter and bar.
                     check?.Invoke(form)
                 End Sub)
        Return messages
    End Function

    <Fact>
    Public Sub Job3_FreshInstallWritesEachFileShortcutsAndSettings()
        ' An empty path puts the file in the install folder itself. "\Sub" puts it in a subfolder.
        ' The dates become the files' write times.
        StoreFiles(("", "ucpMain.exe", "V00010001", "main", #2024-01-02 03:04:05#),
                   ("\Sub", "help.txt", "V00010002", "도움말", #2023-05-06 07:08:09#))
        ' The "bin" folder does not exist yet, so the install has to create it along with Sub.
        Dim folder = Path.Combine(NewFolder(), "bin")

        Dim messages = Install(folder, True,
                               Sub(form)
                                   ' Each file is logged as "DownLoad - " plus its target, which
                                   ' the program joins with a backslash.
                                   Assert.Equal({"DownLoad - " & folder & "\ucpMain.exe", "DownLoad - " & folder & "\Sub\help.txt"},
                                                Find(Of ListBox)(form, "lbProcess").Items.Cast(Of String)())
                                   ' After both rows, the counter reads "2 of 2" and the bar is
                                   ' full.
                                   Assert.Equal("2 of 2", Find(Of Label)(form, "lblCnt").Text)
                                   Assert.Equal(100, Find(Of ProgressBar)(form, "Bar1").Value)
                               End Sub, DialogResult.Yes)

        Assert.Equal({"uSuclient.ini 파일을 생성하시겠습니까?", Completed}, messages)
        Assert.Equal("main", File.ReadAllText(Path.Combine(folder, "ucpMain.exe")))
        ' The last-write time comes from the stored write-time column, not from the moment of the
        ' install.
        Assert.Equal(#2024-01-02 03:04:05#, File.GetLastWriteTime(Path.Combine(folder, "ucpMain.exe")))
        Assert.Equal("도움말", File.ReadAllText(Path.Combine(folder, "Sub", "help.txt")))
        Assert.Equal(#2023-05-06 07:08:09#, File.GetLastWriteTime(Path.Combine(folder, "Sub", "help.txt")))
        ' The shortcut stub writes plain "TargetPath=" lines, so the target can be checked in the
        ' file text. ucpSetup.exe and RemoteClient.exe are shortcut targets even though the table
        ' holds neither.
        Assert.Contains("TargetPath=" & folder & "\ucpMain.exe", File.ReadAllText(Path.Combine(Desktop, "uClick.lnk")))
        Assert.Contains("TargetPath=" & folder & "\ucpSetup.exe", File.ReadAllText(Path.Combine(Desktop, "uClick 환경설정.lnk")))
        Assert.Contains("TargetPath=" & folder & "\RemoteClient.exe", File.ReadAllText(Path.Combine(Desktop, "원격지원요청.lnk")))
        ' The settings file is read as code page 949, the encoding it is written in.
        Assert.Contains("05=csudata", File.ReadAllText(Path.Combine(folder, "uSuClient.ini"), Encoding.GetEncoding(949)))
    End Sub

    <Fact>
    Public Sub Install_OverItsFolderSetsOldFilesAsideAndMakesNoShortcutsUnchecked()
        StoreFiles(("", "ucpMain.exe", "V00010001", "new", #2024-01-02 03:04:05#))
        Dim folder = NewFolder()
        File.WriteAllText(Path.Combine(folder, "ucpMain.exe"), "old")
        File.WriteAllText(Path.Combine(folder, "uSuClient.ini"), "kept")

        ' The shortcut box is unchecked, and No answers the question about overwriting the
        ' existing settings file.
        Dim messages = Install(folder, False, Nothing, DialogResult.No)

        ' The prompt is matched exactly, including its CrLf and the trailing space.
        Assert.Equal({String.Format("uSuclient.ini파일이 존재합니다.{0} 덮어씌우겠습니까? ", vbCrLf), Completed}, messages)
        Assert.Equal("new", File.ReadAllText(Path.Combine(folder, "ucpMain.exe")))
        ' GetFiles throws when DeletedFiles is missing. So this checks that the folder was made
        ' and is empty after a successful install.
        Assert.Empty(Directory.GetFiles(Path.Combine(folder, "DeletedFiles")))
        ' Answering No leaves the existing settings file as it was.
        Assert.Equal("kept", File.ReadAllText(Path.Combine(folder, "uSuClient.ini")))
        Assert.DoesNotContain(Shortcuts, Function(name) File.Exists(Path.Combine(Desktop, name)))
    End Sub

    <Fact>
    Public Sub Install_ReinstallWritesOnlyNewVersionsAndNoShortcutsOrSettings()
        ' Under reinstall, the row with version V00009999 is expected to be skipped, while the
        ' V00010001 row is written.
        StoreFiles(("", "new.dll", "V00010001", "new", #2024-01-02 03:04:05#),
                   ("", "old.dll", "V00009999", "old", #2024-01-02 03:04:05#))
        ' A Client section with this key beside the exe turns the install into a reinstall.
        File.WriteAllText(IniBesideExe, "[Client]" & vbCrLf & "05=csudata" & vbCrLf)
        Dim folder = NewFolder()

        ' No replies are queued: a reinstall asks nothing and shows only the completion message.
        ' Shortcuts stay absent even though the box is checked.
        Assert.Equal({Completed}, Install(folder, True, Nothing))
        Assert.True(File.Exists(Path.Combine(folder, "new.dll")))
        Assert.False(File.Exists(Path.Combine(folder, "old.dll")))
        Assert.False(File.Exists(Path.Combine(folder, "uSuClient.ini")))
        Assert.DoesNotContain(Shortcuts, Function(name) File.Exists(Path.Combine(Desktop, name)))
    End Sub

    <Fact>
    Public Sub Install_StopsWithItsMessageWhenUcpMainStaysOpenOrAFileFailsTwice()
        StoreFiles(("", "ucpMain.exe", "V00010001", "new", #2024-01-02 03:04:05#))
        Dim folder = NewFolder()
        ' A running ucpMain that does not close holds the install off.
        Dim ucpMain = Path.Combine(NewFolder(), "ucpMain")
        ' The copy of sleep is named ucpMain, so the running process carries the name the
        ' installer looks for. Its argument keeps it alive for 60 seconds.
        File.Copy("/bin/sleep", ucpMain)
        Using running = Process.Start(ucpMain, "60")
            Try
                ' The install stops with this one message and asks nothing more.
                Assert.Equal({"※ uClick 메인(ucpMain)이 종료되지 않았습니다."}, Install(folder, True, Nothing))
            Finally
                ' The process is killed in Finally so that it never outlives a failed assertion.
                running.Kill()
            End Try
        End Using
        ' Nothing was written, not even a DeletedFiles folder.
        Assert.Empty(Directory.GetFileSystemEntries(folder))

        ' A blob that is no gzip fails twice: the install stops there, and the old file stays set aside.
        File.WriteAllText(Path.Combine(folder, "ucpMain.exe"), "old")
        Using con = ConnectDb(), corrupt As New MySql.Data.MySqlClient.MySqlCommand("UPDATE uclickfiles SET uf_file = @file", con)
            ' These eight bytes do not begin with gzip's 1F 8B header, so decompression fails for
            ' every row.
            corrupt.Parameters.AddWithValue("@file", New Byte() {1, 2, 3, 4, 0, 0, 0, 0})
            corrupt.ExecuteNonQuery()
        End Using
        ' The failure message starts with its text and then names the file that failed.
        Assert.StartsWith("설치에 실패하였습니다." & vbCrLf & folder & "\ucpMain.exe", Assert.Single(Install(folder, True, Nothing)))
        ' Exactly one file sits in DeletedFiles, and it holds the old content. Its name is not
        ' fixed here, so it is taken with Single.
        Assert.Equal("old", File.ReadAllText(Assert.Single(Directory.GetFiles(Path.Combine(folder, "DeletedFiles")))))
    End Sub

    <Fact>
    Public Sub Install_EmptyTableStopsSilently()
        ' Called without rows, StoreFiles only empties the table.
        StoreFiles()
        Dim folder = NewFolder()
        ' An empty table brings no dialog at all and leaves the counter blank.
        Assert.Empty(Install(folder, True, Sub(form) Assert.Equal("", Find(Of Label)(form, "lblCnt").Text)))
        Assert.False(File.Exists(Path.Combine(folder, "uSuClient.ini")))
    End Sub

    <Fact>
    Public Sub Job4_SuClientButtonWritesSettingsIntoAnInstalledFolderOnYes()
        StoreFiles()
        Dim folder = NewFolder()
        Dim ini = Path.Combine(folder, "uSuClient.ini")
        WithForm(Sub(form)
                     ' A folder that does not exist makes the button ask for the uClick install
                     ' first.
                     form.txtInstallPath.Text = Path.Combine(folder, "missing")
                     Using dialogs As New Dialogs()
                         ClickButton(form, "btnSuClient")
                         Assert.Equal({"uClick설치를 먼저 진행해주세요."}, dialogs.Messages)
                     End Using

                     form.txtInstallPath.Text = folder
                     ' No declines, so no settings file is written.
                     Using dialogs As New Dialogs(DialogResult.No)
                         ClickButton(form, "btnSuClient")
                     End Using
                     Assert.False(File.Exists(ini))

                     Using dialogs As New Dialogs(DialogResult.Yes)
                         ClickButton(form, "btnSuClient")
                     End Using
                 End Sub)
        ' The file is read after the window is gone, as code page 949.
        Dim written = File.ReadAllText(ini, Encoding.GetEncoding(949))
        Assert.Contains("[Client]", written)
        Assert.Contains("05=csudata", written)
    End Sub

    <Fact>
    Public Sub Job5_ConnectorSetupStartsOnlyWhenRegisteredWithoutThatVersion()
        ' Under Mono this key lives in the registry emulation. The test requires it to be absent
        ' at the start and deletes its whole tree at the end.
        Const UninstallKey = "SOFTWARE\Microsoft\Windows\CurrentVersion\Uninstall"
        Dim setup = Path.Combine(ProgramFolder, "MySqlOdbc3.51.12Setup.exe")
        Dim marker = Path.Combine(NewFolder(), "started")
        ' The fake setup is a shell script that only creates the marker file, so a start can be
        ' detected.
        File.WriteAllText(setup, "#!/bin/sh" & vbLf & "touch '" & marker & "'" & vbLf)
        ' chmod makes the script executable so that Process.Start can run it.
        Process.Start("chmod", "+x """ & setup & """").WaitForExit()
        Dim started = Function()
                          CallModule("ModUpdate", "Connector_Install")
                          ' The test waits a second so the script has time to run before the
                          ' marker is checked. The marker is then removed so that the next call
                          ' starts clean.
                          Threading.Thread.Sleep(1000)
                          Dim wasStarted = File.Exists(marker)
                          File.Delete(marker)
                          Return wasStarted
                      End Function
        Assert.Null(Registry.LocalMachine.OpenSubKey(UninstallKey))
        Try
            ' With nothing registered, the setup does not start.
            Assert.False(started())
            Using odbc = Registry.LocalMachine.CreateSubKey(UninstallKey & "\odbc")
                odbc.SetValue("DisplayName", "MySQL Connector/ODBC 3.51")
                odbc.SetValue("DisplayVersion", "3.51.11")
                ' A registered 3.51.11 makes Connector_Install start the setup.
                Assert.True(started())
                odbc.SetValue("DisplayVersion", "3.51.12")
                ' With version 3.51.12 registered, the setup is not started again.
                Assert.False(started())
            End Using
        Finally
            Registry.LocalMachine.DeleteSubKeyTree(UninstallKey, False)
            File.Delete(setup)
        End Try
    End Sub

    <Fact>
    Public Sub Job6_PathBoxButtonsTakeTheChosenFolderOrTheDefault()
        Dim chosen = NewFolder()
        WithForm(Sub(form)
                     Dim box = form.txtInstallPath
                     ' In the TextBoxX stub the custom buttons are children of the box, and their
                     ' text is the Symbol. Single needs the two symbols to differ.
                     Dim boxButton = Function(symbol As String) box.Controls.OfType(Of Button)().Single(Function(b) b.Text = symbol)

                     Using dialogs As New Dialogs(DialogResult.OK)
                         ' The folder is picked on the dialog that the form opened, as a click in its tree would.
                         dialogs.BeforeReply = Sub(dialog)
                                                   ' The private owner field of Mono's folder browser
                                                   ' form leads back to the FolderBrowserDialog.
                                                   ' Setting SelectedPath there before OK acts like a
                                                   ' pick in the tree.
                                                   Dim owner = dialog.GetType().GetField("owner", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(dialog)
                                                   CType(owner, FolderBrowserDialog).SelectedPath = chosen
                                               End Sub
                         boxButton(box.ButtonCustom.Symbol).PerformClick()
                     End Using
                     Assert.Equal(chosen, box.Text)

                     boxButton(box.ButtonCustom2.Symbol).PerformClick()
                     ' The second button puts back the default install path.
                     Assert.Equal("C:\uClick\bin", box.Text)
                 End Sub)
    End Sub

    <Fact>
    Public Sub Job7_TitleDragsTheWindowAndExitClosesIt()
        WithForm(Sub(form)
                     Dim title = Find(Of Label)(form, "lblTitle")
                     Dim raise = Sub(name As String, x As Integer, y As Integer)
                                     ' The protected OnMouseDown and OnMouseMove are invoked
                                     ' through reflection, raising the label's events as a real
                                     ' mouse would.
                                     GetType(Control).GetMethod(name, BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(title, {New MouseEventArgs(MouseButtons.Left, 1, x, y, 0)})
                                 End Sub
                     Dim start = form.Location
                     raise("OnMouseDown", 10, 10)
                     raise("OnMouseMove", 40, 30)
                     ' The pointer moved from (10, 10) to (40, 30), so the window must move by
                     ' (30, 20).
                     Assert.Equal(New Drawing.Point(start.X + 30, start.Y + 20), form.Location)

                     ClickButton(form, "btnExit")
                     ' Exit may either hide the window or dispose it, so both outcomes pass.
                     Assert.True(form.IsDisposed OrElse Not form.Visible)
                 End Sub)
    End Sub

    ''' <summary>
    ''' Runs run/ucpInstall.exe as a user would, from the work folder, with the download host behind the
    ''' proxy at the given port of this machine. Started tells whether it started ucpInstall.exe from its
    ''' install folder.
    ''' </summary>
    Private Shared Function Bootstrap(work As String, port As Integer) As (ExitCode As Integer, Output As String, Started As Boolean)
        Dim started = False
        Dim info As New ProcessStartInfo("mono", """" & Path.Combine(work, "run", "ucpInstall.exe") & """") With {
            .WorkingDirectory = work, .UseShellExecute = False, .RedirectStandardError = True}
        ' All HTTP traffic goes to this port. Port 9 is taken as one where nothing listens, so
        ' every download fails.
        info.EnvironmentVariables("http_proxy") = "http://127.0.0.1:" & port
        ' Mono's user certificate store sits under XDG_CONFIG_HOME, so only the certificate added
        ' under work/config is trusted.
        info.EnvironmentVariables("XDG_CONFIG_HOME") = Path.Combine(work, "config")
        ' The installer started from the install folder is found by searching for this path, as
        ' UTF-8 bytes, in each process's /proc cmdline.
        Dim launched = Encoding.UTF8.GetBytes(Path.Combine(work, "uClick클라이언트설치", "ucpInstall.exe"))
        Using bootstrapper = Process.Start(info)
            ' The started installer shares the error stream, so it ends when both have exited.
            Dim output = bootstrapper.StandardError.ReadToEndAsync()
            ' /proc is polled every 20 ms until the error stream ends.
            Do Until output.Wait(20)
                ' Only the numeric folders under /proc are processes.
                For Each proc In Directory.GetDirectories("/proc").Where(Function(d) Path.GetFileName(d).All(AddressOf Char.IsDigit))
                    Try
                        Dim commandLine = File.ReadAllBytes(Path.Combine(proc, "cmdline"))
                        ' Every offset where the path could fit is compared. When cmdline is
                        ' shorter than the path, the count is negative, and Range throws an
                        ' ArgumentOutOfRangeException, which the filter below catches.
                        If Enumerable.Range(0, commandLine.Length - launched.Length + 1).Any(Function(i) commandLine.Skip(i).Take(launched.Length).SequenceEqual(launched)) Then
                            started = True
                            ' The started installer is killed so that it releases the shared error
                            ' stream and the loop can end.
                            Process.GetProcessById(CInt(Path.GetFileName(proc))).Kill()
                        End If
                    Catch ex As Exception When TypeOf ex Is IOException OrElse TypeOf ex Is ArgumentException OrElse TypeOf ex Is UnauthorizedAccessException
                    End Try
                Next
            Loop
            bootstrapper.WaitForExit()
            ' The exit code is the bootstrapper's own, not that of the installer it started.
            Return (bootstrapper.ExitCode, output.Result, started)
        End Using
    End Function

    ''' <summary>
    ''' Serves the files under site as the download host over https, with a certificate for the host
    ''' that only work/config trusts, behind a proxy that tunnels each CONNECT to it.
    ''' </summary>
    Private Shared Function ServeDownloadHost(work As String, site As String) As TcpListener
        ' This makes a one-day self-signed certificate for downloads.example, exports it with an
        ' empty password, and adds it to the user store under work/config. All output is
        ' discarded.
        Dim info As New ProcessStartInfo("bash", "-c ""(openssl req -x509 -newkey rsa:2048 -nodes -keyout host.key -out host.crt -days 1 -subj /CN=downloads.example -addext subjectAltName=DNS:downloads.example" &
                                         " && openssl pkcs12 -export -legacy -in host.crt -inkey host.key -out host.pfx -passout pass: && cert-sync --user host.crt) >/dev/null 2>&1""") With {
            .WorkingDirectory = work, .UseShellExecute = False}
        info.EnvironmentVariables("XDG_CONFIG_HOME") = Path.Combine(work, "config")
        Process.Start(info).WaitForExit()
        ' The empty password matches the one used when the certificate was exported.
        Dim certificate As New X509Certificate2(Path.Combine(work, "host.pfx"), "")

        Dim readHead = Function(stream As Stream)
                           Dim head As New StringBuilder
                           ' The head is read byte by byte up to the blank line that ends HTTP
                           ' headers, with a limit of 4096 characters.
                           Do Until head.ToString().EndsWith(vbCrLf & vbCrLf) OrElse head.Length > 4096
                               head.Append(ChrW(stream.ReadByte()))
                           Loop
                           Return head.ToString()
                       End Function
        ' Port 0 lets the system choose a free port, which callers read back from LocalEndpoint.
        Dim listener As New TcpListener(Net.IPAddress.Loopback, 0)
        listener.Start()
        Dim serve As New Threading.Thread(Sub()
                                              Try
                                                  Do
                                                      Using client = listener.AcceptTcpClient(), tunnel = client.GetStream()
                                                          ' Any request other than a CONNECT to the host on
                                                          ' port 443 is dropped without a reply, so plain http
                                                          ' fetches fail.
                                                          If Not readHead(tunnel).StartsWith("CONNECT downloads.example:443 ") Then Continue Do
                                                          Dim established = Encoding.ASCII.GetBytes("HTTP/1.1 200 Connection established" & vbCrLf & vbCrLf)
                                                          ' After the 200 reply, TLS runs over the same
                                                          ' stream, as a tunnel would carry it.
                                                          tunnel.Write(established, 0, established.Length)
                                                          Using tls As New SslStream(tunnel)
                                                              tls.AuthenticateAsServer(certificate)
                                                              Dim body = File.ReadAllBytes(Path.Combine(site, readHead(tls).Split(" "c)(1).TrimStart("/"c)))
                                                              ' Each connection serves one file, and Connection:
                                                              ' close tells the client that no second request
                                                              ' follows.
                                                              Dim head = Encoding.ASCII.GetBytes("HTTP/1.1 200 OK" & vbCrLf & "Content-Length: " & body.Length & vbCrLf & "Connection: close" & vbCrLf & vbCrLf)
                                                              tls.Write(head, 0, head.Length)
                                                              tls.Write(body, 0, body.Length)
                                                          End Using
                                                      End Using
                                                  Loop
                                              Catch
                                              End Try
                                          End Sub) With {.IsBackground = True}
        serve.Start()
        Return listener
    End Function

    <Fact>
    Public Sub Job8_BootstrapDownloadsItsFilesAndStartsTheInstallerFromThere()
        Dim work = NewFolder()
        Dim installFolder = Path.Combine(work, "uClick클라이언트설치")
        Directory.CreateDirectory(Path.Combine(work, "run"))
        ' The bootstrapper runs from a copy in work/run with only the MySql library beside it.
        For Each name In {"ucpInstall.exe", "MySql.Data.dll"}
            File.Copy(Path.Combine(ProgramFolder, name), Path.Combine(work, "run", name))
        Next

        ' With the host not served, the download's exception ends the run.
        Dim unserved = Bootstrap(work, 9)
        Assert.NotEqual(0, unserved.ExitCode)
        ' The unhandled download exception shows up on the error stream.
        Assert.Contains("WebException", unserved.Output)
        Assert.False(unserved.Started)

        Dim site = Path.Combine(work, "site")
        Dim served = Directory.CreateDirectory(Path.Combine(site, "EMR", "uClick", "InstallProgram")).FullName
        Dim files = {"ucpInstall.exe", "DevComponents.DotNetBar2.dll", "MySql.Data.dll", "mysql-connector-net-6.9.11.msi", "MySqlOdbc3.51.12Setup.exe"}
        ' The first three files are real binaries copied from the program folder. The other two
        ' get their own name as placeholder content.
        For Each name In files.Take(3)
            File.Copy(Path.Combine(ProgramFolder, name), Path.Combine(served, name))
        Next
        For Each name In files.Skip(3)
            File.WriteAllText(Path.Combine(served, name), name)
        Next
        ' The host is asked for over https only.
        Dim proxy = ServeDownloadHost(work, site)
        Try
            ' The proxy's port is read from the listener's LocalEndpoint.
            Dim downloaded = Bootstrap(work, CType(proxy.LocalEndpoint, Net.IPEndPoint).Port)
            Assert.Equal(0, downloaded.ExitCode)
            Assert.True(downloaded.Started)
        Finally
            proxy.Stop()
        End Try
        For Each name In files
            ' Each downloaded file must match its served copy byte for byte.
            Assert.Equal(File.ReadAllBytes(Path.Combine(served, name)), File.ReadAllBytes(Path.Combine(installFolder, name)))
        Next

        ' With the three important files there, nothing is downloaded: it only starts the installer.
        Dim again = Bootstrap(work, 9)
        Assert.Equal(0, again.ExitCode)
        Assert.True(again.Started)
    End Sub
End Class
