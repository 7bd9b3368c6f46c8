''' <summary>
''' One setting of the printer's configuration reply, as ConfigPanel.makeConfigList builds it and
''' PRN_CFG.getOptions describes it.
''' </summary>
Public Structure ConfigData
    Public vueCmd As String
    Public description As String
    Public section As String
    Public currentValue As String
    Public changed As String
    Public unit As String
    Public unitPos As Integer
    Public useTab As Boolean
    Public editable As Boolean
    Public options() As String
    Public defaultId As Integer
    Public selected As Boolean
End Structure
