Imports DalmeBex.DCA

''' <summary>
''' The program's ActivationClient as the console's start uses it: an agent recorded as
''' Activated whose key is missing fetches its key from the server before the console opens.
''' </summary>
Public Class ActivationHelper
    Inherits ActivationClient

    Public ReadOnly Property ShouldActivate As Boolean
        Get
            With DCASettings.GetInstance()
                Return .DCAActivationState = DCASettings.ActivationState.Activated AndAlso .EncryptionKey.Trim = "" AndAlso .WebServiceURL.Trim <> ""
            End With
        End Get
    End Property

    Public ReadOnly Property ClientKey As String
        Get
            Return SharedSecret
        End Get
    End Property
End Class
