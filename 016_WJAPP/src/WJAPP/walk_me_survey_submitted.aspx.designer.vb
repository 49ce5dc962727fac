Option Strict On
Option Explicit On


Namespace WJAPP
Partial Public Class walk_me_survey_submitted
End Class
End Namespace
