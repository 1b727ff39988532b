Namespace My.Resources

    ''' <summary>The strings of Resources.resx.</summary>
    Friend Module Resources

        Friend ReadOnly Property ResourceManager As New Global.System.Resources.ResourceManager("Agent.Activation.Resources", GetType(Resources).Assembly)

    End Module

End Namespace
