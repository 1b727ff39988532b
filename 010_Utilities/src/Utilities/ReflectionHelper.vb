Imports System.Reflection

Namespace Utilities
    Public Class ReflectionHelper
        Private Sub New()

        End Sub

        ''' <summary>
        ''' Gets a value from a specified property name, or field name.
        ''' </summary>
        ''' <param name="path">Specifies the property name, or variable name to retrieve.</param>
        ''' <param name="target">Specifies the starting point from which to find members.</param>
        ''' <returns>Returns the value.</returns>
        ''' <remarks>
        ''' This function enables you to access specified property and field values from an object
        ''' </remarks>
        Public Overloads Shared Function GetPathValue(ByVal path As String, ByVal target As Object, Optional ByRef foundMember As MemberInfo = Nothing) As Object
            ' Each dotted segment is resolved against the value of the previous one; a Nothing
            ' value stops the walk and returns Nothing.
            For Each pn As String In path.Split(".")
                ' foundMember ends up as the member of the last segment reached.
                target = GetMemberValue(pn, target, foundMember)
                If IsNothing(target) Then Return Nothing
            Next
            Return target
        End Function

        Public Shared Function GetMember(ByVal memberName As String, ByVal target As Object) As MemberInfo
            ' Throws IndexOutOfRangeException when no member of that name exists.
            Return target.GetType.GetMember(memberName)(0)
        End Function

        Private Shared Function GetMemberValue(ByVal memberName As String, ByVal target As Object, Optional ByRef foundMember As MemberInfo = Nothing) As Object
            Try
                ' Only the first member with this name is used, so overloads are not told apart;
                ' no match throws and is caught below.
                foundMember = target.GetType.GetMember(memberName)(0)

                Dim ret As Object = Nothing

                ' Other member kinds, such as events or nested types, give Nothing.
                Select Case foundMember.MemberType
                    Case MemberTypes.Field
                        ret = CType(foundMember, FieldInfo).GetValue(target)
                    Case MemberTypes.Property
                        ret = CType(foundMember, PropertyInfo).GetValue(target, Nothing)
                    Case MemberTypes.Method
                        ' Methods are invoked with no arguments, so only parameterless methods
                        ' succeed.
                        ret = CType(foundMember, MethodInfo).Invoke(target, Nothing)
                End Select

                Return ret
            Catch ex As Exception
                ' A missing member returns Nothing here, just as a member whose value is Nothing
                ' does; only the cleared foundMember tells them apart.
                foundMember = Nothing
            End Try
            Return Nothing
        End Function
    End Class
End Namespace
