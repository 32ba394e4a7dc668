''' <summary>
''' A beam unload entry: its date, B_NO, machine, LoadKhata_Id, LoadDate and B_U_id.
''' </summary>
Public Class M_BeamUnloadMaster_Model
    Public Property unloaddate As Date
    Public Property B_NO As Integer
    Public Property Machine_Id As Integer
    Public Property LoadKhata_Id As Integer
    Public Property LoadDate As Date
    Public Property B_U_id As Integer
End Class
