' Stores and reads saved grid layouts, kept as bytes, in util_LAYOUT, keyed by form name, grid
' type (LayoutType), user number and layout name. An instance fixes the form, grid type and user
' that every query reuses. The listing methods supply the Ids and names that
' RestoreLayoutFromDatabase and DeleteLayout take. SaveLayout writes through a stored procedure,
' while reads and deletes run inline parameterized SQL, and errors are rethrown.
Imports DAL
Imports System.IO
Imports System.Data.SqlClient
Public Class Util_LayoutDAL
    Private Property FormName As String
    Private Property GridType As String
    Private Property UserId As Integer

    ''' <summary>
    ''' UserId stays 0 with this constructor, so the user-filtered queries look for USERNO = 0.
    ''' </summary>
    Public Sub New(m_FormName As String, m_GridType As String)
        Me.FormName = m_FormName
        Me.GridType = m_GridType
    End Sub

     Public Sub New(m_FormName As String, m_GridType As String, _UserId As Integer)
        Me.FormName = m_FormName
        Me.GridType = m_GridType
        Me.UserId = _UserId
    End Sub

    Public Function GetLayouts() As DataSet
        Dim output As DataSet
        Try
            Dim param() As SqlParameter = {
                New SqlParameter("@USERNO", Me.UserId),
                New SqlParameter("@FORMNAME", Me.FormName),
                New SqlParameter("@GridType", Me.GridType)
                }
            ' Selected and ShowWatermark always come back as false bits, and a missing
            ' DefaultLayout reads as 0, so defaults sort first. UserName is a correlated lookup
            ' and is NULL when the user is not in M_Users.
            output = SqlHelper.ExecuteDataset(SqlHelper.GetConnection, CommandType.Text, "SELECT Convert(bit,0) Selected,(Select Full_Name From dbo.M_Users where dbo.M_Users.UserID=util_LAYOUT.UserNo) UserName,UserNo,LayoutName,isnull(defaultlayout,0) 'DefaultLayout',convert(bit,0) ShowWatermark,isLandScape FROM util_LAYOUT WHERE (USERNO=@USERNO) AND FORMNAME=@FORMNAME AND LAYOUTTYPE=@GridType ORDER BY DEFAULTLAYOUT DESC ", param)
        Catch ex As Exception
            Throw ex
        End Try
        Return output
    End Function

    Public Function GetLayouts(isNonRequired As Boolean) As DataSet
        Try
            Dim param() As SqlParameter = {
                New SqlParameter("@USERNO", Me.UserId),
                New SqlParameter("@FORMNAME", Me.FormName),
                New SqlParameter("@GridType", Me.GridType)
                }
            ' A synthetic '[Default]' row with Id -1 and DefaultLayout 1 is joined to the user's
            ' own layouts and to those others marked isShared, so the list is never empty. UNION
            ' also drops exact duplicate rows. Sorting by DefaultLayout descending, then
            ' LayoutName, keeps stored defaults beside the synthetic row at the top.
            GetLayouts = SqlHelper.ExecuteDataset(SqlHelper.GetConnection, CommandType.Text, "SELECT  '[Default]' LayoutName , 1 DefaultLayout ,-1 Id , CONVERT(BIT, 0) ShowWatermark , 0 isLandScape , '' UserName " & _
                                                                                             "UNION " & _
                                                                                             "SELECT  util_LAYOUT.LayoutName , ISNULL(util_LAYOUT.defaultlayout, 0) 'DefaultLayout' , util_LAYOUT.Id , ISNULL(util_LAYOUT.ShowWatermark, 0) ShowWatermark , util_LAYOUT.isLandScape , dbo.M_Users.Full_Name AS Short_Name FROM    util_LAYOUT WITH (NOLOCK) LEFT JOIN dbo.M_Users WITH (NOLOCK) ON dbo.M_Users.UserID= util_LAYOUT.UserNo WHERE   ( USERNO = @USERNO OR isShared = 1    )" & _
                                                            "AND FORMNAME = @FORMNAME AND LAYOUTTYPE = @GridType ORDER BY DEFAULTLAYOUT DESC , LayoutName  ", param)


        Catch ex As Exception
            Throw
        End Try
    End Function

    Public Function RestoreLayoutFromDatabase(_Id As Integer) As DataSet

        Try
            Dim param() As SqlParameter = {
                New SqlParameter("@Id", _Id)}
            ' Looks up by Id alone, with no form or user check. NULL watermark and orientation
            ' flags come back as 0.
            RestoreLayoutFromDatabase = SqlHelper.ExecuteDataset(SqlHelper.GetConnection, CommandType.Text, "SELECT LAYOUT,isnull(ShowWatermark,0) ShowWatermark,isnull(isLandScape,0) isLandScape FROM UTIL_LAYOUT WHERE Id=@Id ", param)
        Catch
            Throw
        End Try

    End Function

    Public Sub SaveLayout(LayoutName As String, Layout_UserNo As Integer, isShared As Boolean, DefaultLayout As Boolean, ms As MemoryStream, ShowWatermark As Boolean, p_isLandScape As Integer)
        Try
            Dim param() As SqlParameter = {
                New SqlParameter("@USERNO", Me.UserId),
                New SqlParameter("@FORMNAME", Me.FormName),
                New SqlParameter("@LayoutType", Me.GridType),
                New SqlParameter("@Layout", ms.ToArray()),
                New SqlParameter("@DefaultLayout", DefaultLayout),
                New SqlParameter("@isShared", isShared),
                New SqlParameter("@ShowWatermark", ShowWatermark),
                New SqlParameter("@isLandScape", p_isLandScape),
                New SqlParameter("@LayoutName", LayoutName)}
            SqlHelper.ExecuteNonQuery(SqlHelper.GetConnection, CommandType.StoredProcedure, "util_Layout_SaveLayout", param)
        Catch
            Throw
        End Try

    End Sub
    Public Sub DeleteLayout(LayoutName As String, Layout_userNo As Integer)
        Try
            Dim param() As SqlParameter = {
                New SqlParameter("@USERNO", Layout_userNo),
                New SqlParameter("@FORMNAME", Me.FormName),
                New SqlParameter("@LayoutType", Me.GridType),
                New SqlParameter("@LayoutName", LayoutName)}
            ' A row is removed only when user, form, grid type and name all match. The user number
            ' comes from the argument, not the instance, so another user's layout can be targeted.
            SqlHelper.ExecuteNonQuery(SqlHelper.GetConnection, CommandType.Text, "Delete From  util_Layout Where UserNo=@UserNo and FormName=@FormName and LayoutName=@LayoutName and LayoutType=@LayoutType", param)
        Catch
            Throw
        End Try

    End Sub
End Class
