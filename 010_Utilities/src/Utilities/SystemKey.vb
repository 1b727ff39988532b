' Derives machine-bound identity strings from a local account SID, hardware serials read through
' WMI and the system volume's disk serial, and caches them in shared fields. Each property lazily
' calls ComputeHashes while its cache is empty, and ComputeHashes fills only the pairs that are
' still empty, so a composite key passed to the constructor survives later computation. Each hash
' has a companion built from the reversed source text. IPAddressRange is a separate inclusive span
' of addresses whose enumerator steps through them by numeric value.
Imports System.Management
Imports System.Security.Principal
Imports DalmeBex.Common

Namespace Utilities
Public Class HardwareFingerprint
    ''' <summary>
    ''' These caches are Shared, so all instances and subclasses see the same values, and once they
    ''' are filled they are reused for the life of the process.
    ''' </summary>
    Protected Shared CachedSerialHash As String = String.Empty
    Protected Shared CachedReversedSerialHash As String = String.Empty
    Protected Shared CachedCompositeHash As String = String.Empty
    Protected Shared CachedReversedCompositeHash As String = String.Empty

#Region "Constructors"

    Public Sub New()
    End Sub

    ''' <summary>
    ''' Presets the composite pair. CompositeHash becomes compositeKey as given, and its companion
    ''' is the key reversed without encoding, so "AB12" gives "21BA". Passing the current key again
    ''' changes nothing.
    ''' </summary>
    Public Sub New(ByVal compositeKey As String)
        ' pre-initializes the composite key
        ' with data from an external source
        If CachedCompositeHash <> compositeKey Then
            CachedCompositeHash = compositeKey
            Dim keyChars() As Char = compositeKey.ToCharArray()
            Array.Reverse(keyChars)
            CachedReversedCompositeHash = New String(keyChars)
        End If
    End Sub

#End Region

#Region "Properties"

    Public Overridable ReadOnly Property SerialHash() As String
        Get
            ' ComputeHashes logs its errors instead of throwing them, so a failed run leaves the
            ' cache empty and the next read tries again.
            If String.IsNullOrEmpty(CachedSerialHash) Then ComputeHashes()
            Return CachedSerialHash
        End Get
    End Property

    Public Overridable ReadOnly Property ReversedSerialHash() As String
        Get
            If String.IsNullOrEmpty(CachedReversedSerialHash) Then ComputeHashes()
            Return CachedReversedSerialHash
        End Get
    End Property

    Public Overridable ReadOnly Property CompositeHash() As String
        Get
            If String.IsNullOrEmpty(CachedCompositeHash) Then ComputeHashes()
            Return CachedCompositeHash
        End Get
    End Property

    Public Overridable ReadOnly Property ReversedCompositeHash() As String
        Get
            If String.IsNullOrEmpty(CachedReversedCompositeHash) Then ComputeHashes()
            Return CachedReversedCompositeHash
        End Get
    End Property

#End Region

#Region "Protected Methods"

    ''' <summary>
    ''' Builds an identity text in order of preference. It first tries the SID of an account named
    ''' after the computer, then the SIDs of up to three alternative account names read from
    ''' resources, then the serial number of a volume whose root path is read from resources. If all
    ''' of these fail, the text stays empty.
    ''' </summary>
    Protected Sub ComputeHashes()
        Try
            Dim sid As SecurityIdentifier = Nothing
            Dim sidValue As String = String.Empty
            Dim accountName As String = My.Computer.Name
            Dim sidSize As Integer = 0
            Dim domainSize As Integer = 0
            Dim sidUse As Integer = 0
            ' Dim sidData(1000) allocates 1001 bytes. Because LookupAccountName writes the actual
            ' lengths back into its size arguments, the sizes are reset before every call.
            Dim sidData(1000) As Byte  ' data buffer for the SID
            Dim domainName As New System.Text.StringBuilder(1000) ' pre-allocate the domain name buffer

            ' get the buffer size
            Dim result As Integer = NativeMethods.LookupAccountName(Nothing, accountName, Nothing, sidSize, Nothing, domainSize, sidUse)
            ' The sizes reported by the first call are discarded, and fixed capacities of 1000 are
            ' passed instead.
            domainSize = 1000
            sidSize = 1000
            result = NativeMethods.LookupAccountName(Nothing, accountName, sidData, sidSize, domainName, domainSize, sidUse)
            ' Only a return value of exactly 1 counts as success, and each retry starts with a
            ' fresh domain buffer.
            If result <> 1 Then
                accountName = EmbeddedResources.ReadLengthPrefixedString(8319)
                domainName = New System.Text.StringBuilder(1000)
                domainSize = 1000
                sidSize = 1000
                result = NativeMethods.LookupAccountName(Nothing, accountName, sidData, sidSize, domainName, domainSize, sidUse)
                If result <> 1 Then
                    accountName = EmbeddedResources.ReadLengthPrefixedString(8346)
                    domainName = New System.Text.StringBuilder(1000)
                    domainSize = 1000
                    sidSize = 1000
                    result = NativeMethods.LookupAccountName(Nothing, accountName, sidData, sidSize, domainName, domainSize, sidUse)
                    If result <> 1 Then
                        accountName = EmbeddedResources.ReadLengthPrefixedString(8383)
                        domainName = New System.Text.StringBuilder(1000)
                        domainSize = 1000
                        sidSize = 1000
                        result = NativeMethods.LookupAccountName(Nothing, accountName, sidData, sidSize, domainName, domainSize, sidUse)
                        If result <> 1 Then
                            ' In the volume fallback, the unsigned serial number is written in
                            ' decimal, so 305419896 becomes "305419896"; if the call does not
                            ' return 1, sidValue stays empty.
                            Dim bufferLength As Integer = 255
                            Dim rootPath As String = EmbeddedResources.ReadLengthPrefixedString(8410)
                            Dim volumeName As New System.Text.StringBuilder(bufferLength)
                            Dim volumeNameSize As UInteger = CUInt(bufferLength)
                            Dim volumeSerialNumber As UInteger = 0
                            Dim maxComponentLength As UInteger = 0
                            Dim fileSystemFlags As UInteger = 0
                            Dim fileSystemName As New System.Text.StringBuilder(bufferLength)
                            Dim fileSystemNameSize As UInteger = CUInt(bufferLength)
                            Dim volumeResult As UInteger = NativeMethods.GetVolumeInformation(rootPath, volumeName, volumeNameSize, volumeSerialNumber, maxComponentLength, fileSystemFlags, fileSystemName, fileSystemNameSize)
                            If volumeResult = 1 Then sidValue = CStr(volumeSerialNumber)
                        Else
                            ' Each successful lookup parses the binary SID from offset 0 and uses
                            ' its string form.
                            sid = New SecurityIdentifier(sidData, 0)
                            sidValue = sid.Value
                        End If
                    Else
                        sid = New SecurityIdentifier(sidData, 0)
                        sidValue = sid.Value
                    End If
                Else
                    sid = New SecurityIdentifier(sidData, 0)
                    sidValue = sid.Value
                End If
            Else
                sid = New SecurityIdentifier(sidData, 0)
                sidValue = sid.Value
            End If

            ' Both collectors catch their own failures, so either result can be Nothing, and VB's
            ' + on Strings treats Nothing as empty text.
            Dim serialNumbers As String = New SerialNumberCollector().SerialNumbers
            Dim volumeSerial As String = New VolumeSerialResolver().VolumeSerial

            ' Each pair is recomputed only if either half is empty, so a composite key preset
            ' through the constructor is kept while the serial pair is still filled.
            If String.IsNullOrEmpty(CachedSerialHash) OrElse String.IsNullOrEmpty(CachedReversedSerialHash) Then
                ' The serial pair depends on sidValue alone, and its companion encodes the
                ' reversed text, so "S-1-5" is reversed to "5-1-S" before encoding.
                Dim serialSource As String = sidValue
                CachedSerialHash = BaseConverter.EncodingHelper.Encode(serialSource)
                Dim serialChars() As Char = serialSource.ToCharArray()
                Array.Reverse(serialChars)
                CachedReversedSerialHash = BaseConverter.EncodingHelper.Encode(New String(serialChars))
            End If

            If String.IsNullOrEmpty(CachedCompositeHash) OrElse String.IsNullOrEmpty(CachedReversedCompositeHash) Then
                ' The concatenation order is hardware serials, then disk serial, then SID text;
                ' changing the order changes every composite hash.
                Dim compositeSource As String = serialNumbers + volumeSerial + sidValue
                CachedCompositeHash = BaseConverter.EncodingHelper.Encode(compositeSource)
                Dim compositeChars() As Char = compositeSource.ToCharArray()
                Array.Reverse(compositeChars)
                CachedReversedCompositeHash = BaseConverter.EncodingHelper.Encode(New String(compositeChars))
            End If

        Catch ex As Exception
            ' The error is logged rather than rethrown, which leaves any cache not yet set empty.
            Log.LogMessage(EmbeddedResources.ReadLengthPrefixedString(8417) + ex.ToString(), 0)
        End Try
    End Sub

#End Region

#Region "Protected Classes"

    ''' <summary>
    ''' Reads one property from the first object returned by a WMI query taken from resources. The
    ''' Return leaves the loop after that object, so at most one value is appended.
    ''' </summary>
    Private Class SerialNumberCollector

#Region "Public Fields"

        Public SerialNumbers As String

#End Region

#Region "Constructors"

        Public Sub New()
            Try
                For Each item As ManagementObject In New ManagementObjectSearcher(EmbeddedResources.ReadLengthPrefixedString(8496)).Get()
                    SerialNumbers &= item(EmbeddedResources.ReadLengthPrefixedString(8555))
                    Return
                Next
            Catch
                ' Ignore (ManagementException and possibly NullReferenceException)
            End Try
        End Sub

#End Region

    End Class

    ''' <summary>
    ''' Finds the serial of the physical media holding a drive by walking WMI from disk drives to
    ''' their partitions and then to logical disks.
    ''' </summary>
    Private Class VolumeSerialResolver

        Private driveId As String

        Private serial As String

#Region "Constructors"

        Public Sub New()
            ' Passes only the first character of the system directory path.
            Resolve(SystemPaths.GetSystemDirectory().Substring(0, 1))
        End Sub

        Public Sub New(ByVal drive As String)
            Resolve(drive)
        End Sub

#End Region

#Region "Properties"

        Public ReadOnly Property VolumeSerial() As String
            Get
                Return serial
            End Get
        End Property

#End Region

#Region "Private Methods "

        Private Sub Resolve(ByVal drive As String)
            ' An empty or Nothing drive fails on Substring, and the outer handler catches it,
            ' leaving serial Nothing.
            Try
                ' driveId is that single character plus a suffix from resources, and it is
                ' compared below against each logical disk's identifier.
                driveId = drive.Substring(0, 1) + EmbeddedResources.ReadLengthPrefixedString(8137)
                Try
                    Dim mediaSearcher As New ManagementObjectSearcher(EmbeddedResources.ReadLengthPrefixedString(8578))
                    Dim diskSearcher As New ManagementObjectSearcher(EmbeddedResources.ReadLengthPrefixedString(8645))
                    For Each disk As ManagementObject In diskSearcher.Get()
                        ' Every occurrence of one resource string in the disk's identifier is
                        ' replaced by another, ignoring case, before the identifier is spliced
                        ' into the partition query.
                        Dim deviceId As String = Replace(CStr(disk(EmbeddedResources.ReadLengthPrefixedString(8704))), EmbeddedResources.ReadLengthPrefixedString(5542), EmbeddedResources.ReadLengthPrefixedString(8721), 1, -1, CompareMethod.Text)
                        Dim partitionSearcher As New ManagementObjectSearcher(EmbeddedResources.ReadLengthPrefixedString(8726) + deviceId + EmbeddedResources.ReadLengthPrefixedString(8811))
                        For Each partition As ManagementBaseObject In partitionSearcher.Get()
                            Dim partitionId As String = CStr(partition(EmbeddedResources.ReadLengthPrefixedString(8704)))
                            Dim logicalDiskSearcher As New ManagementObjectSearcher(EmbeddedResources.ReadLengthPrefixedString(8916) + partitionId + EmbeddedResources.ReadLengthPrefixedString(9009))
                            For Each logicalDisk As ManagementBaseObject In logicalDiskSearcher.Get()
                                ' The media scan runs only for a logical disk matching driveId,
                                ' and mediaSearcher.Get runs the media query again on each such
                                ' match.
                                If driveId = logicalDisk(EmbeddedResources.ReadLengthPrefixedString(8704)) Then
                                    For Each media As ManagementObject In mediaSearcher.Get()
                                        If media(EmbeddedResources.ReadLengthPrefixedString(9110)) = disk(EmbeddedResources.ReadLengthPrefixedString(8704)) Then
                                            ' The first matching media's serial is trimmed and
                                            ' uppercased, and Return ends all the loops; with no
                                            ' match, serial stays Nothing.
                                            serial = media(EmbeddedResources.ReadLengthPrefixedString(9117)).ToString().Trim().ToUpper()
                                            Return
                                        End If
                                    Next
                                End If
                            Next
                        Next
                    Next
                Catch
                    ' Ignore (ManagementException and possibly NullReferenceException)
                End Try
            Catch
            End Try
        End Sub

#End Region

    End Class

#End Region

End Class

Public Class IPAddressRange
    Implements IEnumerable

#Region "Public Fields "

    ''' <summary>
    ''' These are public mutable fields that the enumerator reads on every step, so changing them
    ''' during a loop changes both the count and the addresses produced.
    ''' </summary>
    Public Start As PFIPAddress
    Public [End] As PFIPAddress

#End Region

#Region "Constructors"

    Public Sub New(ByVal startAddress As PFIPAddress, ByVal endAddress As PFIPAddress)
        Start = startAddress
        [End] = endAddress
    End Sub

    Public Sub New(ByVal startAddress As String, ByVal endAddress As String)
        Start = New PFIPAddress(System.Net.IPAddress.Parse(startAddress))
        [End] = New PFIPAddress(System.Net.IPAddress.Parse(endAddress))
    End Sub

#End Region

#Region "Properties"

    ''' <summary>
    ''' The count is inclusive, so numeric values 100 and 103 give 103 - 100 + 1 = 4.
    ''' Convert.ToInt64 throws OverflowException beyond the Long range, and an End below Start gives
    ''' zero or less.
    ''' </summary>
    Public ReadOnly Property AddressCount() As Long
        Get
            Return Convert.ToInt64(([End].ToNumericValue() - Start.ToNumericValue()) + 1)
        End Get
    End Property

#End Region

#Region "GetEnumerator"

    Public Function GetEnumerator() As System.Collections.IEnumerator Implements System.Collections.IEnumerable.GetEnumerator
        Return New IPAddressRangeEnumerator(Me)
    End Function

    Public Class IPAddressRangeEnumerator
        Implements System.Collections.Generic.IEnumerator(Of PFIPAddress)

#Region "Class-level Fields"

        Private source As IPAddressRange
        ''' <summary>
        ''' An index of -1 means the enumerator is before the first element, so Current is only
        ''' meaningful after MoveNext has returned True.
        ''' </summary>
        Private index As Long = -1
        Private disposed As Boolean = False

#End Region

#Region "Constructors"

        Public Sub New(ByVal range As IPAddressRange)
            source = range
        End Sub

#End Region

#Region "Properties"

        Public ReadOnly Property Current() As PFIPAddress Implements System.Collections.Generic.IEnumerator(Of PFIPAddress).Current
            Get
                ' Adds the offset to Start's numeric value and converts the sum to UInt64 before
                ' rebuilding the address, so a negative sum throws OverflowException.
                Return PFIPAddress.FromNumericValue(Convert.ToUInt64(source.Start.ToNumericValue() + index))
            End Get
        End Property

        Private ReadOnly Property CurrentObject() As Object Implements System.Collections.IEnumerator.Current
            Get
                Return Current
            End Get
        End Property

#End Region

#Region "Methods"

        Public Function MoveNext() As Boolean Implements System.Collections.IEnumerator.MoveNext
            ' With a count of 4, index runs from 0 to 3 and the fifth call returns False; a count
            ' of zero or less returns False at once, because -1 is not less than -1.
            If Me.index < source.AddressCount - 1 Then
                index += 1
                Return True
            End If
            Return False
        End Function

        Public Sub Reset() Implements System.Collections.IEnumerator.Reset
            index = -1
        End Sub

#End Region

#Region "IDisposable"

        ' Do not make this method Overridable (virtual) because a derived 
        ' class should not be able to override this method. 
        Public Sub Dispose() Implements IDisposable.Dispose
            Dispose(True)
            ' Take yourself off of the Finalization queue to prevent finalization code for this object from executing a second time.
            GC.SuppressFinalize(Me)

        End Sub

        ''' <summary>
        ''' No resources are held, so disposing only sets the flag, and repeated calls have no
        ''' further effect.
        ''' </summary>
        Protected Overridable Sub Dispose(ByVal disposing As Boolean)
            If Not Me.disposed Then
                If disposing Then
                    ' Release disposable objects used by this instance here.

                End If

                ' Release unmanaged resources used by this instance here.

            End If
            Me.disposed = True
        End Sub

#End Region

    End Class

#End Region

End Class

End Namespace
