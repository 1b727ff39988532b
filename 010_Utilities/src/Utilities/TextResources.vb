' Gathers a fixed sequence of text entries from EmbeddedResources into a list for callers. The
' single shared method holds no state. It makes one EmbeddedResources.ReadLengthPrefixedString
' call per entry, with the arguments in ascending order, and appends each result so that a
' string's position in the list matches the order of its call.
Namespace Utilities
    ''' <summary>
    ''' Holds only the shared function below, so callers use TextResources.GetLabels() without
    ''' creating an instance.
    ''' </summary>
    Public Class TextResources

        ''' <summary>
        ''' Builds a new list on every call, so a caller can change the returned list without
        ''' affecting later calls. No read is guarded, so an exception from any EmbeddedResources
        ''' call propagates and no partial list is returned.
        ''' </summary>
        Public Shared Function GetLabels() As List(Of String)
            Dim labels As New List(Of String)
            ' The order of these Add calls fixes each string's index in the result, from 0 here to
            ' 53 on the last one. Inserting, removing or reordering a line shifts the index of
            ' every entry after it.
            labels.Add(EmbeddedResources.ReadLengthPrefixedString(12939))
            labels.Add(EmbeddedResources.ReadLengthPrefixedString(12956))
            labels.Add(EmbeddedResources.ReadLengthPrefixedString(12973))
            labels.Add(EmbeddedResources.ReadLengthPrefixedString(12992))
            labels.Add(EmbeddedResources.ReadLengthPrefixedString(13013))
            labels.Add(EmbeddedResources.ReadLengthPrefixedString(13034))
            labels.Add(EmbeddedResources.ReadLengthPrefixedString(13059))
            labels.Add(EmbeddedResources.ReadLengthPrefixedString(13070))
            labels.Add(EmbeddedResources.ReadLengthPrefixedString(13085))
            labels.Add(EmbeddedResources.ReadLengthPrefixedString(13110))
            labels.Add(EmbeddedResources.ReadLengthPrefixedString(13117))
            labels.Add(EmbeddedResources.ReadLengthPrefixedString(13134))
            labels.Add(EmbeddedResources.ReadLengthPrefixedString(13157))
            labels.Add(EmbeddedResources.ReadLengthPrefixedString(13176))
            labels.Add(EmbeddedResources.ReadLengthPrefixedString(13197))
            labels.Add(EmbeddedResources.ReadLengthPrefixedString(13220))
            labels.Add(EmbeddedResources.ReadLengthPrefixedString(13235))
            labels.Add(EmbeddedResources.ReadLengthPrefixedString(13268))
            labels.Add(EmbeddedResources.ReadLengthPrefixedString(13303))
            labels.Add(EmbeddedResources.ReadLengthPrefixedString(13338))
            labels.Add(EmbeddedResources.ReadLengthPrefixedString(13371))
            labels.Add(EmbeddedResources.ReadLengthPrefixedString(13402))
            labels.Add(EmbeddedResources.ReadLengthPrefixedString(13439))
            labels.Add(EmbeddedResources.ReadLengthPrefixedString(13474))
            labels.Add(EmbeddedResources.ReadLengthPrefixedString(13513))
            labels.Add(EmbeddedResources.ReadLengthPrefixedString(13550))
            labels.Add(EmbeddedResources.ReadLengthPrefixedString(13593))
            labels.Add(EmbeddedResources.ReadLengthPrefixedString(13634))
            labels.Add(EmbeddedResources.ReadLengthPrefixedString(13653))
            labels.Add(EmbeddedResources.ReadLengthPrefixedString(13670))
            labels.Add(EmbeddedResources.ReadLengthPrefixedString(13693))
            labels.Add(EmbeddedResources.ReadLengthPrefixedString(13714))
            labels.Add(EmbeddedResources.ReadLengthPrefixedString(13737))
            labels.Add(EmbeddedResources.ReadLengthPrefixedString(13758))
            labels.Add(EmbeddedResources.ReadLengthPrefixedString(13785))
            labels.Add(EmbeddedResources.ReadLengthPrefixedString(13810))
            labels.Add(EmbeddedResources.ReadLengthPrefixedString(13839))
            labels.Add(EmbeddedResources.ReadLengthPrefixedString(13866))
            labels.Add(EmbeddedResources.ReadLengthPrefixedString(13899))
            labels.Add(EmbeddedResources.ReadLengthPrefixedString(13930))
            labels.Add(EmbeddedResources.ReadLengthPrefixedString(13959))
            labels.Add(EmbeddedResources.ReadLengthPrefixedString(13980))
            labels.Add(EmbeddedResources.ReadLengthPrefixedString(14001))
            labels.Add(EmbeddedResources.ReadLengthPrefixedString(14026))
            labels.Add(EmbeddedResources.ReadLengthPrefixedString(14061))
            labels.Add(EmbeddedResources.ReadLengthPrefixedString(14082))
            labels.Add(EmbeddedResources.ReadLengthPrefixedString(14099))
            labels.Add(EmbeddedResources.ReadLengthPrefixedString(14122))
            labels.Add(EmbeddedResources.ReadLengthPrefixedString(14135))
            labels.Add(EmbeddedResources.ReadLengthPrefixedString(14150))
            labels.Add(EmbeddedResources.ReadLengthPrefixedString(14155))
            labels.Add(EmbeddedResources.ReadLengthPrefixedString(14164))
            labels.Add(EmbeddedResources.ReadLengthPrefixedString(14179))
            labels.Add(EmbeddedResources.ReadLengthPrefixedString(14192))
            ' Nothing is cached, so each call repeats all 54 reads.
            Return labels
        End Function

    End Class
End Namespace
