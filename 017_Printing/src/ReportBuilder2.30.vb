' Groups three fixed string lists and two small enums inside ReportBuilder2. The lists live in a
' private nested class whose shared constructor fills each one once from StringTable lookups by
' numeric key, so the entries are resolved when that class is first used rather than for each
' report. Callers reach the lists only through shared properties that return the same list
' instances every time, so all callers share one copy of each list. The enums give two-state
' values for a parsing switch and an outcome, and in each of them the first member is zero.
Partial Public Class ReportBuilder2
    Implements IDisposable

#Region "Classes"

    ''' <summary>
    ''' Holds its state only in shared fields, so it has no per-instance data. Being Private, it can
    ''' be reached only from code inside ReportBuilder2.
    ''' </summary>
    Private Class ExceptionLists

#Region "Fields"

        ''' <summary>
        ''' Backing fields for the three lists. They are Nothing until the shared constructor below
        ''' has run, and the runtime runs that constructor before any shared member of this class is
        ''' first touched.
        ''' </summary>
        Private Shared _ricohExceptions As List(Of String)
        Private Shared _toshibaExceptions As List(Of String)
        Private Shared _scanFaxExceptions As List(Of String)

#End Region 'Fields

#Region "Constructors"

        Shared Sub New()
            ' This goes through the property setter, so the list lands in _ricohExceptions.
            RicohExceptions = New List(Of String) From {
                StringTable.Get(124112), StringTable.Get(124151), StringTable.Get(83378)}

            ' Assigned straight to the field because this list's property has no setter. The list
            ' is built from six lookups.
            _toshibaExceptions = New List(Of String) From {
                StringTable.Get(124174), StringTable.Get(124189), StringTable.Get(124202),
                StringTable.Get(124217), StringTable.Get(124230), StringTable.Get(124245)}

            ' Filled the same way as the other two lists. Entries keep the order of the keys, and
            ' List does not filter duplicates, so any repeated strings that StringTable returns
            ' stay in the list.
            _scanFaxExceptions = New List(Of String) From {
                StringTable.Get(124258), StringTable.Get(124289), StringTable.Get(124320),
                StringTable.Get(124351), StringTable.Get(124382), StringTable.Get(124399),
                StringTable.Get(124416), StringTable.Get(124431), StringTable.Get(124448),
                StringTable.Get(124463), StringTable.Get(124480), StringTable.Get(124495),
                StringTable.Get(124512), StringTable.Get(124527), StringTable.Get(124542),
                StringTable.Get(124557), StringTable.Get(124572), StringTable.Get(124587),
                StringTable.Get(124602), StringTable.Get(124631), StringTable.Get(124660),
                StringTable.Get(124689), StringTable.Get(124718), StringTable.Get(124755),
                StringTable.Get(124784), StringTable.Get(124813), StringTable.Get(124848),
                StringTable.Get(124877), StringTable.Get(124908), StringTable.Get(124945),
                StringTable.Get(124976), StringTable.Get(125013), StringTable.Get(125044),
                StringTable.Get(125075), StringTable.Get(125120), StringTable.Get(125151),
                StringTable.Get(125198), StringTable.Get(125231), StringTable.Get(125252),
                StringTable.Get(125273), StringTable.Get(125294), StringTable.Get(125315),
                StringTable.Get(125336), StringTable.Get(125357), StringTable.Get(125378),
                StringTable.Get(125401), StringTable.Get(125422), StringTable.Get(125443),
                StringTable.Get(125464), StringTable.Get(125485), StringTable.Get(125506),
                StringTable.Get(125529), StringTable.Get(125552), StringTable.Get(125577),
                StringTable.Get(125600), StringTable.Get(125623), StringTable.Get(125646),
                StringTable.Get(125669), StringTable.Get(125692), StringTable.Get(125707),
                StringTable.Get(125722), StringTable.Get(125743), StringTable.Get(125758),
                StringTable.Get(125773), StringTable.Get(125788), StringTable.Get(125803),
                StringTable.Get(125824), StringTable.Get(125839), StringTable.Get(125860),
                StringTable.Get(125875), StringTable.Get(125896), StringTable.Get(125917),
                StringTable.Get(125938), StringTable.Get(125959), StringTable.Get(125980),
                StringTable.Get(126003), StringTable.Get(126024), StringTable.Get(126051),
                StringTable.Get(126078), StringTable.Get(126105), StringTable.Get(126134),
                StringTable.Get(126161), StringTable.Get(126188), StringTable.Get(126215),
                StringTable.Get(126242), StringTable.Get(126269), StringTable.Get(126296),
                StringTable.Get(126325), StringTable.Get(126360), StringTable.Get(126385),
                StringTable.Get(126414), StringTable.Get(126445), StringTable.Get(126482),
                StringTable.Get(126513), StringTable.Get(126550), StringTable.Get(126577),
                StringTable.Get(126606), StringTable.Get(126633), StringTable.Get(126662),
                StringTable.Get(126691), StringTable.Get(126720), StringTable.Get(126755),
                StringTable.Get(126782), StringTable.Get(126815), StringTable.Get(126844),
                StringTable.Get(126879), StringTable.Get(126904), StringTable.Get(126935),
                StringTable.Get(126972), StringTable.Get(127003), StringTable.Get(127040),
                StringTable.Get(127067), StringTable.Get(127096), StringTable.Get(127125),
                StringTable.Get(127160), StringTable.Get(127189), StringTable.Get(127224),
                StringTable.Get(127253), StringTable.Get(127288), StringTable.Get(127319),
                StringTable.Get(127356), StringTable.Get(127387), StringTable.Get(127424),
                StringTable.Get(127453), StringTable.Get(127482), StringTable.Get(127517),
                StringTable.Get(127546), StringTable.Get(127573), StringTable.Get(127606),
                StringTable.Get(127635), StringTable.Get(127670), StringTable.Get(127699),
                StringTable.Get(127734), StringTable.Get(127765), StringTable.Get(127802),
                StringTable.Get(127833), StringTable.Get(127870), StringTable.Get(127899),
                StringTable.Get(127934), StringTable.Get(127961), StringTable.Get(127994),
                StringTable.Get(128023), StringTable.Get(128058), StringTable.Get(128087),
                StringTable.Get(128122), StringTable.Get(128151), StringTable.Get(128182),
                StringTable.Get(128219), StringTable.Get(128250), StringTable.Get(128287),
                StringTable.Get(128316), StringTable.Get(128351), StringTable.Get(128380),
                StringTable.Get(128415), StringTable.Get(128446), StringTable.Get(128483),
                StringTable.Get(128514), StringTable.Get(128551), StringTable.Get(128582),
                StringTable.Get(128619), StringTable.Get(128650), StringTable.Get(128687),
                StringTable.Get(128716), StringTable.Get(128751), StringTable.Get(128780)}
        End Sub

#End Region 'Constructors

#Region "Properties"

        ''' <summary>
        ''' The only one of the three lists that can be replaced after startup. Assigning a new list
        ''' swaps it for every caller at once, and assigning Nothing leaves later readers with
        ''' Nothing.
        ''' </summary>
        Public Shared Property RicohExceptions As List(Of String)
            Get
                Return _ricohExceptions
            End Get
            Set(ByVal value As List(Of String))
                _ricohExceptions = value
            End Set
        End Property

        ''' <summary>
        ''' ReadOnly only stops the reference from being replaced. The returned List is the shared
        ''' instance, so calling Add or Remove on it changes the list for every other caller.
        ''' </summary>
        Public Shared ReadOnly Property ToshibaExceptions As List(Of String)
            Get
                Return _toshibaExceptions
            End Get
        End Property

        ''' <summary>
        ''' Follows the same sharing rule as the previous property: one list instance serves all
        ''' callers, its reference is fixed, and its contents can still be changed.
        ''' </summary>
        Public Shared ReadOnly Property ScanFaxExceptions As List(Of String)
            Get
                Return _scanFaxExceptions
            End Get
        End Property

#End Region 'Properties

    End Class

#End Region 'Classes

#Region "Enums"

    ''' <summary>
    ''' Off is zero, so a ParseMode field or variable that is never assigned reads as Off.
    ''' </summary>
    Private Enum ParseMode As Integer
        Off = 0
        ''' <summary>
        ''' The brackets are required because On is a reserved word in Visual Basic.
        ''' </summary>
        [On] = 1
    End Enum

    ''' <summary>
    ''' Success is zero, so an unassigned ResultKind reads as Success. A result becomes Failure only
    ''' when code sets it explicitly.
    ''' </summary>
    Private Enum ResultKind As Integer
        Success = 0
        Failure = 1
    End Enum

#End Region 'Enums

End Class
