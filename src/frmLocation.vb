''' <summary>
''' A dialog for picking a URL: the text box holds the chosen address, the list holds remembered
''' ones, and choosing a list entry or clicking the current-URL label copies that text into the box.
''' On load, the form position and the stored addresses under keys LastUrl0 to LastUrl1000 are read
''' through xApp, deduplicated and listed. On OK, the typed address joins the list, the list is
''' written back under the same keys, leftover keys are cleared and the data is saved. Cancel closes
''' without saving, and most handlers swallow any error.
''' </summary>
Public Class frmLocation

    Private Sub FormLoadHandler(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        LoadFormSettings()
    End Sub


    Private Sub FormClosingHandler(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing
    End Sub



    Public Property SelectedURL() As String
        Get
            Return txtURL.Text
        End Get
        Set(ByVal Value As String)
            txtURL.Text = SafeString(Value, 0, False)
        End Set
    End Property
    ''' <summary>
    ''' Returns an empty string instead of throwing for a missing or out-of-range index, which the
    ''' save loop relies on.
    ''' </summary>
    Private Function GetItem(ByVal intIndex As Integer) As String
        Try
            If lstURL.Items(intIndex) Is Nothing Then
                Return ""
            Else
                Return lstURL.Items(intIndex).ToString
            End If
        Catch
            Return ""
        End Try
    End Function


    Public Sub SaveFormSettings()
        Dim strAddrs() As String
        Dim iIndex As Integer
        Try
            xApp.FormPositionSet(Me, Me.Name)
            ' The typed address is added first so it is stored with the others; an empty box adds
            ' an empty item that the next loop skips.
            lstURL.Items.Add(txtURL.Text)
            strAddrs = Nothing
            ' Runs to Count, one past the last item; GetItem returns "" there, so that index adds
            ' nothing.
            For iIndex = 0 To lstURL.Items.Count
                If GetItem(iIndex) = "" Then Else ArrayAddVal(strAddrs, GetItem(iIndex))

            Next
            strAddrs = ArrayRemoveDuplicates(strAddrs, True)
            strAddrs = ArrayRemoveEmpty(strAddrs)
            ' Addresses are renumbered from the array's start, so three remaining addresses go to
            ' LastUrl0, LastUrl1 and LastUrl2 whatever keys they came from.
            For iIndex = strAddrs.GetLowerBound(0) To strAddrs.GetUpperBound(0)
                xApp.ValueSet("LastUrl" & iIndex.ToString, strAddrs(iIndex))
            Next
            ' Keys past the new end are emptied, so a deleted address does not come back.
            For iIndex = strAddrs.GetUpperBound(0) + 1 To 1000
                ' Writes only keys that still hold a value, so empty ones are left untouched.
                If xApp.ValueGet("LastUrl" & iIndex.ToString, "") <> "" Then xApp.ValueSet("LastUrl" & iIndex.ToString, "")
            Next
            xApp.SaveData()
        Catch
        End Try
    End Sub

    Public Sub LoadFormSettings()
        Dim strAddrs() As String
        Dim strURL As String
        Dim iIndex As Integer

        Try
            xApp.FormPositionGet(Me, Me.Name)
            Application.DoEvents()
            Me.Text = "Enter URL"
            strAddrs = Nothing
            strURL = ""
            iIndex = 0
            ' All keys up to 1000 are read rather than stopping at the first empty one, so a gap
            ' does not hide later addresses.
            Do
                strURL = xApp.ValueGet("LastUrl" & iIndex.ToString, "")
                If strURL = "" Then Else ArrayAddVal(strAddrs, strURL)
                iIndex = iIndex + 1
            Loop Until iIndex > 1000
            strAddrs = ArrayRemoveDuplicates(strAddrs, True)
            strAddrs = ArrayRemoveEmpty(strAddrs)
            lstURL.Items.AddRange(strAddrs)
        Catch
        End Try
    End Sub


    Public Sub CurrentURL(ByVal strURL As String)
        llbCurrentURL.Text = strURL
    End Sub

    Private Sub OK_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OK_Button.Click
        Try
            SaveFormSettings()
            Me.DialogResult = System.Windows.Forms.DialogResult.OK
            Me.Close()
        Catch
        End Try
    End Sub

    Private Sub Cancel_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Cancel_Button.Click
        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    Private Sub llbCurrentURL_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles llbCurrentURL.Click
        Try
            txtURL.Text = llbCurrentURL.Text
        Catch
        End Try
    End Sub

    Private Sub lstURL_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles lstURL.KeyUp
        Try
            ' Removes the entry only from the list; the stored keys change on the next OK.
            If e.KeyCode = Keys.Delete Then lstURL.Items.Remove(lstURL.SelectedItem)
        Catch ex As Exception
        End Try
    End Sub

    Private Sub lstURL_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lstURL.SelectedIndexChanged
        Try
            ' With no selection, SelectedItem is Nothing, and the resulting exception is caught,
            ' leaving the box unchanged.
            txtURL.Text = lstURL.SelectedItem.ToString
        Catch
        End Try
    End Sub

    Private Sub lstURL_SelectedValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstURL.SelectedValueChanged
        Try
            txtURL.Text = lstURL.SelectedItem.ToString
        Catch
        End Try
    End Sub
End Class
