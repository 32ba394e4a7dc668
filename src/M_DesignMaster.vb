' Maps design records onto the M_DesignMaster_* stored procedures and feeds the design lookup list
' through POPup_Design. Insert and Update take an M_DesignMaster_Model and return the procedure's
' @RetVal as Long. Delete returns it as Integer. Reads hand back the first result table.
Imports Model
Imports System.Data
Imports System.Data.SqlClient
Imports DAL

Public Class M_DesignMaster
    Public Shared Function POPup_Design(ByVal SearchParam As String, ByVal QualityId As Integer, ByVal LocationId As Integer, ByVal DesignId As Integer, ByVal SizeId As Integer, D_VNO As Integer, BOOKVNO As Integer, GstDate As String) As DataTable
        ' It takes the same filter set as the brand popup, with DesignId in place of BrandId; the
        ' company comes from CommonDAL, and GstDate is sent as text, not as a date value.
        Dim params() As SqlParameter = {
                New SqlParameter("@SearchParam", SearchParam),
                  New SqlParameter("@CompId", CommonDAL.Get_gCompId),
                  New SqlParameter("@QualityId", QualityId),
                  New SqlParameter("@LocationId", LocationId),
                 New SqlParameter("@DesignId", DesignId),
                 New SqlParameter("@SizeId", SizeId),
                New SqlParameter("@D_VNO", D_VNO),
                 New SqlParameter("@BOOKVNO", BOOKVNO),
                 New SqlParameter("@GstDate", GstDate)
                  }
        ' Only the first result table is kept; if the procedure returns no result set, Tables(0)
        ' throws IndexOutOfRangeException.
        POPup_Design = SqlHelper.ExecuteDataset(SqlHelper.GetConnection, CommandType.StoredProcedure, "POPup_Design", params).Tables(0)
    End Function
    Public Function Insert(ByVal objPro As M_DesignMaster_Model) As Long
        ' Starting at 0 with InputOutput means a procedure that never sets @RetVal makes Insert
        ' return 0.
        Dim pRetVal As New SqlParameter("@RetVal", 0)
        pRetVal.Direction = ParameterDirection.InputOutput
        Dim params() As SqlParameter = {
                 New SqlParameter("@Design_Name", objPro.Design_Name),
                 New SqlParameter("@Company_Id", objPro.Company_Id),
                 New SqlParameter("@Remark", objPro.Remark),
                 New SqlParameter("@Active", objPro.Active),
                pRetVal
        }
        SqlHelper.ExecuteNonQuery(SqlHelper.GetConnection, CommandType.StoredProcedure, "M_DesignMaster_Insert", params)
        Insert = Convert.ToInt64(pRetVal.Value)
    End Function

    Public Function Update(ByVal objPro As M_DesignMaster_Model) As Long
        Dim pRetVal As New SqlParameter("@RetVal", 0)
        pRetVal.Direction = ParameterDirection.InputOutput
        ' Design_Id selects the row; the other four values repeat Insert's list, so all of them
        ' must be filled even when unchanged.
        Dim params() As SqlParameter = {
                 New SqlParameter("@Design_Id", objPro.Design_Id),
                 New SqlParameter("@Design_Name", objPro.Design_Name),
                 New SqlParameter("@Company_Id", objPro.Company_Id),
                 New SqlParameter("@Remark", objPro.Remark),
                 New SqlParameter("@Active", objPro.Active),
                 pRetVal
        }
        SqlHelper.ExecuteNonQuery(SqlHelper.GetConnection, CommandType.StoredProcedure, "M_DesignMaster_Update", params)
        Update = Convert.ToInt64(pRetVal.Value)
    End Function
    Public Shared Function Delete(ByVal _Design_Id As Integer) As Integer
        Dim pRetVal As New SqlParameter("@RetVal", 0)
        pRetVal.Direction = ParameterDirection.InputOutput
        Dim params() As SqlParameter = {
            New SqlParameter("@Design_Id", _Design_Id),
            pRetVal
        }
        SqlHelper.ExecuteNonQuery(SqlHelper.GetConnection, CommandType.StoredProcedure, "M_DesignMaster_Delete", params)
        ' A returned value outside Int32 range makes Convert.ToInt32 throw OverflowException.
        Delete = Convert.ToInt32(pRetVal.Value)
    End Function
    Public Shared Function GetDataTable(ByVal SearchParam As String) As DataTable
        Dim params() As SqlParameter = {
    New SqlParameter("@SearchParam", SearchParam)
   }
        ' Takes Tables(0) only; further result sets are discarded.
        GetDataTable = SqlHelper.ExecuteDataset(SqlHelper.GetConnection, CommandType.StoredProcedure, "M_DesignMaster_GetData", params).Tables(0)
    End Function
End Class
