' Keeps a two-column Item/Value string table in memory as a key-value settings store, and loads it
' from or saves it to an XML file that carries its own schema. When no file name is given, the
' name comes from the entry assembly's path with its extension replaced by "dml". The typed
' ValueGet and ValueSet overloads convert through the string overloads, which look rows up with
' ItemExists, then ItemIndex, and create missing rows with ItemAdd. Changes stay in memory until
' SaveData is called, and the FileName setter discards the current table whenever the name
' actually changes.
Option Strict On
Imports System.IO
Imports Microsoft.VisualBasic


Imports System
Imports System.Data
Imports System.Xml
Imports System.Collections.Generic
Imports System.Drawing
Imports System.Windows.Forms
Imports System.Security.Cryptography
Imports System.Reflection

Public Class clsDryNI
    'OBJECT VARIABLES & INITIALISATION
    Public MaxValueSize As Integer = 50000
    ''' <summary>
    ''' An empty name makes the FileName getter derive the default from the entry assembly on the
    ''' next read.
    ''' </summary>
    Private mstrFileName As String = ""
    ''' <summary>
    ''' This is the single backing table. LoadData, the FileName setter and the constructors replace
    ''' it as a whole. While it is Nothing, every lookup falls through its catch and returns a
    ''' default or -1.
    ''' </summary>
    Private mdt As DataTable
    Private CRLF As String = System.Environment.NewLine()


    ''' <summary>
    ''' Create New Instance of DryNI working on assembly file
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub New()
        ' Reading FileName here already derives the default name. If that fails, the table stays
        ' Nothing, so ValueGet returns defaults and ValueSet stores nothing.
        If FileName = "" Then
        Else
            LoadData()
        End If
    End Sub

    ''' <summary>
    ''' Create New Instance of DryNI
    ''' </summary>
    ''' <param name="strFileName">FileName to load items from</param>
    ''' <remarks></remarks>
    Public Sub New(ByVal strFileName As String)
        ' The setter always leaves an empty table in place, because mstrFileName starts as "" and
        ' differs from any non-blank name. LoadData then replaces that table with the file's
        ' contents.
        FileName = strFileName
        If FileName = "" Then
            Throw New System.InvalidOperationException("Unable to build Default filename:" & mstrFileName)
        End If

        LoadData()
    End Sub

    ''' <summary>
    ''' Creates a New Instance of DryNI
    ''' </summary>
    ''' <param name="strFileName">FileName to load items from</param>
    ''' <param name="MaxSizeOverRide">Maximum Size of a Value - The Default is 50000</param>
    ''' <remarks></remarks>
    Public Sub New(ByVal strFileName As String, ByVal MaxSizeOverRide As Integer)
        FileName = strFileName
        ' FileName has already built an empty table using the old limit. LoadData then rebuilds
        ' it. A table loaded from the file is given the override as its Value column's
        ' MaxLength, unless stored values are longer.
        MaxValueSize = MaxSizeOverRide
        If FileName = "" Then
            Throw New System.InvalidOperationException("Unable to build Default filename:" & mstrFileName)
        End If
        LoadData()
        ' Column index 1 is Value both in the empty table and in any two-column table that
        ' LoadData accepts.
        Try
            mdt.Columns(1).MaxLength = MaxValueSize
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Creates a New instance of DryNI from a DataTable
    ''' </summary>
    ''' <param name="strFileName">FileName to use for saving to and NI info</param>
    ''' <param name="dtDryNI">DataTable in valid DryNI Format Item,Value</param>
    ''' <remarks></remarks>
    Public Sub New(ByVal strFileName As String, ByRef dtDryNI As DataTable)
        FileName = strFileName
        If FileName = "" Then
            Throw New System.InvalidOperationException("Unable to build Default filename:" & mstrFileName)
        End If

        If dtDryNI.Columns.Count = 2 Then
            'Check that Header is of correct format Item, Value
            If (dtDryNI.Columns(0).ColumnName.ToLower = "item") AndAlso (dtDryNI.Columns(1).ColumnName.ToLower = "value") Then
                ' The caller's table is kept by reference and not copied, so later ValueSet calls
                ' change the caller's table too. SaveData writes it together with any DataSet it
                ' already belongs to.
                mdt = dtDryNI
            Else
                Throw New System.InvalidCastException("Data not in correct format!" & CRLF & "Expected Columns: Item, Value")
            End If
        Else
            Throw New System.InvalidCastException("Data not in correct format!" & CRLF & "Expected Columns: Item, Value")
        End If
    End Sub

    ''' <summary>
    ''' Creates a New instance of DryNI from a DataTable
    ''' </summary>
    ''' <param name="strFileName">FileName to use for saving to and NI info</param>
    ''' <remarks></remarks>
    Public Sub New(ByVal strFileName As String, ByRef dt As DataTable, ByRef dcItem As DataColumn, ByRef dcValue As DataColumn)
        FileName = strFileName
        If FileName = "" Then
            Throw New System.InvalidOperationException("Unable to build Default filename:" & mstrFileName)
        End If

        If dt.Columns.Count > 1 Then
            If dt.Columns.Contains(dcItem.ColumnName) AndAlso dt.Columns.Contains(dcValue.ColumnName) Then
                ' Rows are copied through ValueSet, so a repeated item ends up with its last value
                ' and long values are truncated to MaxValueSize. For example, rows (A,1),(A,2)
                ' give a single row A=2.
                mdt = GetEmptyDryNIDT()
                For Each dr As DataRow In dt.Rows
                    ValueSet(dr.Item(dcItem.ColumnName).ToString, dr.Item(dcValue.ColumnName).ToString)
                Next
            Else
                Throw New System.InvalidCastException("Data not in correct format!" & CRLF & "Expected Columns: " & dcItem.ColumnName & ", " & dcValue.ColumnName)
            End If
        Else
            Throw New System.InvalidCastException("Data not in correct format!" & CRLF & "Expected Columns: Item, Value")
        End If
    End Sub

    Public Property FileName() As String
        'FILENAME
        Get

            ' The default name is built lazily on the first read and cached in mstrFileName. If
            ' GetEntryAssembly returns Nothing, the exception is swallowed and the name stays
            ' empty.
            If mstrFileName Is Nothing OrElse mstrFileName.Length = 0 Then
                Try
                    Dim assy As System.Reflection.Assembly = System.Reflection.Assembly.GetEntryAssembly
                    mstrFileName = assy.Location

                    If mstrFileName.ToLower.EndsWith(".exe") Or _
                       mstrFileName.ToLower.EndsWith(".dll") Then
                        ' Only the last three characters are replaced, and the dot is kept. For
                        ' example, "C:\app\Tool.exe" becomes "C:\app\Tool." and then
                        ' "C:\app\Tool.dml".
                        mstrFileName = mstrFileName.Substring(0, mstrFileName.Length - 3)
                        mstrFileName = mstrFileName & "dml"
                    Else
                        ' Any other path gets "dml" appended with no dot, so "Tool.bin" becomes
                        ' "Tool.bindml".
                        mstrFileName &= "dml"
                    End If

                Catch

                End Try

            End If

            ' Nothing is turned into "", so callers can test for an empty name with a plain
            ' comparison.
            If String.IsNullOrEmpty(mstrFileName) Then mstrFileName = ""

            Return mstrFileName
        End Get

        Set(ByVal Value As String)
            ' The comparison ignores case and surrounding spaces, so " a.DML " keeps the table
            ' loaded for "A.dml". Any other name drops it.
            If mstrFileName.ToLower.Trim <> Value.ToLower.Trim Then mdt = Nothing

            mstrFileName = Value

            ' The new table is empty and is not read from disk. LoadData has to be called to pick
            ' up the file's contents.
            If mdt Is Nothing Then mdt = GetEmptyDryNIDT()
        End Set
    End Property

    'GET
    Public Function ValueGet(ByVal Item As String, ByVal DefaultValue As String) As String
        Try
            ' A missing item, and any exception such as a missing table, yields DefaultValue.
            If ItemExists(Item) = False Then Return DefaultValue

            Dim iRow As Integer
            Dim strValue As String = ""

            iRow = ItemIndex(Item)
            If iRow >= 0 Then
                strValue = mdt.Rows(iRow)("Value").ToString

                ' A stored empty string counts as absent, so an item set to "" reads back as
                ' DefaultValue.
                If strValue Is Nothing OrElse strValue.Length = 0 Then
                    strValue = DefaultValue
                End If
            Else
                strValue = DefaultValue
            End If
            Return strValue
        Catch
            Return DefaultValue
        End Try
    End Function
    Public Function ValueGet(ByVal Item As String, ByVal DefaultValue As String, ByVal DecryptionKey As String) As String
        Try
            ' A missing item returns DefaultValue unchanged, without passing it through
            ' decryption.
            If ItemExists(Item) = False Then Return DefaultValue

            Dim iRow As Integer
            Dim strValue As String = ""

            iRow = ItemIndex(Item)
            If iRow >= 0 Then
                strValue = mdt.Rows(iRow)("Value").ToString

                If strValue Is Nothing OrElse strValue.Length = 0 Then
                    strValue = DefaultValue
                End If
            Else
                strValue = DefaultValue
            End If

            ' When the stored value is empty, the substituted DefaultValue is what gets passed to
            ' decryption.
            If strValue.Length > 0 And DecryptionKey.Length > 0 Then 'DECRYPT THE VALUE IF DECRYPTION KEY PRESENT
                Dim c As New clsCrypt
                Try
                    strValue = c.DecryptDDES(strValue, DecryptionKey)
                Catch ex As CryptographicException
                    ' The rethrown exceptions land in the outer Catch, so a failed decryption also
                    ' returns DefaultValue to the caller.
                    Throw ex
                Catch ex As Exception
                    Throw ex
                Finally
                    c = Nothing
                End Try
            End If

            Return strValue
        Catch
            Return DefaultValue
        End Try
    End Function

    Public Function ValueGet(ByVal Item As String, ByVal DefaultValue As Integer) As Integer
        Try
            ' The default is turned into a string and used as the string default, then parsed
            ' back. A stored value that fails to parse, such as "abc", returns DefaultValue.
            Return CInt(ValueGet(Item, CStr(DefaultValue)))
        Catch
            Return DefaultValue
        End Try
    End Function
    Public Function ValueGet(ByVal Item As String, ByVal DefaultValue As Long) As Long

        Try
            Return CLng(ValueGet(Item, CStr(DefaultValue)))
        Catch
            Return DefaultValue
        End Try
    End Function
    Public Function ValueGet(ByVal Item As String, ByVal DefaultValue As Double) As Double
        Try
            Return CDbl(ValueGet(Item, CStr(DefaultValue)))
        Catch
            Return DefaultValue
        End Try
    End Function
    Public Function ValueGet(ByVal Item As String, ByVal DefaultValue As Boolean) As Boolean
        Try
            ' CStr on a Boolean gives "True" or "False", which CBool parses back. Other text falls
            ' to DefaultValue.
            Return CBool(ValueGet(Item, CStr(DefaultValue)))
        Catch
            Return DefaultValue
        End Try
    End Function
    Public Function ValueGet(ByVal Item As String, ByVal DefaultValue As Date) As Date
        Try
            ' CStr and CDate follow the current culture, so a date saved under one culture may not
            ' parse under another. It then falls back to DefaultValue.
            Return CDate(ValueGet(Item, CStr(DefaultValue)))
        Catch
            Return DefaultValue
        End Try
    End Function
    'SET
    Public Sub ValueSet(ByVal Item As String, ByVal Value As String)
        Dim iRow As Integer

        ' The row is created with an empty Value before the value is written.
        If ItemExists(Item) = False Then
            ItemAdd(Item)
        End If

        iRow = ItemIndex(Item)
        ' If the row could not be found or added, for example because there is no table or the
        ' item name is too long, the call stores nothing and raises no error.
        If iRow >= 0 Then
            If Value Is Nothing Then Value = ""

            ' A negative MaxValueSize turns off truncation. For example, with MaxValueSize 5,
            ' "abcdefg" is stored as "abcde".
            If MaxValueSize >= 0 Then
                If Value.Length > MaxValueSize Then
                    mdt.Rows(iRow)("Value") = Value.Substring(0, MaxValueSize)
                Else
                    mdt.Rows(iRow)("Value") = Value
                End If
            Else
                mdt.Rows(iRow)("Value") = Value
            End If
        End If
    End Sub
    Public Sub ValueSet(ByVal Item As String, ByVal Value As String, ByVal EncryptionKey As String)
        Dim iRow As Integer

        If ItemExists(Item) = False Then

            ItemAdd(Item)
        End If

        iRow = ItemIndex(Item)
        If iRow >= 0 Then
            If Value Is Nothing Then Value = ""

            ' Encryption happens before the size check, so the limit applies to the encrypted
            ' text. An empty value or an empty key stores the value as given.
            If EncryptionKey.Length > 0 And Value.Length > 0 Then
                Dim c As New clsCrypt
                Value = c.EncryptDDES(Value, EncryptionKey)
                c = Nothing
            End If

            If MaxValueSize >= 0 Then
                If Value.Length > MaxValueSize Then
                    ' The plain overload truncates, but this one throws. The row added above stays
                    ' in the table with an empty Value.
                    Throw New ConstraintException("The Encrypted Value Exceeds the Maximum Length")
                Else
                    mdt.Rows(iRow)("Value") = Value
                End If
            Else
                mdt.Rows(iRow)("Value") = Value
            End If
        End If
    End Sub


    ''' <summary>
    ''' Each typed overload stores the CStr form, which the matching ValueGet overload converts
    ''' back.
    ''' </summary>
    Public Sub ValueSet(ByVal Item As String, ByVal Value As Integer)
        ValueSet(Item, CStr(Value))
    End Sub
    Public Sub ValueSet(ByVal Item As String, ByVal Value As Long)
        ValueSet(Item, CStr(Value))
    End Sub
    Public Sub ValueSet(ByVal Item As String, ByVal Value As Double)
        ValueSet(Item, CStr(Value))
    End Sub
    Public Sub ValueSet(ByVal Item As String, ByVal Value As Boolean)
        ValueSet(Item, CStr(Value))
    End Sub
    Public Sub ValueSet(ByVal Item As String, ByVal Value As Date)
        ValueSet(Item, CStr(Value))
    End Sub

    ''' <summary>
    ''' This is a linear scan that returns the first row whose Item matches exactly by ordinal
    ''' string equality. Any exception gives -1.
    ''' </summary>
    Private Function ItemIndex(ByVal strItem As String) As Integer
        Try
            For i As Integer = 0 To mdt.Rows.Count - 1
                If mdt.Rows(i)("Item").ToString = strItem Then
                    Return i
                End If
            Next
            Return -1
        Catch
            Return -1
        End Try
    End Function

    ''' <summary>
    ''' Returns the row index of the item, adding an empty row only when the item is absent, because
    ''' the Unique constraint on Item would reject a duplicate. Any failure, including a name too
    ''' long for the Item column, returns -1.
    ''' </summary>
    Private Function ItemAdd(ByVal strItem As String) As Integer
        Try
            If mdt Is Nothing Then Return -1

            If ItemExists(strItem) Then
                Return ItemIndex(strItem)
            Else
                Dim dr As DataRow

                dr = mdt.NewRow
                With dr
                    .Item("Item") = strItem
                    .Item("Value") = ""
                End With
                mdt.Rows.Add(dr)

                Return ItemIndex(strItem)
            End If
        Catch
            Return -1
        End Try
    End Function

    ''' <summary>
    ''' The row is located the same way as in ValueSet, and DataRow.Delete is applied to it.
    ''' </summary>
    Private Sub ItemDel(ByVal strItem As String)
        Dim intRow As Integer

        If ItemExists(strItem) Then
            intRow = ItemIndex(strItem)
            If intRow >= 0 Then
                mdt.Rows(intRow).Delete()
            End If
        End If
    End Sub

    Private Function ItemExists(ByVal strItem As String) As Boolean
        Try
            ' The item is matched through a DataTable.Select filter expression with the name
            ' quoted in single quotes after passing through FixQuote. A filter that cannot be
            ' evaluated counts as not found.
            Dim r() As DataRow = mdt.Select("Item = '" & FixQuote(strItem, 0, False) & "'")
            If r Is Nothing Then Return False

            If r.Length > 0 Then
                Return True
            Else
                Return False
            End If
        Catch
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Load data from file into internal tables
    ''' </summary>
    ''' <returns>Number of Rows</returns>
    ''' <remarks></remarks>
    Public Function LoadData() As Integer
        Dim iRowcnt As Integer = 0

        'VERIFY xmlfilename, DataArea
        'CREATE AN EMPTY DATASET IF LOADING FAILS
        mdt = Nothing

        If FileName = "" Then
            Throw New System.InvalidOperationException("Unable to build Default filename:" & mstrFileName)
        End If

        ' A missing file, or one that fails to parse, leaves the table Nothing, and it is then
        ' replaced by an empty one.
        If File.Exists(FileName) Then
            Try
                mdt = DataTableFromXML(FileName)
            Catch
            End Try
        Else
            'do nothing - mdt = Nothing
        End If

        If mdt Is Nothing Then
            mdt = GetEmptyDryNIDT()
        Else
            ' A loaded table is accepted only with exactly two columns and at least one row.
            ' Column names are not checked here, but lookups use the names Item and Value.
            If mdt.Columns.Count <> 2 Then
                mdt = GetEmptyDryNIDT()
            ElseIf mdt.Rows.Count = 0 Then
                mdt = GetEmptyDryNIDT()
            End If
        End If

        ' A result of 0 means a fresh empty table is in use.
        iRowcnt = mdt.Rows.Count


        Return iRowcnt
    End Function

    ''' <summary>
    ''' Save data from Internal tables to File
    ''' </summary>
    ''' <returns>Number of Rows</returns>
    ''' <remarks></remarks>
    Public Function SaveData() As Integer
        Dim iRowCnt As Integer = 0

        If FileName = "" Then
            Throw New System.InvalidOperationException("Unable to build Default filename:" & mstrFileName)
        End If

        ' Writing the schema lets LoadData restore the column types and constraints along with the
        ' data.
        iRowCnt = DataTableToXML(mdt, FileName, XmlWriteMode.WriteSchema)

        Return iRowCnt
    End Function

    ''' <summary>
    ''' Returns a String of all values stored in Memory not the on disk Persistent variables
    ''' </summary>
    ''' <returns>String of the format Item = Value</returns>
    ''' <remarks>Only returns valid items in DML Dataset</remarks>
    Public Overloads Function ToString() As String
        ' It is declared Overloads, not Overrides, so a call through an Object-typed reference
        ' runs Object.ToString instead.
        Dim strRV As String = ""


        If mdt Is Nothing = False Then
            For Each dr As DataRow In mdt.Rows
                If dr Is Nothing = False Then
                    strRV &= dr.Item("Item").ToString & " = " & dr.Item("Value").ToString & CRLF
                End If
            Next
        End If
        Return strRV
    End Function

    Public Sub FormPositionGet(ByRef frm As Form, ByVal strKey As String)
        Dim strValue As String

        ' Each current property is passed as the default, so missing or unparsable keys leave the
        ' form as it is.
        frm.Top = ValueGet(strKey & "Top", frm.Top)
        frm.Left = ValueGet(strKey & "Left", frm.Left)
        frm.Width = ValueGet(strKey & "Width", frm.Width)
        frm.Height = ValueGet(strKey & "Height", frm.Height)

        strValue = ValueGet(strKey & "WinState", "")

        ' Only "MAX" changes the window state. Every other stored value gives Normal.
        If strValue.ToUpper = "MAX" Then
            frm.WindowState = FormWindowState.Maximized
        ElseIf strValue.ToUpper = "MIN" Then
            frm.WindowState = FormWindowState.Normal
        Else
            frm.WindowState = FormWindowState.Normal
        End If

        ' For an MDI child whose restored bounds plus margins of 15 and 73 would pass the parent's
        ' client area, the form is moved to the origin and sized to fit. For example, with a
        ' parent client width of 1000, Left 600 and Width 500 give 1115 > 1000, so the size
        ' becomes the client size minus 15 wide and 73 high.
        If frm.MdiParent Is Nothing = False Then
            If (frm.Width + frm.Left + 15) > frm.MdiParent.ClientSize.Width Or _
                (frm.Height + frm.Top + 73) > frm.MdiParent.ClientSize.Height Then
                frm.Location = New Point(0, 0)
                frm.Size = New Size(frm.MdiParent.ClientSize.Width - 15, frm.MdiParent.ClientSize.Height - 73)
            End If
        End If
    End Sub

    Public Sub FormPositionSet(ByRef frm As Form, ByVal strKey As String)
        ' Bounds are saved only in the Normal state, so the last normal bounds survive while the
        ' form is maximized or minimized.
        If frm.WindowState = FormWindowState.Normal Then
            ValueSet(strKey & "Top", frm.Top)
            ValueSet(strKey & "Left", frm.Left)
            ValueSet(strKey & "Width", frm.Width)
            ValueSet(strKey & "Height", frm.Height)
            ValueSet(strKey & "WinState", "")
        ElseIf frm.WindowState = FormWindowState.Maximized Then

            ValueSet(strKey & "WinState", "MAX")
        ElseIf frm.WindowState = FormWindowState.Minimized Then

            ValueSet(strKey & "WinState", "MIN")
        Else
            ValueSet(strKey & "WinState", "")
        End If
    End Sub

    Public Function DataTableToXML(ByRef dt As DataTable, ByVal strXMLFile As String, Optional ByVal WriteMode As XmlWriteMode = XmlWriteMode.WriteSchema) As Integer
        Try
            ' A table that belongs to no DataSet is wrapped in a new one, and later calls then
            ' take the other branch. A table already in a DataSet has that whole DataSet written,
            ' including its other tables.
            If dt.DataSet Is Nothing Then
                Dim ds As New DataSet
                ds.Tables.Add(dt)
                ds.WriteXml(strXMLFile, WriteMode)
            Else
                dt.DataSet.WriteXml(strXMLFile, WriteMode)
            End If

            ' The result counts only this table's rows.
            Return dt.Rows.Count
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    Public Function DataTableFromXML(ByVal strFileName As String) As DataTable
        Dim ds As New DataSet
        Dim dt As DataTable = Nothing
        Dim MyDtFromXML As DataTable = Nothing
        Dim srXML As StreamReader = Nothing

        Try
            srXML = New System.IO.StreamReader(strFileName)
            Dim settings As New XmlReaderSettings
            ' The reader rejects DTDs and has no resolver, so it fetches no external resources.
            settings.DtdProcessing = DtdProcessing.Prohibit
            settings.XmlResolver = Nothing
            If srXML Is Nothing = False Then ds.ReadXml(XmlReader.Create(srXML, settings))
        Catch ex As Exception
            Throw ex
        Finally
            Try
                ' The reader is closed even when ReadXml failed. If the StreamReader was never
                ' created, the error from Close is swallowed.
                srXML.Close()
                srXML = Nothing
            Catch

            End Try
        End Try

        Try
            If ds Is Nothing = False Then
                ' When several tables have rows, the last one wins. If none has rows, Nothing is
                ' returned, and LoadData replaces it with an empty table.
                For Each dt In ds.Tables
                    If Not dt Is Nothing Then
                        If dt.Rows.Count > 0 Then MyDtFromXML = dt
                    End If
                Next
            End If

            Return MyDtFromXML

        Catch ex As ArgumentException
            Throw ex
        Catch ex As Exception
            Throw New Exception("Unknown Error!:" & CRLF & ex.Message, ex)
        Finally
            dt = Nothing
            ds = Nothing
        End Try
    End Function

    Public Function GetEmptyDryNIDT() As DataTable
        ' On Error Resume Next lets a failing column setting be skipped instead of aborting the
        ' build.
        On Error Resume Next

        Dim dt As New DataTable("DryNI")
        Dim dcA(1) As DataColumn

        dcA(0) = New DataColumn
        With dcA(0)
            .ColumnName = "Item"
            .Caption = "Item"
            .DataType = GetType(System.String)
            .AllowDBNull = False
            .DefaultValue = ""
            .MaxLength = 737
            ' Unique keeps one row per item, which is why ItemAdd checks for the item before
            ' adding it.
            .Unique = True
        End With

        dcA(1) = New DataColumn
        With dcA(1)
            .ColumnName = "Value"
            .Caption = "Value"
            .DataType = GetType(System.String)
            .AllowDBNull = False
            .DefaultValue = ""
            ' MaxValueSize is read at build time, so a later change affects only tables built
            ' after it.
            .MaxLength = MaxValueSize
            .Unique = False
        End With

        dt.Columns.AddRange(dcA)

        Return dt
    End Function
End Class
