Namespace Global.GALTEVIO.Framework.Controls
''' <summary>
''' The site section a page belongs to. FormTabs writes it into the cookie crumb's CSS class
''' ("cookiecrumb" &amp; CCSection), so each section can be coloured on its own.
''' </summary>
Public Enum CCSection
    Admin
    Client
    Staff
    Billing
    Project
    Purchasing
    Media
    Accounting
    Contacts
End Enum
End Namespace
