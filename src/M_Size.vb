' Serves size records. POPup_Size runs a lookup procedure filtered by the current company and a
' set of caller ids. The other methods send model fields as named parameters and return either
' @RetVal or the first result table. The company id is not a parameter of POPup_Size; it is read
' from Get_gCompId each time the method runs, so the rows depend on what that returns at that
' moment.
Imports System.Data
Imports System.Data.SqlClient
Imports DAL
Imports DAL.SQLHelper
Imports DAL.CommonDAL

Public Class M_Size
    ''' <summary>
    ''' Every id is passed straight through, and nothing here treats 0 or negative values specially,
    ''' so any meaning of those values belongs to the procedure.
    ''' </summary>
    Public Shared Function POPup_Size(ByVal SearchParam As String, ByVal QualityId As Int32, ByVal LocationId As Int32, ByVal ColorId As Int32, ByVal SizeId As Int32, ByVal D_VNO As Integer, ByVal BOOKVNO As Integer, ByVal GstDate As String) As DataTable
        Dim sqlprm() As SqlParameter = {New SqlParameter("@SearchParam", SearchParam), _
                                        New SqlParameter("@CompId", Get_gCompId), _
                                        New SqlParameter("@QualityId", QualityId), _
                                        New SqlParameter("@LocationId", LocationId), _
                                        New SqlParameter("@ColorId", ColorId), _
                                        New SqlParameter("@SizeId", SizeId), _
                                        New SqlParameter("@D_VNO", D_VNO), _
                                        New SqlParameter("@BOOKVNO", BOOKVNO), _
                                        New SqlParameter("@GstDate", GstDate)}
        ' Tables(0) throws if the procedure returns no result set, while an empty match gives zero
        ' rows.
        Dim DT As DataTable = SqlHelper.ExecuteDataset(GetConnection, CommandType.StoredProcedure, "POPup_Size", sqlprm).Tables(0)
        POPup_Size = DT
    End Function

    Public Function Insert(ByVal objPro As Model.M_Size_Model) As Int64
        Dim _RetVal As New SqlParameter("@RetVal", 0)
        _RetVal.Direction = ParameterDirection.InputOutput

        ' Insert and Update send the same seven values including Size_Id, so the caller fills the
        ' key before inserting. Length, Width and Quantity take their SQL types from the model
        ' properties' .NET types.
        Dim sqlprm() As SqlParameter = {New SqlParameter("@Size_Id", objPro.Size_Id), _
                                        New SqlParameter("@Size_Name", objPro.Size_Name), _
                                        New SqlParameter("@IsActive", objPro.IsActive), _
                                        New SqlParameter("@Remark", objPro.Remark), _
                                        New SqlParameter("@Length", objPro.Length), _
                                        New SqlParameter("@Width", objPro.Width), _
                                        New SqlParameter("@Quantity", objPro.Quantity), _
                                        _RetVal}

        SqlHelper.ExecuteNonQuery(GetConnection, CommandType.StoredProcedure, "M_Size_Insert", sqlprm)

        ' A DBNull @RetVal makes Convert.ToInt64 throw InvalidCastException.
        Dim lngRetID As Int64 = Convert.ToInt64(_RetVal.Value)
        Return lngRetID
    End Function

    Public Function Update(ByVal objPro As Model.M_Size_Model) As Int64
        Dim _RetVal As New SqlParameter("@RetVal", 0)
        _RetVal.Direction = ParameterDirection.InputOutput

        Dim sqlprm() As SqlParameter = {New SqlParameter("@Size_Id", objPro.Size_Id), _
                                        New SqlParameter("@Size_Name", objPro.Size_Name), _
                                        New SqlParameter("@IsActive", objPro.IsActive), _
                                        New SqlParameter("@Remark", objPro.Remark), _
                                        New SqlParameter("@Length", objPro.Length), _
                                        New SqlParameter("@Width", objPro.Width), _
                                        New SqlParameter("@Quantity", objPro.Quantity), _
                                        _RetVal}

        SqlHelper.ExecuteNonQuery(GetConnection, CommandType.StoredProcedure, "M_Size_Update", sqlprm)

        Dim lngRetID As Int64 = Convert.ToInt64(_RetVal.Value)
        Return lngRetID
    End Function


    Public Shared Function Delete(ByVal _Size_Id As Int32) As Int32
        Dim _RetVal As New SqlParameter("@RetVal", 0)
        _RetVal.Direction = ParameterDirection.InputOutput

        Dim sqlprm() As SqlParameter = {New SqlParameter("@Size_Id", _Size_Id), _RetVal}
        SqlHelper.ExecuteNonQuery(GetConnection, CommandType.StoredProcedure, "M_Size_Delete", sqlprm)

        ' Narrowing to Int32 throws OverflowException for a @RetVal above Int32.MaxValue.
        Delete = Convert.ToInt32(_RetVal.Value)
    End Function

    Public Shared Function GetDataTable(ByVal SearchParam As String) As DataTable
        Dim sqlprm() As SqlParameter = {New SqlParameter("@SearchParam", SearchParam)}
        Dim DT As DataTable = SqlHelper.ExecuteDataset(GetConnection, CommandType.StoredProcedure, "M_Size_GetData", sqlprm).Tables(0)
        Return DT
    End Function

    Public Shared Function GetMaxNo() As Int32
        Dim DT_Max As DataTable = SqlHelper.ExecuteDataset(GetConnection, CommandType.StoredProcedure, "M_Size_GetMaxOrder").Tables(0)
        ' The first cell is read as text and parsed, so 15 gives "15" and then 15. A NULL cell
        ' gives an empty string and a FormatException, and a table with no rows throws at Rows(0).
        GetMaxNo = Convert.ToInt32(DT_Max.Rows(0)(0).ToString)
    End Function

End Class
