' Wraps the M_Item_* stored procedures and a few lookups for items. Each method packs its
' arguments into a SqlParameter array and hands it to DAL.SqlHelper, except GetPartyLast_Detail
' and GetUQC, which open their own SqlConnection and run text queries. Every write method (the two
' Multy methods, Insert, Update and Delete) returns the status read back from an InputOutput
' @RetVal parameter. Every read returns a DataTable. The four write methods that take a model are
' instance methods reading an M_Item_Model, while Delete and the lookups are Shared and keep no
' state. Many calls add the current company from CommonDAL.Get_gCompId rather than taking it from
' the caller.
Imports Model
Imports DAL
Imports System.Data.SqlClient
Imports System.Data

Public Class M_Item

    ''' <summary>
    ''' Sends the whole detail DataTable in one call. SqlClient treats a DataTable value as a
    ''' table-valued parameter, so its columns must match the table type the procedure declares.
    ''' Unlike M_Item_Multy_Update, this method also passes the year from CommonDAL.Get_gYearId.
    ''' </summary>
    Public Function MultyItemInsert(ByVal objPro As M_Item_Model) As Long
        Dim p_Retval As New SqlParameter("@RetVal", 0)
        ' @RetVal starts at 0 and goes out as InputOutput, so the procedure can overwrite it, and
        ' whatever it holds after the call becomes the result. If the procedure sets it to NULL,
        ' Convert.ToInt64 throws InvalidCastException.
        p_Retval.Direction = ParameterDirection.InputOutput
        ' A VB array bound is the last index, so pram(3) holds four parameters at indices 0 to 3.
        ' Adding a parameter means raising the bound as well.
        Dim pram(3) As SqlParameter
        pram(0) = New SqlParameter("@Comp_Id", CommonDAL.Get_gCompId)
        pram(1) = New SqlParameter("@YEARID", CommonDAL.Get_gYearId)
        pram(2) = New SqlParameter("@Dt_Detail", objPro._Dt_Detail)
        pram(3) = p_Retval
        DAL.SqlHelper.ExecuteNonQuery(DAL.SqlHelper.GetConnection, CommandType.StoredProcedure, "M_Item_Multy_Insert", pram)
        Return Convert.ToInt64(p_Retval.Value)
    End Function

    ''' <summary>
    ''' Sends the same table-valued detail as MultyItemInsert but passes only the company, with no
    ''' year. Parameters bind by name, so their order differing from the insert does not matter.
    ''' </summary>
    Public Function M_Item_Multy_Update(ByVal objPro As M_Item_Model) As Long
        Dim p_Retval As New SqlParameter("@RetVal", 0)
        p_Retval.Direction = ParameterDirection.InputOutput
        Dim pram(2) As SqlParameter
        pram(0) = New SqlParameter("@Dt_Detail", objPro._Dt_Detail)
        pram(1) = New SqlParameter("@Comp_Id", CommonDAL.Get_gCompId)
        pram(2) = p_Retval
        DAL.SqlHelper.ExecuteNonQuery(DAL.SqlHelper.GetConnection, CommandType.StoredProcedure, "M_Item_Multy_Update", pram)
        Return Convert.ToInt64(p_Retval.Value)
    End Function

    ''' <summary>
    ''' Maps each M_Item_Model field to the same-named parameter of M_Item_Insert. The company comes
    ''' from CommonDAL.Get_gCompId, not from the model. _Dt_Detail goes along as a table-valued
    ''' parameter, so the item row and its detail rows reach the procedure in a single call.
    ''' </summary>
    Public Function Insert(ByVal objPro As M_Item_Model) As Long
        Dim p_Retval As New SqlParameter("@RetVal", 0)
        p_Retval.Direction = ParameterDirection.InputOutput
        ' There are thirty-six slots: 35 field parameters at indices 0 to 34, then @RetVal at 35.
        Dim pram(35) As SqlParameter
        pram(0) = New SqlParameter("@Item_Name", objPro.Item_Name)
        pram(1) = New SqlParameter("@Item_Code", objPro.Item_Code)
        pram(2) = New SqlParameter("@Item_Group_Id", objPro.Item_Group_Id)
        pram(3) = New SqlParameter("@Item_Group_Id1", objPro.Item_Group_Id1)
        pram(4) = New SqlParameter("@Item_Group_Id2", objPro.Item_Group_Id2)
        pram(5) = New SqlParameter("@Item_Group_Id3", objPro.Item_Group_Id3)
        pram(6) = New SqlParameter("@Unit_Id", objPro.Unit_Id)
        pram(7) = New SqlParameter("@Gst", objPro.Gst)
        pram(8) = New SqlParameter("@CESS", objPro.CESS)
        pram(9) = New SqlParameter("@HSN_No", objPro.HSN_No)
        pram(10) = New SqlParameter("@Opn_Bal", objPro.Opn_Bal)
        pram(11) = New SqlParameter("@Opn_Bal1", objPro.Opn_Bal1)
        pram(12) = New SqlParameter("@Unit_Id1", objPro.Unit_Id1)
        pram(13) = New SqlParameter("@Opn_Rate", objPro.Opn_Rate)
        pram(14) = New SqlParameter("@Rate_Formula", objPro.Rate_Formula)
        pram(15) = New SqlParameter("@Rate_Per", objPro.Rate_Per)
        pram(16) = New SqlParameter("@Purchase_Rate", objPro.Purchase_Rate)
        pram(17) = New SqlParameter("@MRP", objPro.MRP)
        pram(18) = New SqlParameter("@Sale_Rate", objPro.Sale_Rate)
        pram(19) = New SqlParameter("@Minimum_Level", objPro.Minimum_Level)
        pram(20) = New SqlParameter("@Maximum_Level", objPro.Maximum_Level)
        pram(21) = New SqlParameter("@Sale_Purchase", objPro.Sale_Purchase)
        pram(22) = New SqlParameter("@Packing", objPro.Packing)
        pram(23) = New SqlParameter("@Remarks", objPro.Remarks)
        pram(24) = New SqlParameter("@Remarks1", objPro.Remarks1)
        pram(25) = New SqlParameter("@Remarks2", objPro.Remarks2)
        pram(26) = New SqlParameter("@Remarks3", objPro.Remarks3)
        pram(27) = New SqlParameter("@Batch_Id", objPro.Batch_Id)
        pram(28) = New SqlParameter("@Company_Id", CommonDAL.Get_gCompId)
        pram(29) = New SqlParameter("@UQC", objPro.UQC)
        pram(30) = New SqlParameter("@Item_Type", objPro.Item_Type)
        pram(31) = New SqlParameter("@Sale_Gross_Rate", objPro.Sale_Gross_Rate)
        pram(32) = New SqlParameter("@Cut", objPro.Cut)
        pram(33) = New SqlParameter("@Dt_Detail", objPro._Dt_Detail)
        pram(34) = New SqlParameter("@Is_Active", objPro.Is_Active)
        pram(35) = p_Retval

        DAL.SqlHelper.ExecuteNonQuery(DAL.SqlHelper.GetConnection, CommandType.StoredProcedure, "M_Item_Insert", pram)
        Return Convert.ToInt64(p_Retval.Value)
    End Function

    ''' <summary>
    ''' Passes only the search text, with no company id, and returns the first result set; any
    ''' further result sets are dropped.
    ''' </summary>
    Public Shared Function POPup_QualityGROUP(ByVal SearchParam As String) As DataTable
        Dim pram(0) As SqlParameter
        pram(0) = New SqlParameter("@SearchParam", SearchParam)
        Dim dt As DataTable = DAL.SqlHelper.ExecuteDataset(DAL.SqlHelper.GetConnection, CommandType.StoredProcedure, "POPup_QualityGROUP", pram).Tables(0)
        Return dt
    End Function

    ''' <summary>
    ''' Sends the search text, the quality, location, color, size, D_VNO and book ids, and a date
    ''' string, all scoped by company. M_Unit.POPup_UNIT takes the identical argument list.
    ''' </summary>
    Public Shared Function POPup_Quality(ByVal SearchParam As String, ByVal QualityId As Integer, ByVal LocationId As Integer, ByVal ColorId As Integer, ByVal SizeId As Integer, ByVal D_VNO As Integer, ByVal BOOKVNO As Integer, ByVal GstDate As String) As DataTable
        Try
            Dim pram(8) As SqlParameter
            pram(0) = New SqlParameter("@SearchParam", SearchParam)
            pram(1) = New SqlParameter("@CompId", CommonDAL.Get_gCompId)

            pram(2) = New SqlParameter("@QualityId", QualityId)
            pram(3) = New SqlParameter("@LocationId", LocationId)
            pram(4) = New SqlParameter("@ColorId", ColorId)
            pram(5) = New SqlParameter("@SizeId", SizeId)
            pram(6) = New SqlParameter("@D_VNO", D_VNO)
            pram(7) = New SqlParameter("@BOOKVNO", BOOKVNO)
            ' GstDate is sent as a string parameter, not a DateTime.
            pram(8) = New SqlParameter("@GstDate", GstDate)
            Dim dt As DataTable = DAL.SqlHelper.ExecuteDataset(DAL.SqlHelper.GetConnection, CommandType.StoredProcedure, "POPup_Quality", pram).Tables(0)
            Return dt
        Catch ex As Exception
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Returns the D_Trans rate, gross rate and four remark columns for the latest line matching
    ''' party, quality, book and company. The subquery takes MAX(D_VNO) over the same join and
    ''' filters, and the outer query keeps the rows that carry that D_VNO.
    ''' </summary>
    Public Shared Function GetPartyLast_Detail(ByVal ACCODE As Integer, ByVal QualityId As Integer, ByVal BVNO As Integer) As DataTable
        Dim Conn As New SqlConnection(DAL.SqlHelper.GetConnection)
        Try
            If Conn.State = ConnectionState.Closed Then
                Conn.Open()
            End If
            Dim cmd As New SqlCommand()
            With cmd
                .Connection = Conn

                .CommandType = CommandType.Text
                ' The integer arguments are concatenated into the text. For example, BVNO 3,
                ' QualityId 5 and ACCODE 12 produce "bookvno=3 and QUALVNO=5 and ACCODE=12" in
                ' both the outer query and the subquery. When nothing matches, MAX yields NULL, IN
                ' matches no row, and an empty table with the six columns comes back.
                .CommandText = "select D_Trans.RATE,D_Trans.REMARK1,D_Trans.REMARK2,D_Trans.REMARK3,D_Trans.REMARK4,D_Trans.GROSSRATE from D_Trans join M_Trans on M_Trans.VNO=D_Trans.TRANVNO where bookvno=" & BVNO & " and QUALVNO=" & QualityId & " and ACCODE=" & ACCODE & " and M_trans.compcode=" & CommonDAL.Get_gCompId & " and d_vno in (select max(D_VNO) from D_Trans join M_Trans on M_Trans.VNO=D_Trans.TRANVNO where bookvno=" & BVNO & " and QUALVNO=" & QualityId & " and ACCODE=" & ACCODE & " and M_trans.compcode=" & CommonDAL.Get_gCompId & ")"
                .ExecuteNonQuery()
            End With
            ' The table is filled from this reader. The connection is closed only after dt.Load
            ' has consumed every row.
            Dim dr As SqlDataReader = cmd.ExecuteReader()
            Dim dt As New DataTable()
            dt.Load(dr)
            If Conn.State = ConnectionState.Open Then
                Conn.Close()
            End If
            Return dt
        Catch ex As Exception
            ' On any error the connection is closed before the exception is rethrown, so a failed
            ' query does not leave it open.
            Conn.Close()
            Throw
        End Try

    End Function


    ''' <summary>
    ''' Returns the first result set of Get_RateFormula for one quality id and a date string. Unlike
    ''' the popups, it sends no company id.
    ''' </summary>
    Public Shared Function GetRateFormula(ByVal QualityId As Integer, ByVal GstDate As String) As DataTable
        Dim pram(1) As SqlParameter
        pram(0) = New SqlParameter("@QualityId", QualityId)
        pram(1) = New SqlParameter("@GstDate", GstDate)

        Dim dt As DataTable = DAL.SqlHelper.ExecuteDataset(DAL.SqlHelper.GetConnection, CommandType.StoredProcedure, "Get_RateFormula", pram).Tables(0)
        Return dt
    End Function

    Public Function Update(ByVal objPro As M_Item_Model) As Long
        Dim p_Retval As New SqlParameter("@RetVal", 0)
        p_Retval.Direction = ParameterDirection.InputOutput
        ' There are thirty-seven slots: @Item_Id, the 35 fields shared with Insert, then @RetVal
        ' at index 36.
        Dim pram(36) As SqlParameter
        pram(0) = New SqlParameter("@Item_Id", objPro.Item_Id)
        pram(1) = New SqlParameter("@Item_Name", objPro.Item_Name)
        pram(2) = New SqlParameter("@Item_Code", objPro.Item_Code)
        pram(3) = New SqlParameter("@Item_Group_Id", objPro.Item_Group_Id)
        pram(4) = New SqlParameter("@Item_Group_Id1", objPro.Item_Group_Id1)
        pram(5) = New SqlParameter("@Item_Group_Id2", objPro.Item_Group_Id2)
        pram(6) = New SqlParameter("@Item_Group_Id3", objPro.Item_Group_Id3)
        pram(7) = New SqlParameter("@Unit_Id", objPro.Unit_Id)
        pram(8) = New SqlParameter("@Gst", objPro.Gst)
        pram(9) = New SqlParameter("@CESS", objPro.CESS)
        pram(10) = New SqlParameter("@HSN_No", objPro.HSN_No)
        pram(11) = New SqlParameter("@Opn_Bal", objPro.Opn_Bal)
        pram(12) = New SqlParameter("@Opn_Bal1", objPro.Opn_Bal1)
        pram(13) = New SqlParameter("@Unit_Id1", objPro.Unit_Id1)
        pram(14) = New SqlParameter("@Opn_Rate", objPro.Opn_Rate)
        pram(15) = New SqlParameter("@Rate_Formula", objPro.Rate_Formula)
        pram(16) = New SqlParameter("@Rate_Per", objPro.Rate_Per)
        pram(17) = New SqlParameter("@Purchase_Rate", objPro.Purchase_Rate)
        pram(18) = New SqlParameter("@MRP", objPro.MRP)
        pram(19) = New SqlParameter("@Sale_Rate", objPro.Sale_Rate)
        pram(20) = New SqlParameter("@Minimum_Level", objPro.Minimum_Level)
        pram(21) = New SqlParameter("@Maximum_Level", objPro.Maximum_Level)
        pram(22) = New SqlParameter("@Sale_Purchase", objPro.Sale_Purchase)
        pram(23) = New SqlParameter("@Packing", objPro.Packing)
        pram(24) = New SqlParameter("@Remarks", objPro.Remarks)
        pram(25) = New SqlParameter("@Remarks1", objPro.Remarks1)
        pram(26) = New SqlParameter("@Remarks2", objPro.Remarks2)
        pram(27) = New SqlParameter("@Remarks3", objPro.Remarks3)
        pram(28) = New SqlParameter("@Batch_Id", objPro.Batch_Id)
        pram(29) = New SqlParameter("@Company_Id", CommonDAL.Get_gCompId)
        pram(30) = New SqlParameter("@UQC", objPro.UQC)
        pram(31) = New SqlParameter("@Item_Type", objPro.Item_Type)
        pram(32) = New SqlParameter("@Sale_Gross_Rate", objPro.Sale_Gross_Rate)
        pram(33) = New SqlParameter("@Cut", objPro.Cut)
        pram(34) = New SqlParameter("@Dt_Detail", objPro._Dt_Detail)
        pram(35) = New SqlParameter("@Is_Active", objPro.Is_Active)
        pram(36) = p_Retval

        DAL.SqlHelper.ExecuteNonQuery(DAL.SqlHelper.GetConnection, CommandType.StoredProcedure, "M_Item_Update", pram)
        Return Convert.ToInt64(p_Retval.Value)
    End Function

    Public Shared Function Delete(ByVal _Item_Id As Integer) As Integer
        Dim p_Retval As New SqlParameter("@RetVal", 0)
        p_Retval.Direction = ParameterDirection.InputOutput
        Dim pram(1) As SqlParameter
        pram(0) = New SqlParameter("@Item_Id", _Item_Id)
        pram(1) = p_Retval
        DAL.SqlHelper.ExecuteNonQuery(DAL.SqlHelper.GetConnection, CommandType.StoredProcedure, "M_Item_Delete", pram)
        Return Convert.ToInt32(p_Retval.Value)
    End Function

    ''' <summary>
    ''' Filters by the search text within the current company and returns the first result set of
    ''' M_Item_GetData.
    ''' </summary>
    Public Shared Function GetDataTable(ByVal SearchParam As String) As DataTable
        Dim pram(1) As SqlParameter
        pram(0) = New SqlParameter("@SearchParam", SearchParam)
        pram(1) = New SqlParameter("@CompId", CommonDAL.Get_gCompId)
        Dim dt As DataTable = DAL.SqlHelper.ExecuteDataset(DAL.SqlHelper.GetConnection, CommandType.StoredProcedure, "M_Item_GetData", pram).Tables(0)
        Return dt
    End Function

    ''' <summary>
    ''' Lists each distinct UQC value found on items, returned twice as UQC_Id and UQC_Name, so both
    ''' columns hold the same text.
    ''' </summary>
    Public Shared Function GetUQC(ByVal SearchParam As String) As DataTable
        Dim Conn As New SqlConnection(DAL.SqlHelper.GetConnection)
        Try
            If Conn.State = ConnectionState.Closed Then
                Conn.Open()
            End If
            Dim cmd As New SqlCommand()
            With cmd
                .Connection = Conn

                .CommandType = CommandType.Text
                ' The three-part table name reads M_Item from the named database whatever database
                ' the connection string selects. There is no company filter, so values from all
                ' companies appear.
                .CommandText = "SELECT distinct UQC[UQC_Id],UQC[UQC_Name]  FROM [GAINW].[dbo].[M_Item]"
                .ExecuteNonQuery()
            End With
            Dim dr As SqlDataReader = cmd.ExecuteReader()
            Dim dt As New DataTable()
            dt.Load(dr)
            If Conn.State = ConnectionState.Open Then
                Conn.Close()
            End If
            Return dt
        Catch ex As Exception
            Conn.Close()
            Throw
        End Try

    End Function

    ''' <summary>
    ''' Returns the first result set of M_Item_GSTRATE_GetData for one item id and a date string,
    ''' with no company id.
    ''' </summary>
    Public Shared Function GetGSTTable(ByVal Item_Id As Integer, ByVal dDate As String) As DataTable
        Dim pram(1) As SqlParameter
        pram(0) = New SqlParameter("@Item_Id", Item_Id)
        pram(1) = New SqlParameter("@Date", dDate)

        Dim dt As DataTable = DAL.SqlHelper.ExecuteDataset(DAL.SqlHelper.GetConnection, CommandType.StoredProcedure, "M_Item_GSTRATE_GetData", pram).Tables(0)

        Return dt
    End Function
End Class
