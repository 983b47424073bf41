Imports AngleSharp.Html.Dom
Imports Xunit

''' <summary>Opening the page and showing a department.</summary>
Public Class PageTests
    <Fact>
    Public Sub OpenShowsTheDoctorsDepartmentAndItsTemplates()
        ' The page is opened with no postback, so its first rendering shows the preselected
        ' department.
        Dim client As New PageClient
        Dim dept = DirectCast(client.Field("", "CmbDept"), IHtmlSelectElement)
        Assert.Equal("GEN", dept.Value)
        Assert.Contains(dept.Options, Function(o) o.Text = "Cardiology")
        ' Final Diagnosis belongs to GEN and Echo Findings to CAR, so only GEN's templates appear
        ' on opening.
        Assert.NotNull(client.Row("grdDischargeMast", "Final Diagnosis"))
        Assert.Null(client.Row("grdDischargeMast", "Echo Findings"))
    End Sub

    <Fact>
    Public Sub ShowLoadsTheChosenDepartmentsTemplatesAndReport()
        Dim client As New PageClient
        client.Show("CAR")
        Assert.NotNull(client.Row("grdDischargeMast", "Echo Findings"))
        Assert.Null(client.Row("grdDischargeMast", "Final Diagnosis"))
        Assert.NotNull(client.Row("GrdDisSummary", "Follow Up Advice"))
        client.Show("ORT")
        ' ORT has neither templates nor sections. Each grid's second tr, after the header, holds
        ' the empty-data text.
        Assert.Equal("NO RESULT FOUND!", client.Page.QuerySelector("#grdDischargeMast tr:nth-child(2)").TextContent.Trim())
        Assert.Equal("NO RESULT FOUND!", client.Page.QuerySelector("#GrdDisSummary tr:nth-child(2)").TextContent.Trim())
    End Sub

    <Fact>
    Public Sub EachRowShowsWhatItsKindHolds()
        Dim client As New PageClient
        Dim entry = client.Row("grdDischargeMast", "Final Diagnosis"), report = client.Row("grdDischargeMast", "Lab Results")
        ' A row such as Final Diagnosis has the template-required check box and no image. A row
        ' such as Lab Results has the reportinfo.svg image and no check box.
        Assert.NotNull(entry.QuerySelector("[name$='$chkTemplReqd']"))
        Assert.Null(entry.QuerySelector("img"))
        Assert.Null(report.QuerySelector("[name$='$chkTemplReqd']"))
        Assert.NotNull(report.QuerySelector("img[src$='reportinfo.svg']"))
    End Sub
End Class
