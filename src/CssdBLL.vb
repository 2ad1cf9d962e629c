Imports System.Configuration
Imports Cylaza.Sysatro.CAS.Core
Imports Npgsql

Namespace Cylaza.Sysatro.CAS.Domain
    ''' <summary>
    ''' Reads and writes the markings of recalled CSSD kits (CSSD_RECALLKITS) in PostgreSQL.
    ''' A row is marked when its action taken is set.
    ''' </summary>
    Public Class CssdBLL

        ' The columns of the marking list and the marked view, numbered in the order given.
        Private Const RecallColumns As String = "SELECT ROW_NUMBER() OVER (ORDER BY {0}) AS ""Sl No"", r.it_code AS ""Item Code"", i.itc_desc AS ""Item Name"", " &
            "s.stn_name AS ""Outlet"", r.itc_batchno AS ""Batch No"", r.rkc_qty AS ""Total"", r.rkc_returnedqty AS ""Returned"", " &
            "r.rkc_qty - r.rkc_returnedqty AS ""Pending"", r.rkc_recallreason AS ""Recall Reason"", TO_CHAR(r.rkc_recalldate,'DD/MM/YYYY') AS ""Recalled Date"", " &
            "r.rkc_actiontaken AS ""Action Taken"", r.rkc_remarks AS ""Remarks"", r.stn_slno AS ""STN_SLNO"", " &
            "r.rkc_returnedqty AS ""CountCSSD"", r.rkc_qty - r.rkc_returnedqty AS ""CountOTH"" " &
            "FROM cssd_recallkits r LEFT JOIN item_master i ON i.it_code = r.it_code LEFT JOIN station_master s ON s.stn_slno = r.stn_slno "

        Private Const RowKey As String = " WHERE it_code = @itcode AND itc_batchno = @batchno AND stn_slno = @stnslno"
        Private Const MarkSql As String = "UPDATE cssd_recallkits SET rkc_actiontaken = @action, rkc_remarks = @remarks, rkc_actuscode = @user, rkc_actdate = LOCALTIMESTAMP" & RowKey
        Private Const ClearSql As String = "UPDATE cssd_recallkits SET rkc_actiontaken = NULL, rkc_remarks = NULL, rkc_actuscode = NULL, rkc_actdate = NULL" & RowKey

        ''' <summary>
        ''' The unmarked recalled kits, oldest recall first.
        ''' </summary>
        Public Function GetRecallItemsforMarking() As DataTable
            Return Fill(String.Format(RecallColumns,"r.rkc_recalldate, r.rkc_slno") & "WHERE r.rkc_actiontaken IS NULL ORDER BY 1")
        End Function

        ''' <summary>
        ''' The kits marked from fromDate to toDate, both days included.
        ''' </summary>
        Public Function GetRecallItemMarkingView(ByVal fromDate As Date,ByVal toDate As Date) As DataTable
            Return Fill(String.Format(RecallColumns,"r.rkc_actdate, r.rkc_slno") & "WHERE r.rkc_actiontaken IS NOT NULL AND r.rkc_actdate::date BETWEEN @fromdate AND @todate ORDER BY 1",
                        New NpgsqlParameter("fromdate",fromDate.Date),New NpgsqlParameter("todate",toDate.Date))
        End Function

        ''' <summary>
        ''' The marked rows of one item and batch, one per outlet, for the edit list.
        ''' </summary>
        Public Function GetRecallItemForEdit(ByVal itemCode As String,ByVal batchNo As String) As DataTable
            Return Fill("SELECT r.it_code AS ""IT_CODE"", i.itc_desc AS ""ITC_DESC"", r.itc_batchno AS ""ITC_BATCHNO"", r.stn_slno AS ""STN_SLNO"", " &
                        "r.rkc_recallreason AS ""RKC_RECALLREASON"", r.rkc_actiontaken AS ""RKC_ACTIONTAKEN"", r.rkc_remarks AS ""RKC_REMARKS"" " &
                        "FROM cssd_recallkits r LEFT JOIN item_master i ON i.it_code = r.it_code " &
                        "WHERE r.rkc_actiontaken IS NOT NULL AND r.it_code = @itcode AND r.itc_batchno = @batchno ORDER BY r.stn_slno, r.rkc_slno",
                        New NpgsqlParameter("itcode",itemCode),New NpgsqlParameter("batchno",batchNo))
        End Function

        ''' <summary>
        ''' Marks every item of the list, in one transaction.
        ''' </summary>
        Public Function SaveMarkRecallItems(ByVal dto As CSSDRecallKitsDto) As Boolean
            Return Save(dto,False)
        End Function

        ''' <summary>
        ''' Per item, in one transaction: deletemode "1" clears the marking, else editmode "1"
        ''' updates it, else the item is left as it is.
        ''' </summary>
        Public Function UpdateMarkRecallItems(ByVal dto As CSSDRecallKitsDto) As Boolean
            Return Save(dto,True)
        End Function

        Private Function Save(ByVal dto As CSSDRecallKitsDto,ByVal byMode As Boolean) As Boolean
            Try
                Using con As NpgsqlConnection = Open()
                    Using tran As NpgsqlTransaction = con.BeginTransaction()
                        For Each item As CSSDRecallItems In dto.ItemList
                            Dim sql As String = MarkSql
                            If byMode Then
                                If item.deletemode = "1" Then
                                    sql = ClearSql
                                ElseIf item.editmode <> "1" Then
                                    Continue For
                                End If
                            End If
                            Using cmd As New NpgsqlCommand(sql,con,tran)
                                ' The page hands on text with its single quotes doubled for SQL
                                ' literals; parameters take the text as typed.
                                cmd.Parameters.AddWithValue("action",If(item.ActionTaken,"").Replace("''","'"))
                                cmd.Parameters.AddWithValue("remarks",If(item.Remarks,"").Replace("''","'"))
                                cmd.Parameters.AddWithValue("user",If(item.ActUSCode,""))
                                cmd.Parameters.AddWithValue("itcode",item.Itemcode)
                                cmd.Parameters.AddWithValue("batchno",item.Batchno)
                                cmd.Parameters.AddWithValue("stnslno",CInt(item.Stnslno))
                                cmd.ExecuteNonQuery()
                            End Using
                        Next
                        tran.Commit()
                    End Using
                End Using
                Return True
            Catch ex As Exception
                Dim _Gen As New GenFunction
                _Gen.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message,ex,"","")
                Return False
            End Try
        End Function

        Private Function Fill(ByVal sql As String,ByVal ParamArray parameters() As NpgsqlParameter) As DataTable
            Dim dt As New DataTable
            Using con As NpgsqlConnection = Open()
                Using cmd As New NpgsqlCommand(sql,con)
                    cmd.Parameters.AddRange(parameters)
                    Using da As New NpgsqlDataAdapter(cmd)
                        da.Fill(dt)
                    End Using
                End Using
            End Using
            Return dt
        End Function

        Private Function Open() As NpgsqlConnection
            Dim con As New NpgsqlConnection(ConfigurationManager.ConnectionStrings("CAS").ConnectionString)
            con.Open()
            Return con
        End Function
    End Class
End Namespace
