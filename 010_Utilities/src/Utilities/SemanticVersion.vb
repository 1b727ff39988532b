' Parses a version string into a prefix, a release level, a release number and an ordered list of
' parts, and orders such versions against each other. The constructor calls Parse, which uses a
' regular expression whose pattern and group names are read from embedded resources. Parse appends
' each matched group to Parts in the order the groups are checked. The < and > operators walk two
' Parts lists side by side, and equality, <>, >=, <=, Equals and CompareTo are all built from
' those two operators.
Imports System.Text.RegularExpressions
Namespace Utilities
Public Class SemanticVersion
    Implements IEquatable(Of SemanticVersion)
    Implements IComparable(Of SemanticVersion)
    ''' <summary>
    ''' Parsing happens at construction, so a new instance has its Parts filled before any
    ''' comparison; Parse can be called again later to replace them.
    ''' </summary>
    Public Sub New(ByVal version As String)
        Parse(version)
    End Sub
    Public Property Prefix() As String
        Get
            Return _prefix
        End Get
        Set(ByVal value As String)
            _prefix = value
        End Set
    End Property
    Private _prefix As String
    ''' <summary>
    ''' Level is only assigned when the level group matches, so otherwise it keeps the enum default
    ''' of Alpha or a value from an earlier Parse.
    ''' </summary>
    Public Property Level() As ReleaseLevel
        Get
            Return _level
        End Get
        Set(ByVal value As ReleaseLevel)
            _level = value
        End Set
    End Property
    Private _level As ReleaseLevel
    Public Property ReleaseNumber() As String
        Get
            Return _releaseNumber
        End Get
        Set(ByVal value As String)
            _releaseNumber = value
        End Set
    End Property
    Private _releaseNumber As String
    Public _parts As List(Of Object)
    ''' <summary>
    ''' Holds up to four version numbers as matched text, then the ReleaseLevel value, then the
    ''' release number text; a group that did not match leaves no slot, so later entries move to
    ''' lower indexes.
    ''' </summary>
    Public Property Parts() As List(Of Object)
        Get
            Return _parts
        End Get
        Set(ByVal value As List(Of Object))
            _parts = value
        End Set
    End Property
    ''' <summary>
    ''' Concatenation treats an unset Prefix or ReleaseNumber as empty text, and Level prints as its
    ''' enum name, such as Beta.
    ''' </summary>
    Public ReadOnly Property Label() As String
        Get
            Return Prefix & Level.ToString() & ReleaseNumber
        End Get
    End Property
    Public Sub Parse(ByVal version As String)
        ' Parts is replaced at each call, but Prefix, Level and ReleaseNumber are only overwritten
        ' when their groups match, so values from a previous parse can remain.
        Parts = New List(Of Object)()
        ' Null or empty input yields the fixed list 0, 0, 0, 0, Alpha, 0, holding Integer zeros
        ' rather than text, and sets only the prefix.
        If [String].IsNullOrEmpty(version) Then
            Parts.Add(0)
            Parts.Add(0)
            Parts.Add(0)
            Parts.Add(0)
            Parts.Add(ReleaseLevel.Alpha)
            Parts.Add(0)

            Prefix = EmbeddedResources.ReadLengthPrefixedString(17181)
            Return
        End If

        Dim versionMatch As Match
        ' The pattern is built anew at each call; when it does not match, Parts stays empty.
        Dim versionRegex As New Regex(EmbeddedResources.ReadLengthPrefixedString(17208), (RegexOptions.IgnoreCase Or RegexOptions.Multiline) Or RegexOptions.Singleline)
        versionMatch = versionRegex.Match(version)
        If versionMatch.Success Then
            If versionMatch.Groups(EmbeddedResources.ReadLengthPrefixedString(17470)).Success Then
                Prefix = versionMatch.Groups(EmbeddedResources.ReadLengthPrefixedString(17470)).Value
            End If
            If versionMatch.Groups(EmbeddedResources.ReadLengthPrefixedString(17485)).Success Then
                Parts.Add(versionMatch.Groups(EmbeddedResources.ReadLengthPrefixedString(17485)).Value)
            End If
            If versionMatch.Groups(EmbeddedResources.ReadLengthPrefixedString(17490)).Success Then
                Parts.Add(versionMatch.Groups(EmbeddedResources.ReadLengthPrefixedString(17490)).Value)
            End If
            If versionMatch.Groups(EmbeddedResources.ReadLengthPrefixedString(17495)).Success Then
                Parts.Add(versionMatch.Groups(EmbeddedResources.ReadLengthPrefixedString(17495)).Value)
            End If
            If versionMatch.Groups(EmbeddedResources.ReadLengthPrefixedString(17500)).Success Then
                Parts.Add(versionMatch.Groups(EmbeddedResources.ReadLengthPrefixedString(17500)).Value)
            End If
            If versionMatch.Groups(EmbeddedResources.ReadLengthPrefixedString(17505)).Success Then
                Dim levelText As String = versionMatch.Groups(EmbeddedResources.ReadLengthPrefixedString(17505)).Value
                ' The text is lowercased before it is matched against the resource strings, and
                ' anything unrecognized becomes Invalid rather than failing.
                Select Case levelText.ToLower()
                    Case EmbeddedResources.ReadLengthPrefixedString(17520), EmbeddedResources.ReadLengthPrefixedString(17531)
                        Level = ReleaseLevel.Alpha
                    Case EmbeddedResources.ReadLengthPrefixedString(17534), EmbeddedResources.ReadLengthPrefixedString(17543)
                        Level = ReleaseLevel.Beta
                    Case EmbeddedResources.ReadLengthPrefixedString(17546)
                        Level = ReleaseLevel.RC
                    Case Else
                        Level = ReleaseLevel.Invalid
                End Select
                ' The level is stored as a ReleaseLevel value, not text; the operators tell it
                ' apart from number slots by this type.
                Parts.Add(Level)
            End If
            If versionMatch.Groups(EmbeddedResources.ReadLengthPrefixedString(17551)).Success Then
                ' The release number is kept as text both in the property and as the last entry of
                ' Parts.
                ReleaseNumber = versionMatch.Groups(EmbeddedResources.ReadLengthPrefixedString(17551)).Value
                Parts.Add(ReleaseNumber)
            End If
        End If
    End Sub
    ''' <summary>
    ''' The operators rank Alpha below Beta and Beta below RC and Invalid by explicit checks, not by
    ''' these underlying values.
    ''' </summary>
    Public Enum ReleaseLevel
        Alpha
        Beta
        RC
        Invalid
    End Enum
    ''' <summary>
    ''' Equality means neither operator reports a strict order, so Parts holding 01 and 1 are equal:
    ''' the object comparison finds the texts unequal, but Convert.ToInt32 gives 1 for both, so
    ''' neither &lt; nor &gt; returns True. Both operands must be non-Nothing because each operator
    ''' reads Parts directly.
    ''' </summary>
    Public Shared Operator =(ByVal left As SemanticVersion, ByVal right As SemanticVersion) As Boolean
        Return Not (left > right) And Not (left < right)
    End Operator
    Public Shared Operator <>(ByVal left As SemanticVersion, ByVal right As SemanticVersion) As Boolean
        Return Not (left = right)
    End Operator
    Public Shared Operator <(ByVal left As SemanticVersion, ByVal right As SemanticVersion) As Boolean
        ' Walks both lists up to the longer length and returns at the first index that decides the
        ' order; if every index ties it returns False.
        Dim maxCount As Integer
        Dim leftCount As Integer = left.Parts.Count
        Dim rightCount As Integer = right.Parts.Count

        maxCount = IIf(leftCount >= rightCount, leftCount, rightCount)

        For i As Integer = 0 To maxCount - 1
            Dim leftIsLevel, rightIsLevel As Boolean
            Dim inLeft As Boolean = (i <= leftCount - 1)
            Dim inRight As Boolean = (i <= rightCount - 1)
            leftIsLevel = False
            rightIsLevel = False

            If inLeft Then
                If TypeOf left.Parts(i) Is ReleaseLevel Then
                    leftIsLevel = True
                End If
            End If

            If inRight Then
                If TypeOf right.Parts(i) Is ReleaseLevel Then
                    rightIsLevel = True
                End If
            End If

            ' When both slots hold a level, Alpha is less than any other level and Beta is less
            ' than RC or Invalid; equal levels move on to the next index.
            If leftIsLevel Then
                If rightIsLevel Then
                    Dim leftLevel As ReleaseLevel = DirectCast(left.Parts(i), ReleaseLevel)
                    Dim rightLevel As ReleaseLevel = DirectCast(right.Parts(i), ReleaseLevel)
                    If leftLevel = rightLevel Then
                        Continue For
                    ElseIf leftLevel = ReleaseLevel.Alpha OrElse (leftLevel = ReleaseLevel.Beta AndAlso Not rightLevel = ReleaseLevel.Alpha) Then
                        Return True
                    Else
                        Return False
                    End If
                End If
            End If

            ' A version that ends where the other has a level ranks lower, so Parts 1, 0 is less
            ' than Parts 1, 0, Beta.
            If Not inLeft Then
                If rightIsLevel Then
                    Return True
                End If
            End If

            If Not inRight Then
                If leftIsLevel Then
                    Return False
                End If
            End If

            If inLeft And inRight Then
                ' With both slots present, the late-bound = compares the raw objects first, and
                ' only if they differ are both converted with Convert.ToInt32, which throws for
                ' text that is not an integer.
                If left.Parts(i) = right.Parts(i) Then
                    Continue For
                ElseIf Convert.ToInt32(left.Parts(i)) < Convert.ToInt32(right.Parts(i)) Then
                    Return True
                Else
                    Return False
                End If
            ElseIf Not inLeft Then
                ' When only the right list has this index, a zero followed by more parts is passed
                ' over; otherwise the result is whether that part exceeds zero. For Parts 1, 0
                ' against 1, 0, 0, 5, the zero at index 2 is skipped and the 5 at index 3 makes
                ' the left side less.
                If right.Parts.Count = i + 1 OrElse right.Parts(i) > 0 Then
                    Return right.Parts(i) > 0
                End If
            ElseIf Not inRight Then
                If left.Parts.Count = i + 1 Then
                    Return left.Parts(i) > 0
                End If
            End If
        Next

        Return False
    End Operator
    Public Shared Operator >(ByVal left As SemanticVersion, ByVal right As SemanticVersion) As Boolean
        ' Mirrors the < operator with each decision reversed, returning False when all indexes
        ' tie.
        Dim maxCount As Integer
        Dim leftCount As Integer = left.Parts.Count
        Dim rightCount As Integer = right.Parts.Count

        maxCount = IIf(leftCount >= rightCount, leftCount, rightCount)

        For i As Integer = 0 To maxCount - 1
            Dim leftIsLevel, rightIsLevel As Boolean
            Dim inLeft As Boolean = (i <= leftCount - 1)
            Dim inRight As Boolean = (i <= rightCount - 1)

            leftIsLevel = False
            rightIsLevel = False

            If inLeft Then
                If TypeOf left.Parts(i) Is ReleaseLevel Then
                    leftIsLevel = True
                End If
            End If

            If inRight Then
                If TypeOf right.Parts(i) Is ReleaseLevel Then
                    rightIsLevel = True
                End If
            End If

            If leftIsLevel Then
                If rightIsLevel Then
                    Dim leftLevel As ReleaseLevel = DirectCast(left.Parts(i), ReleaseLevel)
                    Dim rightLevel As ReleaseLevel = DirectCast(right.Parts(i), ReleaseLevel)
                    If leftLevel = rightLevel Then
                        Continue For
                    ElseIf leftLevel = ReleaseLevel.Alpha OrElse (leftLevel = ReleaseLevel.Beta AndAlso Not rightLevel = ReleaseLevel.Alpha) Then
                        Return False
                    Else
                        Return True
                    End If
                End If
            End If

            If Not inLeft Then
                If rightIsLevel Then
                    Return False
                End If
            End If

            If Not inRight Then
                If leftIsLevel Then
                    Return True
                End If
            End If

            If inLeft And inRight Then
                If left.Parts(i) = right.Parts(i) Then
                    Continue For
                ElseIf Convert.ToInt32(left.Parts(i)) > Convert.ToInt32(right.Parts(i)) Then
                    Return True
                Else
                    Return False
                End If
            ElseIf Not inLeft Then
                If right.Parts.Count = i + 1 Then
                    Return right.Parts(i) > 0
                End If
            ElseIf Not inRight Then
                ' When only the left list has this index, a zero followed by more parts is passed
                ' over, so Parts 1, 0, 0, 5 against 1, 0 skips the zero at index 2 and returns
                ' True at the 5.
                If left.Parts.Count = i + 1 OrElse left.Parts(i) > 0 Then
                    Return left.Parts(i) > 0
                End If
            End If
        Next

        Return False
    End Operator
    Public Shared Operator >=(ByVal left As SemanticVersion, ByVal right As SemanticVersion) As Boolean
        Return Not (left < right)
    End Operator
    Public Shared Operator <=(ByVal left As SemanticVersion, ByVal right As SemanticVersion) As Boolean
        Return Not (left > right)
    End Operator
    ''' <summary>
    ''' Delegates to the = operator, so two versions are equal whenever neither &lt; nor &gt; holds,
    ''' not when their Parts match item by item.
    ''' </summary>
    Public Function Equals(ByVal other As SemanticVersion) As Boolean Implements IEquatable(Of SemanticVersion).Equals
        Return Me = other
    End Function
    ''' <summary>
    ''' These values match what CompareTo returns, though CompareTo writes the numbers directly.
    ''' </summary>
    Public Enum SortOrder
        Equal = 0
        Less = -1
        Greater = 1
    End Enum
    ''' <summary>
    ''' Checks = first, so ties return 0 before &lt; is consulted; anything neither equal nor less
    ''' returns 1.
    ''' </summary>
    Public Function CompareTo(ByVal other As SemanticVersion) As Integer Implements IComparable(Of SemanticVersion).CompareTo
        Dim returnVal As Integer = 0
        If Me = other Then
            returnVal = 0
        ElseIf Me < other Then
            returnVal = -1
        Else
            returnVal = 1
        End If
        Return returnVal
    End Function
End Class
End Namespace
