''' <summary>
''' A bare holder of one entry's values, with no logic or checks, so an unset number reads 0,
''' Is_Active False and Remarks Nothing: book type, party and quality ids with their groups, colour,
''' size, seven ADDP values, Commission, Rate and Entry_Id.
''' </summary>
Public Class AddLessCommision_Model
    Public Property Book_Type As Integer
    Public Property PartyGroup_Id As Integer
    Public Property Party_Id As Integer
    Public Property Quality_Group_Id As Integer
    Public Property Quality_Id As Integer
    Public Property Color_Id As Integer
    Public Property Size_Id As Integer
    Public Property ADDP1 As Double
    Public Property ADDP2 As Double
    Public Property ADDP3 As Double
    Public Property ADDP4 As Double
    Public Property ADDP5 As Double
    Public Property ADDP6 As Double
    Public Property ADDP7 As Double
    Public Property Commission As Double
    Public Property Rate As Double
    Public Property Remarks As String
    Public Property Is_Active As Boolean
    Public Property Entry_Id As Integer
End Class
