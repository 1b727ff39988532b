' Extends the form's nested list view with bookkeeping that sorts agent items by stage into
' queued, running, completed and installed collections. Each collection has a membership test, and
' each except the queued one can also be read and appended to here.
Partial Public Class AgentManagementForm
    Partial Public Class AgentListView : Inherits ListView

        Public Function IsQueued(ByRef item As AgentListItem) As Boolean
            Return _queuedItems.Contains(item)
        End Function
        ''' <summary>
        ''' Returns the live list itself, so a caller's changes alter the view's own running set;
        ''' the other getters work the same way.
        ''' </summary>
        Public Function GetRunningItems() As List(Of AgentListItem)
            Return _runningItems
        End Function

        ''' <summary>
        ''' List.Add does not check for duplicates, so adding an item twice lists it twice; ByRef is
        ''' never reassigned, so the caller's variable is left unchanged.
        ''' </summary>
        Public Sub AddRunningItem(ByRef item As AgentListItem)
            _runningItems.Add(item)
        End Sub

        Public Function IsRunning(ByRef item As AgentListItem) As Boolean
            Return _runningItems.Contains(item)
        End Function

        Public Function GetCompletedItems() As List(Of AgentListItem)
            Return _completedItems
        End Function

        Public Sub AddCompletedItem(ByRef item As AgentListItem)
            _completedItems.Add(item)
        End Sub

        Public Function IsCompleted(ByRef item As AgentListItem) As Boolean
            Return _completedItems.Contains(item)
        End Function
        Public Function GetInstalledItems() As List(Of AgentListItem)
            Return _installedItems
        End Function

        Public Sub AddInstalledItem(ByRef item As AgentListItem)
            _installedItems.Add(item)
        End Sub

        Public Function IsInstalled(ByRef item As AgentListItem) As Boolean
            Return _installedItems.Contains(item)
        End Function
    End Class
End Class
