Option Strict On
Option Explicit On 



Namespace DalmeBex.DCA.Transmission
''' <summary>
''' DeltaFile.vb
''' This class represents the structure of send files.
''' </summary>
Public Class DeltaFile
    Protected _contents_Current As ScanData
    Private _contents_Previous As ScanData
    Private _contents_Diff As ScanData
    Private _contents As String
    Private _serverURL As String
	Private _MaskHostPrivateInfo As Boolean
    Private _DCABaseVersion As String
    Private _DCAEngineVersion As String

    Private Shared log As New Logger("DalmeBex.DCA.Transmission", "_Default")

    ''' <summary>Class New method. The class is initialized.</summary>
    ''' <remarks>Nothing special.</remarks>
	Public Sub New(ByVal DCABaseVersion As String, ByVal DCAEngineVersion As String, ByVal ServerURL As String, ByVal MaskHostPrivateInfo As Boolean)
		log.Info("Starting DeltaFile.New()")

		Try
            _DCABaseVersion = DCABaseVersion
            _DCAEngineVersion = DCAEngineVersion
            _serverURL = ServerURL
			_MaskHostPrivateInfo = MaskHostPrivateInfo

            _contents_Current = New ScanData(_serverURL, DCABaseVersion, _DCAEngineVersion, _MaskHostPrivateInfo)
            _contents_Diff = New ScanData(_serverURL, _DCABaseVersion, _DCAEngineVersion, _MaskHostPrivateInfo)
			_contents = ""
		Catch ex As Exception
			' Failures are logged at Info level only, so fields set after the failing step stay
			' Nothing.
			log.Info(String.Format("Error in DeltaFile.New(): {0}", ex.Message))
		End Try

		log.Info("Done DeltaFile.New()")
	End Sub

	Public ReadOnly Property Contents() As String
		Get
			Return _contents
		End Get
	End Property

    ''' <summary>Property to get previous ScanData</summary>
    ''' <remarks>Nothing special.</remarks>
    Public ReadOnly Property ScanData_Contents_Previous() As ScanData
        Get
            Return _contents_Previous
        End Get
    End Property


    ''' <summary>Property to get latest ScanData</summary>
    ''' <remarks>Nothing special.</remarks>
    Public ReadOnly Property ScanData_Contents_Current() As ScanData
        Get
            Return _contents_Current
        End Get
    End Property

	''' <summary>
	''' Replace _contents_Current with a new instance of ScanData to start a new scan.
	''' _contents_Previous points to the old _contents_Current.
	''' _contents_Diff is a new instance appropriate for setting equal to differences in the next call to ConstructDiff().
	''' </summary>
	Public Sub NewScan(ByVal ServerURL As String, ByVal MaskHostPrivateInfo As Boolean)
		Try
			_serverURL = ServerURL
			_MaskHostPrivateInfo = MaskHostPrivateInfo

			' The finished scan becomes the baseline that the next differential file is compared
			' against.
			_contents_Previous = _contents_Current
            _contents_Current = New ScanData(_serverURL, Me._DCABaseVersion, Me._DCAEngineVersion, _MaskHostPrivateInfo)
            _contents_Diff = New ScanData(_serverURL, Me._DCABaseVersion, Me._DCAEngineVersion, _MaskHostPrivateInfo)
			_contents = ""
		Catch ex As Exception
		End Try

	End Sub

    ''' <summary>Returns the file contents.</summary>
    ''' <remarks>The contents variable has a specific format for the XML interchange between clients and servers.</remarks>
    Public Function FileContents(ByVal EncryptContents As Boolean, ByVal EncryptionKey As String, ByVal Differential As Boolean) As String
        Try
            Dim sourceData As ScanData

            If Differential = True Then
                ConstructDiff()
                sourceData = _contents_Diff
            Else
                sourceData = _contents_Current
            End If

            Try
                sourceData.Devices.Sort()
            Catch ex As System.Exception
                log.Error("Error [FileContents]: Sort failed, continuing with unsorted data.  StackTrace => " & ex.StackTrace)
            End Try

            _contents = sourceData.Serialize()

            If EncryptContents Then
                ' Encrypted output wraps the serialized text in a "contents" property, keyed by
                ' EncryptionKey and the shared salt.
                Dim contentsSerializationHelper As New DalmeBex.Common.BaseObjects.Serialization.SymmetricEncryptedSerializationHelper(EncryptionKey, New FirmwareUpdate.SerializationKeys().EncryptionSalt)
                With contentsSerializationHelper
                    .StringProperty("contents") = _contents.ToString
                End With
                _contents = contentsSerializationHelper.SerializedData
            End If
        Catch ex As System.Exception
            ' Any failure returns an empty string instead of raising, so callers must treat "" as
            ' a failed build.
            log.Error("Error [FileContents]: " & ex.StackTrace)
            _contents = ""
        End Try

        Return _contents
    End Function

    Public Sub AddScanItem(ByVal newScanItem As DeviceMetricCollection)
        ' Items with no SCANTIME, or only whitespace in it, are dropped without logging.
        If Not IsNothing(newScanItem("SCANTIME")) AndAlso Trim(CStr(newScanItem("SCANTIME").Value)) <> "" Then _contents_Current.AddScanItem(newScanItem)
    End Sub

    ''' <summary>
    ''' Adds a printer that a local agent returned (one of AgentScanner's records) as a scan item,
    ''' each of its values as it came. A record with a missing or blank address is left out: False.
    ''' </summary>
    Public Function AddAgentRecord(ByVal deviceData As Dictionary(Of String, String)) As Boolean
        If Not deviceData.ContainsKey("DEVICEINFO_IPADDRESS") OrElse Trim(deviceData("DEVICEINFO_IPADDRESS")) = "" Then Return False
        Dim metrics As New Dictionary(Of String, DeviceMetric2)
        For Each entry As KeyValuePair(Of String, String) In deviceData
            ' Keys come from one dictionary, so Add cannot hit a duplicate.
            metrics.Add(entry.Key, DeviceMetric2.Create(ValueStateTypes.Enum.Unknown, entry.Value))
        Next
        AddScanItem(New DeviceMetricCollection(metrics))
        Return True
    End Function

    Private Sub ConstructDiff()
        ' _contents_Previous stays Nothing until NewScan runs, so a differential request before
        ' then treats every current device as new and sends it in full.
        Try
			' The diff is rebuilt on every call, so calling FileContents more than once never adds
			' the same device twice.
			_contents_Diff = New ScanData(_serverURL, Me._DCABaseVersion, Me._DCAEngineVersion, _MaskHostPrivateInfo)
			_contents_Diff.HostInfo = _contents_Current.HostInfo

            For Each device_Current As Device In _contents_Current.Devices
                Dim isNewDevice As Boolean = True
                ' A device counts as unchanged only if some previous device has the same DeviceID
                ' and equal Data. Any other match leaves it marked new, so it is sent in full.
                If Not IsNothing(_contents_Previous) Then
                    For Each device_Previous As Device In _contents_Previous.Devices
                        If device_Current.DeviceID = device_Previous.DeviceID Then
                            If device_Current.Data = device_Previous.Data Then
                                isNewDevice = False
                            End If
                        End If
                    Next
                End If

                If isNewDevice = True Then
                    _contents_Diff.Devices.Add(device_Current)
                Else
                    ' Unchanged devices are sent with only Scantime and DeviceID, so the server
                    ' can tell they were seen without receiving their readings again.
                    Dim device_New As New Device

                    device_New.Scantime = device_Current.Scantime
                    device_New.DeviceID = device_Current.DeviceID

                    _contents_Diff.Devices.Add(device_New)
                End If
            Next
        Catch
            'In the odd case that data structures were not initialized create an empty _contents_Diff.
            _contents_Diff = New ScanData(_serverURL, Me._DCABaseVersion, Me._DCAEngineVersion, _MaskHostPrivateInfo)
        End Try
    End Sub

End Class
End Namespace
