' Loads, edits and saves INI-style text as ordered lines grouped into sections. IniFile reads the
' file with retries and passes the text to IniSections, which splits it into lines and groups them
' under [name] headers into IniSection lists of IniKeyValue and IniRawLine entries. Saving
' reverses this through ToString and writes through a hidden temporary file that File.Replace
' swaps in. Section names match case-insensitively, and reading an unknown section creates it.
' RecoverFromBackups uses FilePath to restore or clear leftover files found by resource-defined
' patterns.
Imports System.IO
Imports System.Text
Imports System.Text.RegularExpressions
Imports System.Threading

Public Class IniFile
    ''' <summary>
    ''' Starting value of the attempt counter in both retry loops, also used as the 1 ms sleep after
    ''' an IOException.
    ''' </summary>
    Protected Const InitialAttempt As Integer = 1
    Protected Const MaxAttempts As Integer = 5000
    Private _filePath As String
    Private _sections As IniSections

    ''' <summary>
    ''' A missing file gives empty sections because ReadFileText returns an empty string for it;
    ''' only Nothing, returned once retries run out, raises IOException. The path is kept for Save
    ''' and RecoverFromBackups.
    ''' </summary>
    Public Sub New(ByVal fileName As String)
        _filePath = fileName
        Dim content As String = ReadFileText(_filePath)
        If content Is Nothing Then Throw New IOException("Could not read " & _filePath)
        _sections = New IniSections(content)
    End Sub

    ''' <summary>
    ''' Parses characters held in memory; FilePath stays Nothing until it is assigned.
    ''' </summary>
    Public Sub New(ByVal data() As Char)
        _sections = New IniSections(New String(data))
    End Sub

    Public Overrides Function ToString() As String
        Return _sections.ToString()
    End Function

    ''' <summary>
    ''' An unknown name yields a new empty section rather than an error; IniSections.ToString leaves
    ''' empty sections out, so they don't reach the saved text.
    ''' </summary>
    Default Public Property Item(ByVal name As String) As IniSection
        Get
            If Not ContainsSection(_sections, name) Then _
                _sections(name) = New IniSection()
            Return _sections(name)
        End Get
        Set(ByVal value As IniSection)
            _sections(name) = value
        End Set
    End Property

    Public Property FilePath() As String
        Get
            Return _filePath
        End Get
        Set(ByVal value As String)
            _filePath = value
        End Set
    End Property

    ''' <summary>
    ''' Returns the whole text, an empty string when the file is absent, or Nothing once the counter
    ''' reaches MaxAttempts. FileShare.Read lets other readers in but fails while a writer holds the
    ''' file, which raises IOException and leads to a retry.
    ''' </summary>
    Protected Function ReadFileText(ByVal fileName As String) As String
        ' Verify that file exists
        If Not IO.File.Exists(fileName) Then Return ""

        ' Some other process was writing to this file, possibly our process
        ' Wait some time and try to read again
        Dim attempt As Integer = InitialAttempt
        Do
            Try
                Dim stream As FileStream
                ' Checked again on each pass: if the file was removed after the first check, it is
                ' created empty and the read returns an empty string.
                If IO.File.Exists(fileName) Then
                    stream = New FileStream(fileName, FileMode.Open, FileAccess.Read, FileShare.Read)
                Else
                    stream = New FileStream(fileName, FileMode.Create, FileAccess.ReadWrite, FileShare.Read)
                End If

                Try
                    Dim reader As New StreamReader(stream)
                    Try
                        Return reader.ReadToEnd
                    Finally
                        reader.Close()
                    End Try
                Finally
                    stream.Close()
                End Try
            Catch ex As IOException
                Thread.Sleep(InitialAttempt)
                attempt += 1
            Catch ex As Exception
                attempt += 1
            End Try
        Loop While attempt < MaxAttempts

        Return Nothing
    End Function

    ''' <summary>
    ''' Writes content to a hidden temporary file, then File.Replace puts it in place and keeps the
    ''' former file as a backup, which is deleted afterwards. Returns True on success and False when
    ''' writing or replacing fails or the attempts run out.
    ''' </summary>
    Protected Function WriteFileAtomically(ByVal fileName As String, ByVal content As String) As Boolean
        ' Construct temporary files
        Dim tempFileName As String = GetUniqueFileName(fileName, My.Resources.ResourceManager.GetString("tmp"))

        ' Some other process was writing to this file, possibly our process
        ' Wait some time and try to write again
        Dim attempt As Integer = InitialAttempt
        Do
            attempt += 1
            Try
                Dim targetStream As FileStream
                ' FileShare.None keeps other readers and writers out while the temporary file is
                ' written. Outside DEBUG an existing file is opened without truncation; in DEBUG
                ' FileMode.Create truncates it at once.
                If IO.File.Exists(fileName) Then
#If Not DEBUG Then
                    targetStream = New FileStream(fileName, FileMode.Open, FileAccess.Write, FileShare.None)
#Else
                    targetStream = New FileStream(fileName, FileMode.Create, FileAccess.Write, FileShare.None)
#End If
                Else
                    ' Creating a missing target here means the File.Exists check before
                    ' File.Replace finds it, so new files also go through the replace step.
                    targetStream = New FileStream(fileName, FileMode.Create, FileAccess.Write, FileShare.None)
                End If

                Try
                    Dim tempStream As New FileStream(tempFileName, FileMode.Create, FileAccess.Write, FileShare.None)
                    Try
                        Dim tempInfo As New FileInfo(tempFileName)
                        tempInfo.Attributes = FileAttributes.Hidden

                        ' Closing the writer flushes content and also closes tempStream before the
                        ' swap.
                        Dim writer As New StreamWriter(tempStream)
                        Try
                            Try
                                writer.Write(content)
                            Catch ex As Exception
                                Return False
                            End Try
                        Finally
                            writer.Close()
                        End Try

                        Dim oldFileName As String = GetUniqueFileName(fileName, My.Resources.ResourceManager.GetString("oldfile"))
                        If IO.File.Exists(fileName) Then
                            Try
                                ' The handle opened with FileShare.None must be released, because
                                ' File.Replace cannot swap a file this process still holds open.
                                targetStream.Close()
                                ' Moves the temporary file over the target and renames the former
                                ' target to oldFileName; True makes it ignore metadata errors.
                                IO.File.Replace(tempFileName, fileName, oldFileName, True)
                                Dim oldInfo As New FileInfo(oldFileName)
                                oldInfo.Attributes = FileAttributes.Hidden
                            Catch ex As Exception
                                Return False
                            End Try
                        End If

                        ' The backup is only needed during the swap; if deleting it fails, it
                        ' stays for RecoverFromBackups to clear.
                        If IO.File.Exists(oldFileName) Then
                            Try
                                IO.File.Delete(oldFileName)
                            Catch ex As Exception ' Ignore, failed to remove old file
                            End Try
                        End If
                        Return True
                    Finally
                        tempStream.Close()
                    End Try
                Finally
                    targetStream.Close()
                End Try
            Catch ex As IOException
                Thread.Sleep(InitialAttempt)
                attempt += 1
            Catch ex As Exception
            End Try
        Loop While attempt < MaxAttempts
        Return False
    End Function

    ''' <summary>
    ''' Joins baseName, resource strings and the current time formatted by another resource, and
    ''' repeats until no such file exists; the time part lets a clash pass once the clock moves on.
    ''' </summary>
    Private Function GetUniqueFileName(ByVal baseName As String, Optional ByVal suffix As String = "tmp") As String
        Dim candidate As String
        Do
            candidate = baseName & My.Resources.ResourceManager.GetString("unique") & suffix & Now.ToString(My.Resources.ResourceManager.GetString("exts"))
        Loop Until (Not IO.File.Exists(candidate))
        Return candidate
    End Function

    Public Function Save() As Boolean
        Return Save(_filePath)
    End Function

    ''' <summary>
    ''' Writes to fileName without changing FilePath.
    ''' </summary>
    Public Function Save(ByVal fileName As String) As Boolean
        Return WriteFileAtomically(fileName, ToString)
    End Function

    ''' <summary>
    ''' If FilePath is missing, the last entry of the second match list, or else of the first, is
    ''' moved into its place; if that move throws, the method returns without deleting anything.
    ''' After that, or when the file exists, every remaining match is deleted.
    ''' </summary>
    Public Sub RecoverFromBackups()
        Dim firstMatches() As String = FindFiles(FilePath & My.Resources.ResourceManager.GetString("mask"))
        Dim secondMatches() As String = FindFiles(FilePath & My.Resources.ResourceManager.GetString("unique"))

        Dim recoveryFile As String = Nothing
        If Not IO.File.Exists(FilePath) Then
            If secondMatches.Length > 0 Then
                recoveryFile = secondMatches(secondMatches.Length - 1)
            ElseIf firstMatches.Length > 0 Then
                recoveryFile = firstMatches(firstMatches.Length - 1)
            End If

            If Not IsNothing(recoveryFile) Then
                Try
                    IO.File.Move(recoveryFile, FilePath)
                Catch ex As Exception
                    Return
                End Try
            End If
        End If

        ' A moved file no longer exists under its old name, and DeleteFiles skips names that are
        ' gone.
        DeleteFiles(firstMatches)
        DeleteFiles(secondMatches)
    End Sub

    ''' <summary>
    ''' Splits the pattern into folder and name and lists that folder with the name plus the mask
    ''' resource; a pattern without a folder uses a resource string as folder. Any error, such as a
    ''' missing folder, gives an empty array that callers can still loop over.
    ''' </summary>
    Private Function FindFiles(ByVal pattern As String) As String()
        Dim directory As String = IO.Path.GetDirectoryName(pattern)
        If directory = "" Then directory = My.Resources.ResourceManager.GetString("unique")

        Dim name As String = IO.Path.GetFileName(pattern)
        Try
            Return IO.Directory.GetFiles(directory, name & My.Resources.ResourceManager.GetString("mask"))
        Catch ex As Exception
            Return New String() {}
        End Try
    End Function

    ''' <summary>
    ''' Each failure is swallowed so the remaining files are still tried.
    ''' </summary>
    Private Sub DeleteFiles(ByVal files() As String)
        For Each file As String In files
            Try
                If IO.File.Exists(file) Then _
                    IO.File.Delete(file)
            Catch ex As Exception
            End Try
        Next
    End Sub

    ''' <summary>
    ''' Scans the keys with an ordinal case-insensitive compare, which differs from the dictionary's
    ''' current-culture comparer used by ContainsKey.
    ''' </summary>
    Private Shared Function ContainsSection(ByVal sections As IniSections, _
                                            ByVal name As String) As Boolean
        For Each sectionName As String In sections.Keys
            If String.Equals(sectionName, name, StringComparison.OrdinalIgnoreCase) Then _
                Return True
        Next
        Return False
    End Function

    Private Shared Function ContainsString(ByVal items As List(Of String), _
                                           ByVal name As String) As Boolean
        For Each itemText As String In items
            If String.Equals(itemText, name, StringComparison.OrdinalIgnoreCase) Then _
                Return True
        Next
        Return False
    End Function

    ''' <summary>
    ''' The empty name holds the lines that come before the first header.
    ''' </summary>
    Public Class IniSections
        Inherits Dictionary(Of String, IniSection)

        Public Sub New()
            MyBase.New(StringComparer.CurrentCultureIgnoreCase)
        End Sub

        Public Sub New(ByVal text As String)
            MyBase.New(StringComparer.CurrentCultureIgnoreCase)
            Parse(text)
        End Sub

        ''' <summary>
        ''' Sections with no lines are skipped, and the empty-named section is written without a
        ''' header, so header-less leading lines return to the top.
        ''' </summary>
        Public Overrides Function ToString() As String
            Dim builder As New StringBuilder
            For Each pair In Me
                If pair.Value.Count > 0 Then
                    If pair.Key <> String.Empty Then builder.AppendLine("[" & pair.Key & "]")
                    builder.Append(pair.Value.ToString)
                End If
            Next
            Return builder.ToString
        End Function

        ''' <summary>
        ''' Shadows the base indexer so reading an unknown name adds an empty section instead of
        ''' throwing KeyNotFoundException.
        ''' </summary>
        Default Public Shadows Property Item(ByVal name As String) As IniSection
            Get
                If Not ContainsKey(name) Then _
                    MyBase.Item(name) = New IniSection()
                Return MyBase.Item(name)
            End Get
            Set(ByVal value As IniSection)
                MyBase.Item(name) = value
            End Set
        End Property

        ''' <summary>
        ''' Lines go into the current section until a header with a different name appears; the
        ''' finished section is stored if it has lines, and merged with AddRange if the name already
        ''' exists. Header lines themselves are not kept. Example: "a=1\r\n[S]\r\nb=2" gives the
        ''' unnamed section with a=1 and section S with b=2. A header that repeats the current name
        ''' is ignored, so its lines join the same section.
        ''' </summary>
        Private Sub Parse(ByVal text As String)
            If Not IsNothing(text) Then
                Dim headerRegex As New Regex("^\[(.+)\]$")
                Dim sectionName As String = String.Empty
                Dim section As New IniSection()

                ' Lines end in CR, LF or both: a CRLF pair leaves an empty line between them,
                ' which the check below skips.
                Dim lines As String() = text.Split(ControlChars.Cr, ControlChars.Lf)
                For Each line As String In lines

                    ' After the split no piece holds CR or LF, so this only drops empty pieces;
                    ' lines of spaces still reach AddLine.
                    If line.Replace(Environment.NewLine, "").Replace(vbLf, "") <> _
                    String.Empty Then
                        Dim headerMatch As Match = headerRegex.Match(line)
                        If headerMatch.Success() Then
                            If sectionName <> headerMatch.Groups(1).Value Then
                                If section.Count > 0 Then
                                    ' AddRange copies parsed entries only, so this block's text
                                    ' does not join the existing section's RawText.
                                    If ContainsSection(Me, sectionName) Then
                                        Item(sectionName).AddRange(section)
                                    Else
                                        Add(sectionName, section)
                                    End If
                                End If
                                sectionName = headerMatch.Groups(1).Value
                                section = New IniSection()
                            End If
                        Else
                            section.AddLine(line)
                        End If
                    End If
                Next

                ' sectionName starts as an empty string and is never Nothing, so the last section
                ' is always stored, even when empty, and ToString leaves it out.
                If Not IsNothing(sectionName) Or section.Count > 0 Then
                    If ContainsKey(sectionName) Then
                        Item(sectionName).AddRange(section)
                    Else
                        Add(sectionName, section)
                    End If
                End If
            End If
        End Sub
    End Class

    Public MustInherit Class IniLine
    End Class

    Public Class IniKeyValue
        Inherits IniLine
        Public Key As String
        Public Value As String

        Public Sub New(ByVal keyText As String, ByVal valueText As String)
            Key = keyText
            Value = valueText
        End Sub

        ''' <summary>
        ''' Always writes " = " with one space on each side, so spacing around the equals sign is
        ''' normalized on save.
        ''' </summary>
        Public Overrides Function ToString() As String
            Return Key & " = " & Value
        End Function
    End Class

    Public Class IniRawLine
        Inherits IniLine
        Private _text As String
        Private _isSectionHeader As Boolean

        Public Sub New(ByVal lineText As String)
            Me.Text = lineText
        End Sub

        ''' <summary>
        ''' Takes the header flag as given instead of running the regex; AddLine passes the result
        ''' of its own match.
        ''' </summary>
        Friend Sub New(ByVal lineText As String, ByVal isHeader As Boolean)
            _text = lineText
            _isSectionHeader = isHeader
        End Sub

        Public Property Text() As String
            Get
                Return _text
            End Get
            Set(ByVal value As String)
                _text = value
                ' Recomputed on each change so IsSectionHeader follows the current text.
                _isSectionHeader = Regex.Match(value, "^\[(.+)\]$").Success
            End Set
        End Property

        Public ReadOnly Property IsSectionHeader() As Boolean
            Get
                Return _isSectionHeader
            End Get
        End Property

        Public Overrides Function ToString() As String
            Return Text
        End Function

        ''' <summary>
        ''' Equality is by text alone; List.Remove in the Lines setter relies on it to remove a raw
        ''' line by value.
        ''' </summary>
        Public Overrides Function Equals(ByVal obj As Object) As Boolean
            If TypeOf obj Is IniRawLine Then
                Return Text = CType(obj, IniRawLine).Text
            Else
                Return False
            End If
        End Function
    End Class

    Public Class IniSection
        Inherits List(Of IniLine)

        Private _rawLines As List(Of String)
        Private _headerRegex As New Regex("^\[(.+)\]$")
        ''' <summary>
        ''' The greedy first group runs to the last "=" that has at least one character after it:
        ''' "a=b=c" gives key "a=b" and value "c", while "a=" does not match and stays a raw line.
        ''' </summary>
        Private _keyValueRegex As New Regex("^(.+)\s*=\s*(.+)$")

        Public Sub New()
            _rawLines = New List(Of String)
        End Sub

        Public Overrides Function ToString() As String
            Dim builder As New StringBuilder
            For Each line In Me
                builder.AppendLine(line.ToString)
            Next
            Return builder.ToString
        End Function

        ''' <summary>
        ''' Keys are compared after ToLower, and the first matching pair wins. Reading returns
        ''' defaultValue when no pair matches; writing updates the first match in place or adds a
        ''' new pair at the end.
        ''' </summary>
        Default Public Shadows Property Item(ByVal key As String, _
                                             Optional ByVal defaultValue As String = Nothing) As String
            Get
                For Each line In Me
                    If TypeOf line Is IniKeyValue AndAlso _
                    CType(line, IniKeyValue).Key.ToLower = key.ToLower Then _
                        Return CType(line, IniKeyValue).Value
                Next
                Return defaultValue
            End Get
            Set(ByVal value As String)
                For Each line In Me
                    If TypeOf line Is IniKeyValue AndAlso _
                    CType(line, IniKeyValue).Key.ToLower = key.ToLower Then _
                        CType(line, IniKeyValue).Value = value : Return
                Next
                Add(New IniKeyValue(key, value))
            End Set
        End Property

        ''' <summary>
        ''' The setter splits on CR only; the Lines setter trims the LF left at the start of the
        ''' next piece, so "x\r\ny" becomes "x" and "y".
        ''' </summary>
        Public Property Text() As String
            Get
                Return String.Join(vbCrLf, Lines)
            End Get
            Set(ByVal value As String)
                Lines = value.Split(ControlChars.Cr)
            End Set
        End Property

        ''' <summary>
        ''' Only raw lines that are not headers count here; key-value pairs are neither returned nor
        ''' changed by the setter.
        ''' </summary>
        Public Property Lines() As String()
            Get
                Dim result As New List(Of String)
                For Each line In Me
                    If TypeOf line Is IniRawLine Then
                        If Not CType(line, IniRawLine).IsSectionHeader Then _
                            result.Add(CType(line, IniRawLine).Text)
                    End If
                Next
                Return result.ToArray
            End Get
            Set(ByVal value As String())
                ' Reconciles rather than replaces: each existing raw line whose text is in the new
                ' list is kept and uses up one occurrence, the rest are removed, and new texts
                ' left over are added at the end. Example: existing ";a", ";b" set to {";b", ";c"}
                ' keeps ";b", removes ";a" and adds ";c".
                Dim newLines As New List(Of String)
                For Each item As String In value
                    newLines.Add(item.Trim(ControlChars.Cr).Trim(ControlChars.Lf))
                Next

                Dim obsoleteLines As New List(Of IniLine)
                For Each line In Me
                    If TypeOf line Is IniRawLine Then
                        If Not CType(line, IniRawLine).IsSectionHeader Then
                            If newLines.Contains(CType(line, IniRawLine).Text) Then
                                newLines.Remove(CType(line, IniRawLine).Text)
                            Else
                                obsoleteLines.Add(line)
                            End If
                        End If
                    End If
                Next
                For Each obsoleteLine In obsoleteLines
                    Remove(obsoleteLine)
                Next
                For Each lineText In newLines
                    Add(New IniRawLine(lineText))
                Next
            End Set
        End Property

        ''' <summary>
        ''' Joins the untrimmed lines passed to this instance's AddLine; later edits through the
        ''' indexer, Lines or Text don't change it.
        ''' </summary>
        Public ReadOnly Property RawText() As String
            Get
                Return String.Join(vbCrLf, _rawLines.ToArray)
            End Get
        End Property

        ''' <summary>
        ''' Classifies one parsed line as header, key-value pair or raw line and adds it at the end,
        ''' keeping file order.
        ''' </summary>
        Friend Sub AddLine(ByVal line As String)
            _rawLines.Add(line)
            ' Trimming CR and LF lets the patterns match, while _rawLines keeps the untrimmed text.
            line = line.Trim(ControlChars.Cr).Trim(ControlChars.Lf)
            If _headerRegex.Match(line).Success Then
                Add(New IniRawLine(line, True))
            Else
                Dim keyValueMatch As Match = _keyValueRegex.Match(line)
                If keyValueMatch.Success Then
                    Add(New IniKeyValue(keyValueMatch.Groups(1).Value.TrimEnd(), keyValueMatch.Groups(2).Value))
                Else
                    Add(New IniRawLine(line, False))
                End If
            End If
        End Sub
    End Class
End Class
