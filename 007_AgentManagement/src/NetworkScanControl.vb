''' <summary>
''' Turns the scan interval, SNMP retry count and two timeouts into human-readable duration
''' estimates for a network scan and a local scan. The four numeric spinners and the ScanPeriod and
''' ScanMultiplier setters all funnel into RefreshScanResults. That method computes each estimate
''' through HumanDuration, translates every duration part, stores the joined texts and raises
''' ScanCompleted. Nothing is estimated until ScanPeriod is positive; before that both result texts
''' stay empty. On Load, SaveAndRefresh translates the controls first and then recomputes, so the
''' estimates use the active translator.
''' </summary>
Public Class NetworkScanControl
    Implements IConfigView

    Private _autoRefresh As Boolean
    Private _useLocalAgent As Boolean
    Private _reportEnabled As Boolean
    Private _scanResultText As String
    Private _localResultText As String
    Private _scanPeriod As Long
    Private _messages As New List(Of String)
    Private _syncRoot As New Object
    Private _scanMultiplier As Double
    Private _workerThread As Threading.Thread
    Private Delegate Sub SetEstimateTextHandler(ByVal text As String)
    Public Delegate Sub ScanCompletedHandler()

    Public Event ScanCompleted As ScanCompletedHandler

    Public Sub New()
        MyBase.new()

        Me.InitializeComponent()

        ' Pinning both limits to the designer size keeps the panel from being resized.
        Me.MaximumSize = Me.Size
        Me.MinimumSize = Me.Size

    End Sub


    Public Overloads Property ScanPeriod As Long
        Get
            Return _scanPeriod
        End Get
        Set(ByVal value As Long)
            _scanPeriod = value
            ' Every assignment recomputes both estimates and raises ScanCompleted, even when the
            ' value is unchanged.
            RefreshScanResults()
        End Set
    End Property

    Public Overloads Property AutoRefresh As Boolean
        Get
            Return _autoRefresh
        End Get
        Set(ByVal value As Boolean)
            _autoRefresh = value
        End Set
    End Property

    Public Overloads Property ScanMultiplier As Double
        Get
            Return _scanMultiplier
        End Get
        Set(ByVal value As Double)
            _scanMultiplier = value
            RefreshScanResults()
        End Set
    End Property

    Public Overloads Property UseLocalAgent As Boolean
        Get
            Return _useLocalAgent
        End Get
        Set(ByVal value As Boolean)
            _useLocalAgent = value
        End Set
    End Property

    Public Overloads Property ReportEnabled As Boolean
        Get
            Return _reportEnabled
        End Get
        Set(ByVal value As Boolean)
            _reportEnabled = value
        End Set
    End Property

    Public Overloads Property ScanIntervalMinutes As Integer
        Get
            Return Convert.ToInt32(Me.nudScanInterval.Value)
        End Get
        Set(ByVal value As Integer)
            ' Only the lower bound is clamped here. Changing Value fires ValueChanged, which
            ' recomputes the estimates through ScanSetting_ValueChanged.
            If value < Me.nudScanInterval.Minimum Then value = Me.nudScanInterval.Minimum
            Me.nudScanInterval.Value = value
        End Set
    End Property

    Public Overloads Property SnmpRetryCount As Integer
        Get
            Return Convert.ToInt32(Me.nudSNMPRetries.Value)
        End Get
        Set(ByVal value As Integer)
            If value < Me.nudSNMPRetries.Minimum Then value = Me.nudSNMPRetries.Minimum
            Me.nudSNMPRetries.Value = value
        End Set
    End Property

    Public Overloads Property NetworkTimeoutMs As Integer
        Get
            Return Convert.ToInt32(Me.nudNetworkTimeout.Value)
        End Get
        Set(ByVal value As Integer)
            If value < Me.nudNetworkTimeout.Minimum Then value = Me.nudNetworkTimeout.Minimum
            Me.nudNetworkTimeout.Value = value
        End Set
    End Property

    Public Overloads Property LocalTimeoutMs As Integer
        Get
            Return Convert.ToInt32(Me.nudLocalTimeout.Value)
        End Get
        Set(ByVal value As Integer)
            If value < Me.nudLocalTimeout.Minimum Then value = Me.nudLocalTimeout.Minimum
            Me.nudLocalTimeout.Value = value
        End Set
    End Property


    Public Overloads Property EstimateText As String
        Get
            Return Me.lblScanEstimate.Text
        End Get
        Set(ByVal value As String)
            Me.SetEstimateText(value)
        End Set
    End Property

    Private Sub SetEstimateText( _
        ByVal text As String _
            )

        ' On a non-UI thread the method re-enters itself on the UI thread through Invoke, which
        ' waits until the label is set. The Return stops a second assignment from the calling
        ' thread.
        If Me.lblScanEstimate.InvokeRequired Then

            Dim handler As New SetEstimateTextHandler( _
                AddressOf Me.SetEstimateText _
            )

            Dim result = Me.Invoke( _
                handler, _
                    New Object() {text} _
            )

            Return

        End If

        Me.lblScanEstimate.Text = text

    End Sub


    Public Overloads ReadOnly Property ScanResultText As String
        Get
            Return _scanResultText
        End Get
    End Property

    Public Overloads ReadOnly Property LocalResultText As String
        Get
            Return _localResultText
        End Get
    End Property


    ''' <summary>
    ''' Computes timeout × (retries + 2) × period ÷ divisor, rounds it to a Long and returns the
    ''' parts from HumanDuration. The +2 comes from the increment below plus the +1 in the formula.
    ''' Example: timeout 1000, retries 2, period 10, divisor 2 gives 1000 × 4 × 10 ÷ 2 = 20000. A
    ''' divisor below 1 is treated as 1, and any exception returns Nothing.
    ''' </summary>
    Private Function EstimateNetworkScan( _
        ByVal timeout As Double, _
        ByVal retries As Integer, _
        ByVal period As Long, _
        ByVal divisor As Integer _
            ) As Dictionary(Of String, String)

        Try

            retries += 1

            Return New Utilities.HumanDuration( _
                CType(Math.Round( _
                    ( _
                        timeout * (retries + 1) * period _
                            ) / IIf(divisor < 1, 1, divisor) _
                    ), Long) _
                ).Parts

        Catch

            Return Nothing

        End Try

    End Function


    ''' <summary>
    ''' Computes (timeout + 500) × period ÷ divisor × 0.3, rounded to a Long. Example: timeout 1000,
    ''' period 10, divisor 1 gives 1500 × 10 × 0.3 = 4500. A divisor below 1 counts as 1, and any
    ''' exception yields Nothing.
    ''' </summary>
    Private Function EstimateLocalScan( _
        ByVal timeout As Double, _
        ByVal period As Long, _
        ByVal divisor As Integer _
            ) As Dictionary(Of String, String)

        Try

            Return New Utilities.HumanDuration( _
                CType(Math.Round( _
                    ( _
                        (timeout + 500) * period _
                            ) / IIf(divisor < 1, 1, divisor) * 0.3 _
                    ), Long) _
                ).Parts

        Catch

            Return Nothing

        End Try

    End Function


    ''' <summary>
    ''' Any of the four spinners changing recomputes both estimates, so the result texts always
    ''' follow the visible settings.
    ''' </summary>
    Private Sub ScanSetting_ValueChanged( _
        ByVal sender As Object, _
        ByVal e As EventArgs _
            ) Handles nudScanInterval.ValueChanged, _
            nudSNMPRetries.ValueChanged, nudNetworkTimeout.ValueChanged, _
            nudLocalTimeout.ValueChanged

        RefreshScanResults()

    End Sub


    Public Sub RefreshScanResults( _
            )

        Dim translator = ( _
            AgentManagement_Translator() _
                )

        Try

            ' Both texts are cleared first, so a failed estimate or a non-positive period leaves
            ' them empty rather than stale.
            Me._scanResultText = ""
            Me._localResultText = ""

            If Me._scanPeriod > 0 Then


                Dim estimate As Dictionary(Of String, String)

                ' CType from Double to Integer rounds half to even, so a multiplier of 2.5 divides
                ' by 2 and 3.5 divides by 4. A multiplier below 0.5 becomes 0, which the
                ' estimators treat as 1.
                estimate = Me.EstimateNetworkScan( _
                    CType(Me.NetworkTimeoutMs, Double), _
                        Me.SnmpRetryCount, Me._scanPeriod, _
                            CType(Me._scanMultiplier, Integer) _
                                )

                If estimate IsNot Nothing Then

                    For Each networkPart As KeyValuePair(Of String, String) In estimate

                        ' The translation key is the control name plus "_" plus the part key. The
                        ' key itself is the fallback text, and the part value fills the
                        ' placeholder. Parts are joined with spaces, and the trailing space is
                        ' trimmed below.
                        Me._scanResultText &= translator.Translate(Me.Name & "_" & networkPart.Key, networkPart.Key, New String() {networkPart.Value}) & " "

                    Next

                    If Not String.IsNullOrEmpty(Me._scanResultText) Then Me._scanResultText = Me._scanResultText.Trim()

                End If

                estimate = Me.EstimateLocalScan( _
                    Me.LocalTimeoutMs, Me._scanPeriod, _
                        CType(Me._scanMultiplier, Integer) _
                            )

                If estimate IsNot Nothing Then

                    For Each localPart As KeyValuePair(Of String, String) In estimate

                        Me._localResultText &= translator.Translate(Me.Name & "_" & localPart.Key, localPart.Key, New String() {localPart.Value}) & " "

                    Next

                    If Not String.IsNullOrEmpty(Me._localResultText) Then Me._localResultText = Me._localResultText.Trim()

                End If

            End If

            ' Raised whether or not any estimate was produced. If anything above throws, the empty
            ' Catch swallows it and the event is not raised.
            RaiseEvent ScanCompleted()

        Catch

        End Try

    End Sub

    Private Shared Function AgentManagement_Translator() As Translator
        Return Translator.GetTranslator()
    End Function


    Public Function GetCachedControls( _
            ) As List(Of Object) Implements IConfigView.GetLocalizableControls

        ' A Static local in an instance method persists per instance. The list is filled with the
        ' estimate label on the first call, and later calls return that same list.
        Static cachedControls As New List(Of Object)

        If cachedControls IsNot Nothing AndAlso cachedControls.Count > 0 Then Return cachedControls

        cachedControls.Add(Me.lblScanEstimate)

        If cachedControls Is Nothing Then cachedControls = New List(Of Object)

        Return cachedControls

    End Function

    Public Function GetExtraControls( _
            ) As List(Of Object) Implements IConfigView.GetExtraLocalizable

        ' Returning Nothing tells the translator that this view has no extra localizable items.
        Return Nothing

    End Function


    ''' <summary>
    ''' Translates the form's controls, passing the cached and extra lists, and then recomputes the
    ''' estimates so their parts use the current language. Any failure is swallowed.
    ''' </summary>
    Public Sub SaveAndRefresh( _
            ) Implements IConfigView.ApplyLocalization

        Try

            Dim translator = ( _
                AgentManagement.Translator.GetTranslator() _
                    )

            Dim controls = ( _
                AgentManagement.Translator.GetControls(Me) _
                    )

            translator.TranslateControls(controls, Me.Name, Me.GetCachedControls, Me.GetExtraControls)

            Me.RefreshScanResults()

        Catch

        End Try

    End Sub

    ''' <summary>
    ''' Loading the control performs the first translation and the first estimate calculation.
    ''' </summary>
    Private Sub NetworkScanControl_Load( _
        ByVal sender As Object, _
        ByVal e As EventArgs _
            ) Handles MyBase.Load

        Me.SaveAndRefresh()

    End Sub


    Public Sub NotifyChange( _
        ByVal sender As Object, _
        ByVal propertyName As String, _
        Optional ByVal refresh As Boolean = True _
            ) Implements IConfigView.SetLocalizedText

    End Sub

End Class
