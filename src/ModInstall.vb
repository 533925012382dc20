''' <summary>
''' Serves as the program entry point. When every required file already sits beside the running
''' executable, it opens the install form. Otherwise it works from a folder at the root of the
''' system drive, downloads the required files and the two database connector installers into it
''' over HTTP, and starts the first required file from there. The file-name arrays, the drive-root
''' helper and the existence check are shared by both paths, and whenever a download happens it
''' finishes before the launch.
''' </summary>
Module ModInstall
    Private ReadOnly Property ImportantFiles As String()
        Get
            ' The order matters: Main launches element 0 after installing, so the executable must
            ' stay first in this array.
            Return {"ucpInstall.exe",
                              "DevComponents.DotNetBar2.dll",
                              "MySql.Data.dll"}
        End Get
    End Property

    Private ReadOnly Property ConnectionFiles As String()
        Get
            Return {"mysql-connector-net-6.9.11.msi",
                              "MySqlOdbc3.51.12Setup.exe"}
        End Get
    End Property

    Private ReadOnly Property GetMainDrivePath As String
        Get
            ' Keeps the first three characters of the system folder path, so "C:\Windows\system32"
            ' gives "C:\", the root of the drive Windows runs from.
            Return Mid(Environment.GetFolderPath(Environment.SpecialFolder.System), 1, 3)
        End Get
    End Property

    Private ReadOnly Property IsAllFileExists(directory As String) As Boolean
        Get
            ' Stops at the first missing file and returns False, so one absent file is enough to
            ' trigger the download path.
            For Each element In ImportantFiles
                Dim fullPath = IO.Path.Combine(directory, element)
                '전체중 하나라도 없을경우 파일카피 시작
                If Not IO.File.Exists(fullPath) Then
                    Return False
                End If
            Next

            Return True
        End Get
    End Property

    Public Sub Main()
        If IsAllFileExists(Application.StartupPath) Then
            Application.Run(frmInstall)
        Else
            ' The install folder is a fixed name directly under the system drive root, independent
            ' of where this executable was started.
            Dim InstallFolderPath = IO.Path.Combine(GetMainDrivePath, "uClick클라이언트설치")
            Dim TargetDirectory = New IO.DirectoryInfo(InstallFolderPath)

            Dim DownloadFiles = Sub()
                                    Dim allFileLst = New List(Of String)
                                    allFileLst.AddRange(ImportantFiles)
                                    allFileLst.AddRange(ConnectionFiles)

                                    ' allFileLst에 있는파일 다운로드
                                    For Each filenm In allFileLst
                                        Dim downFilePath = IO.Path.Combine(TargetDirectory.FullName, filenm)
                                        ' The leading backslash is added because the download
                                        ' helper appends this string directly to its base URL.
                                        IxneNex_HTTPDownLoad(String.Concat("\", filenm), downFilePath)
                                    Next
                                End Sub

            Dim LaunchApp = Sub()
                                ' This runs only after DownloadFiles, or after a check that every
                                ' file is present, so the path it starts is expected to exist.
                                Process.Start(IO.Path.Combine(TargetDirectory.FullName, ImportantFiles(0)))
                            End Sub

            '설치하는곳이 존재하는지 체크후 없으면 생성
            If TargetDirectory.Exists Then
                ' An existing folder that holds every required file is reused without downloading
                ' anything; a partial folder gets all files downloaded again.
                If IsAllFileExists(TargetDirectory.FullName) Then
                    LaunchApp()
                Else
                    DownloadFiles()
                    LaunchApp()
                End If
            Else
                TargetDirectory.Create()
                DownloadFiles()
                LaunchApp()
            End If
        End If

    End Sub

End Module
