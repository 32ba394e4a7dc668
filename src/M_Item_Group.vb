' Wraps the M_Item_Group_* stored procedures through DAL.SqlHelper. Insert and Update pack an
' M_Item_Group_Model into parameters, and Delete sends an id alone; all three return the status
' the procedure leaves in the InputOutput @RetVal. GetDataTable and GetMaxNo return data from the
' first result set. None of these calls passes a company id, unlike M_Item.
Imports Model
Imports DAL
Imports System.Data.SqlClient
Imports System.Data


Public Class M_Item_Group

    ''' <summary>
    ''' Item_Group_Id comes from the caller's model rather than being generated here.
    ''' Item_Group_Type is sent only by Insert; Update sends no type parameter.
    ''' </summary>
    Public Function Insert(ByVal objPro As M_Item_Group_Model) As Long
        Dim p_Retval As New SqlParameter("@RetVal", 0)
        ' @RetVal starts at 0, and whatever the procedure leaves in it is returned. A NULL there
        ' makes Convert.ToInt64 throw.
        p_Retval.Direction = ParameterDirection.InputOutput
        Dim pram(6) As SqlParameter
        pram(0) = New SqlParameter("@Item_Group_Id", objPro.Item_Group_Id)
        pram(1) = New SqlParameter("@Item_Group_Name", objPro.Item_Group_Name)
        pram(2) = New SqlParameter("@Item_Group_Type", objPro.Item_Group_Type)
        pram(3) = New SqlParameter("@IsActive", objPro.IsActive)
        pram(4) = New SqlParameter("@Remark", objPro.Remark)
        pram(5) = New SqlParameter("@Barcode", objPro.Barcode)
        pram(6) = p_Retval
        DAL.SqlHelper.ExecuteNonQuery(DAL.SqlHelper.GetConnection, CommandType.StoredProcedure, "M_Item_Group_Insert", pram)
        Return Convert.ToInt64(p_Retval.Value)
    End Function

    Public Function Update(ByVal objPro As M_Item_Group_Model) As Long
        Dim p_Retval As New SqlParameter("@RetVal", 0)
        p_Retval.Direction = ParameterDirection.InputOutput
        Dim pram(5) As SqlParameter
        pram(0) = New SqlParameter("@Item_Group_Id", objPro.Item_Group_Id)
        pram(1) = New SqlParameter("@Item_Group_Name", objPro.Item_Group_Name)
        pram(2) = New SqlParameter("@IsActive", objPro.IsActive)
        pram(3) = New SqlParameter("@Barcode", objPro.Barcode)
        pram(4) = New SqlParameter("@Remark", objPro.Remark)
        pram(5) = p_Retval
        DAL.SqlHelper.ExecuteNonQuery(DAL.SqlHelper.GetConnection, CommandType.StoredProcedure, "M_Item_Group_Update", pram)
        Return Convert.ToInt64(p_Retval.Value)
    End Function

    Public Shared Function Delete(ByVal _Item_Group_Id As Integer) As Integer
        Dim p_Retval As New SqlParameter("@RetVal", 0)
        p_Retval.Direction = ParameterDirection.InputOutput
        Dim pram(1) As SqlParameter
        pram(0) = New SqlParameter("@Item_Group_Id", _Item_Group_Id)
        pram(1) = p_Retval
        DAL.SqlHelper.ExecuteNonQuery(DAL.SqlHelper.GetConnection, CommandType.StoredProcedure, "M_Item_Group_Delete", pram)
        Return Convert.ToInt32(p_Retval.Value)
    End Function

    Public Shared Function GetDataTable(ByVal SearchParam As String) As DataTable
        Dim pram(0) As SqlParameter
        pram(0) = New SqlParameter("@SearchParam", SearchParam)
        Dim dt As DataTable = DAL.SqlHelper.ExecuteDataset(DAL.SqlHelper.GetConnection, CommandType.StoredProcedure, "M_Item_Group_GetData", pram).Tables(0)
        Return dt
    End Function

    ''' <summary>
    ''' Reads the first cell of the first row. An empty result throws on Rows(0), and a NULL cell
    ''' becomes an empty string through ToString, which Convert.ToInt32 rejects with
    ''' FormatException.
    ''' </summary>
    Public Shared Function GetMaxNo() As Integer
        Dim dt As DataTable = DAL.SqlHelper.ExecuteDataset(DAL.SqlHelper.GetConnection, CommandType.StoredProcedure, "M_Item_Group_GetMaxOrder").Tables(0)
        Return Convert.ToInt32(dt.Rows(0).Item(0).ToString)
    End Function

End Class
