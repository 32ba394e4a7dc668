''' <summary>
''' Conversions of values that come back from the database.
''' </summary>
Public Class Gain
    ''' <summary>Nothing and DBNull read as False; numbers as False for 0; text as True/False or a number.</summary>
    Public Function ToBoolean(ByVal value As Object) As Boolean
        If value Is Nothing OrElse IsDBNull(value) Then Return False
        Return CBool(value)
    End Function
End Class
