' Decodes a byte stream of framed device status replies into status flags, optional report header
' fields and trailing text. Parse walks each byte through a state machine kept in _step and
' _state. Both persist between calls, so a frame split across several ParseLenient or ParseStrict
' calls continues where the last call stopped. A frame starts with StartByte and is followed by a
' two-byte length and a status flags byte that fills ReportedFlags. After that come either command
' and report header bytes, decoded by ReadReportField, or text bytes that become Result.
Imports System.Text

Imports DalmeBex.Common
Imports DalmeBex.Common.Text

Public Class ReportCommandParser

#Region " Variable Declaration "

    ''' <summary>
    ''' Holds the frame being decoded and is kept between Parse calls. Start never clears Report, so
    ''' once a header has been seen, later frames go straight to text.
    ''' </summary>
    Private _state As New ParseState

    Private Structure ParseState

        Dim Size As Integer
        ''' <summary>
        ''' Bytes left in the current frame after the length field. It is Nothing until the length
        ''' has been read, and again after the frame ends.
        ''' </summary>
        Dim Remaining As Integer?
        Dim Flags As List(Of StatusFlag)
        Dim Command As CommandType?
        Dim ReportKind As ReportType?
        Dim Report As ReportInfo
        Dim Text As String

    End Structure

    Private Enum ParseStep

        Start = 0
        ReadLength = 1
        Pending = 2
        ReadFlags = 3
        ResolveReport = 4
        ReadCommand = 5
        ReadReportKind = 6
        ReadText = 7

    End Enum

    ''' <summary>
    ''' Current state of Parse; like _state it survives between calls.
    ''' </summary>
    Private _step As ParseStep = ParseStep.Start

    ''' <summary>
    ''' While in Start, any other byte is skipped, so noise before a frame is ignored.
    ''' </summary>
    Private Const StartByte As Byte = &HA5

#End Region

#Region " PJL Parser Class "

    ''' <summary>
    ''' Only affects ReadReportKind. Strict moves to ReadText once the header checksum is filled,
    ''' while Lenient never leaves that step within the frame.
    ''' </summary>
    Public Enum ParseMode As Integer

        Lenient = 0
        Strict = 1

    End Enum

#End Region

#Region " Public Members "

    Public ReadOnly Property Result() As String
        Get

            Return _result

        End Get
    End Property

    Private _result As String

    Public ReadOnly Property HasReportedFlags() As Boolean
        Get

            Return _hasReportedFlags

        End Get
    End Property

    Private _hasReportedFlags As Boolean

    Public ReadOnly Property ReportedFlags() As List(Of ReportedFlag)
        Get

            Return _reportedFlags

        End Get
    End Property

    Private _reportedFlags As List(Of ReportedFlag)

    Public ReadOnly Property HasError() As Boolean
        Get

            Return _hasError

        End Get
    End Property

    Private _hasError As Boolean

    ''' <summary>
    ''' True before any flags byte has been read, or after Start resets Flags to an empty list.
    ''' False only while the last flags byte had the Busy bit (32) set.
    ''' </summary>
    Public ReadOnly Property IsAvailable() As Boolean
        Get

            Return _state.Flags Is Nothing OrElse Not _state.Flags.Contains(StatusFlag.Busy)

        End Get
    End Property

    ''' <summary>
    ''' Values match the bits of StatusFlag. Only these five are copied into ReportedFlags, so
    ''' Warning, Busy and PaperOut never appear there.
    ''' </summary>
    Public Enum ReportedFlag As Integer

        Alert = 128
        CoverOpen = 8
        Ready = 4
        Offline = 2
        [Error] = 1

    End Enum

    ''' <summary>
    ''' Report header filled one field at a time by ReadReportField; the first field still Nothing
    ''' is the next one to be read.
    ''' </summary>
    Private Class ReportInfo

        Public Version As Integer?
        Public IdType As ReportIDType?
        Public FirstValue As Integer?
        Public SecondValue As Integer?
        Public TypeCode As Integer?
        Public ReturnCode As ReturnCodeValue?
        Public Offset As Integer?
        Public Length As Integer?
        Public Checksum As Integer?

        Public Enum ReportIDType As Integer

            MenuPage = 0
            MPSPage = 130
            EventLog = 131

        End Enum

        Public Enum ReturnCodeValue As Integer

            Ok = 0
            InvalidReport = 1
            InvalidAction = 2
            InvalidOffset = 3
            InvalidReportType = 4
            InvalidFormat = 5
            UnknownError = 255

        End Enum

    End Class

    Private Enum CommandType As Integer

        PrintInternalPages = 92

    End Enum

    Private Enum ReportType As Integer

        GenerateReport = 131

    End Enum

#End Region

#Region " Constructors "

    Public Sub New()

        MyBase.New()

    End Sub

    ''' <summary>
    ''' A Nothing or empty array makes ParseLenient return False without parsing.
    ''' </summary>
    Public Sub New(ByVal data As Byte())

        MyBase.New()
        ParseLenient(data)

    End Sub

    ''' <summary>
    ''' Calls Parse directly, so an empty array is parsed to no effect. A Nothing array makes the
    ''' List constructor throw ArgumentNullException.
    ''' </summary>
    Public Sub New(ByVal data As Byte(), ByVal mode As ParseMode)

        MyBase.New()
        Parse(New List(Of Byte)(data), mode)

    End Sub

#End Region

#Region " Data Parser Functions "

    ''' <summary>
    ''' Returns False, the default, for Nothing; otherwise delegates to the list overload.
    ''' </summary>
    Public Function ParseLenient(ByVal data As Byte()) As Boolean

        If data IsNot Nothing Then

            Return ParseLenient(New List(Of Byte)(data))

        End If

    End Function

    ''' <summary>
    ''' Returns False for Nothing or empty input. Otherwise it returns whether no error has been
    ''' caught on this instance. Parse gets a copy, so later changes to the caller's list don't
    ''' affect the loop.
    ''' </summary>
    Public Function ParseLenient(ByVal data As List(Of Byte)) As Boolean

        If data IsNot Nothing Then

            If data.Count > 0 Then

                Parse(New List(Of Byte)(data), ParseMode.Lenient)
                Return Not _hasError

            End If

        End If

    End Function

    ''' <summary>
    ''' Same shape as ParseLenient, but parses in Strict mode.
    ''' </summary>
    Public Function ParseStrict(ByVal data As Byte()) As Boolean

        If data IsNot Nothing Then

            Return ParseStrict(New List(Of Byte)(data))

        End If

    End Function

    Public Function ParseStrict(ByVal data As List(Of Byte)) As Boolean

        If data IsNot Nothing Then

            If data.Count > 0 Then

                Parse(New List(Of Byte)(data), ParseMode.Strict)
                Return Not _hasError

            End If

        End If

    End Function

    ''' <summary>
    ''' Feeds each byte to the current state. States that need several bytes (frame length, offset,
    ''' length, checksum) collect them across iterations and across calls.
    ''' </summary>
    Private Sub Parse(ByVal data As List(Of Byte), ByVal mode As ParseMode)

        Dim position As Integer = 0

        With _state

            Try

                For Each dataByte As Byte In data

                    If _step <> ParseStep.Start Then

                        position += 1

                    End If

                    ' Size counts the bytes after the length field. Once it reaches zero, the
                    ' frame is over and parsing restarts at Start with this same byte, so that
                    ' byte is tested as a possible start byte.
                    If .Remaining IsNot Nothing Then

                        ' Example: Size 3 sets Remaining to 3 after the length. The next three
                        ' bytes count it down to 0, and the fourth byte ends the frame.
                        If .Remaining > 0 Then

                            .Remaining -= 1

                        Else

                            .Remaining = Nothing
                            _step = ParseStep.Start

                        End If

                    End If

                    Select Case _step

                        Case ParseStep.Start

                            ' Flags is reset on every byte while waiting for a start byte, so
                            ' IsAvailable reads True between frames.
                            .Flags = New List(Of StatusFlag)
                            .Size = 0

                            If dataByte = StartByte Then

                                position = 1
                                _step = ParseStep.ReadLength

                            End If

                        Case ParseStep.ReadLength

                            ' VB Static locals in an instance method are kept per instance across
                            ' calls, so a length split over two Parse calls still joins up.
                            Static s As String = String.Empty

                            ' Each byte becomes two hex digits, high byte first: 0x01 then 0x2C
                            ' build "012C". The string from ResourceReader.ReadPackedString(99) is
                            ' prepended, and CLng converts the result to Size.
                            s &= Hex(dataByte).PadLeft(2, "0"c)

                            If s.Length = 4 Then

                                .Size = CInt(CLng(ResourceReader.ReadPackedString(99) & s))
                                .Remaining = .Size
                                _step = ParseStep.ReadFlags
                                s = String.Empty

                            End If

                        Case ParseStep.ReadFlags

                            .Flags = GetStatusFlags(dataByte)

                            ' The list and HasReportedFlags are reset on each flags byte.
                            _reportedFlags = New List(Of ReportedFlag)
                            _hasReportedFlags = False

                            ' ReportedFlags is filled in the order Ready, CoverOpen, Alert, Error,
                            ' Offline, not in bit order.
                            If .Flags.Contains(StatusFlag.Ready) Then

                                _hasReportedFlags = True
                                _reportedFlags.Add(ReportedFlag.Ready)

                            End If

                            If .Flags.Contains(StatusFlag.CoverOpen) Then

                                _hasReportedFlags = True
                                _reportedFlags.Add(ReportedFlag.CoverOpen)

                            End If

                            If .Flags.Contains(StatusFlag.Alert) Then

                                _hasReportedFlags = True
                                _reportedFlags.Add(ReportedFlag.Alert)

                            End If

                            If .Flags.Contains(StatusFlag.[Error]) Then

                                _hasReportedFlags = True
                                _reportedFlags.Add(ReportedFlag.[Error])

                            End If

                            If .Flags.Contains(StatusFlag.Offline) Then

                                _hasReportedFlags = True
                                _reportedFlags.Add(ReportedFlag.Offline)

                            End If

                            _step = ParseStep.ResolveReport

                        Case ParseStep.ResolveReport

                            ' This byte is consumed only to choose the next state; its value is
                            ' not stored.
                            If .Report IsNot Nothing Then

                                _step = ParseStep.ReadText

                            Else

                                _step = ParseStep.ReadCommand

                            End If

                        Case ParseStep.ReadCommand

                            ' Int32.Parse receives the byte as decimal text, so 92 becomes "92"
                            ' and gives back 92. An undefined value leaves Command unchanged,
                            ' which may be Nothing or a previous frame's command.
                            If [Enum].IsDefined(GetType(CommandType), CInt(Int32.Parse(dataByte))) Then

                                .Command = CType(dataByte, CommandType)

                            End If

                            ' Only one command byte is read. Every later byte of the frame lands
                            ' in ReadReportKind until Strict mode switches to ReadText.
                            _step = ParseStep.ReadReportKind

                        Case ParseStep.ReadReportKind

                            ' Bytes are ignored here unless Command is PrintInternalPages.
                            Select Case .Command

                                Case CommandType.PrintInternalPages

                                    ' The first byte equal to GenerateReport (131) sets ReportKind
                                    ' and is not read as a field. Before that, other bytes still
                                    ' create Report, but no field is read because ReportKind is
                                    ' Nothing.
                                    If .ReportKind Is Nothing Then

                                        If [Enum].IsDefined(GetType(ReportType), CInt(Int32.Parse(dataByte))) Then

                                            .ReportKind = CType(dataByte, ReportType)
                                            Exit Select

                                        End If

                                    End If

                                    If .Report Is Nothing Then

                                        .Report = New ReportInfo

                                    End If

                                    Select Case .ReportKind

                                        Case ReportType.GenerateReport

                                            ReadReportField(dataByte)

                                            ' In Lenient mode the step stays here, so after
                                            ' Checksum every further byte reaches ReadReportField
                                            ' and is dropped because all fields are filled.
                                            If mode = ParseMode.Strict Then

                                                If .Report.Checksum IsNot Nothing Then

                                                    _step = ParseStep.ReadText

                                                End If

                                            End If

                                    End Select

                            End Select

                        Case ParseStep.ReadText

                            ' Each byte is decoded on its own with code page 1252, giving one
                            ' character per byte. Text starts as Nothing, which concatenation
                            ' treats as empty.
                            .Text &= Encoding.GetEncoding(1252).GetString(New Byte() {dataByte})

                    End Select

                Next dataByte

            Catch

                ' Any exception raised while decoding stops the loop. Nothing in the class sets
                ' _hasError back to False, so it stays True for later parses on this instance.
                _hasError = True

            Finally

                ' Result takes whatever text was gathered so far, even when an exception ended the
                ' loop.
                _result = .Text

            End Try

        End With

    End Sub

    ''' <summary>
    ''' Fields are filled in declaration order. Version, IdType, FirstValue, SecondValue, TypeCode
    ''' and ReturnCode take one byte each, Offset and Length four each, and Checksum two: sixteen
    ''' bytes when every byte is accepted.
    ''' </summary>
    Private Sub ReadReportField(ByVal value As Byte)

        With _state.Report

            If .Version Is Nothing Then

                .Version = Int32.Parse(value)

            ElseIf .IdType Is Nothing Then

                ' A byte other than 0, 130 or 131 leaves IdType Nothing, so the next byte is tried
                ' as IdType again rather than as FirstValue.
                If [Enum].IsDefined(GetType(ReportInfo.ReportIDType), CInt(Int32.Parse(value))) Then

                    .IdType = CType(Int32.Parse(value), ReportInfo.ReportIDType)

                End If

            ElseIf .FirstValue Is Nothing Then

                .FirstValue = Int32.Parse(value)

            ElseIf .SecondValue Is Nothing Then

                .SecondValue = Int32.Parse(value)

            ElseIf .TypeCode Is Nothing Then

                .TypeCode = Int32.Parse(value)

            ElseIf .ReturnCode Is Nothing Then

                ' Same retry rule: a value outside ReturnCodeValue leaves ReturnCode Nothing for
                ' the next byte.
                If [Enum].IsDefined(GetType(ReportInfo.ReturnCodeValue), CInt(Int32.Parse(value))) Then

                    .ReturnCode = CType(Int32.Parse(value), ReportInfo.ReturnCodeValue)

                End If

            ElseIf .Offset Is Nothing Then

                ' Each multi-byte field has its own Static buffer, kept per instance between
                ' calls, with digits built high byte first as for the frame length.
                Static s As String = String.Empty

                s &= Hex(value).PadLeft(2, "0"c)

                If s.Length = 8 Then

                    .Offset = CInt(CLng(ResourceReader.ReadPackedString(99) & s))
                    s = String.Empty

                End If

            ElseIf .Length Is Nothing Then

                Static ss As String = String.Empty

                ss &= Hex(value).PadLeft(2, "0"c)

                If ss.Length = 8 Then

                    .Length = CInt(CLng(ResourceReader.ReadPackedString(99) & ss))
                    ss = String.Empty

                End If

            ElseIf .Checksum Is Nothing Then

                Static sss As String = String.Empty

                sss &= Hex(value).PadLeft(2, "0"c)

                If sss.Length = 4 Then

                    .Checksum = CInt(CLng(ResourceReader.ReadPackedString(99) & sss))
                    sss = String.Empty

                End If

            End If

        End With

    End Sub

    ''' <summary>
    ''' Each And result becomes True when nonzero. Example: 0x24 sets Busy (32) and Ready (4),
    ''' giving Busy then Ready in high-to-low bit order.
    ''' </summary>
    Private Function GetStatusFlags(ByVal value As Byte) As List(Of StatusFlag)

        Dim flags As New List(Of StatusFlag)

        With flags

            If value And StatusFlag.Alert Then

                .Add(StatusFlag.Alert)

            End If

            If value And StatusFlag.Warning Then

                .Add(StatusFlag.Warning)

            End If

            If value And StatusFlag.Busy Then

                .Add(StatusFlag.Busy)

            End If

            If value And StatusFlag.PaperOut Then

                .Add(StatusFlag.PaperOut)

            End If

            If value And StatusFlag.Ready Then

                .Add(StatusFlag.Ready)

            End If

            If value And StatusFlag.CoverOpen Then

                .Add(StatusFlag.CoverOpen)

            End If

            If value And StatusFlag.Offline Then

                .Add(StatusFlag.Offline)

            End If

            If value And StatusFlag.[Error] Then

                .Add(StatusFlag.[Error])

            End If

        End With

        Return flags

    End Function

    Private Enum StatusFlag As Integer

        Alert = 128
        Warning = 64
        Busy = 32
        PaperOut = 16
        CoverOpen = 8
        Ready = 4
        Offline = 2
        [Error] = 1

    End Enum

#End Region

End Class
