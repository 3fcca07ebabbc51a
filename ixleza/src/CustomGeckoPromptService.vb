' Answers the embedded Gecko browser's dialogs without user interaction and supplies credentials
' for HTTP authentication challenges. Setup must run before any authentication request, because
' PromptAuth reads the stored context. PromptAuth takes host[:port] and path from the channel's
' original URI. With videowall 0 it asks through the fLogin dialog. Otherwise it looks up stored
' URL credentials, refusing repeat requests for one address within ten seconds.
Imports Gecko
Imports atscommon


''' <summary>
''' Authentication gestion
''' </summary>
''' <remarks></remarks>
Public Class CustomGeckoPromptService
    Inherits PromptService
    Implements nsIAuthPrompt2


#Region " Local data "

    ''' <summary>
    ''' The login value is stored here, to prevent multiple callbacks
    ''' </summary>
    ''' <remarks></remarks>
    Private authcache As New Dictionary(Of String, DateTime)
    ''' <summary>
    ''' Read by PromptAuth for the videowall mode and the admin dataset of stored URLs.
    ''' </summary>
    Private maincontext As MasterAdminContext

#End Region

#Region " Public setup "

    Public Sub Setup(context As MasterAdminContext)
        maincontext = context
    End Sub

#End Region

#Region " Overrides "

    ''' <summary>
    ''' Alerts are swallowed, so pages never block on a message box.
    ''' </summary>
    Public Overrides Sub Alert(dialogTitle As String, text As String)
    End Sub

    Public Overrides Sub AlertCheck(dialogTitle As String, text As String, checkMsg As String, ByRef checkValue As Boolean)

    End Sub

    ''' <summary>
    ''' Confirmation dialogs are answered as accepted without showing anything.
    ''' </summary>
    Public Overrides Function Confirm(dialogTitle As String, text As String) As Boolean
        Return True
    End Function

    Public Overrides Function ConfirmCheck(dialogTitle As String, text As String, checkMsg As String, ByRef checkValue As Boolean) As Boolean
        Return True
    End Function

    ''' <summary>
    ''' Multi-button confirmations and text prompts fall back to the base service's behavior.
    ''' </summary>
    Public Overrides Function ConfirmEx(dialogTitle As String, text As String, buttonFlags As UInteger, button0Title As String, button1Title As String, _
                                                button2Title As String, checkMsg As String, ByRef checkValue As Boolean) As Integer
        Return MyBase.ConfirmEx(dialogTitle, text, buttonFlags, button0Title, button1Title, button2Title, checkMsg, checkValue)
    End Function

    Public Overrides Function Prompt(dialogTitle As String, text As String, ByRef value As String, checkMsg As String, ByRef checkValue As Boolean) As Boolean
        Return MyBase.Prompt(dialogTitle, text, value, checkMsg, checkValue)
    End Function

    Public Overrides Function Prompt(dialogTitle As String, text As String, passwordRealm As String, savePassword As UInteger, defaultText As String, ByRef result As String) As Boolean
        Return MyBase.Prompt(dialogTitle, text, passwordRealm, savePassword, defaultText, result)
    End Function

    Private Function AsyncPromptAuth(aChannel As Gecko.nsIChannel, aCallback As Gecko.nsIAuthPromptCallback, aContext As Gecko.nsISupports, level As UInt32, authInfo As Gecko.nsIAuthInformation) As Gecko.nsICancelable Implements Gecko.nsIAuthPrompt2.AsyncPromptAuth
        Throw New NotImplementedException()
    End Function

    ''' <summary>
    ''' Returning False leaves the challenge unanswered; True means the username and password were
    ''' written into authInfo.
    ''' </summary>
    Private Function PromptAuth(aChannel As Gecko.nsIChannel, level As UInt32, authInfo As Gecko.nsIAuthInformation) As Boolean Implements Gecko.nsIAuthPrompt2.PromptAuth

        Dim originaluri As nsIURI = aChannel.GetOriginalURIAttribute()
        Dim host As New nsAUTF8String
        Dim path As New nsAUTF8String

        originaluri.GetHostAttribute(host)
        originaluri.GetPathQueryRefAttribute(path)
        Dim port As Integer = originaluri.GetPortAttribute()

        Dim hostname As String = host.ToString()
        Dim pathname As String = path.ToString()

        ' The native strings are released once their text has been copied into .NET strings.
        host.Dispose()
        path.Dispose()


        ' Make sure, that the hostname has no "/" at the end
        If hostname <> "" AndAlso hostname.EndsWith("/") Then
            hostname = hostname.TrimEnd({"/"c})
        End If
        ' Make sure, that the pathname begins it has a "/" at the beginning
        If pathname <> "" AndAlso Not pathname.StartsWith("/") Then
            pathname = "/" + pathname
        End If


        ' A port of -1 means the scheme default, so no port is appended; e.g. port 8080 gives
        ' "host:8080", which only matches a stored address that names the same port.
        If port > -1 Then
            hostname = hostname & ":" & atscomm.Converter.ToString(port)
        End If

        Dim loginusername As String = ""
        Dim loginpassword As String = ""

        ' Interactive mode: the user types the credentials; cancelling or leaving the username
        ' empty refuses the challenge.
        If maincontext.videowall = 0 Then
            Dim loginform As New fLogin()
            loginform.SetURL(hostname)
            If loginform.ShowDialog() = Windows.Forms.DialogResult.OK Then
                loginusername = loginform.loginusername
                loginpassword = loginform.loginpassword
            End If
            loginform.Dispose()

            If loginusername = "" Then
                Return False
            Else
                nsString.Set(AddressOf authInfo.SetUsernameAttribute, loginusername)
                nsString.Set(AddressOf authInfo.SetPasswordAttribute, loginpassword)
                Return True
            End If
        Else
            ' Key for the throttle cache; the path from the URI also carries query and fragment.
            Dim singularurl As String = hostname & pathname

            ' to be sure that he do alternates on the sops and the screens does not go crazy
            Dim now As DateTime = DateTime.UtcNow()
            Dim lastusage As DateTime
            ' A second challenge for the same address within ten seconds is refused, which stops
            ' endless retries when stored credentials are rejected.
            If (authcache.TryGetValue(singularurl, lastusage)) Then
                ' if the last usage was not older than ten seconds
                If (now.Subtract(lastusage).TotalSeconds < 10) Then
                    Return False
                End If
            End If
            ' Stamped before the lookup, so the ten-second window counts from this attempt even if
            ' no credentials are found.
            authcache(singularurl) = now

            ' Only URL rows with a non-empty username are candidates.
            Dim urls = maincontext.admindataset.URL.Select("username<>''")
            For i As Integer = 0 To urls.Length - 1
                Dim surl As String = urls(i).address
                If surl.StartsWith("https", StringComparison.OrdinalIgnoreCase) Then
                    surl = surl.Substring(8)
                Else
                    surl = surl.Substring(7)
                End If
                Dim shostname As String = surl
                Dim spathname As String = ""
                Dim pathindex As Integer = surl.IndexOf("/"c)
                If pathindex > -1 Then
                    shostname = surl.Substring(0, pathindex)
                    spathname = surl.Substring(pathindex)
                End If
                ' Any row with the same host supplies credentials; later host matches overwrite
                ' earlier ones unless an exact path match ends the loop first.
                If hostname = shostname Then
                    loginusername = urls(i).username
                    loginpassword = urls(i).password
                    If pathname = spathname Then
                        Exit For
                    End If
                End If
            Next

            If loginusername = "" Then
                Return False
            Else
                nsString.Set(AddressOf authInfo.SetUsernameAttribute, loginusername)
                nsString.Set(AddressOf authInfo.SetPasswordAttribute, loginpassword)
                Return True
            End If

        End If

    End Function

#End Region


End Class
