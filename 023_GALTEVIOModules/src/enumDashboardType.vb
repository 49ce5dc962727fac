''' <summary>The dashboard kind sptDashboardGroupGetList lists for a security group (its @Type); the value 0 is
''' chosen: the procedure is not in the repo.</summary>
Public Enum enumDashboardType As Short
    dsh_clientproject
End Enum
