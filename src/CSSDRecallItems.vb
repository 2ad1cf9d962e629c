Namespace Cylaza.Sysatro.CAS.Core
    ''' <summary>
    ''' One recalled kit row to mark, change or clear: found by item code, batch no and outlet.
    ''' </summary>
    Public Class CSSDRecallItems
        Public Property ActionTaken As String
        Public Property Remarks As String
        Public Property ActUSCode As String
        Public Property Itemcode As String
        Public Property Batchno As String
        Public Property Stnslno As String
        ' "1" updates the marking (UpdateMarkRecallItems).
        Public Property editmode As String
        ' "1" clears the marking (UpdateMarkRecallItems).
        Public Property deletemode As String
    End Class
End Namespace
