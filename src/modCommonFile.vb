''' <summary>
''' Collects path, file and byte helpers for the rest of the program. Path strings are normalised to
''' the platform separator (DirSep) and then joined or split by plain string scanning. The System.IO
''' calls for existence, copy, move and delete are wrapped so that failures come back as False, -1
''' or an empty string instead of exceptions. Escaping helpers turn character 255, line feed and
''' carriage return into two-character sequences led by character 255, and turn them back again.
''' NextMedFileName combines several of these helpers: it probes FileExists with rising suffixes
''' until it finds a free name in a folder.
''' </summary>
Module modCommonFile

    Friend Function DirSep() As Char
        Return System.IO.Path.DirectorySeparatorChar
    End Function

    Friend Function ReplaceDirSep(vstrPathFile As String) As String
        ' Backslashes are handed to SReplace with DirSep as the replacement, so paths written with
        ' \ also work where the platform separator is /.
        Return SReplace(vstrPathFile, "\", DirSep)
    End Function

    Friend Sub AddDirSep(ByRef rstrIPath As String)
        ' Empty input is left untouched (Len of Nothing is 0), so this never produces a lone
        ' separator.
        If Len(rstrIPath) <= 0 Then Exit Sub
        Select Case Right$(rstrIPath, 1)
            ' A trailing forward slash also counts as a separator, so "C:/data/" gets no second
            ' one, while "C:\data" becomes "C:\data\" on Windows.
            Case "/", DirSep
            Case Else : rstrIPath = rstrIPath & DirSep
        End Select
    End Sub

    Friend Sub RemoveDirSep(ByRef rstrIPath As String)
        If Len(rstrIPath) <= 0 Then Exit Sub
        Select Case Right$(rstrIPath, 1)
            ' Only one trailing separator is removed, so "a\\" becomes "a\".
            Case "/", DirSep : rstrIPath = Left(rstrIPath, rstrIPath.Length - 1)
        End Select
    End Sub

    Friend Sub RemoveDirSepAtBeginning(ByRef rstrIFile As String)
        If Len(rstrIFile) <= 0 Then Exit Sub
        Select Case Left(rstrIFile, 1)
            ' Removes one leading separator, which lets PathAndFile and PathAndPath join two parts
            ' with exactly one separator at the seam.
            Case "/", DirSep : rstrIFile = Mid$(rstrIFile, 2)
        End Select
    End Sub

    Friend Function FirstMatchingFile(vstrPath As String, vstrPattern As String) As String
        Dim strFiles() As String
        ' GetFiles throws if the folder does not exist; nothing here catches that, so the
        ' exception reaches the caller.
        strFiles = System.IO.Directory.GetFiles(vstrPath, vstrPattern)
        If strFiles Is Nothing OrElse strFiles.Length <= 0 Then Return ""
        ' Only the bare name of the first match is returned, without its folder; which match comes
        ' first depends on the order GetFiles reports.
        Return FileOf(strFiles(0))
    End Function

    Friend Function FileExists(vstrPathFileTest As String) As Boolean
        Dim strFiles() As String

        Try
            ' Only an asterisk selects the pattern search, in which PathOf supplies the folder and
            ' FileOf the pattern; a name containing only "?" goes on to File.Exists.
            If InStr(vstrPathFileTest, "*") > 0 Then
                If PathExists(PathOf(vstrPathFileTest)) Then
                    strFiles = System.IO.Directory.GetFiles(PathOf(vstrPathFileTest), FileOf(vstrPathFileTest))
                    Return (Not strFiles Is Nothing AndAlso strFiles.Length > 0)
                Else
                    Return False
                End If
            ElseIf StrBeginsWith(vstrPathFileTest, DirSep & DirSep) Then
                'Server-Verzeichnis
                Try
                    ' A path starting with two separators is a server share; it is tested by
                    ' listing files, with its own catch so that an unreachable server yields
                    ' False.
                    strFiles = System.IO.Directory.GetFiles(PathOf(vstrPathFileTest), FileOf(vstrPathFileTest))
                    Return (Not strFiles Is Nothing AndAlso strFiles.Length > 0)
                Catch Excp As Exception
                    Return False
                End Try
            Else
                ' File.Exists reports False for directories and for malformed paths rather than
                ' throwing.
                Return System.IO.File.Exists(vstrPathFileTest)
            End If
        Catch Excp As Exception
            ' Any failure, for example invalid characters seen by PathOf, counts as "does not
            ' exist".
            Return False
        End Try
    End Function

    Friend Function FileExists(vstrPathTest As String, vstrFileTest As String) As Boolean
        ' If the file part holds a colon or a double separator, PathAndFile returns it unchanged
        ' and the folder argument is ignored.
        Return FileExists(PathAndFile(vstrPathTest, vstrFileTest))
    End Function

    Friend Function FileOf(vstrPathFile As String) As String
        ' GetFileName returns the text after the last separator: "C:\a\b.txt" gives "b.txt", and
        ' "C:\a\" gives "".
        Return System.IO.Path.GetFileName(vstrPathFile)
    End Function

    Friend Function FileNameOfStr(vstrIString As String, Optional vshoMaxLen As Short = -1, Optional vblnPerformTrim As Boolean = True) As String
        'Erzeugt aus einem String einen (eventuell veränderten) Dateinamen der auch dann erlaubt ist, wenn der String illegale Zeichen enthält.
        'Anmerkung: Hochkommata üAnführungszeichen werden entfernt
        vstrIString = SReplace(vstrIString, "?", "")
        vstrIString = SReplace(vstrIString, DirSep, "-")
        vstrIString = SReplace(vstrIString, "\", "-")
        vstrIString = SReplace(vstrIString, "/", "-")
        vstrIString = SReplace(vstrIString, ":", " ")
        vstrIString = SReplace(vstrIString, "*", " ")
        vstrIString = SReplace(vstrIString, "<", "-")
        vstrIString = SReplace(vstrIString, ">", "-")
        vstrIString = SReplace(vstrIString, "|", "-")
        vstrIString = SReplace(vstrIString, Chr(34), "")
        If vblnPerformTrim Then vstrIString = Trim$(vstrIString)
        ' A negative maximum (the default -1) means no limit and 0 yields "". The second trim
        ' matters because cutting can expose a blank: "a/b: c?" becomes "a-b  c", and a limit of 4
        ' gives "a-b " and then "a-b".
        If vshoMaxLen >= 0 Then vstrIString = Left$(vstrIString, vshoMaxLen)
        If vblnPerformTrim Then vstrIString = Trim$(vstrIString)
        FileNameOfStr = vstrIString
    End Function

    ''' <summary>
    ''' Example with full paths allowed: "C:\my&lt;dir&gt;\" is trimmed, loses its trailing
    ''' separator, loses &lt; and &gt;, and ends as "C:\mydir\". With vblnAllowFullPath False the
    ''' colon is removed too, giving "C\mydir\".
    ''' </summary>
    Friend Function FolderFormat(vstrName As String, vblnAllowFullPath As Boolean) As String
        'Verzeichnisnamen korrekt formatieren
        Dim blnFound As Boolean
        Dim intI As Integer, intIII As Integer
        Dim strRemXText As String, strRX As String

        ' "" and "*" pass through exactly as given, without a separator added.
        If vstrName = "" Or vstrName = "*" Then
            FolderFormat = vstrName : Exit Function
        End If

        vstrName = Trim$(vstrName)
        ' The trailing separator is removed first so that AddDirSep at the end leaves exactly one.
        RemoveDirSep(vstrName)
        ' The colon is kept only for full paths; the double quote and asterisk are always in the
        ' removal set.
        strRemXText = IIfStr(vblnAllowFullPath, "'?<>|", "':?<>|") & Chr(34) & "*"
        For intIII = 1 To Len(strRemXText)
            strRX = Mid$(strRemXText, intIII, 1)
            intI = 0
            Do
                blnFound = False
                ' After a removal, intI is stepped back one so the next search restarts at the
                ' same position, which now holds the following character.
                intI = InStr(intI + 1, vstrName, strRX)
                If intI > 0 Then
                    blnFound = True
                    ' An asterisk at position 1 is kept, and the search continues after it because
                    ' intI is not stepped back.
                    If intI > 1 Or Not (strRX = "*") Then
                        vstrName = StrWithoutMid(vstrName, intI, intI)
                        intI -= 1
                    End If
                End If
            Loop While blnFound
        Next
        ' Removal can leave "" or "*", for example "???" becomes ""; such results get no
        ' separator.
        If vstrName <> "" And vstrName <> "*" Then AddDirSep(vstrName)
        FolderFormat = vstrName
    End Function

    ''' <summary>
    ''' Returns the last folder name: for "C:\a\b\" the trailing separator is skipped (intJ=6),
    ''' InStrRev finds the separator at 5, and Mid(6,1) gives "b". A name without separators is
    ''' returned whole, and "\" gives "".
    ''' </summary>
    Friend Function FolderOfPath(vstrIPath As String) As String
        Dim intI As Integer, intJ As Integer
        Dim strOPath As String
        If String.IsNullOrEmpty(vstrIPath) Then Return ""
        strOPath = ""
        intJ = vstrIPath.Length
        If StrEndsWith(vstrIPath, DirSep) Then intJ -= 1
        If intJ > 0 Then
            intI = InStrRev(vstrIPath, DirSep, intJ)
            If intJ - intI > 0 Then strOPath = Mid(vstrIPath, intI + 1, intJ - intI)
        End If
        FolderOfPath = strOPath
    End Function

    ''' <summary>
    ''' Decodes character 255 followed by a code digit: 0, 1, 2 and 3 become Chr(0), character 255,
    ''' Chr(26) and a double quote. Any other code is dropped together with its marker. Example:
    ''' "aÿ3b" becomes a, a quote, then b.
    ''' </summary>
    Friend Function IOTextVT2Restore(vstrText As String) As String
        Dim intI As Integer, intJ As Integer
        Dim strOText As String
        strOText = ""
        intI = 0
        Do
            ' When no marker remains, intJ is set just past the end so the remaining tail is
            ' copied and the loop ends.
            intJ = InStr(intI + 1, vstrText, ChrW(255))
            If intJ = 0 Then intJ = Len(vstrText) + 1
            If intJ > intI + 1 Then strOText = strOText & Mid$(vstrText, intI + 1, intJ - intI - 1)
            If intJ <= Len(vstrText) Then
                intJ += 1
                If intJ <= Len(vstrText) Then
                    Select Case Mid$(vstrText, intJ, 1)
                        Case "0" : strOText = strOText & Chr(0)
                        Case "1" : strOText = strOText & ChrW(255)
                        Case "2" : strOText = strOText & Chr(26)
                        Case "3" : strOText = strOText & Chr(34)
                    End Select
                End If
            End If
            ' intI now points at the code character (or past the end), so the next search starts
            ' right after it.
            intI = intJ
        Loop Until intI > Len(vstrText)
        IOTextVT2Restore = strOText
    End Function

    ''' <summary>
    ''' Each pass finds the nearest of the three special characters, copies the text before it, and
    ''' appends its two-character code, so a CR LF pair in "a" CR LF "b" becomes "aÿ5ÿ4b".
    ''' IOTextVT3Restore reads this code set back; IOTextVT2Restore uses a different set.
    ''' </summary>
    Friend Function IOTextVT3(vstrText As String) As String
        'Die ASCII-Zeichen 255, 10 und 13 werden durch "ÿ1", "ÿ4" und "ÿ5" ersetzt, um die Kompatibilität
        'zum VB6-File-I/O zu gewährleisten.
        Dim intI As Integer, intJ As Integer, intK As Integer
        ' Nothing and "" both give "".
        If String.IsNullOrEmpty(vstrText) Then Return ""
        Dim SBuilder As New System.Text.StringBuilder(vstrText.Length)
        intI = 0
        Do
            intJ = InStr(intI + 1, vstrText, ChrW(255))
            If intJ = 0 Then intJ = vstrText.Length + 1
            intK = InStr(intI + 1, vstrText, Chr(10))
            If intK = 0 Then intK = vstrText.Length + 1
            ' intJ ends up as the 1-based position of whichever special character comes first.
            If intK < intJ Then intJ = intK
            intK = InStr(intI + 1, vstrText, Chr(13))
            If intK = 0 Then intK = vstrText.Length + 1
            If intK < intJ Then intJ = intK
            If intJ > intI + 1 Then SBuilder.Append(Mid$(vstrText, intI + 1, intJ - intI - 1))
            If intJ <= vstrText.Length Then
                ' Chars is zero-based while intJ is one-based, hence the -1.
                Select Case vstrText.Chars(intJ - 1)
                    Case ChrW(255) : SBuilder.Append("ÿ1")
                    Case Chr(10) : SBuilder.Append("ÿ4")
                    Case Chr(13) : SBuilder.Append("ÿ5")
                End Select
            End If
            intI = intJ
        Loop Until intI > vstrText.Length
        Return SBuilder.ToString
    End Function

    ''' <summary>
    ''' Undoes IOTextVT3. A literal character 255 was written as "ÿ1", so restoring an escaped text
    ''' gives back the original exactly. A marker followed by any other character is dropped with
    ''' that character, and a marker at the very end is dropped as well.
    ''' </summary>
    Friend Function IOTextVT3Restore(vstrText As String) As String
        'Die "ÿ1", "ÿ4" und "ÿ5" werden in die Zeichen 255, 10 und 13 rückübersetzt, um die Kompatibilität
        'zum VB6-File-I/O zu gewährleisten.
        Dim intI As Integer, intJ As Integer
        If String.IsNullOrEmpty(vstrText) Then Return ""
        Dim SBuilder As New System.Text.StringBuilder(vstrText.Length)
        intI = 0
        Do
            intJ = InStr(intI + 1, vstrText, ChrW(255))
            If intJ = 0 Then intJ = vstrText.Length + 1
            If intJ > intI + 1 Then SBuilder.Append(Mid$(vstrText, intI + 1, intJ - intI - 1))
            If intJ <= vstrText.Length Then
                intJ += 1
                If intJ <= vstrText.Length Then
                    Select Case vstrText.Chars(intJ - 1)
                        Case "1"c : SBuilder.Append(ChrW(255))
                        Case "4"c : SBuilder.Append(Chr(10))
                        Case "5"c : SBuilder.Append(Chr(13))
                    End Select
                End If
            End If
            intI = intJ
        Loop Until intI > vstrText.Length
        Return SBuilder.ToString
    End Function

    ''' <summary>
    ''' CreateDirectory also creates any missing parent folders and does nothing if the folder
    ''' exists. Errors are swallowed, so callers must check PathExists when the outcome matters.
    ''' </summary>
    Friend Sub CreateDir(vstrPath As String)
        Try
            System.IO.Directory.CreateDirectory(vstrPath)
        Catch Excp As Exception
        End Try
    End Sub

    Friend Sub CreateDirTree(vstrPath As String, vblnRemoveFileNameFirst As Boolean)
        If vblnRemoveFileNameFirst Then
            ' GetDirectoryName strips the last segment, so "C:\a\b.txt" gives "C:\a". For a root
            ' path it returns Nothing, and the resulting exception is caught below.
            vstrPath = System.IO.Path.GetDirectoryName(vstrPath)
        End If
        Try
            System.IO.Directory.CreateDirectory(vstrPath)
        Catch Excp As Exception
        End Try
    End Sub

    Friend Function NoPrefix(vstrText As String, vstrPrefix As String) As String
        'Präfix entfernen
        If String.IsNullOrEmpty(vstrPrefix) Then Return vstrText
        ' The comparison ignores case: "ABCdef" with prefix "abc" gives "def".
        If UCase(Left(vstrText, Len(vstrPrefix))) = UCase(vstrPrefix) Then
            Return Mid$(vstrText, Len(vstrPrefix) + 1)
        End If
        Return vstrText
    End Function

    Friend Function NoSuffix(vstrText As String, vstrSuffix As String) As String
        'Suffix entfernen
        If UCase(Right(vstrText, Len(vstrSuffix))) = UCase(vstrSuffix) Then
            Return Left(vstrText, Len(vstrText) - Len(vstrSuffix))
        End If
        Return vstrText
    End Function

    ''' <summary>
    ''' Writes four bytes with the least significant byte first, starting at vintIndex, so the array
    ''' needs room for vintIndex+3. Example: 258 gives 02 01 00 00.
    ''' </summary>
    Friend Sub NumToRevBytArray(vintNum As Integer, ByRef rbytArray As Byte(), vintIndex As Integer)
        Dim intI As Integer
        For intI = 0 To 3
            rbytArray(vintIndex + intI) = CByte(vintNum And 255)
            vintNum = vintNum \ 256
        Next
    End Sub

    ''' <summary>
    ''' Builds one character per byte through ChrO, lowest byte first; RevStringToNum reads this
    ''' layout back.
    ''' </summary>
    Friend Function NumToRevString(vintNum As Integer) As String
        Dim intI As Integer
        Dim strNum As String
        strNum = ""
        For intI = 1 To 4
            strNum = strNum & ChrO(vintNum And 255)
            vintNum = vintNum \ 256
        Next
        Return strNum
    End Function

    ''' <summary>
    ''' Same bytes as NumToRevBytArray but with the most significant byte first: filling starts at
    ''' vintIndex+3, so 258 gives 00 00 01 02.
    ''' </summary>
    Friend Sub NumToBytArray(vintNum As Integer, ByRef rbytArray As Byte(), vintIndex As Integer)
        Dim intI As Integer
        For intI = 3 To 0 Step -1
            rbytArray(vintIndex + intI) = CByte(vintNum And 255)
            vintNum = vintNum \ 256
        Next
    End Sub

    Friend Function PathAndFile(vstrPath As String, vstrFile As String) As String
        'Hinzufügen eines Pfades zu einem Dateinamen
        If vstrPath = "" Then Return vstrFile
        If vstrFile = "" Then Return vstrPath

        ' A colon anywhere or a double separator marks the file part as absolute (drive or
        ' server), so it wins over the base path.
        If InStr(vstrFile, ":") > 0 Or InStr(vstrFile, DirSep & DirSep) > 0 Then Return vstrFile

        RemoveDirSep(vstrPath)
        RemoveDirSepAtBeginning(vstrFile)
        ' Example: "C:\data\" and "\x.txt" give "C:\data\x.txt", with exactly one separator at the
        ' seam.
        Return vstrPath & DirSep & vstrFile
    End Function

    Friend Function PathAndPath(vstrPath As String, vstrSubPath As String) As String
        'Hinzufügen eines Pfades zu einem Verzeichnisnamen
        If vstrPath = "" Then Return vstrSubPath
        If vstrSubPath = "" Then Return vstrPath

        ' Same rules as PathAndFile: an absolute-looking sub path replaces the base path,
        ' otherwise the two are joined with one separator.
        If InStr(vstrSubPath, ":") > 0 Or InStr(vstrSubPath, DirSep & DirSep) > 0 Then Return vstrSubPath

        RemoveDirSep(vstrPath)
        RemoveDirSepAtBeginning(vstrSubPath)
        Return vstrPath & DirSep & vstrSubPath
    End Function

    Friend Function PathExists(vstrPathTest As String) As Boolean
        PathExists = System.IO.Directory.Exists(vstrPathTest)
    End Function

    ''' <summary>
    ''' The result keeps its trailing separator: both "C:\a\b\" and "C:\a\b" give "C:\a\". For a
    ''' path ending in a separator, the search starts one character earlier so that separator is
    ''' skipped.
    ''' </summary>
    Friend Function ParentPath(vstrPath As String) As String
        Dim n As Integer
        If String.IsNullOrEmpty(vstrPath) Then Return ""
        If Not StrEndsWith(vstrPath, DirSep) Then
            n = InStrRev(vstrPath, DirSep, -1)
        Else
            If vstrPath.Length = 1 Then Return "" 'Pfadname endet mit einem DirSep und ist 1 Zeichen lang, also "\"
            n = InStrRev(vstrPath, DirSep, vstrPath.Length - 1)
        End If
        ' No separator in front of the last segment means there is no parent, for example
        ' "file.txt" gives "".
        If n = 0 Then Return ""
        Return Left$(vstrPath, n)
    End Function

    Friend Function PathIsComplete(vstrPath As String) As Boolean
        ' A drive letter shows as a colon at position 2 ("C:\x"), and a server path as a leading
        ' double separator ("\\srv\x"). Relative paths such as "x\y" return False.
        If InStr(vstrPath, ":") = 2 Then Return True
        If StrBeginsWith(vstrPath, DirSep & DirSep) Then Return True
        Return False
    End Function

    ''' <summary>
    ''' The wrapper is closed before the underlying FileStream, each in its own Try, so a failure on
    ''' one does not skip the other. The FileStream argument is for streams opened by hand; closing
    ''' an already closed FileStream again has no effect.
    ''' </summary>
    Friend Sub SecureClose(srd As System.IO.StreamReader, Optional fst As System.IO.FileStream = Nothing)
        Try
            If Not srd Is Nothing Then srd.Close()
        Catch Excp As Exception
        End Try
        'von Hand geöffneten Stream freigeben.
        Try
            If Not fst Is Nothing Then fst.Close()
        Catch Excp As Exception
        End Try
    End Sub

    Friend Sub SecureClose(swr As System.IO.StreamWriter, Optional fst As System.IO.FileStream = Nothing)
        Try
            If Not swr Is Nothing Then swr.Close()
        Catch Excp As Exception
        End Try
        'von Hand geöffneten Stream freigeben.
        Try
            If Not fst Is Nothing Then fst.Close()
        Catch Excp As Exception
        End Try
    End Sub

    Friend Sub SecureClose(brd As System.IO.BinaryReader, Optional fst As System.IO.FileStream = Nothing)
        Try
            If Not brd Is Nothing Then brd.Close()
        Catch Excp As Exception
        End Try
        Try
            If Not fst Is Nothing Then fst.Close()
        Catch Excp As Exception
        End Try
    End Sub

    Friend Sub SecureClose(bwr As System.IO.BinaryWriter, Optional fst As System.IO.FileStream = Nothing)
        Try
            If Not bwr Is Nothing Then bwr.Close()
        Catch Excp As Exception
        End Try
        Try
            If Not fst Is Nothing Then fst.Close()
        Catch Excp As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Closing the GZipStream first writes out any remaining compressed data before the file
    ''' underneath is closed.
    ''' </summary>
    Friend Sub SecureClose(gzs As System.IO.Compression.GZipStream, Optional fst As System.IO.FileStream = Nothing)
        Try
            If Not gzs Is Nothing Then gzs.Close()
        Catch Excp As Exception
        End Try
        Try
            If Not fst Is Nothing Then fst.Close()
        Catch Excp As Exception
        End Try
    End Sub

    Friend Sub SecureClose(xrd As System.Xml.XmlTextReader, Optional fst As System.IO.FileStream = Nothing)
        Try
            If Not xrd Is Nothing Then xrd.Close()
        Catch Excp As Exception
        End Try
        Try
            If Not fst Is Nothing Then fst.Close()
        Catch Excp As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Closes the reader, then the writer, then the shared stream; each step is isolated so that
    ''' every object still gets its Close call.
    ''' </summary>
    Friend Sub SecureClose(brd As System.IO.BinaryReader, bwr As System.IO.BinaryWriter, Optional fst As System.IO.FileStream = Nothing)
        Try
            If Not brd Is Nothing Then brd.Close()
        Catch Excp As Exception
        End Try
        Try
            If Not bwr Is Nothing Then bwr.Close()
        Catch Excp As Exception
        End Try
        Try
            If Not fst Is Nothing Then fst.Close()
        Catch Excp As Exception
        End Try
    End Sub

    Friend Sub SecureClose(fst As System.IO.FileStream)
        Try
            If Not fst Is Nothing Then fst.Close()
        Catch Excp As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Closing the response releases its connection; errors are ignored like in the other
    ''' overloads.
    ''' </summary>
    Friend Sub SecureClose(wrp As System.Net.WebResponse)
        Try
            If Not wrp Is Nothing Then wrp.Close()
        Catch Excp As Exception
        End Try
    End Sub

    Friend Function SecureFileCopy(vstrSrcPathFile As String, vstrDestPathFile As String) As Integer
        'Kopiert eine Datei.
        'Rückgabe:
        '  -1: Fehler; 0: OK
        Try
            ' Copy does not overwrite here, so an existing destination file makes this return -1.
            System.IO.File.Copy(vstrSrcPathFile, vstrDestPathFile)
            Return 0
        Catch Excp As Exception
            Return -1
        End Try
        'File.Copy is not compatible with File.OpenWrite. Any file opened with the OpenWrite method
        'should be closed before being passed to File.Copy.
    End Function

    Friend Function PathOf(vstrPathFile As String) As String
        Try
            ' "C:\a\b.txt" gives "C:\a". A root path gives Nothing rather than "", and only
            ' exceptions map to "".
            Return System.IO.Path.GetDirectoryName(vstrPathFile)
        Catch Excp As Exception
            Return ""
        End Try
    End Function

    Friend Function SecureKill(vstrPathFile As String) As Short
        ' Empty names and wildcards are refused with -1 before anything is deleted.
        If vstrPathFile = "" Or InStr(vstrPathFile, "*") > 0 Then Return -1
        Try 'Löscht eine Datei
            ' File.Delete does not throw when the file is missing in an existing folder, so that
            ' case also returns 0.
            System.IO.File.Delete(vstrPathFile)
            Return 0
        Catch Excp As Exception
            Return -1
        End Try
    End Function

    Friend Function SecureKillPath(vstrPath As String, vblnRecursive As Boolean) As Short
        If vstrPath = "" Or InStr(vstrPath, "*") > 0 Then Return -1
        'deleting a directory that still contains files throws an IOException
        Try   'Löscht ein ganzes Verzeichnis
            ' With vblnRecursive False, a folder that still has contents makes Delete throw, so
            ' the result is -1.
            System.IO.Directory.Delete(vstrPath, vblnRecursive)
            Return 0
        Catch Excp As Exception
            Return -1
        End Try
    End Function

    Friend Function SecureMove(vstrSourcePathFile As String, vstrDestPathFile As String) As Short
        Try 'verschiebt eine Datei
            ' Move fails if the destination already exists, which is reported as -1.
            System.IO.File.Move(vstrSourcePathFile, vstrDestPathFile)
            Return 0
        Catch Excp As Exception
            Return -1
        End Try
    End Function

    Friend Sub SplitPathFile(vstrGivenPathFile As String, ByRef rstrResPath As String, ByRef rstrResFile As String)
        Dim intI As Integer
        ' Unlike PathOf, the path part keeps its trailing separator: "C:\a\b.txt" gives "C:\a\"
        ' and "b.txt". Without any separator the path is "" and the file is the whole input.
        intI = InStrRev(vstrGivenPathFile, DirSep, -1)
        rstrResFile = Mid$(vstrGivenPathFile, intI + 1)
        rstrResPath = If(intI > 0, Left$(vstrGivenPathFile, intI), "")
    End Sub

    Friend Function FileHasSuffix(vstrFile As String, vstrSuffix As String) As Boolean
        ' Case-insensitive: "A.PDF" with ".pdf" is True.
        Return (Right(vstrFile, vstrSuffix.Length).ToUpper = vstrSuffix.ToUpper)
    End Function

    Friend Function SuffixOfFile(vstrFile As String, vblnReturnDot As Boolean) As String
        ' GetExtension yields ".txt" and Mid drops the dot, giving "txt". When the name has no
        ' extension, the dotted form returns "." instead of "".
        If vblnReturnDot Then Return "." & Mid$(System.IO.Path.GetExtension(vstrFile), 2)
        Return Mid$(System.IO.Path.GetExtension(vstrFile), 2)
    End Function

    Friend Sub SetDate(vstrPathFile As String, vdtmNewDate As DateTime)
        'Setzt Erzeugungsdatum, letztes Änderungsdatum und letztes Zugriffsdatum von Datei auf das gleiche Datum
        'Behält die Uhrzeit bei, **wenn es möglich ist**; aber da z.B. MS Office die Uhrzeit der letzten Änderung auf 00:00 Uhr setzt, 
        'rundet File.SetLastWriteTime in diesen Fällen die Uhrzeit auf 00:00 Uhr.
        Dim recFile As New System.IO.FileInfo(vstrPathFile)
        ' A missing file is skipped silently; SetFileDates below throws instead.
        If recFile.Exists Then
            With recFile
                .CreationTime = vdtmNewDate
                .LastWriteTime = vdtmNewDate
                .LastAccessTime = vdtmNewDate
            End With
        End If
    End Sub

    Friend Function WithSuffix(vstrText As String, vstrSuffix As String) As String
        'Suffix anhängen
        Return NoSuffix(vstrText, vstrSuffix) & vstrSuffix
    End Function

    Friend Function RevBytArrayToNum(vbytArray As Byte(), vintIndex As Integer, vintCount As Integer) As Integer
        Dim intN As Integer
        Dim intRN As Integer
        intRN = 0
        ' Reads little-endian by walking from the highest index down and shifting one byte per
        ' step. For bytes 02 01 at index 0 with count 2, the result is 1*256+2 = 258. Indexes past
        ' the array end count as zero but still shift.
        For intN = vintIndex + vintCount - 1 To vintIndex Step -1
            If intN < vbytArray.Length Then intRN += vbytArray(intN)
            If intN > vintIndex Then intRN *= 256
        Next
        Return intRN
    End Function

    Friend Function RevStringToNum(vstrStri As String) As Integer
        Dim intI As Integer, intN As Integer
        intN = 0
        For intI = 1 To 4
            ' Character 4 is read first, so character 1 ends up as the lowest byte. Missing
            ' characters in a short string count as zero.
            If 5 - intI <= Len(vstrStri) Then intN += AscO(Mid$(vstrStri, 5 - intI, 1))
            If intI < 4 Then intN *= 256
        Next
        RevStringToNum = intN
    End Function

    Friend Function BytArrayToNum(vbytArray As Byte(), vintIndex As Integer, vintCount As Integer) As Integer
        Dim intN As Integer, intRN As Integer
        intRN = 0
        ' Big-endian counterpart: bytes 01 02 give 1*256+2 = 258.
        For intN = vintIndex To vintIndex + vintCount - 1
            If intN < vbytArray.Length Then intRN += vbytArray(intN)
            If intN < vintIndex + vintCount - 1 Then intRN *= 256
        Next
        Return intRN
    End Function

    Friend Function NextMedFileName(vstrPath As String, vstrFile As String) As String
        'Sucht in einem Verzeichnis nach dem nächsten verfügbaren Dateinamen;
        'Rückgabe: leerer String, wenn keine Namensergänzung möglich ist
        'Arbeitsweise:
        '  1.  Kein Bindestrich in Dateiname ("_"): "_001" anfügen
        '  2.  Bindestrich + Alphanumerischen Text entfernen, von hinten words interpretieren:
        '    b)   Text: "009": "_010"
        Dim blnChgp As Boolean
        Dim intI As Integer, intJ As Integer, intK As Integer
        Dim strPN As String, strFNX As String
        Dim strDotSuff As String, strDotSuffX As String
        Dim strResp As String

        Try
            'Kopieren auf Test-Datei vorbereiten
            If Not PathExists(vstrPath) Then CreateDirTree(vstrPath, False)
            RemoveDirSep(vstrPath)
            ' The suffix starts at the first dot, so "a.b.txt" has the suffix ".b.txt". With no
            ' dot, probing uses ".*", so any extension counts as taken, and the returned name has
            ' no extension.
            intJ = InStr(vstrFile, ".")
            If intJ > 0 Then
                strDotSuffX = Mid$(vstrFile, intJ)
                strDotSuff = strDotSuffX
            Else
                strDotSuffX = ""
                strDotSuff = ".*"
                intJ = Len(vstrFile) + 1
            End If
            strFNX = Left$(vstrFile, intJ - 1)
            'Test auf Sternchen im Namen
            If InStr(strFNX, "*") > 0 Then
                strFNX = Left(strFNX, InStr(strFNX, "*") - 1)
                intI = Asc("a")
                Do While FileExists(vstrPath & DirSep & strFNX & ChrW(intI) & strDotSuff)
                    If intI < Asc("z") Then
                        intI += 1
                    Else
                        intI = 1
                        Do While intI < 1000 And FileExists(vstrPath & DirSep & strFNX & "z" & DataStrDigits(intI, 3, True) & strDotSuff)
                            intI += 1
                        Loop
                        If intI >= 1000 Then
                            strResp = ""
                            Exit Try
                        End If
                        strResp = strFNX & "z" & DataStrDigits(intI, 3, True) & strDotSuffX
                        Exit Try
                    End If
                Loop
                strResp = strFNX & ChrW(intI) & strDotSuffX
            Else
                'Test auf Bindestrich im Namen
                If InStr(strFNX, "_") = 0 Then
                    If Not FileExists(vstrPath & DirSep & vstrFile) Then
                        strResp = vstrFile
                        Exit Try
                    Else
                        strFNX = strFNX & "_001"
                    End If
                End If
                'Substring Exists; now remove the entire minus section
                For intJ = Len(strFNX) To 1 Step -1
                    If Mid$(strFNX, intJ, 1) = "_" Then Exit For
                Next intJ
                strPN = LCase(Mid$(strFNX, intJ + 1))
                If strPN = "" Then strPN = "0000"
                ' Each taken name steps the tail like an odometer: digits wrap 9 to 0 and letters
                ' z to a, carrying left. Example: "photo_009.jpg" gives "photo_010.jpg" once
                ' photo_009 exists.
                Do While FileExists(vstrPath & DirSep & Left(strFNX, intJ) & strPN & strDotSuff)
                    'Increment "Tail":
                    intK = Len(strPN)
                    Do
                        blnChgp = False
                        intI = (SecureAscW(Mid$(strPN, intK, 1), 0) + 1) And 255
                        If intI = 58 Then 'ord("9")+1
                            blnChgp = True : intI = 48 '"0"
                        End If
                        If intI = 123 Then 'ord("z")+1
                            blnChgp = True : intI = 97 '"a"
                        End If
                        Mid$(strPN, intK, 1) = ChrW(intI)
                        intK -= 1
                        ' A carry out of the first character prepends "0" or "`", which the next
                        ' pass raises to "1" or "a". So "99" becomes "100" and "zz" becomes "aaa".
                        If intK = 0 And blnChgp Then
                            If intI = 48 Then
                                strPN = "0" & strPN
                            End If
                            If intI = 97 Then
                                strPN = "`" & strPN
                            End If
                            intK = 1
                        End If
                    Loop While blnChgp
                Loop
                strResp = Left(strFNX, intJ) & strPN & strDotSuffX
            End If
        Catch Excp As Exception
            ' Any exception while probing or creating the folder yields "", the same value as "no
            ' name available".
            strResp = ""
        End Try
        Return strResp
    End Function

    Friend Function IsInvalidFileNameChar(vchrChar As Char, vblnFromKeyPress As Boolean, vblnDisallowDot As Boolean) As Boolean
        'Rückgabe: True wenn das Zeichen keinen gültigen Dateinamen-Char darstellt.
        '  Gibt False zurück, wenn vblnFromKeyPress=True und vchrChar<Chr(32)
        ' Control characters from a key press count as valid so keys such as Backspace still reach
        ' the text box.
        If vblnFromKeyPress And vchrChar < " "c Then Return False
        ' The invalid set comes from Path.GetInvalidFileNameChars, so it varies by platform; the
        ' dot is rejected only on request.
        Return (InStr(New String(System.IO.Path.GetInvalidFileNameChars), vchrChar) > 0) Or (vblnDisallowDot And vchrChar = "."c)
    End Function

    Friend Function SubDirCount(vstrPath As String) As Integer
        If PathExists(vstrPath) Then
            ' Counts direct subfolders only; a missing folder gives 0 instead of an exception.
            Return System.IO.Directory.GetDirectories(vstrPath).Length
        End If
        Return 0
    End Function

    Friend Function FileCount(vstrPath As String, Optional vstrSearchPattern As String = "*") As Integer
        If PathExists(vstrPath) Then
            ' Counts top-level files matching the pattern; the default "*" counts all of them.
            Return System.IO.Directory.GetFiles(vstrPath, vstrSearchPattern).Length
        End If
        Return 0
    End Function

    Friend Function DataTableOfExcelFile(vstrExcelPathFile As String, Optional vstrTableName As String = "Tabelle1") As DataTable
        Dim odaAdap As System.Data.OleDb.OleDbDataAdapter
        Dim ocnConn As System.Data.OleDb.OleDbConnection
        Dim dtbTable As New DataTable
        ocnConn = Nothing
        odaAdap = Nothing
        Try
            ocnConn = New System.Data.OleDb.OleDbConnection("provider=Microsoft.Jet.OLEDB.4.0;data source=" & vstrExcelPathFile & ";Extended Properties=Excel 8.0;")
            ' The sheet is addressed as "[name$]", for example "select * from [Tabelle1$]". Any
            ' "]" is removed from the name so it cannot end the bracket early.
            odaAdap = New System.Data.OleDb.OleDbDataAdapter("select * from [" & Replace(vstrTableName, "]", "") & "$]", ocnConn)
            ocnConn.Open()
            odaAdap.Fill(dtbTable)
        Catch Excp As Exception
            ' On failure the user sees a message box, and the table returned is empty or partly
            ' filled.
            MsgBox("Fehler beim Einlesen der Excel-Tabelle!")
        Finally
            ' The Finally block always closes and disposes what was created, whether or not the
            ' read succeeded.
            If Not ocnConn Is Nothing Then ocnConn.Close()
            If Not odaAdap Is Nothing Then odaAdap.Dispose()
            If Not ocnConn Is Nothing Then ocnConn.Dispose()
        End Try
        Return dtbTable
    End Function

    Friend Sub SetFileStreamPosition(vfstStream As System.IO.Stream, vlngPosition As Long)
        ' Position is assigned only when it differs, so an unchanged position costs no seek.
        If vfstStream.Position <> vlngPosition Then vfstStream.Position = vlngPosition
    End Sub

    Friend Sub SetFileStreamPosition(vfstStream As System.IO.FileStream, vlngPosition As Long)
        ' Same as the Stream overload; VB picks this one for FileStream arguments.
        If vfstStream.Position <> vlngPosition Then vfstStream.Position = vlngPosition
    End Sub

    Friend Sub SetPathDates(vstrPath As String, vdtmDate As DateTime)
        'Sets Creation Date, Last Write Date and Last Access Date of a path
        'Does not change the time if possible
        System.IO.Directory.SetCreationTime(vstrPath, vdtmDate)
        System.IO.Directory.SetLastWriteTime(vstrPath, vdtmDate)
        System.IO.Directory.SetLastAccessTime(vstrPath, vdtmDate)
    End Sub

    Friend Sub SetFileDates(vstrPathFile As String, vdtmDate As DateTime)
        'Sets Creation Date, Last Write Date and Last Access Date of a file
        System.IO.File.SetCreationTime(vstrPathFile, vdtmDate)
        System.IO.File.SetLastWriteTime(vstrPathFile, vdtmDate)
        System.IO.File.SetLastAccessTime(vstrPathFile, vdtmDate)
    End Sub

End Module
