Imports System.Drawing
Imports System.Runtime.InteropServices
Imports System.Text
Imports DevComponents.DotNetBar.SuperGrid
Imports MySql.Data.MySqlClient
Imports System.IO
Imports System.IO.Compression
Imports Microsoft.Win32
Imports System.IO.Path
Imports System.Net.WebClient

Module ModUpdate

    ''' <summary>
    ''' Module-wide MySQL connection; nothing in this module assigns it, so callers set it, for
    ''' example by passing it ByRef to myConnection.
    ''' </summary>
    Friend svCon As MySql.Data.MySqlClient.MySqlConnection

#Region "API"
    '-------------------------------- DLL ----------------------------------------------------------
    Private Declare Function GetPrivateProfileString Lib "kernel32.dll" Alias "GetPrivateProfileStringA" (ByVal lpApplicationName As String, ByVal lpKeyName As String, ByVal lpDefault As String, ByVal lpReturnedString As StringBuilder, ByVal nSize As Integer, ByVal lpFileName As String) As Integer
    ''' <summary>
    ''' The A aliases select the ANSI entry points, so section, key and value strings are marshalled
    ''' as ANSI text.
    ''' </summary>
    Private Declare Function WritePrivateProfileString Lib "kernel32.dll" Alias "WritePrivateProfileStringA" (ByVal lpApplicationName As String, ByVal lpKeyName As String, ByVal lpString As String, ByVal lpFileName As String) As Integer
    Private Declare Function SendMessage Lib "user32" Alias "SendMessageA" (ByVal hWnd As IntPtr, ByVal uMsg As Integer, ByVal WParam As IntPtr, ByVal LParam As IntPtr) As Integer
    Private Declare Function FindWindow Lib "user32.dll" Alias "FindWindowA" (ByVal lpClassName As String, ByVal lpWindowName As String) As IntPtr
#End Region

#Region "클라이언트설정 값 읽기"
    'lpApplicationName : 읽기를 원하는 문자열이 들어있는 섹션(Section) etc. [uSuClient]

    Public Sub IniFile_Write(iniFile As String, ByVal section As String, ByVal key As String, ByVal value As String)
        ' The API's return value is ignored, so a failed write goes unnoticed by the caller.
        WritePrivateProfileString(section, key, value, iniFile)
    End Sub

    ''' <summary>
    ''' The buffer holds 255 characters, so longer values come back truncated, and a missing section
    ''' or key yields the empty default.
    ''' </summary>
    Public Function IniFile_Read(iniFile As String, ByVal iniSec As String, ByVal iniCode As String) As String
        Dim ReturnString = New StringBuilder(255)
        Dim strDefault = ""

        GetPrivateProfileString(iniSec, iniCode, strDefault, ReturnString, 255,
        iniFile)

        Return ReturnString.ToString
    End Function

    ''' <summary>
    '''청구서 업로드 경로, 청구서 다운로드 경로, uLink6 다운로드 경로
    ''' </summary>
    Public Function clientSetupRead(ByVal iniSec As String, ByVal iniCode As String) As String
        ' Same lookup as IniFile_Read, but the file is always uSuClient.ini in the application's
        ' startup folder.
        Dim lpFileName = Application.StartupPath + "\uSuClient.ini"
        Dim ReturnString = New StringBuilder(255)
        Dim strDefault = ""

        GetPrivateProfileString(iniSec, iniCode, strDefault, ReturnString, 255, lpFileName)

        Return ReturnString.ToString
    End Function
#End Region

    ''' <summary>
    ''' http 파일 다운로드 클릭소프트 폴더 전용 함수
    ''' </summary>
    Sub IxneNex_HTTPDownLoad(httpFilePath As String, DownFilePath As String)
        ' httpFilePath is appended as is, so callers pass a leading backslash, as Main does with
        ' "\" plus the file name.
        Dim url As String = "https://downloads.example/EMR/uClick/InstallProgram" + httpFilePath
        ' No credentials, progress UI shown, a 100000 ms (100 s) connection timeout, and any
        ' existing file is overwritten; failures raise to the caller.
        My.Computer.Network.DownloadFile(
          url, DownFilePath, "", "", True, 100000, True)
    End Sub


    Public ReadOnly Property InstallDirectory As String
        Get
            ' Reading this property has a side effect: the InstallProgram subfolder of the startup
            ' path is created if it is missing.
            Dim dirInfo = New DirectoryInfo(String.Format("{0}\InstallProgram", Application.StartupPath))
            If Not dirInfo.Exists Then
                dirInfo.Create()
            End If
            Return dirInfo.FullName
        End Get
    End Property

    ''' <summary>
    ''' The connection string names no database, so later calls choose one through the DBNm or
    ''' DBName arguments of the query helpers.
    ''' </summary>
    Friend Function myConnection(ByRef Con As MySql.Data.MySqlClient.MySqlConnection, Server As String, Port As String, UID As String, Pwd As String) As Boolean

        Dim CnStr As String
        Try
            CnStr = "SERVER=" & Server & ";"
            CnStr &= "PORT=" & Port & ";"
            CnStr &= "UID=" & UID & ";"
            CnStr &= "PWD=" & Pwd & ";"
            ' Lets SQL text use @-prefixed user variables without the connector treating them as
            ' missing parameters.
            CnStr &= "ALLOW USER VARIABLES=TRUE;"

            Con = New MySqlConnection
            Con.ConnectionString = CnStr
            Con.Open()
        Catch ex As Exception
            ' Any failure, including a bad string or an unreachable server, is reported with a
            ' message box and turned into False instead of an exception.
            MsgBox("서버연결에 실패하였습니다.")
            Return False
        End Try

        Return True
    End Function

    Function My_SELECT(ByVal tCon As MySql.Data.MySqlClient.MySqlConnection, ByVal SQuery As String,
                       Optional DBNm As String = "") As DataTable
        Dim RtTable As DataTable
        Dim da As MySqlDataAdapter = New MySqlDataAdapter
        Dim cmd As MySqlCommand = New MySqlCommand With {
            .CommandTimeout = 300 '기본 30초는 네트워크 지연시간이 있을 수 있으므로 설정
        }

        RtTable = New DataTable
        cmd.Connection = tCon

        ' The switch happens only when a name is given and differs case-insensitively, and it
        ' changes the current database of the shared connection for every later call.
        If DBNm <> "" AndAlso UCase(tCon.Database) <> UCase(DBNm) Then tCon.ChangeDatabase(DBNm)
        cmd.CommandText = SQuery
        da.SelectCommand = cmd
        ' Query errors are not caught here and reach the caller.
        da.Fill(RtTable)

        My_SELECT = RtTable
    End Function

    Public Sub My_EXECUTE(ByVal tCon As MySql.Data.MySqlClient.MySqlConnection, ByVal SQuery As String,
                          Optional DBNm As String = "")

        Dim Excute As MySqlCommand = New MySqlCommand With {
            .CommandTimeout = 300
        }

        Excute.Connection = tCon

        ' Uses the same database-switch rule as My_SELECT; ExecuteNonQuery errors propagate to the
        ' caller.
        If DBNm <> "" AndAlso UCase(tCon.Database) <> UCase(DBNm) Then tCon.ChangeDatabase(DBNm)
        Excute.CommandText = SQuery
        Excute.ExecuteNonQuery()
    End Sub

    ''' <summary>
    ''' The parameter is untyped and passed ByRef, so any connection-like object works late-bound,
    ''' and the caller's variable is cleared; calling it again with Nothing does nothing.
    ''' </summary>
    Friend Sub ConClose(ByRef Con)
        If Not Con Is Nothing Then
            If Con.State = ConnectionState.Open Then Con.Close()
            Con.Dispose()
        End If
        Con = Nothing
    End Sub

    Public Function byteToBlobField(tCon As MySql.Data.MySqlClient.MySqlConnection,
                               Sql As String, Buffer As Byte(), Optional DBName As String = "cpm") As Boolean
        Dim Excute As New MySqlCommand

        ' Buffer is bound as a single binary parameter, so Sql is expected to reference that
        ' placeholder where the blob belongs.
        Excute.Parameters.Add("?", MySqlDbType.Binary).Value = Buffer

        ' Unlike My_SELECT, this comparison is case-sensitive and runs outside the Try, so a
        ' failing database switch raises to the caller.
        If tCon.Database <> DBName Then tCon.ChangeDatabase(DBName)
        Excute.Connection = tCon

        Excute.CommandText = Sql
        Excute.CommandType = CommandType.Text
        Try
            Excute.ExecuteNonQuery()
        Catch ex As Exception
            ' Only the execution step is guarded; its error text is shown and the method returns
            ' False.
            MsgBox(ex.Message)
            Return False
        End Try
        Return True
    End Function

    Friend Function FindWindowClose(Optional ByVal lpClassName As String = Nothing, Optional ByVal lpWindowName As String = Nothing) As Boolean
        Dim WinHwnd As IntPtr
        Dim Sw As New Stopwatch
        Dim Result As Boolean = True

        Sw.Start()
        Do
            ' Nothing for either argument leaves that criterion unrestricted, so the first window
            ' matching the other one is found.
            WinHwnd = FindWindow(lpClassName, lpWindowName) ' 프로그램 핸들(메모리 핸들) 찾기. 0은 못찾았다는 것.
            If WinHwnd = 0 Then Exit Do ' 이 프로그램 이 실행 중 인가?
            ' The loop keeps re-sending until no matching window remains; after 5000 ms it gives
            ' up and reports False.
            If Sw.ElapsedMilliseconds >= 5000 Then
                Result = False
                Exit Do
            End If

            SendMessage(WinHwnd, 16, 0, 0) ' 실행중이면, 이 프로그램을 종료시키라는 윈도우 메시지 전송
        Loop
        Sw.Stop()
        Sw.Reset()

        Return Result
    End Function

    ''' <summary>
    ''' ProcessName is the process name without extension; each matching process gets its own
    ''' 5-second wait because the stopwatch is reset per process.
    ''' </summary>
    Friend Function ProcessClose(ByVal ProcessName As String)
        Dim result = True
        Dim sw As New Stopwatch
        Dim processes = Process.GetProcessesByName(ProcessName)
        For Each p In processes
            SendMessage(p.MainWindowHandle, 16, 0, 0)
            sw.Start()
            Do
                If p.HasExited Then
                    Exit Do
                End If

                If sw.ElapsedMilliseconds >= 5000 Then
                    ' A single process that outlives its wait makes the whole call return False,
                    ' while the remaining processes are still handled.
                    result = False
                    Exit Do
                End If
            Loop
            sw.Stop()
            sw.Reset()
        Next

        Return result
    End Function

#Region "클라이언트전체 버전업데이트"
    ''' <summary>
    ''' 파일을 ByteArray로 변환한 후 압축, 압축하지않으면 DataCenter Socket 전송시 오류
    ''' </summary>
    Public Function CompressByte(ByVal Buf As Byte()) As Byte()
        Try
            Using memStream = New MemoryStream()
                ' leaveOpen is True so that disposing the GZip stream, which writes the final
                ' block and trailer, leaves memStream readable for ToArray.
                Using zpStream = New GZipStream(memStream, CompressionMode.Compress, True)
                    zpStream.Write(Buf, 0, Buf.Length)
                End Using
                Return memStream.ToArray()
            End Using

        Catch e As ApplicationException
            MessageBox.Show(e.Message, "An Error occured during compression",
                            MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
        Return Buf
    End Function

    Public Sub DecompressFile_FromByte(ByVal Buf As Byte(), ByVal destinationFile As String)
        Dim DestinationStream As FileStream = Nothing
        Dim compressedStream As GZipStream = Nothing
        Dim lenBytes As Byte()
        Dim ms As New MemoryStream(Buf)
        Try
            compressedStream = New GZipStream(ms, CompressionMode.Decompress, True)
            lenBytes = New Byte(4) {}
            ' A gzip stream ends with the uncompressed length as four little-endian bytes; that
            ' value sizes the output buffer before decompressing.
            Dim nPos As Integer = ms.ToArray().Length - 4
            ms.Position = nPos
            ms.Read(lenBytes, 0, 4)
            ms.Position = 0
            Dim nLen As Integer = BitConverter.ToInt32(lenBytes, 0)
            ' The buffer gets nLen plus 101 slots; for a trailer of 1000 that is 1101 bytes.
            Dim buffer As Byte() = New Byte(nLen + 100) {}
            Dim offset As Integer = 0
            Dim total As Integer = 0
            While True
                ' Reads at most 100 bytes at a time and moves the write offset forward until the
                ' stream reports no more data.
                Dim bytesRead As Integer = compressedStream.Read(buffer, offset, 100)
                If bytesRead = 0 Then
                    Exit While
                End If
                offset += bytesRead
                total += bytesRead
            End While
            ' Create the decompressed file
            DestinationStream = New FileStream(destinationFile, FileMode.Create)
            DestinationStream.Write(buffer, 0, total)
            DestinationStream.Flush()
        Catch e As ApplicationException
            MessageBox.Show(e.Message, "An Error occured during compression",
                            MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            If ms IsNot Nothing Then
                ms.Close()
            End If
            If compressedStream IsNot Nothing Then
                compressedStream.Close()
            End If
            If DestinationStream IsNot Nothing Then
                DestinationStream.Close()
            End If
        End Try
    End Sub

    Public Function DecompressByte_FromByte(ByVal Buf As Byte()) As Byte()
        Dim compressedStream As GZipStream = Nothing
        Dim lenBytes As Byte()
        Dim ms As New MemoryStream(Buf)
        Try
            compressedStream = New GZipStream(ms, CompressionMode.Decompress, True)
            lenBytes = New Byte(4) {}
            Dim nPos As Integer = ms.ToArray().Length - 4
            ms.Position = nPos
            ms.Read(lenBytes, 0, 4)
            ms.Position = 0
            Dim nLen As Integer = BitConverter.ToInt32(lenBytes, 0)
            ' Sized from the gzip trailer as in DecompressFile_FromByte, with spare room that is
            ' trimmed afterwards.
            Dim buffer As Byte() = New Byte(nLen + 100) {}
            Dim offset As Integer = 0
            Dim total As Integer = 0
            While True
                Dim bytesRead As Integer = compressedStream.Read(buffer, offset, 100)
                If bytesRead = 0 Then
                    Exit While
                End If
                offset += bytesRead
                total += bytesRead
            End While
            ' Trims the spare room so the array length equals the decompressed size, e.g. 1000
            ' bytes read gives indices 0 to 999.
            ReDim Preserve buffer(total - 1)
            Return buffer
        Catch e As ApplicationException
            MessageBox.Show(e.Message, "An Error occured during compression",
                            MessageBoxButtons.OK, MessageBoxIcon.Error)
            ' On an ApplicationException the caller receives an empty array rather than Nothing.
            Return New Byte() {}
        Finally
            If ms IsNot Nothing Then
                ms.Close()
            End If
            If compressedStream IsNot Nothing Then
                compressedStream.Close()
            End If
        End Try
    End Function
#End Region

    Public Function commandExecute(FileName As String, Optional Arguments As String = "",
                                   Optional CreateNoWindow As Boolean = False, Optional UseShellExecute As Boolean = True) As Boolean
        Dim StartInfo As New ProcessStartInfo
        Dim CmdProcess As New Process

        ' A blank or whitespace-only name returns False without starting anything.
        If Trim(FileName) = "" Then
            Return False
        Else
            With StartInfo
                .FileName = FileName
                .CreateNoWindow = CreateNoWindow
                .UseShellExecute = UseShellExecute
                ' The runas verb asks Windows for elevation, which takes effect only through the
                ' shell, that is, with UseShellExecute left True.
                .Verb = "runas"
                .Arguments = Arguments
            End With
            CmdProcess.StartInfo = StartInfo
            Try
                ' Returns as soon as the process starts, without waiting; a start failure,
                ' including a declined elevation prompt, becomes False.
                CmdProcess.Start()
                Return True
            Catch
                Return False
            End Try
        End If
    End Function

    Friend Sub CreateShortcut(TargetDicrectory As String, TargetFileName As String, shortCutFileName As String)
        Dim desktopLocation = Environment.GetFolderPath(Environment.SpecialFolder.Desktop)

        ' Uses the WScript.Shell COM object late-bound; shortCutFileName needs the .lnk extension
        ' for CreateShortcut to accept it.
        Dim obj = CreateObject("WScript.Shell")
        Dim shortcut = obj.CreateShortcut(desktopLocation & "\" & shortCutFileName)
        shortcut.Description = ""
        shortcut.Hotkey = ""
        ' Target and working directory are joined with a backslash, so TargetDicrectory is
        ' expected without a trailing one.
        shortcut.TargetPath = TargetDicrectory & "\" & TargetFileName
        shortcut.WorkingDirectory = TargetDicrectory
        shortcut.Save()
    End Sub


    ''' <summary>
    ''' 해당 소프트웨어 설치여부, 설치버전 체크
    ''' </summary>
    Public Function ApplicationExists(DisplayName As String, DisplayVersion As String)
        Dim isExists = False
        Dim regCurrentVersionUninstall = "SOFTWARE\Microsoft\Windows\CurrentVersion\Uninstall"
        ' Installed programs are found through the uninstall entries under HKEY_LOCAL_MACHINE.
        Dim regUninstall = Registry.LocalMachine.OpenSubKey(regCurrentVersionUninstall)
        If regUninstall IsNot Nothing Then
            Dim appNames = regUninstall.GetSubKeyNames()
            For Each Name In appNames
                Dim regApplication = Registry.LocalMachine.OpenSubKey(regCurrentVersionUninstall & "\" & Name)
                'DISPLAYNAME의 데이터 값을 취득한다.
                Dim regDisplayName = regApplication.GetValue("DisplayName", "")
                If regDisplayName Is Nothing Then
                    Continue For
                End If
                Dim regDisplayVersion = regApplication.GetValue("DisplayVersion", "")
                regApplication.Close()
                If regDisplayVersion Is Nothing Then
                    Continue For
                End If

                If UCase(DisplayName) = UCase(regDisplayName) AndAlso DisplayVersion = regDisplayVersion Then
                    isExists = True
                    Exit For
                End If
            Next
            regUninstall.Close()
        Else
            ' When the uninstall key cannot be opened, the software is reported as present, so
            ' callers such as Connector_Install skip their installers.
            Return True
        End If
        Return isExists
    End Function

    ''' <summary>
    ''' path : 파일경로</ param>
    ''' Agu : 프로세스가 가지게되는 파라메터 없을경우 "" 를 입력</ param>
    ''' WinStyle : 윈도우 스타일 Normal =기본, Hidden =안보임, Maximized =최대, Minimized =최금</ param>
    ''' </Summary>
    Public Sub ProcStart(FileName As String, Optional ByVal Agu As String = "",
                         Optional ByVal WinStyle As ProcessWindowStyle = ProcessWindowStyle.Normal)
        Dim CmdProcess As New Process
        If WinStyle = ProcessWindowStyle.Normal Then
            CmdProcess.StartInfo.WindowStyle = ProcessWindowStyle.Normal
        Else
            CmdProcess.StartInfo.WindowStyle = WinStyle
        End If
        CmdProcess.StartInfo.FileName = FileName
        CmdProcess.StartInfo.Arguments = Agu
        ' Start does not wait for the process to exit, and a missing file raises to the caller.
        CmdProcess.Start()
    End Sub
    Friend Sub Connector_Install()
        ' Each connector is checked by its exact registry display name and version; an installer
        ' runs only if that entry is absent and the setup file sits in the startup folder.
        If ApplicationExists("MySQL Connector/ODBC 3.51", "3.51.12") = False Then
            Dim sFileName As String = Application.StartupPath & "\MySqlOdbc3.51.12Setup.exe"
            If File.Exists(sFileName) Then
                ProcStart(sFileName, "", ProcessWindowStyle.Normal)
            End If
        End If

        If ApplicationExists("MySQL Connector NET 6.9.11", "6.9.11") = False Then
            Dim sFileName As String = Application.StartupPath & "\mysql-connector-net-6.9.11.msi"
            If File.Exists(sFileName) Then
                ' Neither launch waits, so both installers can be running at the same time.
                ProcStart(sFileName, "", ProcessWindowStyle.Normal)
            End If
        End If
    End Sub
End Module
