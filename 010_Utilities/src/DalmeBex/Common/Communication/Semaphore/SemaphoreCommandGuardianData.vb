Option Explicit On
Option Strict On

Imports System.Xml.Serialization


Namespace DalmeBex.Common.Communication.Semaphore

  ''' <summary>
  ''' Command record that adds one Boolean value to SemaphoreCommandData.
  ''' </summary>
  <System.Serializable()> _
  Public Class SemaphoreCommandGuardianData
    Inherits SemaphoreCommandData

    Protected _value As Boolean = False

#Region "Constructors"

    Public Sub New()
      MyBase.New()
    End Sub
    Public Sub New(ByVal idd As Guid, _
                   ByVal dateStampCreated As DateTime, _
                   ByVal dateStampSent As DateTime, _
                   ByVal oidTarget As Guid, _
                   ByVal commandType As Byte, _
                   ByVal lastTimeItWasSentToClient As DateTime?, _
                   ByVal lastTimeItWasReceivedFromClient As DateTime?, _
                   ByVal commandResult As SemaphoreCommandResultEnum, _
                   ByVal commandStatus As SemaphoreCommandStatusEnum, _
                   ByVal val As Boolean, _
                   ByVal dateAndTimeItWasCompleted As DateTime? _
                  )
      MyBase.New(idd, dateStampCreated, dateStampSent, oidTarget, CType(commandType, SemaphoreCommandTypeEnum), lastTimeItWasSentToClient, lastTimeItWasReceivedFromClient, _
                 commandResult, commandStatus, dateAndTimeItWasCompleted)
      ' Set after the base constructor and written directly to the field, so _lastUpdated is not
      ' stamped here.
      _value = val
    End Sub

#End Region

    Protected Overrides Sub InitializeSettings()
      MyBase.InitializeSettings()
      ' Resets the value after the base settings are initialized. Like the constructor, it
      ' bypasses the property and leaves _lastUpdated unchanged.
      _value = False
    End Sub

    Public Property Value() As Boolean
      Get
        Return _value
      End Get
      Set(ByVal val As Boolean)
        _value = val
        ' Every assignment through the property, even of an unchanged value, stamps _lastUpdated
        ' with the current UTC time.
        _lastUpdated = DateTime.UtcNow()
      End Set
    End Property

  End Class

End Namespace
