' Plain stand-in for the Gecko web engine (not served by any registry): the prompt service that the
' program registers and overrides, the XPCOM interfaces its authentication prompt is called with, and
' a plain browser control that loads a page with a real HTTP request and shows the answer as text.

Public Interface nsISupports
End Interface

Public Interface nsICancelable
End Interface

Public Interface nsIAuthPromptCallback
End Interface

''' <summary>
''' Answers the engine's requests for credentials; PromptAuth fills authInfo and returns True, or
''' returns False to cancel.
''' </summary>
Public Interface nsIAuthPrompt2
    Function PromptAuth(aChannel As nsIChannel, level As UInt32, authInfo As nsIAuthInformation) As Boolean
    Function AsyncPromptAuth(aChannel As nsIChannel, aCallback As nsIAuthPromptCallback, aContext As nsISupports, level As UInt32, authInfo As nsIAuthInformation) As nsICancelable
End Interface

Public Class nsAString
    Implements IDisposable
    Protected value As String = ""
    Public Overrides Function ToString() As String
        Return value
    End Function
    Friend Sub Assign(text As String)
        value = If(text, "")
    End Sub
    Public Sub Dispose() Implements IDisposable.Dispose
        value = ""
    End Sub
End Class

Public Class nsAUTF8String
    Inherits nsAString
End Class

Public NotInheritable Class nsString
    ''' <summary>
    ''' Hands value to a setter that takes an engine string.
    ''' </summary>
    Public Shared Sub [Set](setter As Action(Of nsAString), value As String)
        Using text As New nsAString
            text.Assign(value)
            setter(text)
        End Using
    End Sub
End Class

Public Class nsIURI
    Private uri As Uri
    Public Sub New(address As String)
        uri = New Uri(address)
    End Sub
    Public Sub GetHostAttribute(host As nsAUTF8String)
        host.Assign(uri.Host)
    End Sub
    Public Sub GetPathQueryRefAttribute(path As nsAUTF8String)
        path.Assign(uri.PathAndQuery & uri.Fragment)
    End Sub
    ''' <summary>
    ''' -1 when the address gives no explicit port.
    ''' </summary>
    Public Function GetPortAttribute() As Integer
        Return If(uri.IsDefaultPort, -1, uri.Port)
    End Function
End Class

Public Class nsIChannel
    Private original As nsIURI
    Public Sub New(address As String)
        original = New nsIURI(address)
    End Sub
    Public Function GetOriginalURIAttribute() As nsIURI
        Return original
    End Function
End Class

Public Class nsIAuthInformation
    Public Username As String = ""
    Public Password As String = ""
    Public Sub SetUsernameAttribute(value As nsAString)
        Username = value.ToString
    End Sub
    Public Sub SetPasswordAttribute(value As nsAString)
        Password = value.ToString
    End Sub
End Class

''' <summary>
''' The engine's dialogs. The program derives from it and registers its own with Register.
''' </summary>
Public Class PromptService
    Private Shared registered As PromptService

    Public Shared Sub Register(service As PromptService)
        registered = service
    End Sub

    Public Shared ReadOnly Property Current As PromptService
        Get
            Return registered
        End Get
    End Property

    Public Overridable Sub Alert(dialogTitle As String, text As String)
        MessageBox.Show(text, dialogTitle)
    End Sub

    Public Overridable Sub AlertCheck(dialogTitle As String, text As String, checkMsg As String, ByRef checkValue As Boolean)
        Alert(dialogTitle, text)
    End Sub

    Public Overridable Function Confirm(dialogTitle As String, text As String) As Boolean
        Return MessageBox.Show(text, dialogTitle, MessageBoxButtons.OKCancel) = DialogResult.OK
    End Function

    Public Overridable Function ConfirmCheck(dialogTitle As String, text As String, checkMsg As String, ByRef checkValue As Boolean) As Boolean
        Return Confirm(dialogTitle, text)
    End Function

    ''' <summary>
    ''' Returns the index of the pressed button: 0 for OK, 1 for Cancel.
    ''' </summary>
    Public Overridable Function ConfirmEx(dialogTitle As String, text As String, buttonFlags As UInteger, button0Title As String, button1Title As String, button2Title As String, checkMsg As String, ByRef checkValue As Boolean) As Integer
        Return If(Confirm(dialogTitle, text), 0, 1)
    End Function

    Public Overridable Function Prompt(dialogTitle As String, text As String, ByRef value As String, checkMsg As String, ByRef checkValue As Boolean) As Boolean
        Return False
    End Function

    Public Overridable Function Prompt(dialogTitle As String, text As String, passwordRealm As String, savePassword As UInteger, defaultText As String, ByRef result As String) As Boolean
        Return False
    End Function
End Class

''' <summary>
''' Loads an address with a real HTTP request and shows the answer as text. A 401 answer asks the
''' registered prompt service for credentials and tries again with them.
''' </summary>
Public Class GeckoWebBrowser
    Inherits TextBox

    Public Event DocumentCompleted(sender As Object, status As Integer)

    Public Sub New()
        Multiline = True
        [ReadOnly] = True
        ScrollBars = ScrollBars.Both
    End Sub

    Public Sub Navigate(address As String)
        Dim credentials As Net.NetworkCredential = Nothing
        Dim status As Integer
        Do
            Dim request = CType(Net.WebRequest.Create(address), Net.HttpWebRequest)
            If credentials IsNot Nothing Then
                request.Headers(Net.HttpRequestHeader.Authorization) = "Basic " & Convert.ToBase64String(System.Text.Encoding.UTF8.GetBytes(credentials.UserName & ":" & credentials.Password))
            End If
            Dim response As Net.HttpWebResponse
            Try
                response = CType(request.GetResponse(), Net.HttpWebResponse)
            Catch ex As Net.WebException When ex.Response IsNot Nothing
                response = CType(ex.Response, Net.HttpWebResponse)
            Catch ex As Net.WebException
                Text = ex.Message
                RaiseEvent DocumentCompleted(Me, 0)
                Return
            End Try
            status = response.StatusCode
            Using reader As New IO.StreamReader(response.GetResponseStream())
                Text = reader.ReadToEnd()
            End Using
            response.Close()
            If status <> 401 Then Exit Do
            Dim prompt = TryCast(PromptService.Current, nsIAuthPrompt2)
            Dim info As New nsIAuthInformation
            If prompt Is Nothing OrElse Not prompt.PromptAuth(New nsIChannel(address), 0UI, info) Then Exit Do
            credentials = New Net.NetworkCredential(info.Username, info.Password)
        Loop
        RaiseEvent DocumentCompleted(Me, status)
    End Sub
End Class
