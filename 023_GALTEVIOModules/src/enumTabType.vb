''' <summary>
''' The tab kind the client project dashboard passes to FormTabs.AddTab/AddSelectedTab, where it lands in the
''' Width argument: Tab is the 80 every other page passes (and the default).
''' </summary>
Public Enum enumTabType
    Tab = 80
End Enum
