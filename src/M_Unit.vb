' Wraps the M_Unit_* stored procedures and the POPup_UNIT lookup through DAL.SqlHelper. Each
' method builds a SqlParameter array; writes return the status left in the InputOutput @RetVal,
' and reads return data from the first result set. Insert and Update send the same five model
' fields in the same order and differ only in the procedure they call. Only POPup_UNIT adds the
' company from CommonDAL.Get_gCompId.
Imports Model
Imports DAL
Imports System.Data.SqlClient
Imports System.Data


Public Class M_Unit

    ''' <summary>
    ''' Takes the same eight arguments as M_Item.POPup_Quality, with the company added at index 1,
    ''' giving nine parameters in pram(0) to pram(8). There is no Try block, so errors propagate
    ''' straight to the caller.
    ''' </summary>
    Public Shared Function POPup_UNIT(ByVal SearchParam As String, ByVal QualityId As Integer, ByVal LocationId As Integer, ByVal ColorId As Integer, ByVal SizeId As Integer, ByVal D_VNO As Integer, ByVal BOOKVNO As Integer, ByVal GstDate As String) As DataTable
        Dim pram(8) As SqlParameter
        pram(0) = New SqlParameter("@SearchParam", SearchParam)
        pram(1) = New SqlParameter("@CompId", CommonDAL.Get_gCompId)

        pram(2) = New SqlParameter("@QualityId", QualityId)
        pram(3) = New SqlParameter("@LocationId", LocationId)
        pram(4) = New SqlParameter("@ColorId", ColorId)
        pram(5) = New SqlParameter("@SizeId", SizeId)
        pram(6) = New SqlParameter("@D_VNO", D_VNO)
        pram(7) = New SqlParameter("@BOOKVNO", BOOKVNO)
        pram(8) = New SqlParameter("@GstDate", GstDate)
        Dim dt As DataTable = DAL.SqlHelper.ExecuteDataset(DAL.SqlHelper.GetConnection, CommandType.StoredProcedure, "POPup_UNIT", pram).Tables(0)
        Return dt
    End Function

    ''' <summary>
    ''' Unit_Id is supplied by the caller through the model rather than generated here, and is sent
    ''' alongside the name, IsActive, Remark and Is_Rate.
    ''' </summary>
    Public Function Insert(ByVal objPro As M_Unit_Model) As Long
        Dim p_Retval As New SqlParameter("@RetVal", 0)
        ' @RetVal starts at 0 as InputOutput, and its value after the call is the result. A NULL
        ' there would make Convert.ToInt64 throw InvalidCastException.
        p_Retval.Direction = ParameterDirection.InputOutput
        Dim pram(5) As SqlParameter
        pram(0) = New SqlParameter("@Unit_Id", objPro.Unit_Id)
        pram(1) = New SqlParameter("@Unit_Name", objPro.Unit_Name)
        pram(2) = New SqlParameter("@IsActive", objPro.IsActive)
        pram(3) = New SqlParameter("@Remark", objPro.Remark)
        pram(4) = New SqlParameter("@Is_Rate", objPro.Is_Rate)
        pram(5) = p_Retval
        DAL.SqlHelper.ExecuteNonQuery(DAL.SqlHelper.GetConnection, CommandType.StoredProcedure, "M_Unit_Insert", pram)
        Return Convert.ToInt64(p_Retval.Value)
    End Function

    Public Function Update(ByVal objPro As M_Unit_Model) As Long
        Dim p_Retval As New SqlParameter("@RetVal", 0)
        p_Retval.Direction = ParameterDirection.InputOutput
        Dim pram(5) As SqlParameter
        pram(0) = New SqlParameter("@Unit_Id", objPro.Unit_Id)
        pram(1) = New SqlParameter("@Unit_Name", objPro.Unit_Name)
        pram(2) = New SqlParameter("@IsActive", objPro.IsActive)
        pram(3) = New SqlParameter("@Remark", objPro.Remark)
        pram(4) = New SqlParameter("@Is_Rate", objPro.Is_Rate)
        pram(5) = p_Retval
        DAL.SqlHelper.ExecuteNonQuery(DAL.SqlHelper.GetConnection, CommandType.StoredProcedure, "M_Unit_Update", pram)
        Return Convert.ToInt64(p_Retval.Value)
    End Function

    ''' <summary>
    ''' Sends only the unit id and returns the status as Int32 rather than Int64.
    ''' </summary>
    Public Shared Function Delete(ByVal _Unit_Id As Integer) As Integer
        Dim p_Retval As New SqlParameter("@RetVal", 0)
        p_Retval.Direction = ParameterDirection.InputOutput
        Dim pram(1) As SqlParameter
        pram(0) = New SqlParameter("@Unit_Id", _Unit_Id)
        pram(1) = p_Retval
        DAL.SqlHelper.ExecuteNonQuery(DAL.SqlHelper.GetConnection, CommandType.StoredProcedure, "M_Unit_Delete", pram)
        Return Convert.ToInt32(p_Retval.Value)
    End Function

    ''' <summary>
    ''' Sends the search text only, with no company id, and returns the first result set.
    ''' </summary>
    Public Shared Function GetDataTable(ByVal SearchParam As String) As DataTable
        Dim pram(0) As SqlParameter
        pram(0) = New SqlParameter("@SearchParam", SearchParam)
        Dim dt As DataTable = DAL.SqlHelper.ExecuteDataset(DAL.SqlHelper.GetConnection, CommandType.StoredProcedure, "M_Unit_GetData", pram).Tables(0)
        Return dt
    End Function

    ''' <summary>
    ''' Reads the first cell the same way as M_Item_Group.GetMaxNo. No rows throws on Rows(0), and a
    ''' NULL cell becomes an empty string that Convert.ToInt32 rejects with FormatException.
    ''' </summary>
    Public Shared Function GetMaxNo() As Integer
        Dim dt As DataTable = DAL.SqlHelper.ExecuteDataset(DAL.SqlHelper.GetConnection, CommandType.StoredProcedure, "M_Unit_GetMaxOrder").Tables(0)
        Return Convert.ToInt32(dt.Rows(0).Item(0).ToString)
    End Function
End Class
