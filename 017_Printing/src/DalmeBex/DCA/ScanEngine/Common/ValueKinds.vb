Namespace Global.DalmeBex.DCA.ScanEngine.Common
    ''' <summary>
    ''' How a read went. The values are flags, so Combine folds the outcomes of several reads into
    ''' one: only reads that all came back Ok give Ok. The many names are the callers' own; names
    ''' that mean the same outcome share its value.
    ''' </summary>
    Public Class ValueKinds
        <Flags>
        Public Enum [Enum]
            Unknown = 0
            None = 0
            VT_NONE = 0
            enNone = 0
            Undefined = 0
            [Default] = 0
            unknownFormat = 0
            NewResult = 0

            Ok = 1
            Success = 1
            Valid = 1
            ValidResult = 1
            Found = 1
            Good = 1
            Normal = 1
            Used = 1
            Enabled = 1
            Text = 1
            [STRING] = 1
            VT_STRING = 1
            enOctetString = 1
            COUNTER = 1
            Alternate = 1
            hp_style = 1

            NotPresent = 2
            Missing = 2
            MissingValue = 2
            missingData = 2
            NoValue = 2
            Empty = 2
            NotAvailable = 2

            Timeout = 4
            NoResponse = 4

            [Error] = 8
            enError = 8
            Failed = 8
            Fault = 8
            Invalid = 8
            ValueError = 8
            QueryError = 8
            InvalidData = 8
            Failed_Unknown_Error = 8
            CountMismatch = 8

            NotSupported = 16

            Incomplete = 32
            hp_style_halt = 32
        End Enum

        ''' <summary>The same outcomes under the names the older readers use.</summary>
        Public Enum ValueState
            UNKNOWN = 0
            VALID = 1
            NOSUPPORT = 16
        End Enum

        Public Const None As [Enum] = [Enum].None
        Public Const Success As [Enum] = [Enum].Success

        Public Shared Function Combine(ByVal current As [Enum], ByVal other As [Enum]) As [Enum]
            Return current Or other
        End Function
    End Class

    ''' <summary>ValueKinds under the name the alert readers use.</summary>
    Public Class ParseOptions
        Inherits ValueKinds
    End Class
End Namespace
