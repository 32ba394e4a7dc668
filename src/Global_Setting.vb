' Saves the settings held in a Global_Setting_Model through the Global_Setting_Insert procedure
' and reads them back through Global_Setting_GetData. Company and year are not taken from the
' model but read from CommonDAL at call time.
Imports Model
Imports System.Data
Imports System.Data.SqlClient
Imports DAL

Public Class Global_Setting
    Public Function Insert(ByVal objPro As Global_Setting_Model) As Long
        ' @RetVal is InputOutput, so the starting 0 is sent in and whatever the procedure assigns
        ' is readable from pRetVal.Value after execution; if it assigns nothing, Insert returns 0.
        Dim pRetVal As New SqlParameter("@RetVal", 0)
        pRetVal.Direction = ParameterDirection.InputOutput
        ' The current company and year are added at the end, so the same model saved under a
        ' different current company or year is sent with those values instead.
        Dim params() As SqlParameter = {
                  New SqlParameter("@Add1", objPro.Add1),
                 New SqlParameter("@Add2", objPro.Add2),
                 New SqlParameter("@Less1", objPro.Less1),
                 New SqlParameter("@Less2", objPro.Less2),
                 New SqlParameter("@Less3", objPro.Less3),
                 New SqlParameter("@Add1R", objPro.Add1R),
                  New SqlParameter("@Add2R", objPro.Add2R),
                 New SqlParameter("@Less1R", objPro.Less1R),
                 New SqlParameter("@Less2R", objPro.Less2R),
                 New SqlParameter("@Less3R", objPro.Less3R),
                 New SqlParameter("@UpdtOld", objPro.UpdtOld),
                   New SqlParameter("@ROUNDOFFJVNAME", objPro.ROUNDOFFJVNAME),
                   New SqlParameter("@ROUNDOFFJVYN", objPro.ROUNDOFFJVYN),
                              New SqlParameter("@STOCKVIEW", objPro.STOCKVIEW),
                              New SqlParameter("@BALANCEVIEW", objPro.BALANCEVIEW),
                              New SqlParameter("@ITEMMASTERREMARKS", objPro.ITEMMASTERREMARKS),
                               New SqlParameter("@ITEMMASTERREMARKSVAL", objPro.ITEMMASTERREMARKSVAL),
                 New SqlParameter("@COMPCODE", CommonDAL.Get_gCompId),
                 New SqlParameter("@YEARID", CommonDAL.Get_gYearId),
                pRetVal
        }
        SqlHelper.ExecuteNonQuery(SqlHelper.GetConnection, CommandType.StoredProcedure, "Global_Setting_Insert", params)
        ' This is read only after ExecuteNonQuery returns; a NULL left in @RetVal makes
        ' Convert.ToInt64 throw InvalidCastException.
        Insert = Convert.ToInt64(pRetVal.Value)
    End Function
    Public Shared Function GetDataTable(ByVal SearchParam As String) As DataSet
        Dim params() As SqlParameter = {
    New SqlParameter("@SearchParam", SearchParam)
   }
        ' The whole DataSet is returned, not just Tables(0) as in the other GetDataTable methods,
        ' so the caller picks the table and every result set stays available.
        GetDataTable = SqlHelper.ExecuteDataset(SqlHelper.GetConnection, CommandType.StoredProcedure, "Global_Setting_GetData", params)
    End Function
End Class
