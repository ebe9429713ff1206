''' <summary>
''' Holds one ribbon tab record as public string fields, including its IDs, order and color; the
''' empty constructor leaves every field Nothing.
''' </summary>
Public Class xeEngRibbonTab
    Public RibbonTabID As String
    Public RibbonTabIDBase As String
    Public ProductID As String
    Public ModuleID As String
    Public TabCaption As String
    Public TabOrder As String
    Public DRL As String
    Public Color As String
    Public ContextCaption As String
    Public ExtraMenuModuleID As String
    Public ShowIfSectionModuleIDIs As String
    Public ResID As String
    Public IfUserIDIs As String
    Public Sub New()

    End Sub
End Class
