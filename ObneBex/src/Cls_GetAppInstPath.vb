' Finds installed programs' executable paths by reading the default value of their keys under
' HKEY_LOCAL_MACHINE's App Paths. Each function tries one or more keys in order and returns the
' value of the first key that opens. The result is "" when no key opens, and the handler just
' returns the variable, so an error yields whatever was found so far.
Imports Microsoft.Win32

Public Class Cls_GetAppInstPath

    ''' <summary>
    '''   AcrobatReaderの実行ファイルパスの取得
    ''' </summary>
    ''' <returns>正常：実行ファイルパス、異常："" </returns>
    Public Function Get_AcrobatReaderExeFilePath() As String
        On Error GoTo errHandler
        Dim itmIdx As Integer, itmFst As Integer
        Dim RegVal As String, strKey As String, strChkDir As String

        itmFst = 1
        strKey = "" : RegVal = ""
        ' Acrobat.exe is tried before AcroRd32.exe, so when both keys exist the Acrobat path is
        ' returned.
        For itmIdx = itmFst To 2
            Select Case itmIdx
                Case 1 : strKey = "SOFTWARE\Microsoft\Windows\CurrentVersion\App Paths\Acrobat.exe"
                Case 2 : strKey = "SOFTWARE\Microsoft\Windows\CurrentVersion\App Paths\AcroRd32.exe"
            End Select

            Dim regKey As RegistryKey = Registry.LocalMachine.OpenSubKey(strKey)
            If Not regKey Is Nothing Then
                ' GetValue("") reads the key's default value, which is the executable's path; if
                ' that value is missing the result is Nothing and the loop still stops here.
                strChkDir = regKey.GetValue("")
                regKey.Close()
                RegVal = strChkDir
                Exit For
            End If
        Next

errHandler:
        Return RegVal
    End Function

    ''' <summary>
    '''   GoogleChromeの実行ファイルパスの取得
    ''' </summary>
    ''' <returns>正常：実行ファイルパス、異常："" </returns>
    Public Function Get_GoogleChromeExeFilePath() As String
        On Error GoTo errHandler
        Dim intItemFirst As Integer, intItemIndex As Integer
        Dim strRegVal As String, strKey As String, strChkDir As String
        Dim regKey As RegistryKey

        strKey = "" : strRegVal = ""
        intItemFirst = 1
        ' This loop runs once, for the single chrome.exe key.
        For intItemIndex = intItemFirst To 1
            If intItemIndex = 1 Then strKey = "SOFTWARE\Microsoft\Windows\CurrentVersion\App Paths\chrome.exe"
            regKey = Registry.LocalMachine.OpenSubKey(strKey)
            If Not regKey Is Nothing Then
                strChkDir = regKey.GetValue("")
                regKey.Close()
                strRegVal = strChkDir
                Exit For
            End If
        Next

errHandler:
        Return strRegVal
    End Function

    ''' <summary>
    '''   マイクロソフトIEの実行ファイルパスの取得
    ''' </summary>
    ''' <returns>正常：実行ファイルパス、異常："" </returns>
    Public Function Get_MicrosoftIeExeFilePath() As String
        On Error GoTo errHandler
        Dim intItemFirst As Integer, intItemIndex As Integer
        Dim strRegVal As String, strKey As String, strChkDir As String
        Dim regKey As RegistryKey

        strKey = "" : strRegVal = ""
        intItemFirst = 1
        ' Same single-key lookup as the Chrome function, for IEXPLORE.EXE.
        For intItemIndex = intItemFirst To 1
            If intItemIndex = 1 Then strKey = "SOFTWARE\Microsoft\Windows\CurrentVersion\App Paths\IEXPLORE.EXE"
            regKey = Registry.LocalMachine.OpenSubKey(strKey)
            If Not regKey Is Nothing Then
                strChkDir = regKey.GetValue("")
                regKey.Close()
                strRegVal = strChkDir
                Exit For
            End If
        Next

errHandler:
        Return strRegVal
    End Function

End Class
