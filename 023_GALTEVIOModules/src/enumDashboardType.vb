''' <summary>The dashboard kind sptDashboardGroupGetList lists for a security group (its @Type).</summary>
Public Enum enumDashboardType As Short
    dsh_clientproject
End Enum
