' Maps brand records onto the M_BrandMaster_* stored procedures and supplies the brand lookup list
' through POPup_Brand. Save methods build a parameter array from an M_BrandMaster_Model, run it
' through SqlHelper and return whatever the procedure leaves in @RetVal. Read methods return only
' the first table of the procedure's result. No state is kept between calls, so the methods can be
' called in any order.
Imports Model
Imports System.Data
Imports System.Data.SqlClient
Imports DAL

Public Class M_BrandMaster
    ''' <summary>
    ''' Filters the popup by quality, location, brand, size and the two voucher numbers. GstDate is sent
    ''' as text, so its format must be one the procedure accepts.
    ''' </summary>
    Public Shared Function POPup_Brand(ByVal SearchParam As String, ByVal QualityId As Integer, ByVal LocationId As Integer, ByVal BrandId As Integer, ByVal SizeId As Integer, D_VNO As Integer, BOOKVNO As Integer, GstDate As String) As DataTable
        ' The company is read from CommonDAL rather than passed in, so the procedure always
        ' receives the current company, not one chosen by the caller; the integer filters go
        ' through unchanged, 0 included.
        Dim params() As SqlParameter = {
                  New SqlParameter("@SearchParam", SearchParam),
                  New SqlParameter("@CompId", CommonDAL.Get_gCompId),
                  New SqlParameter("@QualityId", QualityId),
                  New SqlParameter("@LocationId", LocationId),
                 New SqlParameter("@BrandId", BrandId),
                 New SqlParameter("@SizeId", SizeId),
                 New SqlParameter("@D_VNO", D_VNO),
                 New SqlParameter("@BOOKVNO", BOOKVNO),
                 New SqlParameter("@GstDate", GstDate)
                  }
        ' Only Tables(0) is kept; any further result sets from POPup_Brand are dropped, and a
        ' procedure returning none makes this line throw IndexOutOfRangeException.
        POPup_Brand = SqlHelper.ExecuteDataset(SqlHelper.GetConnection, CommandType.StoredProcedure, "POPup_Brand", params).Tables(0)
    End Function
    Public Function Insert(ByVal objPro As M_BrandMaster_Model) As Long
        ' InputOutput lets the procedure overwrite the starting 0; if it leaves it alone, Insert
        ' returns 0, and if it sets NULL, Convert.ToInt64 throws.
        Dim pRetVal As New SqlParameter("@RetVal", 0)
        pRetVal.Direction = ParameterDirection.InputOutput
        ' Company_Id here comes from the model, unlike POPup_Brand, which sends CommonDAL's
        ' current company.
        Dim params() As SqlParameter = {
                 New SqlParameter("@Brand_Name", objPro.Brand_Name),
                 New SqlParameter("@Company_Id", objPro.Company_Id),
                 New SqlParameter("@Remark", objPro.Remark),
                 New SqlParameter("@Active", objPro.Active),
                pRetVal
        }
        SqlHelper.ExecuteNonQuery(SqlHelper.GetConnection, CommandType.StoredProcedure, "M_BrandMaster_Insert", params)
        Insert = Convert.ToInt64(pRetVal.Value)
    End Function

    Public Function Update(ByVal objPro As M_BrandMaster_Model) As Long
        Dim pRetVal As New SqlParameter("@RetVal", 0)
        pRetVal.Direction = ParameterDirection.InputOutput
        ' Brand_Id identifies the row; every other field is sent again in full, so the model must
        ' carry all current values, not just the changed ones.
        Dim params() As SqlParameter = {
                 New SqlParameter("@Brand_Id", objPro.Brand_Id),
                 New SqlParameter("@Brand_Name", objPro.Brand_Name),
                 New SqlParameter("@Company_Id", objPro.Company_Id),
                 New SqlParameter("@Remark", objPro.Remark),
                 New SqlParameter("@Active", objPro.Active),
                 pRetVal
        }
        SqlHelper.ExecuteNonQuery(SqlHelper.GetConnection, CommandType.StoredProcedure, "M_BrandMaster_Update", params)
        Update = Convert.ToInt64(pRetVal.Value)
    End Function
    Public Shared Function Delete(ByVal _Brand_Id As Integer) As Integer
        Dim pRetVal As New SqlParameter("@RetVal", 0)
        pRetVal.Direction = ParameterDirection.InputOutput
        Dim params() As SqlParameter = {
            New SqlParameter("@Brand_Id", _Brand_Id),
            pRetVal
        }
        SqlHelper.ExecuteNonQuery(SqlHelper.GetConnection, CommandType.StoredProcedure, "M_BrandMaster_Delete", params)
        ' Narrowed to Integer: a returned number beyond Int32 range makes Convert.ToInt32 throw
        ' OverflowException.
        Delete = Convert.ToInt32(pRetVal.Value)
    End Function
    Public Shared Function GetDataTable(ByVal SearchParam As String) As DataTable
        Dim params() As SqlParameter = {
    New SqlParameter("@SearchParam", SearchParam)
   }
        ' Returns the first table only; an empty result set collection makes Tables(0) throw
        ' IndexOutOfRangeException.
        GetDataTable = SqlHelper.ExecuteDataset(SqlHelper.GetConnection, CommandType.StoredProcedure, "M_BrandMaster_GetData", params).Tables(0)
    End Function
End Class
