Imports System.Globalization
Imports Npgsql

''' <summary>
''' One test for each job of CSSD_MarkRecallKits.aspx, against the site that run.sh starts.
''' Each test adds its own recall rows, under an item code of its own, at test outlets.
''' </summary>
Public Class MarkRecallKitsTests
    ''' <summary>
    ''' The test helpers reach the database directly, not through the site. Exec and Marking each
    ''' open their own connection, so every insert is committed as soon as it runs and the page sees
    ''' it on the next request.
    ''' </summary>
    Private Const Connection As String = "Host=localhost;Database=cas;Username=cas;Password=cas"
    Private ReadOnly page As New PageClient
    ''' <summary>
    ''' A new item code per test instance: "T" plus ten hex digits of a GUID, eleven characters in
    ''' all. Rows from other tests or earlier runs never share this item or its batches, so no
    ''' cleanup is needed.
    ''' </summary>
    Private ReadOnly item As String = "T" & Guid.NewGuid().ToString("N").Substring(0,10)

    Public Sub New()
        ' The outlets 901 to 903 are shared by all tests. ON CONFLICT DO NOTHING lets every
        ' instance run the insert.
        Exec("INSERT INTO station_master VALUES (901,'Test Ward 1'),(902,'Test Ward 2'),(903,'Test Ward 3') ON CONFLICT DO NOTHING")
        ' Exec names its arguments p0, p1, and so on by position, so @p0 here is the item code.
        Exec("INSERT INTO item_master VALUES (@p0,'Test Kit') ON CONFLICT DO NOTHING",item)
    End Sub

    ''' <summary>This test's own batch number n.</summary>
    Private Function Batch(ByVal n As Integer) As String
        ' For example, item "T0123456789" and n = 2 give "T0123456789-B2". Because the batch text
        ' holds the item code, a Row lookup by batch finds only this test's rows.
        Return item & "-B" & n
    End Function

    ''' <summary>Adds a recall row of batch n; with an action, marked by U0 that many days ago.</summary>
    Private Sub AddRecall(ByVal n As Integer,ByVal station As Integer,ByVal pending As Integer,Optional ByVal action As String = Nothing,Optional ByVal markedDaysAgo As Integer = 0)
        ' The quantity is 4 and the returned count is 4 - pending, so the Pending column equals
        ' the pending argument: 3 gives returned 1 and Pending 3. @p4 is cast to varchar because a
        ' DBNull parameter has no type of its own. The user U0 and the action date are set only
        ' when an action is given. An unmarked row keeps all of them NULL, which is the case the
        ' marking list selects.
        Exec("INSERT INTO cssd_recallkits (it_code,itc_batchno,stn_slno,rkc_qty,rkc_returnedqty,rkc_recallreason,rkc_recalldate,rkc_actiontaken,rkc_actuscode,rkc_actdate) " &
             "VALUES (@p0,@p1,@p2,4,4 - @p3,'Seal broken',LOCALTIMESTAMP - interval '30 days',@p4::varchar,CASE WHEN @p4::varchar IS NULL THEN NULL ELSE 'U0' END,CASE WHEN @p4::varchar IS NULL THEN NULL ELSE LOCALTIMESTAMP - make_interval(days => @p5) END)",
             item,Batch(n),station,pending,If(action,CObj(DBNull.Value)),markedDaysAgo)
    End Sub

    ''' <summary>Action taken and user code of the row at that outlet, "NULL" where unmarked.</summary>
    Private Function Marking(ByVal n As Integer,ByVal station As Integer) As String
        Using con As New NpgsqlConnection(Connection)
            con.Open()
            ' COALESCE lets a cleared column read as "NULL", so a result looks like "Old C|U0" or
            ' "NULL|NULL".
            Using cmd As New NpgsqlCommand("SELECT COALESCE(rkc_actiontaken,'NULL') || '|' || COALESCE(rkc_actuscode,'NULL') FROM cssd_recallkits WHERE it_code = @p0 AND itc_batchno = @p1 AND stn_slno = @p2",con)
                cmd.Parameters.AddWithValue("p0",item)
                cmd.Parameters.AddWithValue("p1",Batch(n))
                cmd.Parameters.AddWithValue("p2",station)
                Return CStr(cmd.ExecuteScalar())
            End Using
        End Using
    End Function

    Private Shared Sub Exec(ByVal sql As String,ByVal ParamArray values() As Object)
        Using con As New NpgsqlConnection(Connection)
            con.Open()
            Using cmd As New NpgsqlCommand(sql,con)
                For i As Integer = 0 To values.Length - 1
                    cmd.Parameters.AddWithValue("p" & i,values(i))
                Next
                cmd.ExecuteNonQuery()
            End Using
        End Using
    End Sub

    Private Shared Function Warning(ByVal message As String) As String
        ' This is the exact script text the page emits for a warning. The message goes in as
        ' given, so expected messages must match to the character, trailing spaces included, as in
        ' "Please select one item ".
        Return "ShowError('Warning','" & message & "');"
    End Function

    ''' <summary>The rendered panel from id="fromId" up to id="toId" (or the end).</summary>
    Private Function Panel(ByVal fromId As String,Optional ByVal toId As String = Nothing) As String
        ' Both ids must be on the page, with toId after fromId. Cutting at the id attributes keeps
        ' a batch shown in one panel from satisfying an assertion about another.
        Dim start As Integer = page.Html.IndexOf("id=""" & fromId & """")
        Return page.Html.Substring(start,If(toId Is Nothing,page.Html.Length,page.Html.IndexOf("id=""" & toId & """")) - start)
    End Function

    Private Shared Function Fields(ByVal ParamArray pairs() As String) As Dictionary(Of String,String)
        Dim result As New Dictionary(Of String,String)
        ' Pairs are read two at a time as name and value, so the count must be even. A later pair
        ' with the same name overrides an earlier one. A Nothing value is kept, and Post then
        ' leaves that field out.
        For i As Integer = 0 To pairs.Length - 1 Step 2
            result(pairs(i)) = pairs(i + 1)
        Next
        Return result
    End Function

    ''' <summary>Signs in and opens the edit list of the item's batch B1 from the marked view.</summary>
    Private Sub OpenEdit()
        ' U7 is the user the edit-list save is expected to record.
        page.SignIn("U7")
        ' The two hidden fields are set to this test's item and batch B1 before the click posts.
        page.Click("btnEdit",Fields("hdnitcode1",item,"hdnbatchcode",Batch(1)))
    End Sub

    <Fact>
    Public Sub OpenPage_GoesToSignInThenListsUnmarkedKitsAndTheLastWeeksMarkings()
        ' Batch 1 has nothing pending and batch 2 has 3 pending. Batch 3 was marked 3 days ago and
        ' batch 4 was marked 10 days ago.
        AddRecall(1,901,0)
        AddRecall(2,902,3)
        AddRecall(3,901,0,"Marked lately",3)
        AddRecall(4,901,0,"Marked long ago",10)

        page.Open("CSSD_MarkRecallKits.aspx")
        ' With no UserCode in the session the request is redirected. HttpClient follows the
        ' redirect, and Take records the final address.
        Assert.EndsWith("/Login.aspx",page.Url)

        page.SignIn("U1")
        Assert.EndsWith("/CSSD_MarkRecallKits.aspx",page.Url)
        ' The lookahead checks that the tag of batch 1's check box has no disabled attribute. The
        ' next line checks that the row with kits still pending has one.
        Assert.Matches("<input[^>]*name=""" & Regex.Escape(page.Row("hdnbatchno",Batch(1))) & "chkSelect""(?![^>]*disabled)",page.Html)
        Assert.Matches("<input[^>]*name=""" & Regex.Escape(page.Row("hdnbatchno",Batch(2))) & "chkSelect""[^>]*disabled",page.Html)
        Assert.DoesNotContain(Batch(3),Panel("divItemCall","divItemCallView"))
        Assert.Contains(Batch(3),Panel("divItemCallView","divItemCallEdit"))
        ' A marking ten days old appears in neither the marking list nor the marked view.
        Assert.DoesNotContain(Batch(4),page.Html)
    End Sub

    <Fact>
    Public Sub MarkKits_StoresTickedRowsWithTheirActionAndUser_WarnsAndStoresNothingOtherwise()
        AddRecall(1,901,0)
        AddRecall(2,901,0)
        page.SignIn("U2")
        Dim row1 As String = page.Row("hdnbatchno",Batch(1))
        Dim row2 As String = page.Row("hdnbatchno",Batch(2))

        ' No check box is ticked, so the save only warns.
        page.Click("btSave",Fields(row1 & "txtActTaken","Re-sterilised"))
        Assert.Contains(Warning("Please select one item "),page.Html)

        ' Batch 2 is ticked with no action text, so nothing is stored, not even batch 1.
        page.Click("btSave",Fields(row1 & "chkSelect","on",row1 & "txtActTaken","Re-sterilised",row2 & "chkSelect","on"))
        Assert.Contains(Warning("Please enter action taken..."),page.Html)
        Assert.Equal("NULL|NULL",Marking(1,901))

        ' One row that can't be stored (no such outlet) leaves the other unstored too.
        page.Click("btSave",Fields(row1 & "chkSelect","on",row1 & "txtActTaken","Re-sterilised",row2 & "chkSelect","on",row2 & "txtActTaken","Discarded",row2 & "hdnslno","no outlet"))
        ' CInt fails on "no outlet" inside the loop, before Commit. Save logs the error and
        ' returns False, and the uncommitted transaction is rolled back when disposed, so batch
        ' 1's update is undone too.
        Assert.Contains(Warning("Sorry, Unable to save...Something went wrong "),page.Html)
        Assert.Equal("NULL|NULL",Marking(1,901))

        ' Setting batch 2's check box to Nothing drops it from the post, as an unticked box would
        ' be. The apostrophe must be stored as typed.
        page.Click("btSave",Fields(row1 & "chkSelect","on",row1 & "txtActTaken","Re-sterilised, don't reuse",row2 & "chkSelect",Nothing))
        Assert.Contains("ShowError('Info','Data saved successfully');",page.Html)
        Assert.Equal("Re-sterilised, don't reuse|U2",Marking(1,901))
        Assert.Equal("NULL|NULL",Marking(2,901))
        ' Once marked, the row leaves the marking list, which shows only rows with no action
        ' taken.
        Assert.DoesNotContain(Batch(1),Panel("divItemCall","divItemCallView"))
    End Sub

    <Fact>
    Public Sub SearchView_ListsTheKitsMarkedInTheRange_WarnsWhenFromIsAfterTo()
        AddRecall(1,901,0,"Marked then",20)
        AddRecall(2,901,0,"Marked lately",2)
        page.SignIn("U3")
        ' Dates are typed as dd/MM/yyyy in the invariant culture.
        Dim day As Func(Of Integer,String) = Function(ago) Date.Today.AddDays(-ago).ToString("dd/MM/yyyy",CultureInfo.InvariantCulture)

        ' The range of 25 to 15 days ago holds the row marked 20 days ago, not the row marked 2
        ' days ago.
        page.Post(Fields("txtFrom",day(25),"txtTo",day(15),"btnSearch","Search"))
        Assert.Contains(Batch(1),page.Html)
        Assert.DoesNotContain(Batch(2),page.Html)

        page.Post(Fields("txtFrom",day(15),"txtTo",day(25),"btnSearch","Search"))
        Assert.Contains(Warning("To date must be greater than From date."),page.Html)
    End Sub

    <Fact>
    Public Sub EditList_EditRowAddRowDeleteRowAndClear()
        ' The same batch at two outlets gives two rows in the edit list, ordered by outlet: 901
        ' first, then 902.
        AddRecall(1,901,0,"Old A",1)
        AddRecall(1,902,0,"Old B",1)
        OpenEdit()
        Assert.Contains("Old A",page.Html)

        ' The row numbered 2 is outlet 902. Its Edit link copies it into the footer.
        page.Click(page.Row("hidSLno","2") & "lnkEdit")
        Dim footer As String = page.Row("hidFootItemSlno","2")
        Assert.Equal("Old B",page.Value(footer & "txthidActTaken"))
        Assert.Equal("902",page.Value(footer & "hidstnslno"))

        ' Post skips image inputs, so the image button's click coordinates, name.x and name.y, are
        ' added by hand. The same dictionary is posted again later with a new action.
        Dim add As Dictionary(Of String,String) = Fields(footer & "txthidActTaken","",footer & "imgAdd.x","5",footer & "imgAdd.y","5")
        page.Post(add)
        Assert.Contains(Warning("Action taken cannot be blank"),page.Html)

        add(footer & "txthidActTaken") = "New B"
        page.Post(add)
        Dim row2 As String = page.Row("hdnstnslno","902")
        Assert.Equal("New B",page.Value(row2 & "hdnActTaken"))
        ' The edited row now carries the edit flag "1".
        Assert.Equal("1",page.Value(row2 & "hidEdit"))

        page.Click(page.Row("hdnstnslno","901") & "lnkDelete")
        Assert.DoesNotContain("Old A",Panel("divItemCallEdit"))
        ' After outlet 901 is deleted, outlet 902 keeps its number 2.
        Assert.Equal("2",page.Value(page.Row("hdnstnslno","902") & "hidSLno"))

        page.Click(page.Row("hdnstnslno","902") & "lnkEdit")
        ' Clearing the footer empties both its action text and its row number.
        page.Click(footer & "clearBaseRow")
        Assert.Equal("",page.Value(footer & "txthidActTaken"))
        Assert.Equal("",page.Value(footer & "hidFootItemSlno"))
    End Sub

    <Fact>
    Public Sub SaveEditList_UpdatesTheEditedOutletAndUnmarksTheDeletedOne()
        AddRecall(1,901,0,"Old A",1)
        AddRecall(1,902,0,"Old B",1)
        AddRecall(1,903,0,"Old C",1)
        OpenEdit()

        ' Outlet 902 is deleted, 901 is edited and 903 is left alone.
        page.Click(page.Row("hdnstnslno","902") & "lnkDelete")
        page.Click(page.Row("hdnstnslno","901") & "lnkEdit")
        Dim footer As String = page.Row("hidFootItemSlno","1")
        Assert.Equal("Old A",page.Value(footer & "txthidActTaken"))
        page.Post(Fields(footer & "txthidActTaken","New A",footer & "imgAdd.x","5",footer & "imgAdd.y","5"))

        ' The edit list's layout script has set the status to "E" in the browser.
        page.Click("btSave",Fields("hdnStatus","E"))
        Assert.Contains("ShowError('Info','Data saved successfully');",page.Html)
        ' The edited outlet takes the new action and the signed-in user. The deleted one has all
        ' its marking columns set to NULL. The untouched outlet keeps its original marking by U0.
        Assert.Equal("New A|U7",Marking(1,901))
        Assert.Equal("NULL|NULL",Marking(1,902))
        Assert.Equal("Old C|U0",Marking(1,903))
    End Sub

    <Fact>
    Public Sub Previous_GoesBackFromTheEditListToTheReloadedMarkedView()
        AddRecall(1,901,0,"Old A",1)
        OpenEdit()
        ' This row is added after the edit list has opened and is dated today. It can only appear
        ' after Previous if the marked view is queried again.
        AddRecall(2,901,0,"Marked meanwhile",0)

        page.Click("btnPrevious")
        ' The page switches back to the view status, hides Save and clicks the hidden view button,
        ' all from the exact script text asserted here.
        Assert.Contains("$('#hdnStatus').val('V'); $('#btSave').hide();$('#btnpreviousView').click();",page.Html)
        Assert.Contains(Batch(2),page.Html)
    End Sub
End Class
