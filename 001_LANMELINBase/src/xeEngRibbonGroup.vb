''' <summary>
''' Holds one ribbon group record as plain public strings, including numeric-looking fields such as
''' GroupOrder; the empty constructor leaves every field Nothing.
''' </summary>
Public Class xeEngRibbonGroup
    Public RibbonGroupID As String
    Public RibbonGroupIDBase As String
    Public RibbonTabID As String
    Public GroupCaption As String
    Public GroupOrder As String
    Public ShowOptionButton As String
    Public ToolTipText As String
    Public IconFile As String
    Public ExtraMenuModuleID As String
    Public IfFieldsExist As String
    Public ResID As String
    Public IfUserIDIs As String
    Public Sub New()

    End Sub
End Class
