' Eleven choices whose integer values equal the number in each name, zero through ten.
Namespace Utilities

    Public Enum NumberedOption
        Option0 = 0
        Option1 = 1
        Option2 = 2
        Option3 = 3
        Option4 = 4
        Option5 = 5
        Option6 = 6
        Option7 = 7
        Option8 = 8
        Option9 = 9
        Option10 = 10
    End Enum

End Namespace
