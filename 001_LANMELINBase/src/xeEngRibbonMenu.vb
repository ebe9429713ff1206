''' <summary>
''' Holds one ribbon menu entry as public string fields that link a RibbonGroupID to a ControlID; no
''' field is set on construction.
''' </summary>
Public Class xeEngRibbonMenu
    Public RibbonMenuID As String
    Public RibbonMenuIDBase As String
    Public RibbonGroupID As String
    Public ControlID As String
    Public ControlOrder As String
    Public ControlType As String
    Public ExtraMenuModuleID As String
    Public IfFieldsExist As String
    Public IfUserIDIs As String
    Public Sub New()

    End Sub
End Class
