Imports System.IO
Imports AngleSharp.Html.Dom
Imports Xunit

''' <summary>The report: save the selection, add, edit and page its sections.</summary>
Public Class ReportTests
    Private Const Grid As String = "GrdDisSummary"

    ''' <summary>
    ''' Fills the footer text boxes of GrdDisSummary and posts the form as a click on its btnAddNew.
    ''' </summary>
    Private Shared Sub AddNew(ByVal client As PageClient, ByVal Title As String, ByVal ReqTitle As String, ByVal SortOrder As String)
        client.SetText(Grid, "txtheadActualtitle", Title)
        client.SetText(Grid, "txtheadReqTitle", ReqTitle)
        client.SetText(Grid, "txtheadsortOrder", SortOrder)
        client.Click(client.Field(Grid, "btnAddNew"))
    End Sub

    ''' <summary>
    ''' Sets a check box of a template grid row in the parsed page only. Nothing reaches the server
    ''' until the next post.
    ''' </summary>
    Private Shared Sub Tick(ByVal client As PageClient, ByVal Text As String, ByVal Id As String, ByVal Checked As Boolean)
        CType(client.Row("grdDischargeMast", Text).QuerySelector($"[name$='${Id}']"), IHtmlInputElement).IsChecked = Checked
    End Sub

    <Fact>
    Public Sub SaveMakesTheReportHoldTheSelectedTemplates()
        Dim client As New PageClient
        client.Show("CAR")
        ' Ticking both boxes and saving copies Echo Findings into the report and sets its
        ' dtc_deathsum to Y. Unticking chkSelect and saving again removes the copy, while Follow
        ' Up Advice stays.
        Tick(client, "Echo Findings", "chkSelect", True)
        Tick(client, "Echo Findings", "chkDSelect", True)
        client.Click(client.Field("", "btSave"))
        Assert.Contains("ShowSuccess();", client.Source)
        Assert.NotNull(client.Row(Grid, "Echo Findings"))
        Assert.Equal("Y", PageClient.Scalar("SELECT dtc_deathsum FROM discharge_template WHERE dtc_desc = 'Echo Findings'"))
        Tick(client, "Echo Findings", "chkSelect", False)
        client.Click(client.Field("", "btSave"))
        Assert.Null(client.Row(Grid, "Echo Findings"))
        Assert.NotNull(client.Row(Grid, "Follow Up Advice"))
    End Sub

    <Fact>
    Public Sub SaveWithARowInEditModeWarnsAndLogs()
        Dim log As String = Path.Combine(PageClient.Root, "src/App_Data/error.log")
        ' Counting the lines first means only lines appended during this test are searched. A
        ' missing log counts as 0.
        Dim before As Integer = If(File.Exists(log), File.ReadAllLines(log).Length, 0)
        Dim client As New PageClient
        ' With a row left in edit mode, Save is refused with a warning, and a line naming
        ' btSave_Click is added to the log.
        client.Edit("grdDischargeMast", "Final Diagnosis")
        client.Click(client.Field("", "btSave"))
        Assert.Contains("ShowError('Warning','Please update editted row');", client.Source)
        Assert.Contains(File.ReadAllLines(log).Skip(before), Function(l) l.Contains("Method : btSave_Click"))
    End Sub

    <Fact>
    Public Sub AddNewAddsASectionToTheReport()
        Dim client As New PageClient
        client.Show("GEN")
        AddNew(client, "Advice", "Advice On Discharge", "3")
        Assert.Contains("ShowSuccess();", client.Source)
        Assert.NotNull(client.Row(Grid, "Advice On Discharge"))
        ' concat_ws joins department, status and user code with spaces. This shows the stored
        ' section took GEN and status Y.
        Assert.Equal("GEN Y U001", PageClient.Scalar("SELECT concat_ws(' ', dp_code, dtc_status, dtc_uscode) FROM discharge_report WHERE dtc_desc = 'Advice'"))
    End Sub

    <Fact>
    Public Sub AddNewAndUpdateRefuseWhatTheyCheck()
        Dim client As New PageClient
        client.Show("GEN")
        ' Each case spoils one field. "123" fails because the sort order allows at most two
        ' digits. The assertion matches only the start of the ShowError call.
        For Each c In {({"", "t", "1"}, "Must Enter Actual Title"), ({"a", "", "1"}, "Must Enter Required Title"),
                       ({"a", "t", ""}, "Must Enter Sort Order"), ({"a", "t", "123"}, "Sort Order not be more than two digits")}
            AddNew(client, c.Item1(0), c.Item1(1), c.Item1(2))
            Assert.Contains($"ShowError('Error','{c.Item2}", client.Source)
        Next
        PageClient.Scalar("INSERT INTO discharge_report (dp_code, dtc_desc, dtc_displaydesc, dtn_sortorder) VALUES ('GEN', 'Checked', 'Checked Section', 5)")
        For Each c In {({"", "1"}, "Must Enter Required Title"), ({"t", ""}, "Must Enter Sort Order"), ({"t", "123"}, "Sort Order not more than two digits")}
            ' A fresh client per case starts each edit from the page as stored, not from the
            ' refused post before it.
            client = New PageClient
            client.Show("GEN")
            client.Edit(Grid, "Checked Section")
            client.SetEditText(Grid, "txtEditReqTitle", c.Item1(0))
            client.SetEditText(Grid, "txtSortOrder", c.Item1(1))
            client.Follow(client.InEditRow(Grid, "lnkUpdate"))
            Assert.Contains($"ShowError('Error','{c.Item2}", client.Source)
        Next
        ' "0 Checked Section 5" means no section titled 'a' was ever stored, and the checked
        ' section kept its title and order.
        Assert.Equal("0 Checked Section 5", PageClient.Scalar("SELECT (SELECT count(*) FROM discharge_report WHERE dtc_desc = 'a') || ' ' || dtc_displaydesc || ' ' || dtn_sortorder FROM discharge_report WHERE dtc_desc = 'Checked'"))
    End Sub

    <Fact>
    Public Sub EditCancelAndUpdateASection()
        PageClient.Scalar("INSERT INTO discharge_report (dp_code, dtc_desc, dtc_displaydesc, dtn_sortorder) VALUES ('GEN', 'Course', 'Hospital Course', 2)")
        Dim client As New PageClient
        client.Show("GEN")
        client.Edit(Grid, "Hospital Course")
        client.Follow(client.InEditRow(Grid, "lnkCancel"))
        Assert.Null(client.Page.QuerySelector($"#{Grid} a[id*=lnkUpdate]"))
        client.Edit(Grid, "Hospital Course")
        ' The apostrophe checks that the title survives the page and the parameterized UPDATE
        ' unchanged.
        client.SetEditText(Grid, "txtEditReqTitle", "Patient's Course")
        client.SetEditText(Grid, "txtSortOrder", "4")
        client.Follow(client.InEditRow(Grid, "lnkUpdate"))
        Assert.NotNull(client.Row(Grid, "Patient's Course"))
        Assert.Equal("Course Patient's Course 4", PageClient.Scalar("SELECT concat_ws(' ', dtc_desc, dtc_displaydesc, dtn_sortorder) FROM discharge_report WHERE dtc_desc = 'Course'"))
    End Sub

    <Fact>
    Public Sub PagerShowsTheNextPage()
        ' The section names are padded to two digits, so Row's Contains check for "S01" cannot
        ' match "S10" or "S11". Ordered by i, S11 sits past the first page.
        PageClient.Scalar("INSERT INTO department VALUES ('PGR', 'Paged Report'); INSERT INTO discharge_report (dp_code, dtc_desc, dtn_sortorder) SELECT 'PGR', 'S' || lpad(i::text, 2, '0'), i FROM generate_series(1, 11) i")
        Dim client As New PageClient
        client.Show("PGR")
        Assert.Null(client.Row(Grid, "S11"))
        ' Posting the grid with the argument "Page$2" is what its pager link sends.
        client.Post(Grid, "Page$2")
        Assert.NotNull(client.Row(Grid, "S11"))
        Assert.Null(client.Row(Grid, "S01"))
    End Sub
End Class
