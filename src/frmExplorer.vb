' A browser form that shows a web address, a block of text or a block of HTML in its NetView
' control, and keeps the last address and its window position through xApp. LoadURL navigates
' straight to an address, while LoadText and LoadHtml first write their input to a UTF-8 file in
' the temp folder and then navigate to that file. Pressing Ctrl+Shift+Alt with F12, F11, F10, F9
' or F1 in the browser opens an address dialog, shows the page's links, image sources or source
' text in a new instance of this same form, or toggles the window border. Settings are read on
' Load, and written on Closing and before each LoadURL navigation.
Option Explicit On
Option Strict On

Imports System.IO
Imports System.Text

Public Class frmExplorer

#Region " Form Constructors "
    Public Sub New()
        InitializeComponent()
    End Sub
#End Region

#Region "Form Level Declarations"

    ''' <summary>
    ''' Shown as the title once settings load; the DocumentTitleChanged handler replaces it when a
    ''' page has a title.
    ''' </summary>
    Private mstrCaption As String = "Monitor"
#End Region


    ''' <summary>
    ''' The address is stored under LastURL and settings are saved before the Uri is built, so a
    ''' malformed address is still remembered. The exception then reaches the caller, after Finally
    ''' has restored the cursor.
    ''' </summary>
    Public Sub LoadURL(ByVal strPage As String)
        Try
            Cur(True)
            xApp.ValueSet("LastURL", strPage)
            SaveFormSettings()
            NetView.Url = New Uri(strPage)
        Catch ex As Exception
            Throw ex
        Finally
            Cur(False)
            Refresh()
        End Try
    End Sub

    Public Sub LoadText(ByVal strText As String)
        Try
            Cur(True)
            Dim sDir As String = Path.GetTempPath
            ' GetTempFileName creates an empty .tmp file only to get a unique name. That file is
            ' deleted and its base name is reused with .txt in the same folder, so tmpA1.tmp
            ' becomes tmpA1.txt. The .txt extension makes the browser show the content as plain
            ' text.
            Dim strFile As String = Path.GetTempFileName
            File.Delete(strFile)
            strFile = Path.GetFileNameWithoutExtension(strFile)
            strFile = strFile & ".txt"
            strFile = Path.Combine(sDir, strFile)
            Using sw As StreamWriter = New StreamWriter(strFile, False, System.Text.Encoding.UTF8)
                sw.Write(strText)
                sw.Flush()
                sw.Close()
            End Using
            ' The write above has finished and the file is closed before navigation begins, so the
            ' browser reads the whole content.
            NetView.Url = New Uri("file://" & strFile)
        Catch ex As Exception
            Throw ex
        Finally
            Cur(False)
            Refresh()
        End Try
    End Sub

    ''' <summary>
    ''' Works like LoadText, but the .htm extension makes the browser render the markup instead of
    ''' showing it as text.
    ''' </summary>
    Public Sub LoadHtml(ByVal strHtml As String)
        Try
            Cur(True)
            Dim sDir As String = Path.GetTempPath
            Dim strFile As String = Path.GetTempFileName
            File.Delete(strFile)
            strFile = Path.GetFileNameWithoutExtension(strFile)
            strFile = strFile & ".htm"
            strFile = Path.Combine(sDir, strFile)
            Using sw As StreamWriter = New StreamWriter(strFile, False, System.Text.Encoding.UTF8)
                sw.Write(strHtml)
                sw.Flush()
                sw.Close()
            End Using
            NetView.Url = New Uri("file://" & strFile)
        Catch ex As Exception
            Throw ex
        Finally
            Cur(False)
            Refresh()
        End Try
    End Sub


#Region " Control Bar Management "
    ''' <summary>
    ''' Errors are ignored, so a failed border change leaves the form as it was.
    ''' </summary>
    Private Sub InvokeHideControlBar()
        Try
            If ControlBox Then ControlBox = False
            FormBorderStyle = Windows.Forms.FormBorderStyle.None
        Catch
        End Try
    End Sub
    Private Sub InvokeShowControlBar()
        Try
            If Not ControlBox Then ControlBox = True
            FormBorderStyle = Windows.Forms.FormBorderStyle.Sizable
        Catch
        End Try
    End Sub
    ''' <summary>
    ''' ControlBox is the only record of whether the border is shown. The F1 toggle works only while
    ''' the two methods above are the only code that changes it.
    ''' </summary>
    Private ReadOnly Property IsShowing() As Boolean
        Get
            Return ControlBox
        End Get
    End Property
#End Region

    Private Sub frmExplorer_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Enter
    End Sub

    Private Sub frmExplorer_Leave(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Leave
    End Sub

    Private Sub frmExplorer_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.GotFocus
    End Sub

    Private Sub frmExplorer_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.LostFocus
    End Sub

    Private Sub NetView_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles NetView.GotFocus
    End Sub
    Private Sub NetView_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles NetView.LostFocus
    End Sub

#Region " Form Management "
    Private Sub FormLoadHandler(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        LoadFormSettings()
    End Sub

    Private Sub FormClosingHandler(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles Me.Closing
        SaveFormSettings()
    End Sub


    ''' <summary>
    ''' Errors are swallowed, so a failed save never blocks closing or a LoadURL call.
    ''' </summary>
    Public Sub SaveFormSettings()
        Try
            xApp.FormPositionSet(Me, Me.Name)
            xApp.SaveData()
        Catch
        End Try
    End Sub

    Public Sub LoadFormSettings()
        Try
            xApp.FormPositionGet(Me, Me.Name)
            Application.DoEvents()
            Me.Text = mstrCaption
        Catch ex As Exception

        End Try
    End Sub
#End Region

    ''' <summary>
    ''' Cursor.Current lasts only until the next message loop pass; DoEvents makes the change
    ''' visible at once.
    ''' </summary>
    Private Sub Cur(ByVal ynWAIT As Boolean)
        If ynWAIT Then
            Windows.Forms.Cursor.Current = Windows.Forms.Cursors.WaitCursor
        Else
            Windows.Forms.Cursor.Current = Windows.Forms.Cursors.Default
        End If
        Application.DoEvents()
    End Sub

    Private Sub NetView_DocumentCompleted(ByVal sender As Object, ByVal e As System.Windows.Forms.WebBrowserDocumentCompletedEventArgs) Handles NetView.DocumentCompleted
    End Sub

    Private Sub NetView_DocumentTitleChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles NetView.DocumentTitleChanged
        Me.Text = NetView.DocumentTitle
    End Sub

    Private Sub NetView_EncryptionLevelChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles NetView.EncryptionLevelChanged
    End Sub

    Private Sub NetView_LocationChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles NetView.LocationChanged
        If NetView.ReadyState = WebBrowserReadyState.Uninitialized Then Exit Sub
    End Sub

    Private Sub NetView_NewWindow(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles NetView.NewWindow
    End Sub

    Private Sub NetView_PreviewKeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.PreviewKeyDownEventArgs) Handles NetView.PreviewKeyDown
        Try
            ' Static locals keep their values between key events. intKey changes only on
            ' Ctrl+Shift+Alt keys, but intPrevious copies it after every event that reaches the
            ' end of the Try.
            Static intKey As Integer = 0
            Static intPrevious As Integer = 0

            If e.Shift And e.Alt And e.Control Then
                Dim strLastUrl As String = ""
                Try
                    ' Before the first navigation Url is Nothing, and only the saved LastURL is
                    ' offered.
                    strLastUrl = xApp.ValueGet("LastURL", If(NetView.Url Is Nothing, "", NetView.Url.AbsoluteUri))
                Catch
                End Try

                intKey = e.KeyCode

                ' If the dialog is cancelled, Exit Sub skips both the LastURL update and the
                ' intPrevious assignment below.
                If e.KeyCode = Windows.Forms.Keys.F12 Then

                    'Load a URL
                    Dim xfrm As New frmLocation
                    xfrm.CurrentURL(strLastUrl)
                    If xfrm.ShowDialog(Me) = Windows.Forms.DialogResult.Cancel Then Exit Sub
                    Dim strSelected As String = xfrm.SelectedURL
                    If Not String.IsNullOrEmpty(strSelected) Then
                        LoadURL(strSelected)
                    End If
                    xApp.ValueSet("LastURL", strSelected)
                ElseIf e.KeyCode = Windows.Forms.Keys.F11 Then
                    'Show Links in Window
                    InvokeShowLinks()
                ElseIf e.KeyCode = Windows.Forms.Keys.F10 Then
                    'Show Images in Window
                    InvokeShowImages()
                ElseIf e.KeyCode = Windows.Forms.Keys.F9 Then
                    'Show HTML in Window
                    InvokeShowHTML()
                ElseIf e.KeyCode = Windows.Forms.Keys.F1 Then
                    ' Repeated F1 presses toggle only once. On the first F1, intKey is F1 and
                    ' intPrevious is 0, so the border toggles and intPrevious becomes F1. A second
                    ' F1 finds both values equal and does nothing until another Ctrl+Shift+Alt key
                    ' changes intKey.
                    If intKey <> intPrevious Then
                        If IsShowing Then
                            InvokeHideControlBar()
                        Else
                            InvokeShowControlBar()
                        End If
                    End If
                End If
            End If
            intPrevious = intKey
        Catch ex As Exception
            ' Any error in a shortcut is shown in the title, with the time, instead of propagating
            ' out of the event.
            Me.Text = Date.Now.ToShortTimeString & " - " & ex.Message
        End Try
    End Sub

    Private Sub NetView_StatusTextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles NetView.StatusTextChanged
    End Sub

    ''' <summary>
    ''' LoadText is used so that the new window shows the markup literally rather than rendering it.
    ''' </summary>
    Public Sub InvokeShowHTML()
        Dim xfrm As New frmExplorer
        xfrm.LoadText(NetView.DocumentText)
        xfrm.Show()
    End Sub

    Public Sub InvokeShowLinks()
        Dim strData As String = ""
        For Each link As HtmlElement In NetView.Document.Links
            ' Only a double-quoted href with a leading space is found. 7 is the length of '
            ' href="'. For <a href="#top">, intPos is 2, so the text from index 9 is '#top">', and
            ' cutting at the quote leaves #top.
            Dim intPos As Integer = link.OuterHtml.IndexOf(" href=""")
            If intPos > 0 Then
                Dim strTemp As String = link.OuterHtml.Substring(intPos + 7)
                strTemp = strTemp.Substring(0, strTemp.IndexOf(""""))
                ' A fragment is appended to the current page's full address. Any other value
                ' without a scheme is resolved against NetView.Url.
                If strTemp.StartsWith("#") Then
                    strTemp = strTemp.Insert(0, NetView.Url.AbsoluteUri)
                ElseIf Not strTemp.Contains("://") Then
                    ' Relative, rooted ("/x") and parent ("../x") paths are resolved against the
                    ' page's address.
                    strTemp = New Uri(NetView.Url, strTemp).AbsoluteUri
                End If
                ' Each address goes on its own line, so the new window lists one address per line.
                strData &= strTemp & Environment.NewLine
            End If
        Next
        Dim xfrm As New frmExplorer
        xfrm.LoadText(strData)
        xfrm.Show()
    End Sub

    Public Sub InvokeShowImages()
        Dim strData As String = ""
        For Each img As HtmlElement In NetView.Document.Images
            ' Works like the links scan; 6 is the length of ' src="', and single-quoted or
            ' unquoted src values are skipped.
            Dim intPos As Integer = img.OuterHtml.IndexOf(" src=""")
            If intPos > 0 Then
                Dim strTemp As String = img.OuterHtml.Substring(intPos + 6)
                strTemp = strTemp.Substring(0, strTemp.IndexOf(""""))
                If strTemp.StartsWith("#") Then
                    strTemp = strTemp.Insert(0, NetView.Url.AbsoluteUri)
                ElseIf Not strTemp.Contains("://") Then
                    strTemp = New Uri(NetView.Url, strTemp).AbsoluteUri
                End If
                strData &= strTemp & Environment.NewLine
            End If
        Next
        Dim xfrm As New frmExplorer
        xfrm.LoadText(strData)
        xfrm.Show()
    End Sub

End Class
