''' <summary>
''' Picks between a day, value 0, and a month, value 1.
''' </summary>
Public Enum enumIsInMonthOfBirthDay
    IsDay = 0
    IsMonth = 1
End Enum
