''' <summary>
''' Carries one named progress entry with counts, a percentage, an optional message, a rank and a
''' ParameterMap.ParameterKind state. Constructors fill it from counts, a ready percentage or a
''' message. Update recomputes it from new counts, and Clone copies every field into a new instance.
''' Under Option19 the total is pinned to 100.
''' </summary>
Public Class ProgressTracker

    Public Name As String = Nothing
    Public Current As Integer? = Nothing
    Public Total As Integer? = Nothing

    Public Percent As Double = Nothing
    Public Message As String = Nothing
    Public Rank As Integer?

    Public State As ParameterMap.ParameterKind = ParameterMap.ParameterKind.Option2

    Public Sub New()

    End Sub

    Public Sub New(ByVal nameValue As String, ByVal count As Integer?, ByVal totalValue As Integer?, ByVal cg As ParameterMap.ParameterKind?, Optional ByVal digits As Integer = 0)

        Name = nameValue

        ' A null cg keeps the current State, here the Option2 default.
        If cg.HasValue Then
            State = cg.Value
        End If

        Current = count

        Dim analogPage As Boolean
        ' Total is still Nothing at this point, so for Option19 the last branch runs and Total
        ' becomes 100; otherwise totalValue is used.
        If State <> ParameterMap.ParameterKind.Option19 Then
            analogPage = False
        ElseIf Total IsNot Nothing Then
            analogPage = (Not (Total = 100))
        Else
            analogPage = True
        End If
        If analogPage Then
            'Force analog page counts to 100%
            Total = 100
        Else
            Total = totalValue
        End If

        ' Percent is computed only when both counts exist; e.g. Current 1, Total 3, digits 1 gives
        ' 33.333… rounded to 33.3.
        If Current IsNot Nothing AndAlso Total IsNot Nothing Then
            Percent = Math.Round(Double.Parse(CStr((CDbl(Current) / CDbl(Total)) * 100)), digits)
        End If
    End Sub


    Public Sub New(ByVal nameValue As String, ByVal count As Integer?, ByVal totalValue As Integer?)
        Name = nameValue
        Current = count
        Total = totalValue

        ' Unlike the other counting constructor, this does not round; a zero total yields an
        ' infinite or NaN Percent rather than an error.
        Percent = (CDbl(count) / CDbl(totalValue)) * 100
    End Sub

    Public Sub New(ByVal nameValue As String, ByVal percentValue As Double)
        Name = nameValue
        Percent = percentValue
        ' CInt rounds to the nearest whole number with ties to even, so 42.5 stores Current 42.
        Current = CInt(percentValue)
        Total = 100
    End Sub

    Public Sub New(ByVal nameValue As String, ByVal messageText As String)
        Name = nameValue
        Message = messageText
    End Sub

    Public Function Clone() As ProgressTracker
        Return New ProgressTracker With { _
            .Name = Name, _
            .Current = Current, _
            .Total = Total, _
            .Percent = Percent, _
            .Message = Message, _
            .Rank = Rank, _
            .State = State}
    End Function

    Public Sub Update(ByVal count As Integer?, ByVal totalValue As Integer?, ByVal cg As ParameterMap.ParameterKind?, Optional ByVal digits As Integer = 0)
        If cg.HasValue Then
            State = cg.Value
        End If

        Current = count

        Dim analogPage As Boolean
        ' Under Option19 every totalValue, whether null, 100 or other, ends with Total 100;
        ' Current 40 then gives Percent 40.
        If State <> ParameterMap.ParameterKind.Option19 Then
            analogPage = False
        ElseIf totalValue IsNot Nothing Then
            analogPage = (Not (totalValue = 100))
        Else
            analogPage = True
        End If
        If analogPage Then
            'Force analog page counts to 100%
            Total = 100
        Else
            Total = totalValue
        End If

        If Current IsNot Nothing AndAlso Total IsNot Nothing Then
            Percent = Math.Round(Double.Parse(CStr((CDbl(Current) / CDbl(Total)) * 100)), digits)
        End If
    End Sub
End Class
