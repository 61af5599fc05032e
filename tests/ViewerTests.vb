<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' frmExplorer and frmLocation as the program joins them: xApp set as Main sets it, on a temp
''' settings file, pages read through the page-engine stand-in.
''' </summary>
Public Class ViewerTests
    Implements IDisposable

    ''' <summary>
    ''' Each test gets its own random temp folder with a "sub" child, so the page has a parent
    ''' folder for its "../" links to resolve into.
    ''' </summary>
    Private ReadOnly mstrDir As String = Directory.CreateDirectory(Path.Combine(Path.GetTempPath, Path.GetRandomFileName, "sub")).FullName
    Private ReadOnly mstrPage As String = Path.Combine(mstrDir, "page.htm")
    ''' <summary>
    ''' The non-ASCII character checks that text survives the file write and read unchanged, and the
    ''' links cover relative, fragment, absolute, rooted and parent forms.
    ''' </summary>
    Private ReadOnly mstrSource As String = "<html><head><title>Test Page</title></head><body>Caf" & ChrW(233) & _
        "<a href=""other.htm"">relative</a> <a href=""#part2"">fragment</a> <a href=""http://example.org/x.htm"">absolute</a>" & _
        "<a href=""/root.htm"">rooted</a> <a href=""../up.htm"">parent</a>" & _
        "<img src=""pic.png""> <img src=""http://example.org/i.gif""> <img src=""../up.png""></body></html>"
    ''' <summary>
    ''' The trailing slash makes Uri treat the random folder as a directory, so appending "up.htm"
    ''' gives the address that "../up.htm" resolves to.
    ''' </summary>
    Private ReadOnly mstrParent As String = New Uri(Path.GetDirectoryName(mstrDir) & "/").AbsoluteUri
    Private ReadOnly mfrm As frmExplorer

    Public Sub New()
        ' The settings file sits in the temp folder, so settings such as LastURL stay within this
        ' test.
        xApp = New clsDryNI(Path.Combine(mstrDir, "DryWeb.dml"))
        File.WriteAllText(mstrPage, mstrSource)
        mfrm = New frmExplorer
        mfrm.LoadURL(mstrPage)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' OpenForms is copied first because closing a form removes it from that collection during
        ' the loop.
        For Each frm As Form In New List(Of Form)(Application.OpenForms.Cast(Of Form))
            frm.Close()
        Next
        mfrm.Dispose()
    End Sub

    ''' <summary>Presses Ctrl+Alt+Shift+key in the viewer, as NetView hands it to its handler.</summary>
    Private Sub PressCAS(ByVal frm As frmExplorer, ByVal key As Keys)
        ' Reflection calls the protected handler on NetView directly, so no focus or message loop
        ' is needed, and the three modifiers are OR'ed into the key data.
        GetType(Control).GetMethod("OnPreviewKeyDown", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance) _
            .Invoke(frm.NetView, New Object() {New PreviewKeyDownEventArgs(key Or Keys.Control Or Keys.Alt Or Keys.Shift)})
    End Sub

    ''' <summary>The text that the window opened by Ctrl+Alt+Shift+key shows.</summary>
    Private Function NewWindowText(ByVal key As Keys) As String
        Dim intBefore As Integer = Application.OpenForms.Count
        PressCAS(mfrm, key)
        Assert.Equal(intBefore + 1, Application.OpenForms.Count)
        ' The new window is read at the old count, as the one added after all earlier forms.
        Return CType(Application.OpenForms(intBefore), frmExplorer).NetView.DocumentText
    End Function

    <Fact>
    Public Sub LoadUrlShowsThePageAndSavesIt()
        Assert.Equal(mstrSource, mfrm.NetView.DocumentText)
        ' A fresh clsDryNI on the same file proves LastURL was written to disk.
        Assert.Equal(mstrPage, New clsDryNI(xApp.FileName).ValueGet("LastURL", ""))
    End Sub

    <Fact>
    Public Sub ShowLinksListsAbsoluteAddresses()
        Dim strBase As String = New Uri(mstrDir & "/").AbsoluteUri
        Assert.Equal(strBase & "other.htm" & vbLf & strBase & "page.htm#part2" & vbLf & "http://example.org/x.htm" & vbLf & _
                     "file:///root.htm" & vbLf & mstrParent & "up.htm" & vbLf, NewWindowText(Keys.F11))
    End Sub

    <Fact>
    Public Sub ShowImagesListsAbsoluteAddresses()
        Assert.Equal(New Uri(mstrDir & "/").AbsoluteUri & "pic.png" & vbLf & "http://example.org/i.gif" & vbLf & mstrParent & "up.png" & vbLf, _
                     NewWindowText(Keys.F10))
    End Sub

    <Fact>
    Public Sub ShowHtmlShowsThePageSource()
        Assert.Equal(mstrSource, NewWindowText(Keys.F9))
    End Sub

    <Fact>
    Public Sub F1TogglesTheTitleBar()
        PressCAS(mfrm, Keys.F1)
        Assert.Equal(FormBorderStyle.None, mfrm.FormBorderStyle)
        PressCAS(mfrm, Keys.F1)
        ' A second F1 straight after the first leaves the border off.
        Assert.Equal(FormBorderStyle.None, mfrm.FormBorderStyle)
        PressCAS(mfrm, Keys.ShiftKey)
        ' F1 restores the sizable border only after another key has been pressed in between.
        PressCAS(mfrm, Keys.F1)
        Assert.Equal(FormBorderStyle.Sizable, mfrm.FormBorderStyle)
    End Sub

    <Fact>
    Public Sub LocationOkSavesACleanHistory()
        xApp.ValueSet("LastUrl0", "http://a/")
        xApp.ValueSet("LastUrl1", "http://b/")
        xApp.ValueSet("LastUrl3", "http://c/")
        xApp.ValueSet("LastUrl4", "HTTP://B/")
        Dim frm As New frmLocation
        frm.Show()
        Assert.Equal(New Object() {"http://a/", "http://b/", "http://c/"}, frm.lstURL.Items.Cast(Of Object).ToArray)
        frm.lstURL.SelectedItem = "http://c/"
        GetType(frmLocation).GetMethod("lstURL_KeyUp", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance) _
            .Invoke(frm, New Object() {frm.lstURL, New KeyEventArgs(Keys.Delete)})
        frm.SelectedURL = "http://d/"
        frm.OK_Button.PerformClick()
        Assert.Equal(DialogResult.OK, frm.DialogResult)

        Using frmNext As New frmLocation
            frmNext.Show()
            Assert.Equal(New Object() {"http://a/", "http://b/", "http://d/"}, frmNext.lstURL.Items.Cast(Of Object).ToArray)
        End Using
    End Sub
End Class
