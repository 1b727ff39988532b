Option Explicit On
Option Strict On

Imports System.Xml.Serialization


Namespace DalmeBex.Common.Communication.Semaphore

  ''' <summary>
  ''' Deactivate command record that adds no fields; all of its state lives in SemaphoreCommandData.
  ''' </summary>
  <System.Serializable()> _
  Public Class SemaphoreCommandDeactivateData
    Inherits SemaphoreCommandData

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
                   ByVal dateAndTimeItWasCompleted As DateTime? _
                  )
      ' The command type arrives as a Byte and is cast to SemaphoreCommandTypeEnum. CType does not
      ' check the range, so a byte with no matching member gives an unnamed enum value.
      MyBase.New(idd, dateStampCreated, dateStampSent, oidTarget, CType(commandType, SemaphoreCommandTypeEnum), lastTimeItWasSentToClient, lastTimeItWasReceivedFromClient, _
                 commandResult, commandStatus, dateAndTimeItWasCompleted)
    End Sub

  End Class

End Namespace
