' Renames the CONDITION_TYPE codes for the condition builder. Each token is declared as a
' CONDITION_TYPE member, so a token and its code hold the same number, and a cast between the two
' enums keeps the value. Renumbering a CONDITION_TYPE member therefore renumbers its token as
' well.
Namespace Reports.Framework

    Partial Public Class Services

        ''' <summary>
        ''' The condition codes of a report definition under the names the condition builder reads;
        ''' each is the CONDITION_TYPE of the same code.
        ''' </summary>
        Enum QueryTokens
            Are = CONDITION_TYPE.EqualTo
            AreNot = CONDITION_TYPE.NotEqualTo
            IsBetween = CONDITION_TYPE.Between
            IsNotBetween = CONDITION_TYPE.NotBetween
            LargerThan = CONDITION_TYPE.GreaterThan
            LessThan = CONDITION_TYPE.LessThan
            LargerOrEqualTo = CONDITION_TYPE.GreaterThanOrEqualTo
            LessOrEqualTo = CONDITION_TYPE.LessThanOrEqualTo
            BeginsWith = CONDITION_TYPE.BeginsWith
            DoesNotBeginWith = CONDITION_TYPE.DoesNotBeginWith
            EndsWith = CONDITION_TYPE.EndsWith
            DoesNotEndWith = CONDITION_TYPE.DoesNotEndWith
            Contains = CONDITION_TYPE.Contains
            DoesNotContain = CONDITION_TYPE.DoesNotContain
            IsAfter = CONDITION_TYPE.IsAfter
            IsBefore = CONDITION_TYPE.IsBefore
            IsOnOrAfter = CONDITION_TYPE.IsOnOrAfter
            IsOnOrBefore = CONDITION_TYPE.IsOnOrBefore
            BeginnigOfCalendarMonthToToday = CONDITION_TYPE.MonthToDate
            BeginningOfCalendarYearToToday = CONDITION_TYPE.YearToDate
            IsToday = CONDITION_TYPE.Today
            IsYesterday = CONDITION_TYPE.Yesterday
            ''' <summary>
            ''' Token and code names differ here (DateIsInThePrevious7Days is LastWeek, and above
            ''' MonthToDate and YearToDate), so a text search for one name will not find the other.
            ''' </summary>
            DateIsInThePrevious7Days = CONDITION_TYPE.LastWeek
            IsBlank = CONDITION_TYPE.Blank
            IsNotBlank = CONDITION_TYPE.NotBlank
            DoesAnyOf = CONDITION_TYPE.AnyOf
            IsOnOrAfterToday = CONDITION_TYPE.IsOnOrAfterToday
            IsOnOrBeforeToday = CONDITION_TYPE.IsOnOrBeforeToday
            ''' <summary>
            ''' isMe, isMyDepartment and isMyOffice start in lower case; VB names ignore case, but a
            ''' string lookup such as Enum.Parse without ignoreCase does not.
            ''' </summary>
            isMe = CONDITION_TYPE.IsMe
            isMyDepartment = CONDITION_TYPE.MyDepartment
            isMyOffice = CONDITION_TYPE.MyOffice
        End Enum

    End Class

End Namespace
