Option Strict On
Option Explicit On


Namespace WJAPP
Partial Public Class styles

    Protected msFont As String

    Protected msTop_Color As String

    Protected msMenuBar_Color As String

    Protected msMenuBarButton_Color As String

    Protected msMenuBarButton_Text As String

    Protected msToolBar_Color As String

    Protected msToolBarSelected_Color As String

    Protected msCookieCrumb_Color1 As String

    Protected msCookieCrumb_Color2 As String

    Protected msCookieCrumb_Color3 As String

    Protected msCookieCrumb_Color4 As String

    Protected msCookieCrumb_Color5 As String

    Protected msCookieCrumb_Color6 As String

    Protected msCookieCrumb_Color7 As String

    Protected msCookieCrumb_Color8 As String

    Protected msCookieCrumb_Color9 As String

    Protected msCookieCrumb_Text1 As String

    Protected msCookieCrumb_Text2 As String

    Protected msCookieCrumb_Text3 As String

    Protected msCookieCrumb_Text4 As String

    Protected msCookieCrumb_Text5 As String

    Protected msCookieCrumb_Text6 As String

    Protected msCookieCrumb_Text7 As String

    Protected msCookieCrumb_Text8 As String

    Protected msCookieCrumb_Text9 As String

    Protected msActionBar_Color As String

    Protected msTab_Color As String

    Protected msTabHover_Color As String

    Protected msListBorder_Color As String

    Protected msListHeader_Color As String

    Protected msListGroupHeader_Color As String

    Protected msListGroupFooter_Color As String

    Protected msList1_Color As String

    Protected msList2_Color As String

    Protected msListSelected_Color As String

    Protected msListFooter_Color As String

    Protected msFormBorder_Color As String

    Protected msFormSectionHeader_Color As String

    Protected msFormSubSectionHeader_Color As String

    Protected msFormLabel_Color As String

    Protected msFormEdit_Color As String
End Class
End Namespace
