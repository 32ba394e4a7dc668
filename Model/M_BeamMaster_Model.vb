''' <summary>
''' One beam entry's values without logic: Type, EDATE and B_NO, production khata, quality and
''' design ids, Meter, Taka and Shortage, warper and pasariwala ids each with a rate, and the
''' machine, khata and date of loading.
''' </summary>
Public Class M_BeamMaster_Model
    Public Property Type As Integer
    Public Property EDATE As Date
    Public Property B_NO As Integer
    Public Property ProdKhata_Id As Integer
    Public Property Quality_Id As Integer
    Public Property Design_Id As Integer
    Public Property Meter As Double
    Public Property Taka As Integer
    Public Property Shortage As Double
    Public Property Warper_Id As Integer
    Public Property Wrate As Double
    Public Property Pasariwala_Id As Integer
    Public Property Prate As Double
    Public Property Machine_Id As Integer
    Public Property LoadKhata_Id As Integer
    Public Property LoadDate As Date
    Public Property B_id As Integer
End Class
