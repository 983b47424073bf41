Imports System.Net.Http
Imports AngleSharp.Html.Dom
Imports Xunit

''' <summary>The template grid: add, edit, delete and page.</summary>
Public Class TemplateTests
    Private Const Grid As String = "grdDischargeMast"

    ''' <summary>
    ''' Same as the report tests' AddNew, plus the column-name box that only templates have.
    ''' </summary>
    Private Shared Sub AddNew(ByVal client As PageClient, ByVal Title As String, ByVal Column As String, ByVal ReqTitle As String, ByVal SortOrder As String)
        client.SetText(Grid, "txtheadActualtitle", Title)
        client.SetText(Grid, "txtheadColumnName", Column)
        client.SetText(Grid, "txtheadReqTitle", ReqTitle)
        client.SetText(Grid, "txtheadsortOrder", SortOrder)
        client.Click(client.Field(Grid, "btnAddNew"))
    End Sub

    <Fact>
    Public Sub AddNewStoresACustomTemplateOfTheDepartment()
        Dim client As New PageClient
        ' No department is chosen, so the template goes to GEN, the department shown on opening.
        AddNew(client, "Allergy Notes", "ALLERGY", "Allergies", "5")
        Assert.Contains("ShowSuccess();", client.Source)
        Assert.NotNull(client.Row(Grid, "Allergies"))
        ' The expected string joins dp_code, dtc_custom, maintype, dtc_uscode and dtc_sourcetype.
        ' dtc_custom is Y because SaveEditDischargeTemp's INSERT fixes it.
        Assert.Equal("GEN Y E U001 Aller_", PageClient.Scalar("SELECT concat_ws(' ', dp_code, dtc_custom, maintype, dtc_uscode, dtc_sourcetype) FROM discharge_template WHERE dtc_dbcolumnname = 'ALLERGY'"))
    End Sub

    <Fact>
    Public Sub AddNewAndUpdateRefuseWhatTheyCheck()
        Dim client As New PageClient
        ' Each case spoils one field. The last case uses "diagnosis" in lower case and is still
        ' refused, because SearchDisSumColumn compares names case-insensitively.
        For Each c In {({"", "NEWCOL", "t", "1"}, "Must Enter Actual Title"), ({"a", "", "t", "1"}, "Must Enter Column Name"),
                       ({"a", "NEWCOL", "", "1"}, "Must Enter Required Title"), ({"a", "NEWCOL", "t", ""}, "Must Enter Sort Order"),
                       ({"a", "NEWCOL", "t", "123"}, "Sort Order not be more than two digits"), ({"a", "diagnosis", "t", "1"}, "Column Name Already Exist")}
            AddNew(client, c.Item1(0), c.Item1(1), c.Item1(2), c.Item1(3))
            Assert.Contains($"ShowError('Error','{c.Item2}", client.Source)
        Next
        ' A count of 0 shows that none of the refused adds was stored.
        Assert.Equal("0", PageClient.Scalar("SELECT count(*) FROM discharge_template WHERE dtc_dbcolumnname = 'NEWCOL'"))

        PageClient.Scalar("INSERT INTO discharge_template (dp_code, dtc_desc, dtc_dbcolumnname, dtc_displaydesc, dtn_sortorder, maintype, dtc_custom) VALUES ('GEN', 'Checked', 'CHECKED', 'Checked', 9, 'E', 'Y')")
        ' Each edit spoils one field. The last one blanks the column name, which the update also
        ' refuses.
        For Each c In {({"", "1", "CHECKED"}, "Must Enter Required Title"), ({"t", "", "CHECKED"}, "Must Enter Sort Order"),
                       ({"t", "123", "CHECKED"}, "Sort Order not more than two digits"), ({"t", "1", ""}, "Must Enter Column Name")}
            client = New PageClient
            client.Edit(Grid, "Checked")
            client.SetEditText(Grid, "txtEditReqTitle", c.Item1(0))
            client.SetEditText(Grid, "txtSortOrder", c.Item1(1))
            client.SetEditText(Grid, "txtEditColumnName", c.Item1(2))
            client.Follow(client.InEditRow(Grid, "lnkUpdate"))
            Assert.Contains($"ShowError('Error','{c.Item2}", client.Source)
        Next
        ' The row keeps its seeded title and order of 9 after every refused update.
        Assert.Equal("Checked 9", PageClient.Scalar("SELECT dtc_displaydesc || ' ' || dtn_sortorder FROM discharge_template WHERE dtc_desc = 'Checked'"))
    End Sub

    <Fact>
    Public Sub EditShowsTheRowsFieldsAndUpdateChangesThatRowOnly()
        PageClient.Scalar("INSERT INTO discharge_template (dp_code, dtc_desc, dtc_dbcolumnname, dtc_displaydesc, dtn_sortorder, maintype, dtc_custom) VALUES ('GEN', 'Own Notes', 'OWNNOTES', 'Own Notes', 8, 'E', 'Y')")
        Dim client As New PageClient
        ' Lab Results in edit mode has no required-title or column-name box, which shows this kind
        ' of row cannot change them.
        client.Edit(Grid, "Lab Results")
        Assert.Null(client.InEditRow(Grid, "txtEditReqTitle"))
        Assert.Null(client.InEditRow(Grid, "txtEditColumnName"))
        client.Follow(client.InEditRow(Grid, "lnkCancel"))
        Assert.Null(client.Page.QuerySelector("a[id*=lnkUpdate]"))

        client.Edit(Grid, "Own Notes")
        client.SetEditText(Grid, "txtEditColumnName", "OWNNOTES2")
        client.SetEditText(Grid, "txtEditReqTitle", "Own's History")
        client.SetEditText(Grid, "txtSortOrder", "7")
        client.SetEditText(Grid, "txtEditRptTitle", "Own")
        client.SetEditText(Grid, "txtSortOrderRpt", "3")
        ' Choosing Inactive stores N in dtc_status, as the expected string below shows.
        CType(client.InEditRow(Grid, "SelectStatus"), IHtmlSelectElement).Value = "Inactive"
        CType(client.InEditRow(Grid, "chkTemplReqd"), IHtmlInputElement).IsChecked = True
        CType(client.InEditRow(Grid, "chkDSelect"), IHtmlInputElement).IsChecked = True
        client.Follow(client.InEditRow(Grid, "lnkUpdate"))
        Assert.NotNull(client.Row(Grid, "Own's History"))
        Assert.Equal("OWNNOTES2 Own's History 7 N Own 3 Y Y", PageClient.Scalar("SELECT concat_ws(' ', dtc_dbcolumnname, dtc_displaydesc, dtn_sortorder, dtc_status, dtc_displaydescrpt, dtn_sortorderrpt, dtc_template, dtc_deathsum) FROM discharge_template WHERE dtc_desc = 'Own Notes'"))
        ' The Diagnosis template keeps its values, because the UPDATE matches on slno and dp_code
        ' only.
        Assert.Equal("Final Diagnosis 1 Y", PageClient.Scalar("SELECT concat_ws(' ', dtc_displaydesc, dtn_sortorder, dtc_status) FROM discharge_template WHERE dtc_desc = 'Diagnosis'"))
    End Sub

    <Fact>
    Public Sub DeleteRemovesTheTemplateAndFillGridShowsItGone()
        ' RETURNING gives the new slno, which the delete call below sends.
        Dim slno = PageClient.Scalar("INSERT INTO discharge_template (dp_code, dtc_desc, maintype, dtc_custom) VALUES ('GEN', 'Old Notes', 'E', 'Y') RETURNING slno")
        Dim client As New PageClient
        ' Posts JSON to the page method DeleteDischargetemp. ASP.NET wraps the method's result in
        ' a "d" property.
        Dim delete = Function() New HttpClient().PostAsync(PageClient.Url & "/DeleteDischargetemp", New StringContent($"{{""paramData"":{{""Dvslno"":""{slno}"",""Dpcode"":""GEN""}}}}", Text.Encoding.UTF8, "application/json")).Result.Content.ReadAsStringAsync().Result
        Assert.Equal("{""d"":""true""}", delete())
        ' The second call finds no row, so the delete affects nothing and answers false.
        Assert.Equal("{""d"":""false""}", delete())
        ' The page loaded before the delete still lists the row until the btnFillGrid postback
        ' binds the grid again.
        Assert.NotNull(client.Row(Grid, "Old Notes"))
        client.Post("btnFillGrid")
        Assert.Null(client.Row(Grid, "Old Notes"))
    End Sub

    <Fact>
    Public Sub PagerShowsTheNextPage()
        ' Eleven templates with maintype E in a new department. The names are padded to two
        ' digits, so the Contains check for "T01" cannot match "T10" or "T11".
        PageClient.Scalar("INSERT INTO department VALUES ('PGT', 'Paged Templates'); INSERT INTO discharge_template (dp_code, dtc_desc, dtn_sortorder, maintype) SELECT 'PGT', 'T' || lpad(i::text, 2, '0'), i, 'E' FROM generate_series(1, 11) i")
        Dim client As New PageClient
        client.Show("PGT")
        Assert.Null(client.Row(Grid, "T11"))
        client.Post(Grid, "Page$2")
        Assert.NotNull(client.Row(Grid, "T11"))
        Assert.Null(client.Row(Grid, "T01"))
    End Sub
End Class
