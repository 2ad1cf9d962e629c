' Lets users mark recalled kits with the action taken and remarks, list already-marked recalls for
' a date range, and edit the marked entries for one item and batch. Three client panels
' (divItemCall, divItemCallView, divItemCallEdit) are switched by registered scripts, and each
' script also writes hdnStatus, which btSave_ServerClick reads to choose between saving new marks
' ('N') and updating edited ones ('E'). The edit grid keeps its unsaved changes only in hidden
' fields, so each row command rebuilds a DataTable from those fields and rebinds it. CheckCount
' runs after most postbacks to set which pending rows may be edited.
Imports System
Imports System.Collections.Generic
Imports System.Linq
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls
Imports Cylaza.Sysatro.CAS.Domain
Imports Cylaza.Sysatro.CAS.Core

Partial Class CSSD_MarkRecallKits
    Inherits System.Web.UI.Page
    Implements System.Web.SessionState.IRequiresSessionState
    ''' <summary>
    ''' One helper instance per page request, used for the session check, logging and registering
    ''' client scripts.
    ''' </summary>
    Dim _genFun As New GenFunction
    ''' <summary>
    ''' On the first request this checks the session, defaults the date range to the last seven
    ''' days, binds the pending and marked repeaters, and then sets which pending rows may be
    ''' edited. Any failure is logged and the page still renders.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object,ByVal e As System.EventArgs) Handles Me.Load
        If Not Page.IsPostBack Then
            Try
                _genFun.CheckSession()
                ' InvariantCulture keeps the text in "dd/MM/yyyy" on any server culture.
                ' fillMarkedView parses the boxes with the same pattern, so the two formats must
                ' stay in step. For example, if today is the 10th of a month, From gets the 3rd.
                Me.txtFrom.Value = DateTime.Now.AddDays(-7).ToString("dd/MM/yyyy",System.Globalization.CultureInfo.InvariantCulture)
                Me.txtTo.Value = DateTime.Now.ToString("dd/MM/yyyy",System.Globalization.CultureInfo.InvariantCulture)
                fillRecallRepeater()
                fillMarkedView()
                CheckCount()
            Catch ex As Exception
                _genFun.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl,ex,"","")
            End Try
        End If
        ' Registered outside the IsPostBack check, so updateDates runs on every request, postbacks
        ' included.
        _genFun.RunScript(Me,"updateDates();",True)
    End Sub

    Public Function fillMarkedViewEdit() As Boolean
        Dim dt As New DataTable
        Dim objBLL As New CssdBLL
        dt = objBLL.GetRecallItemMarkingView(Nothing,Nothing)
        If dt.Rows.Count > 0 Then
        End If
    End Function
    ''' <summary>
    ''' Reads the two date boxes, checks the range, and binds the marked recalls in that range to
    ''' rptView. It returns True only when rows came back; the callers on this page discard the
    ''' result.
    ''' </summary>
    Private Function fillMarkedView() As Boolean
        Dim dt As New DataTable
        Dim objBLL As New CssdBLL
        Dim msg As String = ""
        ' The warning fires only when both boxes are empty. A single empty box goes on to
        ' conversion.
        If (String.IsNullOrEmpty(Me.txtFrom.Value) And String.IsNullOrEmpty(Me.txtTo.Value)) Then
            _genFun.RunScript(Me,"ShowError('Warning','Please select a valid date range.');",True)
            Return False
        Else
            Dim fdate As Date
            Dim todate As Date

            ' Converts into fdate and todate by reference, using the same pattern that Page_Load
            ' writes.
            _genFun.ConvertToDate(Me.txtFrom.Value,fdate,"dd/MM/yyyy")
            _genFun.ConvertToDate(Me.txtTo.Value,todate,"dd/MM/yyyy")

            ' Equal dates pass this check, so a single-day range is allowed.
            If fdate > todate Then
                _genFun.RunScript(Me,"ShowError('Warning','To date must be greater than From date.');",True)
                Return False
            Else
                dt = objBLL.GetRecallItemMarkingView(fdate,todate)
            End If

            If dt.Rows.Count > 0 Then
                Me.rptView.DataSource = dt
                Me.rptView.DataBind()
                Return True
            Else
                ' The empty result is bound first, then fillnothingView rebinds rptView to a
                ' zero-row table whose columns are fixed.
                Me.rptView.DataSource = dt
                Me.rptView.DataBind()
                fillnothingView()

                Return False
            End If
        End If
    End Function

    ''' <summary>
    ''' Builds a zero-row table with display-style column names for rptView and binds it. On error
    ''' it logs and returns False.
    ''' </summary>
    Private Function fillnothingView() As Boolean
        Try
            Dim dt As New DataTable
            dt.Columns.Add("Sl No")
            dt.Columns.Add("Item Code")
            dt.Columns.Add("Item Name")
            dt.Columns.Add("Outlet")
            dt.Columns.Add("Batch No")
            dt.Columns.Add("Returned")
            dt.Columns.Add("Pending")
            dt.Columns.Add("Recall Reason")
            dt.Columns.Add("Recalled Date")
            dt.Columns.Add("Action Taken")
            dt.Columns.Add("Remarks")

            rptView.DataSource = dt
            rptView.DataBind()
            Return True
        Catch ex As Exception
            Dim _Gen As New GenFunction
            _Gen.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl,ex,"","")
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Same as fillnothingView but for the pending repeater rptItemcall, with an extra Total
    ''' column.
    ''' </summary>
    Private Function fillnothing() As Boolean
        Try
            Dim dt As New DataTable
            dt.Columns.Add("Sl No")
            dt.Columns.Add("Item Code")
            dt.Columns.Add("Item Name")
            dt.Columns.Add("Outlet")
            dt.Columns.Add("Batch No")
            dt.Columns.Add("Total")
            dt.Columns.Add("Returned")
            dt.Columns.Add("Pending")
            dt.Columns.Add("Recall Reason")
            dt.Columns.Add("Recalled Date")
            dt.Columns.Add("Action Taken")
            dt.Columns.Add("Remarks")

            rptItemcall.DataSource = dt
            rptItemcall.DataBind()
            Return True
        Catch ex As Exception
            Dim _Gen As New GenFunction
            _Gen.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl,ex,"","")
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Zero-row placeholder for the edit repeater, with a shorter column set.
    ''' </summary>
    Private Function fillnothingViewEdit() As Boolean
        Try
            Dim dt As New DataTable
            dt.Columns.Add("Sl No")
            dt.Columns.Add("Item Name")
            dt.Columns.Add("Outlet")
            dt.Columns.Add("Batch No")
            dt.Columns.Add("Recall Reason")
            dt.Columns.Add("Recalled Date")
            dt.Columns.Add("Action Taken")
            dt.Columns.Add("Remarks")

            rptItemcallEdit.DataSource = dt
            rptItemcallEdit.DataBind()
            Return True
        Catch ex As Exception
            Dim _Gen As New GenFunction
            _Gen.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl,ex,"","")
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Walks each pending row and reads its two hidden counts with Val, which yields 0 for blank or
    ''' non-numeric text. Only hdnCountOTH decides the outcome: 0 leaves the action and remarks
    ''' boxes and the select checkbox usable, while any other value disables all three. Because this
    ''' state is not rebuilt by data binding, the page calls this after binding and on most postback
    ''' paths.
    ''' </summary>
    Sub CheckCount()
        Dim hdncountCSSD As Integer = 0
        Dim hdnCountOTH As Integer = 0
        If rptItemcall.Items.Count > 0 Then
            With Me.rptItemcall
                For i As Int32 = 0 To rptItemcall.Items.Count - 1
                    ' hdncountCSSD is read here but does not take part in the decision below.
                    hdncountCSSD = Val(Trim(CType(.Items(i).FindControl("hdncountCSSD"),HtmlInputHidden).Value))
                    hdnCountOTH = Val(Trim(CType(.Items(i).FindControl("hdnCountOTH"),HtmlInputHidden).Value))
                    If hdnCountOTH = 0 Then
                        CType(.Items(i).FindControl("txtActTaken"),HtmlTextArea).Disabled = False
                        CType(.Items(i).FindControl("txtReamrks"),HtmlTextArea).Disabled = False
                        CType(.Items(i).FindControl("chkSelect"),CheckBox).Enabled = True
                    Else
                        CType(.Items(i).FindControl("txtActTaken"),HtmlTextArea).Disabled = True
                        CType(.Items(i).FindControl("txtReamrks"),HtmlTextArea).Disabled = True
                        CType(.Items(i).FindControl("chkSelect"),CheckBox).Enabled = False
                    End If
                Next
            End With
        End If
    End Sub
    ''' <summary>
    ''' Loads the items awaiting marking into rptItemcall. SetDataTable is registered in both
    ''' branches, so the client script runs whether or not rows came back.
    ''' </summary>
    Sub fillRecallRepeater()
        Dim dt As New DataTable
        Dim objBLL As New CssdBLL
        dt = objBLL.GetRecallItemsforMarking()
        If dt.Rows.Count > 0 Then
            Me.rptItemcall.DataSource = dt
            Me.rptItemcall.DataBind()
            _genFun.RunScript(Me,"SetDataTable();",True)
        Else
            ' Clears the binding, then fillnothing binds a zero-row table with the pending grid's
            ' columns.
            Me.rptItemcall.DataSource = Nothing
            Me.rptItemcall.DataBind()
            fillnothing()
            _genFun.RunScript(Me,"SetDataTable();",True)
        End If
    End Sub


    ''' <summary>
    ''' Saves according to hdnStatus. 'N' collects checked pending rows and calls
    ''' SaveMarkRecallItems. 'E' collects every edit-grid row and calls UpdateMarkRecallItems. Any
    ''' other status, such as 'V' set by the search and previous buttons, only reruns CheckCount.
    ''' Every early exit reruns CheckCount, because otherwise the disabled state of the pending rows
    ''' would be lost.
    ''' </summary>
    Protected Sub btSave_ServerClick(ByVal sender As Object,ByVal e As System.EventArgs) Handles btSave.ServerClick
        Dim selectItem As New CheckBox

        Dim chksel As Boolean




        Dim objreq As New CSSDRecallKitsDto

        Dim recallItemList As New List(Of Cylaza.Sysatro.CAS.Core.CSSDRecallItems)
        Dim objItemDet As Cylaza.Sysatro.CAS.Core.CSSDRecallItems
        Dim objEditItemDet As Cylaza.Sysatro.CAS.Core.CSSDRecallItems
        Dim objBLL As New CssdBLL
        Dim blRet As Boolean = False
        Try
            If Trim(hdnStatus.Value) = "N" Then
                If rptItemcall.Items.Count > 0 Then
                    ' First pass only detects whether any row is checked, stopping at the first
                    ' one found.
                    For i As Integer = 0 To rptItemcall.Items.Count - 1
                        selectItem = CType(rptItemcall.Items(i).FindControl("chkSelect"),CheckBox)
                        If selectItem.Checked Then
                            chksel = True
                            Exit For
                        End If
                    Next
                    If chksel = False Then
                        _genFun.RunScript(Me,"ShowError('Warning','Please select one item ');",True)
                        CheckCount()
                        Exit Sub
                    End If

                    ' Second pass builds the list. A checked row with an empty action box aborts
                    ' the whole save before anything reaches the BLL, so a partly filled list is
                    ' never sent.
                    For X As Int32 = 0 To rptItemcall.Items.Count - 1

                        If CType(rptItemcall.Items(X).FindControl("chkSelect"),CheckBox).Checked Then
                            If CType(rptItemcall.Items(X).FindControl("txtActTaken"),HtmlTextArea).Value = "" Then
                                _genFun.RunScript(Me,"ShowError('Warning','Please enter action taken...');",True)
                                CheckCount()
                                Exit Sub
                            Else

                                objItemDet = New Cylaza.Sysatro.CAS.Core.CSSDRecallItems
                                ' Single quotes are doubled, then the text is trimmed, before it
                                ' is stored on the item.
                                objItemDet.ActionTaken = Trim(CType(rptItemcall.Items(X).FindControl("txtActTaken"),HtmlTextArea).Value.Replace("'","''"))
                                objItemDet.Remarks = Trim(CType(rptItemcall.Items(X).FindControl("txtReamrks"),HtmlTextArea).Value.Replace("'","''"))
                                ' The acting user comes from the session value "UserCode".
                                objItemDet.ActUSCode = CType(Session("UserCode"),String)
                                ' Item code, batch number and serial number come from hidden
                                ' fields bound in each repeater row.
                                objItemDet.Itemcode = Trim(CType(rptItemcall.Items(X).FindControl("hdnitcode"),HtmlInputHidden).Value)
                                objItemDet.Batchno = Trim(CType(rptItemcall.Items(X).FindControl("hdnbatchno"),HtmlInputHidden).Value)
                                objItemDet.Stnslno = Trim(CType(rptItemcall.Items(X).FindControl("hdnslno"),HtmlInputHidden).Value)
                                ' Empty edit and delete flags mark these as new entries. The edit
                                ' branch instead forwards the grid's hidEdit and hidRemove values.
                                objItemDet.editmode = ""
                                objItemDet.deletemode = ""
                                recallItemList.Add(objItemDet)

                            End If
                        End If

                    Next
                Else
                    _genFun.RunScript(Me,"ShowError('Warning','No Data to Save.');",True)
                    CheckCount()
                    Exit Sub
                End If


                objreq.ItemList = recallItemList

                If rptItemcall.Items.Count > 0 Then
                    blRet = objBLL.SaveMarkRecallItems(objreq)

                Else
                    blRet = False
                    _genFun.RunScript(Me,"ShowError('Warning','No Data to Save.');",True)
                    CheckCount()
                    Exit Sub
                End If

                If blRet = True Then
                    _genFun.RunScript(Me,"ShowError('Info','Data saved successfully');",True)
                    ' After a successful save, rptItemcall is reloaded from
                    ' GetRecallItemsforMarking and the rows are locked again.
                    fillRecallRepeater()
                    CheckCount()
                Else
                    _genFun.RunScript(Me,"ShowError('Warning','Sorry, Unable to save...Something went wrong ');",True)
                    CheckCount()
                    Exit Sub
                End If
            ElseIf Trim(hdnStatus.Value) = "E" Then
                If rptItemcallEdit.Items.Count > 0 Then

                    ' Every edit row is checked and sent, including rows flagged for removal.
                    ' ItemDataBound hides those rows, but they still sit in Items.
                    For X As Int32 = 0 To rptItemcallEdit.Items.Count - 1

                        If CType(rptItemcallEdit.Items(X).FindControl("hdnActTaken"),HtmlInputHidden).Value = "" Then
                            _genFun.RunScript(Me,"ShowError('Warning','Please enter action taken...');",True)
                            CheckCount()
                            ' The panel script restores the edit view and sets hdnStatus to 'E',
                            ' so the next save takes the edit branch again.
                            _genFun.RunScript(Me,"$('#divItemCall').hide();$('#divItemCallView').hide();$('#divItemCallEdit').show();$('#btnPrevious').show(); $('#hdnStatus').val('E');$('#btSave').show();",True)
                            Exit Sub
                        Else

                            objEditItemDet = New Cylaza.Sysatro.CAS.Core.CSSDRecallItems
                            objEditItemDet.ActionTaken = Trim(CType(rptItemcallEdit.Items(X).FindControl("hdnActTaken"),HtmlInputHidden).Value.Replace("'","''"))
                            objEditItemDet.Remarks = Trim(CType(rptItemcallEdit.Items(X).FindControl("hdnRemarks"),HtmlInputHidden).Value.Replace("'","''"))
                            objEditItemDet.ActUSCode = CType(Session("UserCode"),String)
                            objEditItemDet.Itemcode = Trim(CType(rptItemcallEdit.Items(X).FindControl("hdnitcode"),HtmlInputHidden).Value)
                            objEditItemDet.Batchno = Trim(CType(rptItemcallEdit.Items(X).FindControl("hdnbatchno"),HtmlInputHidden).Value)
                            objEditItemDet.Stnslno = Trim(CType(rptItemcallEdit.Items(X).FindControl("hdnstnslno"),HtmlInputHidden).Value)
                            ' hidEdit and hidRemove are set through the row commands (EditMode 1
                            ' on an in-place edit, RemoveMode 1 on delete) and are passed to the
                            ' BLL unchanged.
                            objEditItemDet.editmode = CType(rptItemcallEdit.Items(X).FindControl("hidEdit"),HtmlInputHidden).Value
                            objEditItemDet.deletemode = CType(rptItemcallEdit.Items(X).FindControl("hidRemove"),HtmlInputHidden).Value
                            recallItemList.Add(objEditItemDet)

                        End If


                    Next
                Else
                    _genFun.RunScript(Me,"ShowError('Warning','No Data to Save.');",True)
                    CheckCount()
                    Exit Sub
                End If


                objreq.ItemList = recallItemList


                If rptItemcallEdit.Items.Count > 0 Then
                    blRet = objBLL.UpdateMarkRecallItems(objreq)

                Else
                    blRet = False
                    _genFun.RunScript(Me,"ShowError('Warning','No Data to Save.');",True)

                    CheckCount()
                    _genFun.RunScript(Me,"$('#divItemCall').hide();$('#divItemCallView').hide();$('#divItemCallEdit').show();$('#btnPrevious').show(); $('#hdnStatus').val('E');$('#btSave').show();",True)
                    Exit Sub
                End If

                ' On success the edit panel stays open and the grid is not reloaded, so it keeps
                ' showing what was just sent.
                If blRet = True Then
                    _genFun.RunScript(Me,"ShowError('Info','Data saved successfully');",True)
                    CheckCount()
                    _genFun.RunScript(Me,"$('#divItemCall').hide();$('#divItemCallView').hide();$('#divItemCallEdit').show();$('#btnPrevious').show(); $('#hdnStatus').val('E');$('#btSave').show();",True)

                Else
                    _genFun.RunScript(Me,"ShowError('Warning','Sorry, Unable to save...Something went wrong ');",True)
                    _genFun.RunScript(Me,"$('#divItemCall').hide();$('#divItemCallView').hide();$('#divItemCallEdit').show();$('#btnPrevious').show(); $('#hdnStatus').val('E');$('#btSave').show();",True)
                    Exit Sub
                End If
            End If
            ' Reached after either branch succeeds, and when hdnStatus is neither 'N' nor 'E'.
            CheckCount()
        Catch ex As Exception
            Dim _Gen As New GenFunction
            _Gen.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl,ex,"","")
            CheckCount()
        End Try
    End Sub

    ''' <summary>
    ''' Rebinds the marked list for the current date boxes and shows the view panel. hdnStatus
    ''' becomes 'V', which makes btSave do nothing but CheckCount.
    ''' </summary>
    Protected Sub btnSearch_Click(ByVal sender As Object,ByVal e As System.EventArgs) Handles btnSearch.Click
        fillMarkedView()
        _genFun.RunScript(Me,"$('#divItemCall').hide();$('#divItemCallView').show(); $('#divItemCallEdit').hide();$('#btnPrevious').hide(); $('#hdnStatus').val('V');$('#btSave').hide();",True)
    End Sub

    ''' <summary>
    ''' Loads the marked entries for the item code and batch held in hdnitcode1 and hdnbatchcode. It
    ''' adds the serial and flag columns the edit template reads, then shows the edit panel with
    ''' hdnStatus set to 'E'.
    ''' </summary>
    Protected Sub btnEdit_ServerClick(ByVal sender As Object,ByVal e As System.EventArgs) Handles btnEdit.ServerClick

        Dim dt As New DataTable
        Dim objBLL As New CssdBLL
        Dim dr As DataRow
        Dim tempSlno As Integer = 0

        dt = objBLL.GetRecallItemForEdit(hdnitcode1.Value,hdnbatchcode.Value)
        If dt.Rows.Count > 0 Then
            dt.Columns.Add("SLno")
            dt.Columns.Add("EditMode")
            dt.Columns.Add("RemoveMode")
            dt.Columns.Add("SaveMode")


            For i As Integer = 0 To dt.Rows.Count - 1
                dr = dt.NewRow()
                tempSlno = tempSlno + 1
                dr("SlNo") = tempSlno

                ' Rows are numbered 1..n in query order, with all three flags set to 0. The row
                ' commands match their CommandArgument against each row's hidSLno.
                dt.Rows(i)("slno") = tempSlno
                dt.Rows(i)("EditMode") = 0
                dt.Rows(i)("RemoveMode") = 0
                dt.Rows(i)("SaveMode") = 0


            Next

            Me.rptItemcallEdit.DataSource = dt
            Me.rptItemcallEdit.DataBind()
        Else
            ' With no rows, a placeholder table keeps the edit repeater bound.
            Me.rptItemcallEdit.DataSource = Nothing
            Me.rptItemcallEdit.DataBind()
            fillnothingViewEdit()

        End If
        _genFun.RunScript(Me,"$('#divItemCall').hide();$('#divItemCallView').hide();$('#divItemCallEdit').show();$('#btnPrevious').show(); $('#hdnStatus').val('E');$('#btSave').show();",True)
    End Sub

    ''' <summary>
    ''' Handles the edit grid's commands. Because the grid's working state lives only in each row's
    ''' hidden fields, AddRow and DeleteRow copy every rendered row into a fresh DataTable, change
    ''' it, and rebind. The footer item holds the entry form that AddRow reads and EditRow and
    ''' clearBaseRow fill. Every path that does not exit early ends by rerunning CheckCount and
    ''' reshowing the edit panel.
    ''' </summary>
    Protected Sub rptItemcallEdit_ItemCommand(ByVal source As Object,ByVal e As System.Web.UI.WebControls.RepeaterCommandEventArgs) Handles rptItemcallEdit.ItemCommand
        Try
            Dim dr As DataRow
            Dim dT As DataTable
            Dim Slno As Integer = 0
            Dim tempSlno As Integer = 0
            dT = New DataTable
            Slno = 0
            tempSlno = 0
            Dim _Gen As New GenFunction
            ' These column names are what the rebuild loops and the footer code fill. They must
            ' match the fields the edit template binds, since this table replaces the one from
            ' btnEdit_ServerClick.
            dT.Columns.Add("SLno")
            dT.Columns.Add("IT_CODE")
            dT.Columns.Add("ITC_DESC")
            dT.Columns.Add("ITC_BATCHNO")
            dT.Columns.Add("STN_SLNO")
            dT.Columns.Add("RKC_RECALLREASON")

            dT.Columns.Add("RKC_ACTIONTAKEN")
            dT.Columns.Add("RKC_REMARKS")
            dT.Columns.Add("EditMode")
            dT.Columns.Add("RemoveMode")
            dT.Columns.Add("SaveMode")

            ' Cleared on every command and set to "Y" only after AddRow has rebound the grid.
            ViewState("Added") = ""
            Select Case e.CommandName

                Case "AddRow"

                    ' Takes the repeater's last child as the footer item, which relies on the
                    ' template having a footer. FindControl then searches within that footer.
                    Dim FootItem1 As Control = rptItemcallEdit.Controls(rptItemcallEdit.Controls.Count - 1).Controls(0)
                    ' A blank action in the footer blocks the add and returns to the edit panel
                    ' without touching the grid.
                    If CType(FootItem1.FindControl("txthidActTaken"),HtmlTextArea).Value = "" Then
                        _Gen.RunScript(Me,"ShowError('Warning','Action taken cannot be blank');",True)
                        CType(FootItem1.FindControl("txthidActTaken"),HtmlTextArea).Focus()

                        CheckCount()
                        _Gen.RunScript(Me,"$('#divItemCall').hide();$('#divItemCallView').hide();$('#divItemCallEdit').show();$('#btnPrevious').show(); $('#hdnStatus').val('E');$('#btSave').show();",True)

                        Exit Sub
                    End If
                    FootItem1 = Nothing
                    With rptItemcallEdit
                        dT.Clear()
                        ' Copies each rendered row back into dT, renumbering SLno from 1 in
                        ' display order. Rows already flagged for removal are kept with their
                        ' RemoveMode, so they stay hidden and are still sent on save.
                        For i As Integer = 0 To rptItemcallEdit.Items.Count - 1
                            dr = dT.NewRow()
                            Slno = Slno + 1
                            dr("SLno") = Slno
                            dr("IT_CODE") = CType(.Items(i).FindControl("hdnitcode"),HtmlInputHidden).Value
                            dr("ITC_DESC") = CType(.Items(i).FindControl("hdnitname"),HtmlInputHidden).Value
                            dr("ITC_BATCHNO") = CType(.Items(i).FindControl("hdnbatchno"),HtmlInputHidden).Value
                            dr("STN_SLNO") = CType(.Items(i).FindControl("hdnstnslno"),HtmlInputHidden).Value
                            dr("RKC_RECALLREASON") = CType(.Items(i).FindControl("hdnrkcReason"),HtmlInputHidden).Value
                            dr("RKC_ACTIONTAKEN") = CType(.Items(i).FindControl("hdnActTaken"),HtmlInputHidden).Value
                            dr("RKC_REMARKS") = CType(.Items(i).FindControl("hdnRemarks"),HtmlInputHidden).Value
                            dr("EditMode") = CType(.Items(i).FindControl("hidEdit"),HtmlInputHidden).Value
                            dr("RemoveMode") = CType(.Items(i).FindControl("hidRemove"),HtmlInputHidden).Value
                            dr("SaveMode") = CType(.Items(i).FindControl("hidSaved"),HtmlInputHidden).Value
                            tempSlno = CType(dr("SLno"),Integer)
                            dT.Rows.Add(dr)
                        Next
                    End With
                    Dim FootItem As Control = rptItemcallEdit.Controls(rptItemcallEdit.Controls.Count - 1).Controls(0)
                    ' An in-place edit happens when the footer's serial matches an existing row
                    ' and hdnMode is 'E' (set by EditRow). That row gets EditMode 1, and hdnMode
                    ' is cleared so the next add is treated as new.
                    If Not dT.Select("SLno='" & CType(FootItem.FindControl("hidFootItemSlno"),HtmlInputHidden).Value & "'").Count = 0 And hdnMode.Value = "E" Then
                        hdnMode.Value = ""
                        dr = dT.Select("SLno='" & CType(FootItem.FindControl("hidFootItemSlno"),HtmlInputHidden).Value & "'").FirstOrDefault
                        dr("EditMode") = 1
                    ElseIf dT.Select("ITC_BATCHNO='" & CType(FootItem.FindControl("hidbatchno"),HtmlInputHidden).Value & "'").Count = 0 And
                        dT.Select("IT_CODE='" & CType(FootItem.FindControl("txthiditcode"),HtmlInputHidden).Value & "'").Count = 0 Then
                        ' Example: with rows 1 to 3 already present, a new item becomes row 4 with
                        ' all three flags 0.
                        dr = dT.NewRow()
                        Slno = Slno + 1
                        dr("SlNo") = Slno
                        dr("EditMode") = 0
                        dr("RemoveMode") = 0

                        dr("SaveMode") = 0

                    Else
                        Exit Sub
                    End If
                    ' Footer values overwrite either the matched row (edit) or the new row.
                    dr("IT_CODE") = CType(FootItem.FindControl("txthiditcode"),HtmlInputHidden).Value
                    dr("ITC_DESC") = CType(FootItem.FindControl("txthiditmename"),TextBox).Text
                    dr("ITC_BATCHNO") = CType(FootItem.FindControl("txthidbatchno"),TextBox).Text
                    dr("STN_SLNO") = CType(FootItem.FindControl("hidstnslno"),HtmlInputHidden).Value
                    dr("RKC_RECALLREASON") = CType(FootItem.FindControl("txthidrkcReason"),TextBox).Text
                    dr("RKC_ACTIONTAKEN") = CType(FootItem.FindControl("txthidActTaken"),HtmlTextArea).Value
                    dr("RKC_REMARKS") = CType(FootItem.FindControl("txthidRemarks"),HtmlTextArea).Value

                    tempSlno = CType(dr("SLno"),Integer)
                    ' The row is appended only when no existing row has the typed batch number.
                    ' For an in-place edit, dr already belongs to dT.
                    If dT.Select("ITC_BATCHNO='" & CType(FootItem.FindControl("txthidbatchno"),TextBox).Text & "'").Count = 0 Then
                        dT.Rows.Add(dr)
                    End If

                    dT.AcceptChanges()
                    rptItemcallEdit.DataSource = dT
                    rptItemcallEdit.DataBind()
                    ViewState("Added") = "Y"
                    ' Hides the footer's add image after a successful add. EditRow shows it again.
                    disabletext()
                    FootItem = Nothing
                ' Rebuilds the grid exactly as AddRow does, then marks the row whose hidSLno
                ' equals the CommandArgument. That row is kept with RemoveMode 1 and EditMode 0,
                ' so ItemDataBound hides it and a later save sends it with its delete flag.
                Case "DeleteRow"

                    With rptItemcallEdit
                        dT.Clear()
                        For i As Integer = 0 To rptItemcallEdit.Items.Count - 1
                            dr = dT.NewRow()
                            Slno = Slno + 1
                            dr("SLno") = Slno
                            dr("IT_CODE") = CType(.Items(i).FindControl("hdnitcode"),HtmlInputHidden).Value
                            dr("ITC_DESC") = CType(.Items(i).FindControl("hdnitname"),HtmlInputHidden).Value
                            dr("ITC_BATCHNO") = CType(.Items(i).FindControl("hdnbatchno"),HtmlInputHidden).Value
                            dr("STN_SLNO") = CType(.Items(i).FindControl("hdnstnslno"),HtmlInputHidden).Value
                            dr("RKC_RECALLREASON") = CType(.Items(i).FindControl("hdnrkcReason"),HtmlInputHidden).Value
                            dr("RKC_ACTIONTAKEN") = CType(.Items(i).FindControl("hdnActTaken"),HtmlInputHidden).Value
                            dr("RKC_REMARKS") = CType(.Items(i).FindControl("hdnRemarks"),HtmlInputHidden).Value
                            dr("EditMode") = CType(.Items(i).FindControl("hidEdit"),HtmlInputHidden).Value
                            dr("RemoveMode") = CType(.Items(i).FindControl("hidRemove"),HtmlInputHidden).Value
                            dr("SaveMode") = CType(.Items(i).FindControl("hidSaved"),HtmlInputHidden).Value

                            CType(.Items(i).FindControl("hidSaved"),HtmlInputHidden).Value = 0
                            If e.CommandArgument = CType(.Items(i).FindControl("hidSLno"),HtmlInputHidden).Value Then

                                dr("RemoveMode") = 1
                                dr("EditMode") = 0
                            Else
                                dr("RemoveMode") = CType(.Items(i).FindControl("hidRemove"),HtmlInputHidden).Value
                            End If
                            dT.Rows.Add(dr)

                        Next
                    End With

                    dT.AcceptChanges()
                    rptItemcallEdit.DataSource = dT
                    rptItemcallEdit.DataBind()

                ' Sets hdnMode to 'E', shows the add image, and copies the chosen row's values
                ' into the footer form. The grid itself is not rebound.
                Case "EditRow"
                    hdnMode.Value = "E"
                    enabletext()
                    With rptItemcallEdit
                        dT.Clear()
                        dr = dT.NewRow()
                        For i As Integer = 0 To rptItemcallEdit.Items.Count - 1

                            If e.CommandArgument = CType(.Items(i).FindControl("hidSLno"),HtmlInputHidden).Value Then

                                Dim FootItem As Control = rptItemcallEdit.Controls(rptItemcallEdit.Controls.Count - 1).Controls(0)
                                ' dT has just been cleared, so both Select counts are 0 here and
                                ' the footer is filled for the matched row.
                                If dT.Select("ITC_BATCHNO='" & CType(FootItem.FindControl("hidbatchno"),HtmlInputHidden).Value & "'").Count = 0 And
                                    dT.Select("IT_CODE='" & CType(FootItem.FindControl("txthiditcode"),HtmlInputHidden).Value & "'").Count = 0 Then
                                    CType(FootItem.FindControl("txthiditmename"),TextBox).Text = CType(rptItemcallEdit.Items(i).FindControl("hdnitname"),HtmlInputHidden).Value
                                    CType(FootItem.FindControl("txthiditcode"),HtmlInputHidden).Value = CType(rptItemcallEdit.Items(i).FindControl("hdnitcode"),HtmlInputHidden).Value
                                    CType(FootItem.FindControl("hidstnslno"),HtmlInputHidden).Value = CType(rptItemcallEdit.Items(i).FindControl("hdnstnslno"),HtmlInputHidden).Value
                                    CType(FootItem.FindControl("txthidbatchno"),TextBox).Text = CType(rptItemcallEdit.Items(i).FindControl("hdnbatchno"),HtmlInputHidden).Value
                                    CType(FootItem.FindControl("txthidrkcReason"),TextBox).Text = CType(rptItemcallEdit.Items(i).FindControl("hdnrkcReason"),HtmlInputHidden).Value
                                    CType(FootItem.FindControl("txthidActTaken"),HtmlTextArea).Value = CType(rptItemcallEdit.Items(i).FindControl("hdnActTaken"),HtmlInputHidden).Value
                                    CType(FootItem.FindControl("txthidRemarks"),HtmlTextArea).Value = CType(rptItemcallEdit.Items(i).FindControl("hdnRemarks"),HtmlInputHidden).Value
                                    ' Storing the row's serial in the footer lets AddRow find and
                                    ' update this row in place instead of appending a new one.
                                    CType(FootItem.FindControl("hidFootItemSlno"),HtmlInputHidden).Value = CType(rptItemcallEdit.Items(i).FindControl("hidSLno"),HtmlInputHidden).Value

                                End If
                                FootItem = Nothing
                                dr("EditMode") = 1
                            End If

                        Next
                    End With

                ' Empties every footer field, including the stored serial. The next AddRow then
                ' cannot match an existing row and takes the new-row path.
                Case "clearBaseRow"
                    With rptItemcallEdit
                        Dim FootItem As Control = rptItemcallEdit.Controls(rptItemcallEdit.Controls.Count - 1).Controls(0)
                        CType(FootItem.FindControl("txthiditmename"),TextBox).Text = ""
                        CType(FootItem.FindControl("txthiditcode"),HtmlInputHidden).Value = ""
                        CType(FootItem.FindControl("hidstnslno"),HtmlInputHidden).Value = ""
                        CType(FootItem.FindControl("txthidbatchno"),TextBox).Text = ""
                        CType(FootItem.FindControl("txthidrkcReason"),TextBox).Text = ""
                        CType(FootItem.FindControl("txthidActTaken"),HtmlTextArea).Value = ""
                        CType(FootItem.FindControl("txthidRemarks"),HtmlTextArea).Value = ""
                        CType(FootItem.FindControl("hidFootItemSlno"),HtmlInputHidden).Value = ""
                        FootItem = Nothing
                    End With
            End Select
        Catch ex As Exception
            ' The exception text is JavaScript-encoded before it is put into the quoted ShowError
            ' argument.
            _genFun.RunScript(Me,"ShowError('Warning','" & HttpUtility.JavaScriptStringEncode(ex.Message) & "');",True)
            _genFun.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl,ex,"","")
            _genFun.RunScript(Me,"$('#divItemCall').hide();$('#divItemCallView').hide();$('#divItemCallEdit').show();$('#btnPrevious').show(); $('#hdnStatus').val('E');$('#btSave').show();",True)
            CheckCount()
        Finally

        End Try
        ' Runs after all commands that did not exit early, keeping the pending rows locked and the
        ' edit panel visible after the postback.
        CheckCount()
        _genFun.RunScript(Me,"$('#divItemCall').hide();$('#divItemCallView').hide();$('#divItemCallEdit').show();$('#btnPrevious').show(); $('#hdnStatus').val('E');$('#btSave').show();",True)
    End Sub

    ''' <summary>
    ''' Shows the footer's imgAdd. disabletext hides it, and EditRow and AddRow switch between the
    ''' two.
    ''' </summary>
    Private Sub enabletext()

        Dim FootItem As Control = rptItemcallEdit.Controls(rptItemcallEdit.Controls.Count - 1).Controls(0)

        CType(FootItem.FindControl("imgAdd"),Image).Visible = True

        FootItem = Nothing
    End Sub

    Private Sub disabletext()

        Dim FootItem As Control = rptItemcallEdit.Controls(rptItemcallEdit.Controls.Count - 1).Controls(0)

        CType(FootItem.FindControl("imgAdd"),Image).Visible = False


        FootItem = Nothing
    End Sub

    ''' <summary>
    ''' Hides data rows whose hidRemove is 1 rather than dropping them, so they stay in Items for
    ''' the rebuild loops and for the save. Header and footer items are not checked.
    ''' </summary>
    Protected Sub rptItemcallEdit_ItemDataBound(ByVal sender As Object,ByVal e As System.Web.UI.WebControls.RepeaterItemEventArgs) Handles rptItemcallEdit.ItemDataBound
        With e
            If .Item.ItemType = ListItemType.Item Or .Item.ItemType = ListItemType.AlternatingItem Then
                If CType(.Item.FindControl("hidRemove"),HtmlInputHidden).Value = 1 Then
                    .Item.Visible = False
                End If
            End If
        End With
    End Sub


    ''' <summary>
    ''' Returns from the edit panel to the marked list: it rebinds for the current date range, sets
    ''' hdnStatus to 'V', and clicks btnpreviousView on the client. It then relocks the pending rows
    ''' and focuses the From box.
    ''' </summary>
    Protected Sub btnPrevious_ServerClick(ByVal sender As Object,ByVal e As System.EventArgs) Handles btnPrevious.ServerClick
        fillMarkedView()

        _genFun.RunScript(Me," $('#divItemCall').hide();$('#divItemCallView').show();$('#divItemCallEdit').hide();$('#btnPrevious').hide();$('#hdnStatus').val('V'); $('#btSave').hide();$('#btnpreviousView').click();",True)
        CheckCount()
        Me.txtFrom.Focus()
    End Sub
End Class
