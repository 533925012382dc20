' Installs program files stored on a MySQL server into a folder the user picks. On load the form
' connects to the server and creates Vm, then calls InstallCheck. The install button lists the
' stored files and handles each one in turn: any existing copy is moved into a DeletedFiles
' subfolder, and the decompressed bytes from the database are written in its place with the stored
' write time. Once every file is written, that subfolder is emptied. Shortcuts and the settings
' file are then made only when Vm.isReInstall is False, and the connector install runs in both
' cases.
Imports System.IO
Imports MySql.Data.MySqlClient
Imports ucpInstall.ModUpdate

Public Class frmInstall
    ''' <summary>
    ''' Holds one server row. The list query fills only the name and path, and a second query per
    ''' file fills the version, write time, compressed bytes and size into a new instance.
    ''' </summary>
    Private Structure uclickfiles
        Dim uFileName As String
        Dim uPath As String
        Dim uVersion As String
        Dim uFileVersion As String
        Dim uLastWriteTime As Date
        Dim uFile() As Byte
        Dim ufByte As Integer
    End Structure

    Private WithEvents Vm As SuClientDownLoadViewModel

    ''' <summary>
    ''' Stores the cursor offset inside the grabbed control. MouseMove shifts the form by the
    ''' change, so grabbing at (10,5) and moving to (30,8) moves the form 20 right and 3 down.
    ''' </summary>
    Private mousePoint As Point
    Private Sub DragMove_MouseDown(sender As Object, e As System.Windows.Forms.MouseEventArgs)
        If e.Button = System.Windows.Forms.MouseButtons.Left Then  '마우스의 왼쪽 클릭이 발생하면
            mousePoint = New Point(e.X, e.Y)                       '마우스의 현재 위치를 새로운 포인트 변수에 할당
        End If
    End Sub

    Private Sub DragMove_MouseMove(sender As Object, e As System.Windows.Forms.MouseEventArgs)
        If e.Button = System.Windows.Forms.MouseButtons.Left Then '마우스의 왼쪽 클릭이 발생하면
            Me.Left = Me.Left + (e.X - mousePoint.X)               '폼의 새로운 left 위치를 수정 //(마우스의 현재 위치 - 파라미터로 전달된 위치)
            Me.Top = Me.Top + (e.Y - mousePoint.Y)                 '폼의 새로운 top 위치를 수정 //(마우스의 현재 위치 - 파라미터로 전달된 위치)
        End If
    End Sub

    ''' <summary>
    ''' Turns a control into a drag handle for the form; the constructor wires only lblTitle.
    ''' </summary>
    Private Sub DragEvent(ByVal Ctrl As Control)
        AddHandler Ctrl.MouseDown, AddressOf DragMove_MouseDown
        AddHandler Ctrl.MouseMove, AddressOf DragMove_MouseMove
    End Sub

    Public Sub New()

        ' 이 호출은 디자이너에 필요합니다.
        InitializeComponent()

        ' InitializeComponent() 호출 뒤에 초기화 코드를 추가합니다.
        lblCnt.Text = ""

        DragEvent(lblTitle)
    End Sub

    Private Sub frmInstall_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Dim setting As My.MySettings = My.MySettings.Default

        '서버 DATA 접속 체크
        If Not myConnection(svCon, setting.SVR_IP, setting.SVR_PORT, setting.SVR_UID, setting.SVR_PWD) Then
            ConClose(svCon)
            MsgBox("서버 데이터베이스 연결에 실패하였습니다.")
            Me.Close()
            Exit Sub
        End If

        ' Vm is created only after the connection succeeds, and both Start_Install and
        ' MakeSuClient read it.
        Vm = New SuClientDownLoadViewModel(svCon)

        Vm.InstallCheck()
    End Sub

    ''' <summary>
    ''' Returns False and shows the message when ProcessClose cannot end the main program, which
    ''' stops the install before any file is replaced.
    ''' </summary>
    Private Function ProgramKill() As Boolean
        Dim pNames As New List(Of String)
        If ProcessClose("ucpMain") = False Then pNames.Add("※ uClick 메인(ucpMain)이 종료되지 않았습니다.")

        If pNames.Count > 0 Then
            MsgBox(String.Join(vbCrLf, pNames))
            Return False
        End If

        Return True
    End Function

    Private Sub btnInstall_Click(sender As Object, e As EventArgs) Handles btnInstall.Click
        '설치 시작 및 요건체크
        Call Start_Install()
    End Sub

    ''' <summary>
    ''' showMessage only hides the final completion box; failure messages still appear.
    ''' </summary>
    Private Sub Start_Install(Optional showMessage As Boolean = True)
        '설치 시작 및 요건체크
        If ProgramKill() = False Then Exit Sub

        Dim dt As DataTable
        '인스톨 폴더 생성
        Dim destPath As String = Trim(txtInstallPath.Text)
        '기존 파일 이동 폴더
        Dim delPath As String = destPath & "\DeletedFiles"
        If Directory.Exists(destPath) = False Then
            Directory.CreateDirectory(destPath)
        End If
        If Directory.Exists(delPath) = False Then
            Directory.CreateDirectory(delPath)
        End If

        Dim uclFilesList As New List(Of uclickfiles)
        Dim mQ = " SELECT uf_filename, uf_path FROM uclickfiles "
        ' On reinstall, only rows whose uf_version compares as text at or above this literal are
        ' listed.
        If Vm.isReInstall Then mQ += " WHERE uf_version >= 'V00010001' "
        mQ += " ORDER BY uf_path, uf_filename "

        dt = My_SELECT(svCon, mQ, "cpm")

        If dt.Rows.Count <> 0 Then
            For Each dr As DataRow In dt.Rows
                Dim temp As New uclickfiles
                temp.uFileName = dr("uf_filename")
                temp.uPath = dr("uf_path")
                uclFilesList.Add(temp)
            Next
        End If

        dt.Dispose()

        ' With nothing to install, it returns before progress, shortcuts, settings or the
        ' connector are touched.
        If uclFilesList.Count = 0 Then
            Exit Sub
        End If

        Dim totCount As Integer = uclFilesList.Count
        Dim i As Integer = 0
        For Each uclf As uclickfiles In uclFilesList
            ' uf_path is joined to destPath with no separator, so destPath C:\x and uf_path \lib
            ' give folder C:\x\lib and file C:\x\lib\a.dll.
            Dim spath As String = destPath & uclf.uPath
            Dim spFile As String = destPath & uclf.uPath & "\" & uclf.uFileName
            If Directory.Exists(spath) = False Then
                Directory.CreateDirectory(spath)
            End If
            ' The blob is fetched per file, and both values are escaped with
            ' MySqlHelper.EscapeString before being formatted into the query.
            mQ = String.Format(" SELECT uf_version, uf_fileversion, uf_lastwritetime, uf_file, uf_byte FROM uclickfiles
                     WHERE uf_filename = '{0}'
                     AND uf_path = '{1}' ", MySqlHelper.EscapeString(uclf.uFileName), MySqlHelper.EscapeString(uclf.uPath))

            dt = My_SELECT(svCon, mQ, "cpm")

            If dt.Rows.Count > 0 Then
                'dt 결과 있으면 uclickfiles 생성
                System.Windows.Forms.Application.DoEvents()
                Dim dr As DataRow = dt.Rows(0)
                Dim uclf2 As New uclickfiles
                Dim bRetry As Boolean = False

                uclf2.uVersion = dr("uf_version")
                uclf2.uFileVersion = dr("uf_fileversion")
                uclf2.uLastWriteTime = dr("uf_lastwritetime")
                uclf2.uFile = dr("uf_file")
                uclf2.ufByte = dr("uf_byte")
' A failed download is retried once only; a second failure shows the error and stops the install,
' leaving the files set aside so far in DeletedFiles.
Retry:
                Try
                    ' If a first attempt left a file at spFile, the retry moves that file aside as
                    ' well before writing again.
                    If System.IO.File.Exists(spFile) Then
                        GotoDeletedFiles(spFile, delPath)
                    End If
                    ModUpdate.DecompressFile_FromByte(uclf2.uFile, spFile)
                    lbProcess.Items.Add("DownLoad - " & spFile)
                    ' The write time is set after decompression so the installed file carries the
                    ' timestamp stored on the server.
                    System.IO.File.SetLastWriteTime(spFile, uclf2.uLastWriteTime)
                    lbProcess.SelectedIndex = lbProcess.Items.Count - 1
                Catch ex As Exception
                    If bRetry = False Then
                        bRetry = True : GoTo Retry
                    End If
                    MsgBox("설치에 실패하였습니다." & vbCrLf & spFile & vbCrLf & ex.Message)
                    Exit Sub
                End Try
            End If

            dt.Dispose() : dt = Nothing

            i += 1
            ' The percentage is truncated: file 1 of 3 gives Int(33.33) = 33, and the last file
            ' gives 100.
            Bar1.Value = Int(i / totCount * 100)
            lblCnt.Text = i & " of " & totCount
        Next

        ' Reached only when every file succeeded, because a failure exits above; the copies set
        ' aside are then discarded.
        Clear_DeletedFiles(delPath)

        '환경설정 파일 생성 (uSuClient.ini)
        Dim lastVer As String = Vm.GetLastVersion()

        ' Shortcuts and uSuClient.ini are made only on a fresh install, while the connector
        ' install below runs in both cases.
        If Vm.isReInstall = False Then
            If chkShortCutFile.Checked Then
                'uClick바로가기
                CreateShortcut(destPath, "ucpMain.exe", "uClick.lnk")
                '환경설정바로가기
                CreateShortcut(destPath, "ucpSetup.exe", "uClick 환경설정.lnk")
                '원격지원바로가기
                CreateShortcut(destPath, "RemoteClient.exe", "원격지원요청.lnk")
            End If

            MakeSuClient()
        End If

        'uClickConnector 설치
        Connector_Install()

        If showMessage Then MsgBox("설치가 완료되었습니다.")
    End Sub

    Private Sub txtInstallPath_ButtonCustomClick(sender As Object, e As EventArgs) Handles txtInstallPath.ButtonCustomClick
        '폴더 찾기 열기
        Dim fDlg As New FolderBrowserDialog
        If fDlg.ShowDialog = Windows.Forms.DialogResult.OK Then
            txtInstallPath.Text = fDlg.SelectedPath
        End If
    End Sub

    Private Sub txtInstallPath_ButtonCustom2Click(sender As Object, e As EventArgs) Handles txtInstallPath.ButtonCustom2Click
        txtInstallPath.Text = "C:\uClick\bin"
    End Sub

    ''' <summary>
    ''' Appends a yyyyMMddHHmmssfff stamp to the bare file name, so repeated moves of the same name
    ''' land on distinct names unless they happen within the same millisecond. Returns False if the
    ''' move throws.
    ''' </summary>
    Friend Function GotoDeletedFiles(FilePath As String, delPath As String) As Boolean
        '삭제하려는 파일 이동 시킴
        Try
            If File.Exists(FilePath) Then
                '슬레시로 나눠서 마지막에 파일명 얻기
                Dim tmp() As String = Split(FilePath, "\")
                '파일명
                Dim fName As String = tmp(UBound(tmp))
                Dim delFile As String = delPath & "\" & fName & Format(Now, "yyyyMMddHHmmssfff")
                File.Move(FilePath, delFile)
            End If
        Catch ex As Exception
            Return False
        End Try

        Return True
    End Function

    ''' <summary>
    ''' Deletes only the top-level files in delPath; any file that cannot be deleted is skipped and
    ''' stays there.
    ''' </summary>
    Friend Sub Clear_DeletedFiles(delPath As String)
        Dim strFiles As String() = Directory.GetFiles(delPath)
        For Each strFile As String In strFiles
            Try
                File.Delete(strFile)
            Catch ex As Exception
            End Try
        Next
    End Sub

    Private Sub btnSuClient_Click(sender As Object, e As EventArgs) Handles btnSuClient.Click
        MakeSuClient()
    End Sub

    Private Sub btnExit_Click(sender As Object, e As EventArgs) Handles btnExit.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' Requires the install folder to already exist. It passes True as the third argument to
    ''' DownLoadSuClient only when this is not a reinstall.
    ''' </summary>
    Private Sub MakeSuClient()
        Dim destPath As String = Trim(txtInstallPath.Text)
        If Directory.Exists(destPath) = False Then
            MsgBox("uClick설치를 먼저 진행해주세요.")
            Exit Sub
        End If

        Dim suFile As String = destPath & "\uSuClient.ini"

        Vm.DownLoadSuClient(suFile, Nothing, (Not Vm.isReInstall))
    End Sub
End Class
