''' <summary>The REST API's field-security rules: fields a user's rights or preferences do not allow are stripped from approval details.</summary>
Public Class FieldSecurityTests

    ''' <summary>Answers conditions from a fixed set of granted names, as the host's context does from rights and preferences.</summary>
    Private Class GrantedContext
        Implements IAPIFieldSecurityContext
        ''' <summary>
        ''' Names are compared without regard to case, so a condition naming a right in any case is
        ''' granted.
        ''' </summary>
        Private ReadOnly granted As HashSet(Of String)
        ''' <summary>
        ''' This collects what Apply passes to LogFailure, so a test can see that an error was
        ''' reported.
        ''' </summary>
        Public ReadOnly Property Failures As New List(Of String)
        ''' <summary>
        ''' When set, every Evaluate throws, standing for rights that cannot be read.
        ''' </summary>
        Public Property ThrowOnEvaluate As Boolean
        Public Sub New(ParamArray names As String())
            granted = New HashSet(Of String)(names, StringComparer.OrdinalIgnoreCase)
        End Sub
        Public Function Evaluate(condition As APIFieldSecurityCondition) As Boolean Implements IAPIFieldSecurityContext.Evaluate
            If ThrowOnEvaluate Then Throw New InvalidOperationException("rights unavailable")
            ' Only the condition's Name is looked at here.
            Return granted.Contains(condition.Name)
        End Function
        Public Sub LogFailure(message As String, exception As Exception) Implements IAPIFieldSecurityContext.LogFailure
            Failures.Add(message)
        End Sub
    End Class

    ''' <summary>
    ''' Record-level fields (description, termsDays, vendorID) and line-level fields (writeOff,
    ''' exclude1099 on two lines) are both present, so the rules for each level are reached.
    ''' </summary>
    Private Shared Function Voucher() As ASObject
        Dim line1 As New ASObject From {{"amount", 10}, {"writeOff", 1}, {"exclude1099", 0}}
        Dim line2 As New ASObject From {{"amount", 20}, {"writeOff", 0}, {"exclude1099", 1}}
        Return New ASObject From {{"description", "Paper"}, {"termsDays", 30}, {"vendorID", "V1"},
                                  {"lines", New ArrayList From {line1, line2}}}
    End Function

    <Fact>
    Public Sub ApprovalDetailDropsFieldsTheUserHasNoRightFor()
        Dim record = Voucher()
        ' With only purch_usecreditcard granted, description and termsDays are removed and
        ' vendorID stays. On every line writeOff is removed and exclude1099 stays.
        APIFieldSecurity.Apply(APIFieldSecuritySurface.ApprovalDetail, "TVOUCHER", record, New GrantedContext("purch_usecreditcard"))

        Assert.False(record.ContainsKey("description"))
        Assert.False(record.ContainsKey("termsDays"))
        Assert.Equal("V1", record("vendorID"))
        For Each line As ASObject In CType(record("lines"), ArrayList)
            Assert.False(line.ContainsKey("writeOff"))
            Assert.True(line.ContainsKey("exclude1099"))
        Next
    End Sub

    <Fact>
    Public Sub GrantedRightsKeepTheFieldsAndOtherEntitiesAreUntouched()
        Dim record = Voucher()
        ' The entity is written tVoucher here and TVOUCHER above, so the lookup ignores case. With
        ' all three rights granted, every field is kept.
        APIFieldSecurity.Apply(APIFieldSecuritySurface.ApprovalDetail, "tVoucher", record, New GrantedContext("accteditanytime", "purch_usecreditcard", "billingwriteofftran"))
        Assert.Equal("Paper", record("description"))
        Assert.True(CType(CType(record("lines"), ArrayList)(0), ASObject).ContainsKey("writeOff"))

        Dim other = Voucher()
        ' An entity with no rules leaves the record whole, even with nothing granted.
        APIFieldSecurity.Apply(APIFieldSecuritySurface.ApprovalDetail, "tNoSuchEntity", other, New GrantedContext())
        Assert.Equal("Paper", other("description"))
    End Sub

    <Fact>
    Public Sub AnEvaluationErrorFailsClosedAndIsLogged()
        Dim record = Voucher()
        Dim context As New GrantedContext("accteditanytime") With {.ThrowOnEvaluate = True}
        ' accteditanytime is granted, but Evaluate throws, so the field is removed anyway and the
        ' error goes to LogFailure.
        APIFieldSecurity.Apply(APIFieldSecuritySurface.ApprovalDetail, "tVoucher", record, context)
        Assert.False(record.ContainsKey("description"))
        Assert.NotEmpty(context.Failures)
    End Sub

End Class
