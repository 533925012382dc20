' Decides whether the client is being reinstalled, looks up the newest client version in a MySQL
' table, and writes a default ini text to a file after the user confirms. DownLoadSuClient builds
' its text from GetDefaultSuClientText, can strip one section with RemoveLinesIniText, asks the
' user through a message box, and then writes the file. The connection given to the constructor is
' kept and used by GetLastVersion. InstallCheck sets isReInstall and reports the result through
' PropertyChanged, using a Korean label as the property name.
Imports System.ComponentModel
Imports MySql.Data.MySqlClient

Public Enum uSuClientDownLoad
    [Default]
    All
    Computer
End Enum
Public Class SuClientDownLoadViewModel
    Implements INotifyPropertyChanged
    Public Event PropertyChanged(sender As Object, e As PropertyChangedEventArgs) Implements INotifyPropertyChanged.PropertyChanged
    ''' <summary>
    ''' Set by InstallCheck: True when the setup value read there equals "csudata".
    ''' </summary>
    Public isReInstall As Boolean
    Private ReadOnly svCon As MySqlConnection
    Private Const encKey As String = "<ENC_KEY>"
    ''' <summary>
    ''' The sender is passed through as given; InstallCheck passes Nothing.
    ''' </summary>
    Private Sub OnPropertyChanged(s As Object, propertyName As String)
        RaiseEvent PropertyChanged(s, New PropertyChangedEventArgs(propertyName))
    End Sub
    Public Sub New(svCon As MySqlConnection)
        Me.svCon = svCon
    End Sub
    ''' <summary>
    ''' Backslashes are doubled before quotes are escaped, so the backslash added for a quote is not
    ''' doubled again: "a'b" becomes "a\'b". NUL characters are dropped, and Nothing is returned as
    ''' Nothing.
    ''' </summary>
    Private Function SqlStr(ByVal Myung As String, Optional ByVal StrSize As Integer = 0) As String
        If Myung IsNot Nothing Then
            Return Myung.Replace("\", "\\").Replace("'", "\'").Replace(Chr(0), "")
        End If
        Return Nothing
    End Function
    Public Sub InstallCheck()
        ' Key 05 of the Client section; the default text below writes "csudata" there, which this
        ' check treats as a reinstall.
        Dim iniNumber As String = ModUpdate.clientSetupRead("Client", "05")
        isReInstall = iniNumber = "csudata"
        If isReInstall Then
            OnPropertyChanged(Nothing, "재설치")
        Else
            OnPropertyChanged(Nothing, "기본설치")
        End If
    End Sub

    Public Function GetLastVersion() As String
        Dim LastVersion As String = ""
        Dim Query As String
        Dim dt As DataTable
        Query = " SELECT MAX(uf_version) FROM uclickfiles "
        dt = ModUpdate.My_SELECT(svCon, Query, "cpm")
        ' Appending "" turns a DBNull from MAX over an empty table into an empty string, so the
        ' fallback below still applies.
        If dt.Rows.Count > 0 Then LastVersion = Trim(dt.Rows(0).Item(0) & "")
        If Trim(LastVersion) = "" Then
            LastVersion = "V00020001" 'Default 버전
        End If
        dt.Dispose()
        dt = Nothing
        Return LastVersion
    End Function
    Public Function DownLoadSuClient(iniFilePath As String, Optional clientVersion As String = Nothing, Optional isNewInstall As Boolean = False) As Boolean
        ' In VB, comparing a String with Nothing also matches "", so an empty version triggers the
        ' lookup too.
        If clientVersion = Nothing Then clientVersion = GetLastVersion()
        Dim sw As IO.StreamWriter
        Dim oText As String = GetDefaultSuClientText()
        Dim msgText As String
        If IO.File.Exists(iniFilePath) Then
            msgText = String.Format("uSuclient.ini파일이 존재합니다.{0} 덮어씌우겠습니까? ", vbCrLf)
        Else
            msgText = "uSuclient.ini 파일을 생성하시겠습니까?"
        End If
        ' The section is removed before the prompt, and oText is changed in place through ByRef.
        If isNewInstall Then RemoveLinesIniText(oText) 'ini파일에 반복되는 설치프로그램 text제거
        If MsgBox(msgText, MsgBoxStyle.YesNo) = MsgBoxResult.No Then Return False
        Try
            ' False overwrites instead of appending; the text is encoded with code page 949.
            sw = New IO.StreamWriter(iniFilePath, False, System.Text.Encoding.GetEncoding(949))
            sw.Write(oText)
            sw.Close()
            sw.Dispose()
        Catch ex As Exception
            ' sw is still Nothing if the StreamWriter constructor threw.
            If sw IsNot Nothing Then sw.Dispose()
            MsgBox("파일 저장에 실패했습니다.!!")
            Return False
        End Try
        Return True
    End Function

    Private Sub RemoveLinesIniText(ByRef iniText As String)
        ' iniText 문자열을 줄 단위로 나누어 리스트에 저장합니다.
        Dim lines As List(Of String) = iniText.Split(New String() {vbCrLf}, StringSplitOptions.RemoveEmptyEntries).ToList()

        ' 검색 시작 헤더 설정
        Dim startHeader = Function(headerText As String) lines.IndexOf(headerText)

        ' 다음 섹션 헤더 설정
        Dim nextHeaderLine = Function(headerIndex As Integer)
                                 ' 다음 라인의 첫 글자가 "["이면 해당 헤더 시작
                                 For i As Integer = headerIndex + 1 To lines.Count - 1
                                     ' Lines are not trimmed, so a bracket preceded by spaces does
                                     ' not count as a header.
                                     If lines(i).StartsWith("[") Then Return i
                                 Next
                                 Return -1
                             End Function

        ' 제거할 문자열의 시작 위치
        Dim startIndex As Integer = startHeader.Invoke("[설치프로그램]")

        ' IndexOf needs an exact match of the whole line.
        If startIndex = -1 Then
            ' 시작 문자열을 찾을 수 없으면 종료
            Return
        End If

        ' nextHeaderLine 람다식 실행
        Dim nextIndex As Integer = nextHeaderLine.Invoke(startIndex)
        Dim removeLength As Integer = lines.Count - nextIndex

        If removeLength > 0 Then
            ' 제거할 부분을 리스트에서 제외하고, 남은 텍스트를 iniText에 대입
            Dim remainingLines As List(Of String) = lines.Take(startIndex).ToList()

            ' 남은 텍스트를 리스트에 추가
            Dim remainingText As List(Of String) = lines.GetRange(nextIndex, lines.Count - nextIndex)
            lines.Clear()
            lines.AddRange(remainingLines)
            lines.AddRange(remainingText)

            ' iniText를 업데이트
            iniText = String.Join(vbCrLf, lines)
        End If
    End Sub

    Private Function GetDefaultSuClientText() As String
        ' Each continuation line of this literal keeps its leading spaces, and the text starts
        ' with a space before [Client].
        Return " [Client]
                  01=C:\uClick\bin\
                  02=LOCALHOST
                  03=3406
                  04=C:\uBackup
                  05=csudata
                  06=0
                  07=C:\uClick\UPDATE\
                  08=1

                  [FTP]
                  01=203.0.113.10
                  02=<FTP_USER>
                  03=<FTP_PASSWORD>

                  [Print]
                  01=0
                  02=0
                  03=1
                  04=
                  05=0
                  06=0
                  07=2
                  08=0
                  09=
                  10=0
                  11=0
                  12=2
                  13=
                  14=0
                  15=0
                  16=1
                  17=LPT1
                  18=0 "
    End Function
End Class
