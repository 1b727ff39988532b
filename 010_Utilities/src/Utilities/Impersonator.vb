' Runs code under another Windows account: the constructor stores the credentials, Impersonate
' logs on and switches the current thread's identity, and Revert or Dispose undoes the switch.
' LoggedOn and ImpersonationContext are shared by these methods, so Revert undoes whatever the
' last successful Impersonate set up, and Dispose also clears the stored credentials.
Namespace Utilities

    ''' <summary>
    ''' Impersonates a Windows user.
    ''' </summary>
    ''' <remarks>Call Revert() to revert to the previous user.</remarks>
    Public Class Impersonator : Implements IDisposable

        'Member variables
        Private LoggedOn As Boolean
        Private Domain, User, password As String
        Private ImpersonationContext As System.Security.Principal.WindowsImpersonationContext = Nothing
        Private disposed As Boolean = False

        Private Declare Function CloseHandle Lib "kernel32" (ByVal hObject As IntPtr) As Boolean

        Public Sub New(ByVal psDomain As String, ByVal psUsername As String, ByVal psPassword As String, Optional ByVal pbImpersonateNow As Boolean = False)
            Domain = psDomain
            User = psUsername
            password = psPassword
            LoggedOn = False
            ' The result of an immediate impersonation is discarded, so check IsImpersonating
            ' afterwards.
            If pbImpersonateNow = True Then Impersonate()

        End Sub

        Public ReadOnly Property IsImpersonating As Boolean
            Get
                Return (LoggedOn)
            End Get
        End Property

        ''' <summary>
        ''' Attempt to impersonate the desired user. If unsuccessful, the context is reverted to the local user.
        ''' </summary>
        Public Function Impersonate() As Boolean

            Dim ctxWI As System.Security.Principal.WindowsIdentity = System.Security.Principal.WindowsIdentity.GetCurrent
            Dim newId As System.Security.Principal.WindowsIdentity = Nothing

            ' A call while already logged on does nothing and returns True.
            If LoggedOn = False Then
                Try
                    ' With no domain, the current identity captured above is impersonated instead
                    ' of logging on with the stored credentials.
                    If Not String.IsNullOrEmpty(Domain) Then
                        Dim logonToken As IntPtr
                        ' A False result leaves LoggedOn False and nothing impersonated.
                        If (cdc81199a06d2b59a82f7ba72131677ad.c0637560d3c2ef604247cb1ba46cec5de(Domain, password, User, 9, 0, logonToken) = True) Then
                            Try
                                newId = New System.Security.Principal.WindowsIdentity(logonToken)
                            Finally
                                ' The logon handle is closed in Finally whether or not building
                                ' the identity succeeded.
                                CloseHandle(logonToken)
                            End Try
                            ImpersonationContext = newId.Impersonate()
                            LoggedOn = True
                        End If
                    Else
                        ImpersonationContext = ctxWI.Impersonate()
                        LoggedOn = True
                    End If

                Catch ex As Exception
                    ' Any failure undoes a partial impersonation and resets LoggedOn, so the
                    ' method returns False.
                    Revert()
                End Try
            End If

            Return LoggedOn

        End Function

        Public Sub Revert()
            Try
                If Not (ImpersonationContext Is Nothing) Then
                    'Undo the impersonation
                    ImpersonationContext.Undo()
                    ImpersonationContext.Dispose()
                    ImpersonationContext = Nothing
                End If
            Catch

            End Try
            ' LoggedOn is cleared even when Undo or Dispose threw, since those errors are
            ' swallowed.
            LoggedOn = False
        End Sub

        ''' <summary>
        ''' The disposed flag makes repeat calls do nothing, and only the path with disposing True
        ''' reverts and clears the credentials.
        ''' </summary>
        Protected Overridable Sub DisposeResources(ByVal disposing As Boolean)
            If Not disposed Then
                If disposing Then
                    Revert()

                    password = Nothing
                    User = Nothing
                    Domain = Nothing
                End If
            End If
            disposed = True
        End Sub

#Region "IDisposable Members"

        Public Sub Dispose() Implements System.IDisposable.Dispose
            DisposeResources(True)
            GC.SuppressFinalize(Me)
        End Sub

#End Region

    End Class

End Namespace
