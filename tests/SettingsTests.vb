''' <summary>
''' clsDryNI as the program uses it, on a temp settings file, and the modExplorer helpers that
''' frmLocation relies on.
''' </summary>
Public Class SettingsTests
    ''' <summary>
    ''' Each test instance gets its own random file name in the temp folder, so tests don't share
    ''' saved values.
    ''' </summary>
    Private ReadOnly mstrFile As String = Path.Combine(Path.GetTempPath, Path.GetRandomFileName & ".dml")

    <Fact>
    Public Sub TypedValuesSurviveSaveAndLoad()
        Dim dtWhen As New Date(2026, 12, 16, 10, 30, 0)
        ' The file doesn't exist yet, so LoadData finds nothing to read and the store starts with
        ' an empty Item/Value table.
        Dim xSave As New clsDryNI(mstrFile)
        xSave.ValueSet("Name", "DryWeb")
        ' The typed setters store CStr text, and the typed getters read it back with CInt, CLng,
        ' CDbl, CBool and CDate. Both run under the same culture, so each value comes back equal.
        xSave.ValueSet("Count", 42)
        xSave.ValueSet("Big", 9876543210L)
        xSave.ValueSet("Ratio", 1.5)
        xSave.ValueSet("On", True)
        xSave.ValueSet("When", dtWhen)
        xSave.SaveData()

        Dim xLoad As New clsDryNI(mstrFile)
        Assert.Equal("DryWeb", xLoad.ValueGet("Name", ""))
        Assert.Equal(42, xLoad.ValueGet("Count", 0))
        Assert.Equal(9876543210L, xLoad.ValueGet("Big", 0L))
        Assert.Equal(1.5, xLoad.ValueGet("Ratio", 0.0))
        Assert.True(xLoad.ValueGet("On", False))
        Assert.Equal(dtWhen, xLoad.ValueGet("When", Date.MinValue))
        ' An item that was never set gives back the supplied default.
        Assert.Equal("none", xLoad.ValueGet("Missing", "none"))
        ' ToString writes one "Item = Value" line per row, each ending in a newline.
        Assert.Contains("Name = DryWeb" & Environment.NewLine, xLoad.ToString)
    End Sub

    <Fact>
    Public Sub EncryptedValueNeedsItsKey()
        Dim xSave As New clsDryNI(mstrFile)
        xSave.ValueSet("Password", "secret", "key one")
        xSave.SaveData()

        Dim xLoad As New clsDryNI(mstrFile)
        ' The plain getter returns the stored Base64 ciphertext, which is neither empty nor the
        ' original text.
        Dim strStored As String = xLoad.ValueGet("Password", "")
        Assert.NotEqual("", strStored)
        Assert.NotEqual("secret", strStored)
        Assert.Equal("secret", xLoad.ValueGet("Password", "", "key one"))
        ' With the wrong key, decryption fails and ValueGet catches the error, so the default is
        ' returned instead of garbage.
        Assert.Equal("default", xLoad.ValueGet("Password", "default", "key two"))
    End Sub

    <Fact>
    Public Sub StoreIsBuiltFromADataTable()
        Dim dt As New DataTable
        dt.Columns.Add("Item")
        dt.Columns.Add("Value")
        dt.Rows.Add("Colour", "red")
        ' Column names Item and Value pass the check, so the caller's table is used directly.
        Assert.Equal("red", New clsDryNI(mstrFile, dt).ValueGet("Colour", ""))

        Dim dtOther As New DataTable
        Dim dcName As DataColumn = dtOther.Columns.Add("Name")
        Dim dcSetting As DataColumn = dtOther.Columns.Add("Setting")
        dtOther.Columns.Add("Note")
        dtOther.Rows.Add("Size", "10", "ignored")
        ' Only the two named columns are copied through ValueSet, "Note" is ignored, and "10"
        ' converts to the Integer 10.
        Assert.Equal(10, New clsDryNI(mstrFile, dtOther, dcName, dcSetting).ValueGet("Size", 0))

        ' dtOther has three columns, so the two-column constructor rejects it.
        Assert.Throws(Of InvalidCastException)(Function() New clsDryNI(mstrFile, dtOther))
    End Sub

    <Fact>
    Public Sub MaxValueSizeCutsPlainValuesAndRefusesLongCiphertext()
        Dim xStore As New clsDryNI(mstrFile)
        xStore.MaxValueSize = 5
        xStore.ValueSet("Plain", "abcdefgh")
        Assert.Equal("abcde", xStore.ValueGet("Plain", ""))
        ' The ciphertext of "abc" is one 8-byte block, or 12 Base64 characters. That is over the
        ' limit of 5, so ValueSet throws and leaves "Secret" stored empty.
        Assert.Throws(Of ConstraintException)(Sub() xStore.ValueSet("Secret", "abc", "key"))
        xStore.SaveData()

        ' A larger limit given to the constructor holds for a file saved under the old one.
        Dim xRaised As New clsDryNI(mstrFile, 60000)
        ' The file's schema still carries the old 50000 limit. The constructor then sets the Value
        ' column's MaxLength to 60000, so 55000 characters fit.
        xRaised.ValueSet("Plain", New String("x"c, 55000))
        Assert.Equal(55000, xRaised.ValueGet("Plain", "").Length)
    End Sub

    <Fact>
    Public Sub FormPositionIsRestored()
        Dim xStore As New clsDryNI(mstrFile)
        Using frmSaved As New Form, frmRestored As New Form
            frmSaved.Bounds = New Drawing.Rectangle(30, 40, 300, 200)
            ' The form is in Normal state, so its Top, Left, Width and Height are saved.
            xStore.FormPositionSet(frmSaved, "Test")
            xStore.FormPositionGet(frmRestored, "Test")
            ' frmRestored has no MDI parent, so no fitting to a parent is done and the bounds
            ' match exactly.
            Assert.Equal(frmSaved.Bounds, frmRestored.Bounds)
            Assert.Equal(FormWindowState.Normal, frmRestored.WindowState)

            frmSaved.WindowState = FormWindowState.Maximized
            ' While maximised, only WinState changes, to "MAX". The earlier bounds stay stored.
            xStore.FormPositionSet(frmSaved, "Test")
            xStore.FormPositionGet(frmRestored, "Test")
            Assert.Equal(FormWindowState.Maximized, frmRestored.WindowState)
        End Using
    End Sub

    <Fact>
    Public Sub ArrayHelpersCleanAHistory()
        Dim aryList() As String = Nothing
        ArrayAddVal(aryList, "A")
        ArrayAddVal(aryList, "a")
        ArrayAddVal(aryList, "")
        ArrayAddVal(aryList, "b")
        Assert.Equal(New String() {"A", "a", "", "b"}, aryList)
        ' As asserted, the call with True treats "a" as a duplicate of "A", drops the empty entry,
        ' and leaves aryList itself unchanged for the next assert.
        Assert.Equal(New String() {"A", "b"}, ArrayRemoveDuplicates(aryList, True))
        Assert.Equal(New String() {"A", "a", "b"}, ArrayRemoveEmpty(aryList))
    End Sub
End Class
