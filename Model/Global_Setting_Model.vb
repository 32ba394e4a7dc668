''' <summary>
''' A set of settings without logic: the Add1, Add2 and Less1 to Less3 texts, each paired with the
''' Double of the same name plus R, the round-off journal name and switch, and view and item-remark
''' switches.
''' </summary>
Public Class Global_Setting_Model
    Public Property Add1 As String
    Public Property Add2 As String
    Public Property Less1 As String
    Public Property Less2 As String
    Public Property Less3 As String
    Public Property Add1R As Double
    Public Property Add2R As Double
    Public Property Less1R As Double
    Public Property Less2R As Double
    Public Property Less3R As Double
    Public Property UpdtOld As Boolean
    Public Property ROUNDOFFJVNAME As String
    Public Property ROUNDOFFJVYN As Boolean
    Public Property STOCKVIEW As Boolean
    Public Property BALANCEVIEW As Boolean
    Public Property ITEMMASTERREMARKS As Boolean
    Public Property ITEMMASTERREMARKSVAL As String
End Class
