Imports System.Net
Imports System.Security.Cryptography

''' <summary>
''' Holds only Shared helpers and keeps no state between calls.
''' </summary>
Public Class webconnect_functions
    ''' <summary>
    ''' Returns False instead of throwing for any failure, including a relative or malformed
    ''' webFilePath, because the Uri constructor runs inside the Try.
    ''' </summary>
    Public Shared Function Download(ByVal webFilePath As String, ByVal exeWorkingDir As String, ByVal fileType As String) As Boolean
        Dim wc As New System.Net.WebClient
        Try

            Dim webFileName As String
            Dim webFileUri As New System.Uri(webFilePath)
            webFileName = webFilePath.Remove(0, webFilePath.LastIndexOf("/") + 1)

            ' The comparison is case-sensitive, so only "Image" uses the local WebconnectImages
            ' cache; when a cached copy exists it is copied next to the executable, overwriting
            ' any earlier file, and no request is made.
            If fileType = "Image" Then
                If Not System.IO.File.Exists(exeWorkingDir & "/WebconnectImages/" & webFileName) Then
                    wc.DownloadFile(webFileUri, exeWorkingDir & "/" & webFileName)
                Else
                    System.IO.File.Copy(exeWorkingDir & "/WebconnectImages/" & webFileName, exeWorkingDir & "/" & webFileName, True)
                End If

            Else
                'path & file name
                wc.DownloadFile(webFileUri, exeWorkingDir & "/" & webFileName)
            End If

            Return True
        Catch ex As Exception
            Return False
        Finally
            ' The Finally clause disposes the WebClient on both the True and the False return
            ' paths.
            wc.Dispose()
        End Try
    End Function
    ''' <summary>
    ''' Returns a two-item list of username then password, or Nothing when the key had to be created
    ''' or when any step throws, so Nothing means there are no usable saved credentials.
    ''' </summary>
    Public Shared Function getRegistryEntries() As ArrayList
        Try
            Dim Uname = ""
            Dim Pword = ""
            Dim LoginInfo As New ArrayList
            Dim keyMissing As Boolean
            Using webconnectKey = My.Computer.Registry.CurrentUser.OpenSubKey("Software\LANVEDEX\Webconnect")
                keyMissing = webconnectKey Is Nothing
            End Using
            ' An empty stored password is left empty, while a value that is not Base64, or that
            ' was protected under another Windows account, throws and makes the whole method
            ' return Nothing.
            If keyMissing = False Then
                Uname = My.Computer.Registry.GetValue("HKEY_CURRENT_USER\Software\LANVEDEX\Webconnect", "Username", "")
                Pword = My.Computer.Registry.GetValue("HKEY_CURRENT_USER\Software\LANVEDEX\Webconnect", "Password", "")
                ' The password is stored protected for the current user (see writeRegistryEntries)
                If Pword <> "" Then Pword = System.Text.Encoding.UTF8.GetString(ProtectedData.Unprotect(Convert.FromBase64String(Pword), Nothing, DataProtectionScope.CurrentUser))


                LoginInfo.Add(Uname)
                LoginInfo.Add(Pword)
            Else
                ' create if doesn't exist
                My.Computer.Registry.CurrentUser.CreateSubKey("Software\LANVEDEX\Webconnect", Microsoft.Win32.RegistryKeyPermissionCheck.ReadWriteSubTree)
                My.Computer.Registry.SetValue("HKEY_CURRENT_USER\Software\LANVEDEX\Webconnect", "Username", "")
                My.Computer.Registry.SetValue("HKEY_CURRENT_USER\Software\LANVEDEX\Webconnect", "Password", "")
                ' The key is created with empty Username and Password values, so the next call
                ' finds it and returns two empty strings instead of Nothing.
                LoginInfo = Nothing
            End If
            Return LoginInfo

        Catch ex As Exception
            Return Nothing
        Finally
            My.Computer.Registry.CurrentUser.Close()
        End Try


    End Function
    ''' <summary>
    ''' Errors are swallowed silently; because the username is written first, a Nothing password
    ''' makes GetBytes throw after the new username is saved but before any password is written.
    ''' </summary>
    Public Shared Sub writeRegistryEntries(ByVal uname As String, ByVal pword As String)
        Try
            My.Computer.Registry.SetValue("HKEY_CURRENT_USER\Software\LANVEDEX\Webconnect", "Username", uname)
            ' The password is protected for the current user, so other accounts can't read it
            My.Computer.Registry.SetValue("HKEY_CURRENT_USER\Software\LANVEDEX\Webconnect", "Password", Convert.ToBase64String(ProtectedData.Protect(System.Text.Encoding.UTF8.GetBytes(pword), Nothing, DataProtectionScope.CurrentUser)))

        Catch ex As Exception

        Finally
            My.Computer.Registry.CurrentUser.Close()
        End Try
    End Sub
    ''' <summary>
    ''' Returns a new table with no columns or rows.
    ''' </summary>
    Public Shared Function getData() As DataTable
        Dim wsdt As New DataTable

        Return wsdt
    End Function

    ''' <summary>
    ''' Only WebException is caught, so an empty or malformed ConnectionCheckAddress setting throws
    ''' from the Uri constructor, outside the Try, straight to the caller.
    ''' </summary>
    Public Shared Function IsConnectionAvailable() As Boolean
        ' Uses a http GET to see if the ConnectionCheckAddress setting is reachable
        Dim reachURL As New Uri(My.Settings.ConnectionCheckAddress)
        Dim wrq As System.Net.WebRequest

        wrq = WebRequest.Create(reachURL)

        Try

            ' GetResponse raises WebException for timeouts, DNS failures and error HTTP status
            ' codes, so any response that does arrive means the address is reachable.
            Dim wrs As System.Net.WebResponse = wrq.GetResponse
            ' Closing the response releases the underlying connection, so repeated checks do not
            ' run out of connections to that host.
            wrs.Close()
            wrq = Nothing
            Return True

        Catch ex As WebException
            wrq = Nothing
            Return False
        End Try
    End Function

End Class
