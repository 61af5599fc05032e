' Starts a browser-style form, either opening a file named on the command line or showing a
' generated HTML start page that lists keyboard shortcuts and, when one is stored, a link to the
' last location. Two module fields are shared state: xApp is created first and queried for the
' stored "LastURL", and xDaddy is the form each start path builds and then blocks on with
' Application.Run. The rest of the module is shared string and array helpers used by the wider
' program.
Imports System.IO
Imports System.Environment

Module modExplorer
   ''' <summary>
   ''' Each start path (Main, LoadFile, LoadImage) assigns a new form here before running it.
   ''' </summary>
   Public xDaddy As frmExplorer
   Public xApp As clsDryNI

   Sub Main()

      ' Any failure constructing xApp is swallowed, leaving it Nothing; the later ValueGet call
      ' then throws inside the next Try and its message is shown in the box.
      Try

         xApp = New clsDryNI
      Catch
      End Try

      Try

         Dim strHtml As System.Text.StringBuilder
         Dim strLastURL As String

         ' True means a file was opened and its form has already run and closed inside the helper,
         ' so the start page is skipped.
         If ProcessCommandLineArguments() Then
            Exit Sub
         End If

         xDaddy = New frmExplorer

         strHtml = New System.Text.StringBuilder()
         With strHtml
            .Length = 0
            .AppendLine("Dry Web " & My.Application.Info.Version.ToString & "<br />")
            ' AppendLine("") adds only a newline, which HTML rendering collapses; visible line
            ' breaks come from the <br /> tags.
            .AppendLine("")
            .AppendLine("CAS F1 = Toggle Title Bar<br />")
            .AppendLine("CAS F9 = Show HTML<br />")
            .AppendLine("CAS F10 = Show Images<br />")
            .AppendLine("CAS F11 = Show Links<br />")
            .AppendLine("CAS F12 = Load URL<br />")
            .AppendLine("<br />")
            .AppendLine("(CAS = Control + Alt + Shift)<br />")

            ' An empty default means no stored value, which skips the whole "Open Last Location"
            ' block.
            strLastURL = xApp.ValueGet("LastURL", "")
            If strLastURL.Length > 0 Then
               .AppendLine("")
               .AppendLine("")
               .AppendLine("")
               .AppendLine("Open Last Location:<br />")
               .AppendLine("&nbsp;&nbsp;&nbsp;&nbsp;<a href=""" & strLastURL & """> Last Location</a><br />")
            End If

         End With

         xDaddy.LoadHtml(strHtml.ToString)

         ' Application.Run blocks until the form closes, so Main ends when the window does.
         Application.Run(xDaddy)

      Catch objException As Exception

         MsgBox(objException.Message)

      Finally
      End Try
      
   End Sub
   ''' <summary>
   ''' Element 0 of GetCommandLineArgs is the program itself, so Length &gt; 1 means at least one
   ''' argument; only the last argument is used, and a path that does not exist returns False so
   ''' Main shows the start page.
   ''' </summary>
   Private Function ProcessCommandLineArguments() As Boolean
      Dim strFN As String
      Try
         If Environment.GetCommandLineArgs().Length > 1 Then
            strFN = Environment.GetCommandLineArgs()(Environment.GetCommandLineArgs().GetUpperBound(0)).Trim
            If IO.File.Exists(strFN) Then
               Try
                  ' The last four characters are compared case-sensitively against upper-case
                  ' extensions: "a.PNG" goes to LoadImage, while "a.png" or "a.jpeg" go to
                  ' LoadFile. A name shorter than four characters makes Substring throw, which
                  ' reaches Main's message box.
                  Select Case strFN.Substring(strFN.Length - 4)
                     Case ".JPG", ".BMP", ".PNG", ".GIF"
                        LoadImage(strFN)
                        Return True
                     Case Else
                        LoadFile(strFN)
                        Return True
                  End Select
               Catch ex As Exception
                  Throw ex
               End Try
            End If
         End If
         Return False
      Catch ex As Exception
         Throw ex
      End Try
   End Function
   ''' <summary>
   ''' A load error is shown in a message box but the form still runs; an empty path skips loading.
   ''' </summary>
   Private Sub LoadFile(ByVal strFile As String)

      xDaddy = New frmExplorer

      Try

         If strFile.Length > 0 Then
            xDaddy.LoadURL(strFile)
         End If

      Catch objException As Exception

         MsgBox(objException.Message)

      End Try

      Application.Run(xDaddy)

   End Sub
   ''' <summary>
   ''' Wraps the image in a one-tag HTML page written to the temp folder and loads that page rather
   ''' than the image file itself.
   ''' </summary>
   Private Sub LoadImage(ByVal strImage As String)

      xDaddy = New frmExplorer

      Try

         If strImage.Length > 0 Then
            Dim strPath As String
            Dim strFN As String
            Dim strOut As String

            strPath = System.IO.Path.GetTempPath
            ' GetTempFileName creates a file, deleted here; only its base name is reused. For example,
            ' "tmpAB12.tmp" becomes "tmpAB12.htm" in the same temp folder.
            strFN = System.IO.Path.GetTempFileName
            System.IO.File.Delete(strFN)
            strFN = System.IO.Path.GetFileNameWithoutExtension(strFN) & ".htm"
            strOut = System.IO.Path.Combine(strPath, strFN)

            ' False overwrites any existing file of the same name.
            Using sw As New System.IO.StreamWriter(strOut, False, System.Text.Encoding.UTF8)
               ' The image path is inserted verbatim as the src attribute value.
               sw.Write("<html><img src=""" & strImage & """></html>")
               sw.Flush()
               sw.Close()
            End Using

            xDaddy.LoadURL(strOut)

         End If

      Catch objException As Exception

         MsgBox(objException.Message)

      End Try

      Application.Run(xDaddy)

   End Sub
   ''' <summary>
   ''' Linear search returning the first matching index or -1; a Nothing array or search string
   ''' gives -1 and Nothing elements are skipped. Case-insensitive mode lowers both sides, so "ABC"
   ''' matches "abc". The array is not modified despite ByRef.
   ''' </summary>
   Public Function ArrayIndexOf(ByVal strFind As String, _
                                ByRef aryStrings() As String, _
                       Optional ByVal ynIgnoreCase As Boolean = False) As Integer

      Try
         If aryStrings Is Nothing Then Return -1
         If strFind Is Nothing Then Return -1
         For intIDX As Integer = 0 To aryStrings.Length - 1
            If ynIgnoreCase Then
               If aryStrings(intIDX) Is Nothing Then Continue For
               If aryStrings(intIDX).ToLower = strFind.ToLower Then
                  Return intIDX
               End If
            Else
               If aryStrings(intIDX) Is Nothing Then Continue For
               If aryStrings(intIDX) = strFind Then
                  Return intIDX
               End If
            End If
         Next
         Return -1
      Catch ex As Exception
         Return -1
      End Try

   End Function
   ''' <summary>
   ''' Copies non-Nothing, non-empty entries in order, so {"a","",Nothing,"b"} becomes {"a","b"}.
   ''' Because the result starts with one slot, input with nothing to keep returns a one-element
   ''' array holding Nothing, while Nothing input returns Nothing.
   ''' </summary>
   Public Function ArrayRemoveEmpty(ByVal aryStrings() As String) As String()

      Try
         Dim aryReturn() As String
         Dim intIDX As Integer = 0
         Dim intIDXNew As Integer = 0

         ReDim aryReturn(intIDXNew)

         If aryStrings Is Nothing Then Return Nothing
         For intIDX = 0 To aryStrings.GetUpperBound(0)
            If aryStrings(intIDX) IsNot Nothing Then
               If aryStrings(intIDX).Length > 0 Then
                  ReDim Preserve aryReturn(intIDXNew)
                  aryReturn(intIDXNew) = aryStrings(intIDX)
                  intIDXNew = intIDXNew + 1
               End If
            End If
         Next

         Return aryReturn

      Catch ex As Exception
         Return aryStrings
      End Try

   End Function
   ''' <summary>
   ''' Keeps the first occurrence of each non-empty value in order, checking each against the result
   ''' built so far; {"A","a","B"} with ynIgnoreCase gives {"A","B"}. Nothing input makes
   ''' GetUpperBound throw, and the Catch returns the input unchanged.
   ''' </summary>
   Public Function ArrayRemoveDuplicates(ByVal aryStrings() As String, _
                                Optional ByVal ynIgnoreCase As Boolean = False) As String()

      Try
         Dim aryReturn() As String
         Dim intIDX As Integer = 0
         Dim intIDXNew As Integer = 0

         ReDim aryReturn(intIDXNew)

         For intIDX = 0 To aryStrings.GetUpperBound(0)
            ' SafeString turns Nothing into "", so Nothing entries fail this length test and are
            ' dropped.
            If SafeString(aryStrings(intIDX), 0).Length > 0 Then
               ' The unused initial Nothing slot of aryReturn is skipped by ArrayIndexOf, so it
               ' never matches.
               If ArrayIndexOf(aryStrings(intIDX), aryReturn, ynIgnoreCase:=ynIgnoreCase) = -1 Then
                  ReDim Preserve aryReturn(intIDXNew)
                  aryReturn(intIDXNew) = SafeString(aryStrings(intIDX), 0)
                  intIDXNew = intIDXNew + 1
               End If
            End If
         Next

         Return aryReturn

      Catch ex As Exception
         Return aryStrings
      End Try

   End Function
   ''' <summary>
   ''' Grows the array by one and stores the value in the new last slot; a Nothing array becomes a
   ''' one-element array.
   ''' </summary>
   Public Sub ArrayAddVal(ByRef aryIN() As String, _
                          ByVal strVal As String)
      'add a value to an array

      Dim intUBound As Integer = 0

      If aryIN Is Nothing Then
         ReDim aryIN(0)
         intUBound = 0
      Else
         ' Length is one past the current upper bound, so for three items ReDim makes indexes 0 to
         ' 3 and the value lands in index 3.
         intUBound = aryIN.Length
         ReDim Preserve aryIN(intUBound)
      End If
      aryIN(intUBound) = strVal

   End Sub
   ''' <summary>
   ''' Appends, or with ynAddToLeft prepends, strAddThis unless strIn already ends or starts with
   ''' it. In case-insensitive mode only the test trims strIn, so "C:\dir\ " with "\" is returned
   ''' unchanged, trailing space included, while "C:\dir" becomes "C:\dir\".
   ''' </summary>
   Public Function AddIfNotThere(ByVal strIn As String, _
                                 ByRef strAddThis As String, _
                              Optional ByRef ynIgnoreCase As Boolean = True, _
                              Optional ByRef ynAddToLeft As Boolean = False) As String

      On Error Resume Next

      If ynAddToLeft Then
         If ynIgnoreCase Then
            If Not strIn.Trim.ToLower.StartsWith(strAddThis.ToLower) Then
               Return (strAddThis & strIn)
            Else
               Return strIn
            End If
         Else
            If Not strIn.StartsWith(strAddThis) Then
               Return (strAddThis & strIn)
            Else
               Return strIn
            End If
         End If
      Else
         If ynIgnoreCase Then
            If Not strIn.Trim.ToLower.EndsWith(strAddThis.ToLower) Then
               Return (strIn & strAddThis)
            Else
               Return strIn
            End If
         Else
            If Not strIn.EndsWith(strAddThis) Then
               Return (strIn & strAddThis)
            Else
               Return strIn
            End If
         End If
      End If
      
   End Function
   ''' <summary>
   ''' Converts any object, including Nothing or DBNull, to text through SafeString before the
   ''' string overload does the work.
   ''' </summary>
   Public Function FixQuote(ByVal objString As Object, _
                   Optional ByVal intMaxLengthChop As Integer = 0, _
                   Optional ByVal ynForceSize As Boolean = False) As String

      Return FixQuote( _
                SafeString(objString), _
                   intMaxLengthChop, _
                   ynForceSize _
           )

   End Function
   ''' <summary>
   ''' Doubles single quotes after any truncation or padding, so output can exceed intMaxLengthChop:
   ''' "O'Brien" with 4 becomes "O'Br", then "O''Br". With ynForceSize the text is space-padded to
   ''' the limit first, so "ab" with 5 becomes "ab   ".
   ''' </summary>
   Public Function FixQuote(ByVal strIn As String, _
                   Optional ByVal intMaxLengthChop As Integer = 0, _
                   Optional ByVal ynForceSize As Boolean = False) As String

      On Error Resume Next
      Dim strOut As String = ""

      If intMaxLengthChop = 0 Or Len(strIn) < intMaxLengthChop Then
         If Not ynForceSize Or intMaxLengthChop = 0 Then
            strOut = Replace(strIn, "'", "''")
         Else
            strOut = Replace(Left(strIn & Space(intMaxLengthChop), _
                                   intMaxLengthChop), _
                          "'", "''")
         End If
      Else
         If Not ynForceSize Then
            strOut = Replace(Left(strIn, intMaxLengthChop), _
                          "'", "''")
         Else
            strOut = Replace(Left(strIn & Space(intMaxLengthChop), _
                                   intMaxLengthChop), _
                          "'", "''")
         End If
      End If

      ' Guarantees the caller always receives a string, never Nothing.
      If strOut Is Nothing Then
         FixQuote = ""
      Else
         FixQuote = strOut
      End If


   End Function
   ''' <summary>
   ''' Nothing and DBNull give "" (or intMaxLength spaces when forced); other values go through
   ''' CStr, then ToString, then "". Text longer than intMaxLength is cut, shorter text is padded
   ''' only when forced: 12345 with 3 gives "123", "ab" with 5 and forced gives "ab   ". Zero means
   ''' no length limit.
   ''' </summary>
   <System.Diagnostics.DebuggerStepThrough()> Public Function SafeString(ByVal strObject As Object, _
                                                                        Optional ByVal intMaxLength As Integer = 0, _
                                                                        Optional ByVal ynForceLength As Boolean = False) As String
      'replacement for isnull & to Cstr(object)

      Dim strWork As String = ""

      If strObject Is Nothing Then
         If ynForceLength Then
            Return "".PadLeft(intMaxLength)
         Else
            Return ""
         End If
      End If

      If strObject Is System.DBNull.Value Then
         If ynForceLength Then
            Return "".PadLeft(intMaxLength)
         Else
            Return ""
         End If
      End If

      Try
         strWork = CStr(strObject)
      Catch ex As Exception
         Try
            strWork = strObject.ToString
         Catch
            strWork = ""
         End Try
      End Try

      If intMaxLength = 0 Then
         Return strWork
      Else
         If strWork.Length > intMaxLength Then
            Return strWork.Substring(0, intMaxLength)
         Else
            If ynForceLength Then
               Return strWork.PadRight(intMaxLength)
            Else
               Return strWork
            End If
         End If
      End If


   End Function
   Public Function IsOddNumber(ByVal N) As Boolean
      On Error Resume Next
      ' Val reads the leading number of the value; Abs turns a remainder such as -3 Mod 2 = -1
      ' into 1, so negative odd numbers count. A fractional value like 3.5 leaves 1.5 and is not
      ' odd.
      Return (Math.Abs(Val(N) Mod 2) = 1)
   End Function
   Public Function IsEvenNumber(ByVal N) As Boolean
      On Error Resume Next
      ' Anything whose remainder is not exactly 1 counts as even, so 3.5 returns True here.
      Return (Math.Abs(Val(N) Mod 2) <> 1)
   End Function
   
End Module
