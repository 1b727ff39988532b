Option Explicit On
Option Strict On

Imports System.Xml.Serialization
Imports DalmeBex.Common.Communication
Imports DalmeBex.Common.Communication.WebService
Imports Utilities

Namespace DalmeBex.Common.Communication.Activation.WebService

    ''' <summary>
    ''' Activation request that sends the composite hardware hash instead of the serial hash and
    ''' adds a host authorization code.
    ''' </summary>
    <Serializable()> _
    <Obsolete("Please do not use this for anything new")> _
    Public Class DCAActivationRequest
        Inherits ActivationRequest

        Public Sub New()
            MyBase.New()
        End Sub
        Public Sub New(ByVal package As ActivationRequest)
            MyBase.New(package)
        End Sub

        ''' <summary>
        ''' Base defaults run first, so the CompositeHash assigned next replaces the SerialHash that
        ''' ActivationRequest set.
        ''' </summary>
        Protected Overrides Sub _setDefaultPropertyValuesPackaged()
            MyBase._setDefaultPropertyValuesPackaged()

            Me.FingerPrint = New HardwareFingerprint().CompositeHash
            Me.HostAuthorizationCode = String.Empty
        End Sub

        <XmlIgnore()> _
        Public Overridable Property HostAuthorizationCode() As String
            Get
                ' Stored under its own resource-named key in the same helper as the inherited
                ' fields.
                Return _serializationHelper.StringProperty(EmbeddedResources.ReadLengthPrefixedString(1381))
            End Get
            Set(ByVal value As String)
                _serializationHelper.StringProperty(EmbeddedResources.ReadLengthPrefixedString(1381)) = value
            End Set
        End Property

    End Class

End Namespace
