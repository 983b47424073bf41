Imports Cylaza.Sysatro.CAS.Domain
Imports Cylaza.Sysatro.CAS.Core
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.ScriptManager
Imports System.Web.UI.HtmlControls
Imports System.Web.Services

''' <summary>
''' Code-behind for a page with two grids that share the department picker CmbDept. grdDischargeMast
''' edits the department's discharge template rows, and GrdDisSummary edits its report rows. Every
''' load, insert and update reads CmbDept.Value, so the department must be chosen before any grid
''' action. Messages and UI toggles reach the browser only as script blocks queued through
''' RunScript.
''' </summary>
Public Class EMR_DischargeMaster
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Only the first request loads data. The department list must be bound and preselected before
    ''' LoadDischargeMaster runs, because that load reads CmbDept.Value. On postbacks both the list
    ''' and the grid come back from view state and are not re-queried here.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        If Not IsPostBack Then
            LoadDepartment()
            LoadDischargeMaster()
        End If

    End Sub
    ''' <summary>
    ''' Page method called from client script with a dictionary that must hold the keys "Dvslno" and
    ''' "Dpcode". Because it is Shared it has no access to the page's controls or instance state. It
    ''' returns the text "true" or "false" rather than a Boolean. A missing key raises
    ''' KeyNotFoundException, which the Catch turns into "false" after logging.
    ''' </summary>
    <WebMethod()> _
    Public Shared Function DeleteDischargetemp(ByVal paramData As Dictionary(Of String, String)) As String

        Dim DiSumBLL As New DischargeSummaryBLL
        Dim bCheck As Boolean
        Try
            Dim obj As New EMR_DischargeMaster
            ' The Boolean from the business layer decides which of the two strings is returned.
            bCheck = DiSumBLL.DeleteDischargeTemp(paramData("Dvslno"), paramData("Dpcode"))
            If bCheck = True Then
                Return "true"

            Else
                Return "false"

            End If

        Catch ex1 As Exception
            Dim GenFunc As New GenFunction
            ' A Shared method has no page Request property, so the failing URL is taken from
            ' HttpContext.Current for the log entry.
            GenFunc.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & ex1.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex1, "", "")
            Return "false"

        Finally

        End Try
    End Function

    ''' <summary>
    ''' Clearing the edit index first means a row left open in edit mode is rendered back in read
    ''' mode by the reload.
    ''' </summary>
    Protected Sub btnFillGrid_ServerClick(sender As Object, e As EventArgs) Handles btnFillGrid.ServerClick
        grdDischargeMast.EditIndex = -1
        LoadDischargeMaster()


    End Sub

    ''' <summary>
    ''' Binds the template rows of the department in CmbDept, passing 0 as the second argument. When
    ''' the query returns no rows, the grid is bound to a one-row blank table instead, so it still
    ''' renders its header and columns. The add-new inputs that RowCommand reads live in that
    ''' header. The blank row's cells are then swapped for a single message cell. The _FltrCondition
    ''' argument is accepted but never read.
    ''' </summary>
    Public Sub LoadDischargeMaster(Optional ByVal _FltrCondition As String = "")
        Dim GenFunc As New GenFunction
        Dim dt As New DataTable
        Dim dtemptypres As New DataTable
        Dim DisTempbll As New DischargeSummaryBLL
        Try
            dt = DisTempbll.GetDischargeTemplate(CmbDept.Value, 0)
            If dt.Rows.Count = 0 Then

                ' Binding expressions in the grid templates that name a field missing from a bound
                ' table throw during DataBind. The blank table therefore carries the column names
                ' the template rows are bound with.
                dtemptypres.Columns.Add("SlNo")
                dtemptypres.Columns.Add("DTC_STATUS")
                dtemptypres.Columns.Add("DTD_EDDATE")
                dtemptypres.Columns.Add("DTC_USCODE")
                dtemptypres.Columns.Add("DTC_CUSTOM")
                dtemptypres.Columns.Add("DTC_DESC")
                dtemptypres.Columns.Add("DTC_DBCOLUMNNAME")
                dtemptypres.Columns.Add("DTC_DISPLAYDESC")
                dtemptypres.Columns.Add("DTC_DISPLAYDESCRPT")
                dtemptypres.Columns.Add("DTN_SORTORDER")
                dtemptypres.Columns.Add("DTN_SORTORDERRPT")
                dtemptypres.Columns.Add("MAINTYPE")
                dtemptypres.Columns.Add("DTC_TEMPLATE")
                dtemptypres.Columns.Add("DTC_DEATHSUM")

                dtemptypres.Rows.Add(dtemptypres.NewRow())
                grdDischargeMast.DataSource = dtemptypres
                grdDischargeMast.DataBind()
                ' Columns counts the grid's declared columns, so the message cell spans the full
                ' width. For example, with 12 declared columns the single cell gets ColumnSpan 12.
                Dim columncount As Integer = grdDischargeMast.Columns.Count

                ' The cells are cleared only after DataBind, because binding recreates the row's
                ' template controls. Clearing afterwards leaves just the one message cell.
                grdDischargeMast.Rows(0).Cells.Clear()
                grdDischargeMast.Rows(0).Cells.Add(New TableCell)

                grdDischargeMast.Rows(0).Cells(0).ColumnSpan = columncount
                grdDischargeMast.Rows(0).Cells(0).HorizontalAlign = HorizontalAlign.Center

                grdDischargeMast.Rows(0).Cells(0).Text = "NO RESULT FOUND!"
            Else
                grdDischargeMast.DataSource = dt
                grdDischargeMast.DataBind()
            End If
            ' This script is queued on both the empty and the filled path, so the client-side
            ' control state is reapplied after every reload.
            RunScript(" Disablecontrols();")

        Catch ex As Exception
            GenFunc.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex, "", "")
            dt.Dispose()
        Finally
            ' After the assignment above, dt refers to the table returned by the business layer,
            ' and that is the table disposed here.
            dt.Dispose()
            DisTempbll = Nothing
        End Try
    End Sub
    ''' <summary>
    ''' Same pattern as LoadDischargeMaster, but for the report rows from GetDischargeReport bound
    ''' into GrdDisSummary. The blank table used for an empty result has only nine columns, because
    ''' the report grid binds fewer fields.
    ''' </summary>
    Public Sub LoadDischargeReport(Optional ByVal _FltrCondition As String = "")
        Dim GenFunc As New GenFunction
        Dim dt As New DataTable
        Dim dtemptypres As New DataTable
        Dim DisTempbll As New DischargeSummaryBLL
        Try
            dt = DisTempbll.GetDischargeReport(CmbDept.Value, 0)
            If dt.Rows.Count = 0 Then

                dtemptypres.Columns.Add("SlNo")
                dtemptypres.Columns.Add("DTC_STATUS")
                dtemptypres.Columns.Add("DTD_EDDATE")
                dtemptypres.Columns.Add("DTC_USCODE")
                dtemptypres.Columns.Add("DTC_CUSTOM")
                dtemptypres.Columns.Add("DTC_DESC")
                dtemptypres.Columns.Add("DTC_DBCOLUMNNAME")
                dtemptypres.Columns.Add("DTC_DISPLAYDESC")
                dtemptypres.Columns.Add("DTN_SORTORDER")


                dtemptypres.Rows.Add(dtemptypres.NewRow())
                GrdDisSummary.DataSource = dtemptypres
                GrdDisSummary.DataBind()
                ' The span again comes from the declared column count of GrdDisSummary, so the
                ' message covers its full width.
                Dim columncount As Integer = GrdDisSummary.Columns.Count

                GrdDisSummary.Rows(0).Cells.Clear()
                GrdDisSummary.Rows(0).Cells.Add(New TableCell)

                GrdDisSummary.Rows(0).Cells(0).ColumnSpan = columncount
                GrdDisSummary.Rows(0).Cells(0).HorizontalAlign = HorizontalAlign.Center

                GrdDisSummary.Rows(0).Cells(0).Text = "NO RESULT FOUND!"
            Else
                GrdDisSummary.DataSource = dt
                GrdDisSummary.DataBind()

            End If

            RunScript(" Disablecontrols();")

        Catch ex As Exception
            GenFunc.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex, "", "")
            dt.Dispose()
        Finally


            dt.Dispose()
            DisTempbll = Nothing


        End Try
    End Sub
    ''' <summary>
    ''' Every message and UI toggle on this page goes through this method. With addScriptTag True,
    ''' the script is wrapped in a jQuery document-ready callback. The final True argument to
    ''' RegisterClientScriptBlock adds the script element itself. ScriptManager ignores a second
    ''' block registered with the same type and key. The key is therefore built from the current
    ''' time down to seconds plus a random fraction from Rnd, which keeps several calls in one
    ''' request from replacing each other.
    ''' </summary>
    Private Sub RunScript(ByVal Script As String, Optional ByVal addScriptTag As Boolean = False)
        If (addScriptTag) Then
            Script = "$(document).ready(function() {   " + Script + "});"
        End If
        ScriptManager.RegisterClientScriptBlock(Me, Me.[GetType](), DateTime.Now.ToString("yyyyMMddHHmmss") + CStr(Rnd(1500)), Script, True)
    End Sub


    ''' <summary>
    ''' The edit index is reset before moving pages, so the row number being edited does not reopen
    ''' a different record on the new page.
    ''' </summary>
    Protected Sub grdDischargeMast_PageIndexChanging(sender As Object, e As GridViewPageEventArgs) Handles grdDischargeMast.PageIndexChanging
        grdDischargeMast.EditIndex = -1
        grdDischargeMast.PageIndex = e.NewPageIndex
        LoadDischargeMaster()
    End Sub

    ''' <summary>
    ''' Leaving edit mode also runs the client function hideDelete, which the other reloads do not.
    ''' </summary>
    Protected Sub grdDischargeMast_RowCancelingEdit(sender As Object, e As GridViewCancelEditEventArgs) Handles grdDischargeMast.RowCancelingEdit
        grdDischargeMast.EditIndex = -1
        LoadDischargeMaster()
        RunScript(" hideDelete();")
    End Sub

    ''' <summary>
    ''' EditIndex is set before the reload so that DataBind renders the chosen row with its edit
    ''' template. The controls looked up afterwards (txtEditReqTitle, txtEditColumnName, hidType and
    ''' the rest) exist only in that rebuilt row. When the grid has no rows, the edit index is reset
    ''' and an error is shown instead.
    ''' </summary>
    Protected Sub grdDischargeMast_RowEditing(sender As Object, e As System.Web.UI.WebControls.GridViewEditEventArgs) Handles grdDischargeMast.RowEditing
        Try  ''To set Editing

            If grdDischargeMast.Rows.Count > 0 Then
                grdDischargeMast.EditIndex = e.NewEditIndex
                Dim Rowindex As Integer = e.NewEditIndex
                ' gr is taken from the rows as they were before the rebind. Only its RowIndex is
                ' reused afterwards, to find the same position among the freshly bound rows.
                Dim gr As GridViewRow = grdDischargeMast.Rows(Rowindex)
                LoadDischargeMaster()

                Dim hdnCustom As HiddenField
                Dim txtEditReqTitle As TextBox = DirectCast(grdDischargeMast.Rows(gr.RowIndex).FindControl("txtEditReqTitle"), TextBox)
                Dim hid As HiddenField = DirectCast(grdDischargeMast.Rows(gr.RowIndex).FindControl("hidSlNo"), HiddenField)
                Dim txtSortOrder As TextBox = DirectCast(grdDischargeMast.Rows(gr.RowIndex).FindControl("txtSortOrder"), TextBox)
                hdnCustom = CType(grdDischargeMast.Rows(gr.RowIndex).FindControl("hdnCustom"), HiddenField)
                Dim chkdelete As HtmlInputCheckBox = CType(grdDischargeMast.Rows(gr.RowIndex).FindControl("chkdelete"), HtmlInputCheckBox)
                Dim SelectStatus As HtmlSelect = CType(grdDischargeMast.Rows(gr.RowIndex).FindControl("SelectStatus"), HtmlSelect)
                'Enabling  
                If hdnCustom.Value = "Y" Then
                    Dim txtEditColumnName As TextBox = DirectCast(grdDischargeMast.Rows(gr.RowIndex).FindControl("txtEditColumnName"), TextBox)
                    DirectCast(grdDischargeMast.Rows(gr.RowIndex).FindControl("txtEditColumnName"), TextBox).Visible = True
                    DirectCast(grdDischargeMast.Rows(gr.RowIndex).FindControl("txtEditColumnName"), TextBox).Focus()
                    RunScript("$('.RowcolumnName').show();")
                Else
                    txtEditReqTitle.Focus()
                    DirectCast(grdDischargeMast.Rows(gr.RowIndex).FindControl("txtEditColumnName"), TextBox).Visible = False
                    If DirectCast(grdDischargeMast.Rows(gr.RowIndex).FindControl("hidType"), HiddenField).Value = "R" Then
                        DirectCast(grdDischargeMast.Rows(gr.RowIndex).FindControl("txtEditReqTitle"), TextBox).Visible = False
                        DirectCast(grdDischargeMast.Rows(gr.RowIndex).FindControl("txtSortOrder"), TextBox).Visible = False
                        DirectCast(grdDischargeMast.Rows(gr.RowIndex).FindControl("SelectStatus"), HtmlSelect).Visible = False
                    End If
                End If

                ' Add-new stays disabled while a row is in edit mode. The RowCommand and btSave
                ' handlers queue the script that re-enables it.
                RunScript("$('#btnAddNew').attr('disabled', true);")
                ' The status row is shown for every type except "R", matching the editors hidden
                ' above for that type.
                If DirectCast(grdDischargeMast.Rows(gr.RowIndex).FindControl("hidType"), HiddenField).Value <> "R" Then
                    RunScript("$('#RowStatus').show();")
                End If


            Else
                grdDischargeMast.EditIndex = -1
                RunScript("ShowError('Error','No Data Found For Editing Based On Particular Condition ');")
            End If
        Catch ex As Exception


            Dim GenFunc As New GenFunction
            GenFunc.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try
    End Sub

    ''' <summary>
    ''' Saves an edited template row in mode "E". The report title and report sort order typed into
    ''' the row are first copied into the row's hidden fields. The report sort order is then read
    ''' back from its hidden field with Val. Validation failures queue an error script and leave the
    ''' row in edit mode.
    ''' </summary>
    Protected Sub grdDischargeMast_RowUpdating(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.GridViewUpdateEventArgs) Handles grdDischargeMast.RowUpdating

        Dim rowIndex As Integer = e.RowIndex
        Dim actualtitle As String = ""
        Dim sortorderrpt As Integer = 0
        Dim ReqTitle As TextBox = DirectCast(grdDischargeMast.Rows(rowIndex).FindControl("txtEditReqTitle"), TextBox)

        Dim hdnCustom As HiddenField

        Dim hidslno As HiddenField = DirectCast(grdDischargeMast.Rows(rowIndex).FindControl("hidSlNo"), HiddenField)
        Dim SortOrder As TextBox = DirectCast(grdDischargeMast.Rows(rowIndex).FindControl("txtSortOrder"), TextBox)
        Dim SelectStatus As HtmlSelect

        hdnCustom = CType(grdDischargeMast.Rows(rowIndex).FindControl("hdnCustom"), HiddenField)
        SelectStatus = CType(grdDischargeMast.Rows(rowIndex).FindControl("SelectStatus"), HtmlSelect)
        Dim hidType As HiddenField = DirectCast(grdDischargeMast.Rows(rowIndex).FindControl("hidType"), HiddenField)


        DirectCast(grdDischargeMast.Rows(rowIndex).FindControl("hidEditRptTitle"), HiddenField).Value = DirectCast(grdDischargeMast.Rows(rowIndex).FindControl("txtEditRptTitle"), TextBox).Text
        DirectCast(grdDischargeMast.Rows(rowIndex).FindControl("hidEditSortOrderRpt"), HiddenField).Value = DirectCast(grdDischargeMast.Rows(rowIndex).FindControl("txtSortOrderRpt"), TextBox).Text

        Dim dt As New DataTable
        Dim disrptDtl As New DischargeSummaryDto
        Dim disrptbll As New DischargeSummaryBLL

        Try

            Dim bCheck As Boolean
            actualtitle = DirectCast(grdDischargeMast.Rows(rowIndex).FindControl("lblActualTitle"), Label).Text
            ' Val parses leading digits and ignores the rest. "12" gives 12, "3a" gives 3, and an
            ' empty box gives 0.
            sortorderrpt = Val(DirectCast(grdDischargeMast.Rows(rowIndex).FindControl("hidEditSortOrderRpt"), HiddenField).Value)


            If ReqTitle.Text.Trim.Length <= 0 Then
                RunScript("ShowError('Error','Must Enter Required Title');")
                Exit Sub

            End If
            ' Only the trimmed length is checked. "5" and "05" pass and "100" fails, but letters
            ' are not rejected here.
            If SortOrder.Text.Trim.Length <= 0 Then
                RunScript("ShowError('Error','Must Enter Sort Order ');")
                Exit Sub
            ElseIf SortOrder.Text.Trim.Length > 2 Then
                RunScript("ShowError('Error','Sort Order not more than two digits ');")
                Exit Sub
            End If


            With disrptDtl
                .Description = actualtitle
                ' The edit date is the server's current time as text in the server culture's
                ' default format.
                .EDate = DateTime.Now.ToString()
                .DisplayDesc = ReqTitle.Text.Trim
                .SortOrder = SortOrder.Text.Trim
                .SlNo = hidslno.Value

                ' The status dropdown maps to a flag: only the option value "Active" becomes "Y",
                ' and anything else becomes "N".
                If SelectStatus.Value = "Active" Then
                    .Status = "Y"
                Else
                    .Status = "N"
                End If

                ' The user code is copied from session state unconverted, so whatever the session
                ' holds (including Nothing) is what the DTO receives.
                .USCode = Session("UserCode")
                .DpCode = CmbDept.Value
                .DisplayDescRpt = DirectCast(grdDischargeMast.Rows(rowIndex).FindControl("txtEditRptTitle"), TextBox).Text
                .SortOrderRpt = sortorderrpt

                ' Unlike the death-summary flag below, the template flag is always set explicitly,
                ' to either "Y" or "N".
                Dim chkTemplReqd As Boolean = DirectCast(grdDischargeMast.Rows(rowIndex).FindControl("chkTemplReqd"), HtmlInputCheckBox).Checked
                If chkTemplReqd = True Then
                    .TemplateReqd = "Y"
                Else
                    .TemplateReqd = "N"
                End If

                .Type = hidType.Value.Trim

                'Checking Column name
                If hdnCustom.Value = "Y" Then
                    ' A column name is required only for custom rows. For other rows ColumnName is
                    ' left unset on the DTO.
                    Dim ColumName As TextBox = DirectCast(grdDischargeMast.Rows(rowIndex).FindControl("txtEditColumnName"), TextBox)
                    If ColumName.Text.Trim.Length <= 0 Then
                        RunScript("ShowError('Error','Must Enter Column Name ');")
                        Exit Sub
                    Else
                        .ColumnName = ColumName.Text.Trim
                    End If

                End If

                ' DeathSumSel is set only when the box is checked. An unchecked box leaves the
                ' DTO's default value rather than writing "N".
                Dim deathsummary As Boolean = DirectCast(grdDischargeMast.Rows(rowIndex).FindControl("chkDSelect"), HtmlInputCheckBox).Checked
                If deathsummary = True Then
                    .DeathSumSel = "Y"
                End If
            End With

            ' The second argument chooses the operation: "E" here for an edit, "N" in RowCommand
            ' for an insert.
            bCheck = disrptbll.SaveEditDischargeTemp(disrptDtl, "E")

            ' Only a successful save leaves edit mode and reloads the grid. On failure the row
            ' stays open with the user's input intact.
            If bCheck Then
                grdDischargeMast.EditIndex = -1

                hdnMode.Value = ""
                LoadDischargeMaster()

            Else
                RunScript("ShowError('Error','Failed To Save Discharge Template Details')")

            End If

        Catch ex As Exception
            Dim GenFunc As New GenFunction
            GenFunc.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex, "", "")
            RunScript("ShowError('Error','Failed to Edit Discharge Template Details.');")

        Finally
            disrptDtl = Nothing
            disrptbll = Nothing
        End Try

    End Sub


    ''' <summary>
    ''' Handles the "AddNew" command, whose inputs live in the header row of grdDischargeMast.
    ''' Checks run in a fixed order: actual title, column name, required title, empty sort order,
    ''' then sort order longer than two characters. The first failure shows an error and exits. The
    ''' jQuery focus selectors assume client IDs of the form grid ID, underscore, control ID.
    ''' Commands with any other name skip straight to the closing scripts.
    ''' </summary>
    Protected Sub grdDischargeMast_RowCommand(sender As Object, e As GridViewCommandEventArgs) Handles grdDischargeMast.RowCommand
        Dim dtdisch As New DataTable
        Dim bCheck As Boolean
        Dim actualtitle As String = String.Empty
        Dim sortorderrpt As Integer = 0
        Dim gvrow As GridViewRow = grdDischargeMast.HeaderRow
        Dim disrptbll As New DischargeSummaryBLL
        Dim disrptDtl As New DischargeSummaryDto
        Try


            If e.CommandName = "AddNew" Then

                If e.CommandName = "AddNew" Then


                    If DirectCast(gvrow.FindControl("txtheadActualtitle"), TextBox).Text = "" Then
                        RunScript("ShowError('Error','Must Enter Actual Title');")
                        RunScript(" $('#grdDischargeMast_txtheadActualtitle').focus();")
                        RunScript(" $('#RowStatus,#RowDelete').hide();")
                        Exit Sub
                    ElseIf DirectCast(gvrow.FindControl("txtheadColumnName"), TextBox).Text = "" Then
                        RunScript("ShowError('Error','Must Enter Column Name');")
                        RunScript(" $('#grdDischargeMast_txtheadColumnName').focus();")
                        Exit Sub
                    ElseIf DirectCast(gvrow.FindControl("txtheadReqTitle"), TextBox).Text = "" Then
                        RunScript("ShowError('Error','Must Enter Required Title');")
                        RunScript(" $('#grdDischargeMast_txtheadReqTitle').focus();")
                        Exit Sub
                    ElseIf DirectCast(gvrow.FindControl("txtheadsortOrder"), TextBox).Text = "" Then
                        RunScript("ShowError('Error','Must Enter Sort Order');")
                        RunScript(" $('#grdDischargeMast_txtheadsortOrder').focus();")
                        Exit Sub
                    ElseIf DirectCast(gvrow.FindControl("txtheadsortOrder"), TextBox).Text.Length > 2 Then
                        RunScript("ShowError('Error','Sort Order not be more than two digits');")
                        Exit Sub
                    End If
                End If
                ' The new row is always saved as active ("Y") for the selected department. Its
                ' type comes from the header's hidHeadType field.
                With disrptDtl
                    .Description = DirectCast(gvrow.FindControl("txtheadActualtitle"), TextBox).Text
                    .ColumnName = DirectCast(gvrow.FindControl("txtheadColumnName"), TextBox).Text
                    .DisplayDesc = DirectCast(gvrow.FindControl("txtheadReqTitle"), TextBox).Text
                    .SortOrder = DirectCast(gvrow.FindControl("txtheadsortOrder"), TextBox).Text
                    .USCode = Session("UserCode")
                    .EDate = DateTime.Now.ToString()
                    .Status = "Y"
                    .DpCode = CmbDept.Value
                    .DisplayDescRpt = DirectCast(gvrow.FindControl("txtheadRptTitle"), TextBox).Text
                    .SortOrderRpt = DirectCast(gvrow.FindControl("txtheadsortOrderRpt"), TextBox).Text
                    .Type = DirectCast(gvrow.FindControl("hidHeadType"), HiddenField).Value
                    ' SourceType joins the first five characters of the actual title to the report
                    ' sort order. "Diagnosis" with report order 3 gives "Diagn_3". Left returns
                    ' shorter text unchanged, so "Plan" with order 3 gives "Plan_3".
                    .SourceType = Left(.Description, 5) & "_" & .SortOrderRpt
                End With

                ' A True result from the column-name lookup means the name is already taken. In
                ' that case nothing is saved and focus returns to the column-name box.
                bCheck = disrptbll.SearchDisSumColumn(disrptDtl.ColumnName.Trim)
                If bCheck = True Then
                    RunScript("ShowError('Error','Column Name Already Exist')")
                    RunScript("  $('#grdDischargeMast_txtheadColumnName').focus();")
                    RunScript("   $('#RowStatus').hide();")
                    RunScript("   $('#RowDelete').hide();")
                    Exit Sub
                End If
                bCheck = disrptbll.SaveEditDischargeTemp(disrptDtl, "N")

                If bCheck Then
                    grdDischargeMast.EditIndex = -1
                    hdnMode.Value = ""
                    RunScript("ShowSuccess();")
                    LoadDischargeMaster()
                Else
                    RunScript("ShowError('Error','Failed To Save Discharge Template Details')")
                End If

            End If
            ' These closing scripts run after a successful or failed save, and for any command
            ' name. Validation exits skip them, because Exit Sub leaves before this point.
            RunScript(" $('#btnAddNew').attr('disabled', false);")
            RunScript(" Disablecontrols();")
        Catch ex As Exception
            Dim GenFunc As New GenFunction
            GenFunc.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex, "", "")
            RunScript("ShowError('Error','Failed to Add New Discharge Template.');")
        End Try
    End Sub

    ''' <summary>
    ''' Runs for each bound row and touches data rows only. Header and footer rows lack these
    ''' controls. A page type of "E" shows the template-required checkbox, while "R" shows the
    ''' report-info image instead. Any other value leaves both controls as the markup declares them.
    ''' </summary>
    Protected Sub grdDischargeMast_RowDataBound(sender As Object, e As GridViewRowEventArgs) Handles grdDischargeMast.RowDataBound

        If e.Row.RowType = DataControlRowType.DataRow Then
            Dim chkTemplReqd As HtmlInputCheckBox = DirectCast(e.Row.FindControl("chkTemplReqd"), HtmlInputCheckBox)
            Dim hidPageType As HiddenField = DirectCast(e.Row.FindControl("hidPageType"), HiddenField)
            Dim reportInfo As Image = DirectCast(e.Row.FindControl("reportInfo"), Image)

            If hidPageType.Value.Trim = "E" Then
                chkTemplReqd.Visible = True
                reportInfo.Visible = False
            ElseIf hidPageType.Value.Trim = "R" Then
                chkTemplReqd.Visible = False
                reportInfo.Visible = True
            End If

        End If
    End Sub

    ''' <summary>
    ''' Paging the report grid resets its edit index first, so an open edit does not carry over to a
    ''' different record on the next page.
    ''' </summary>
    Protected Sub GrdDisSummary_PageIndexChanging(sender As Object, e As GridViewPageEventArgs) Handles GrdDisSummary.PageIndexChanging
        GrdDisSummary.EditIndex = -1
        GrdDisSummary.PageIndex = e.NewPageIndex
        LoadDischargeReport()
    End Sub

    Protected Sub GrdDisSummary_RowCancelingEdit(sender As Object, e As GridViewCancelEditEventArgs) Handles GrdDisSummary.RowCancelingEdit
        GrdDisSummary.EditIndex = -1
        LoadDischargeReport()
    End Sub

    ''' <summary>
    ''' Inserts a report row from the header of GrdDisSummary. It needs only three inputs: actual
    ''' title, required title and a sort order of at most two characters. No column name is asked
    ''' for. The DTO is saved through SaveEditDischargeTempRpt in mode "N".
    ''' </summary>
    Protected Sub GrdDisSummary_RowCommand(sender As Object, e As GridViewCommandEventArgs) Handles GrdDisSummary.RowCommand
        Dim dtdisch As New DataTable
        Dim bCheck As Boolean
        Dim actualtitle As String = String.Empty
        Dim sortorderrpt As Integer = 0
        Dim gvrow As GridViewRow = GrdDisSummary.HeaderRow
        Dim disrptbll As New DischargeSummaryBLL
        Dim disrptDtl As New DischargeSummaryDto
        Try


            If e.CommandName = "AddNew" Then

                If DirectCast(gvrow.FindControl("txtheadActualtitle"), TextBox).Text = "" Then
                    RunScript("ShowError('Error','Must Enter Actual Title');")
                    RunScript(" $('#GrdDisSummary_txtheadActualtitle').focus();")
                    Exit Sub
                ElseIf DirectCast(gvrow.FindControl("txtheadReqTitle"), TextBox).Text = "" Then
                    RunScript("ShowError('Error','Must Enter Required Title');")
                    RunScript(" $('#GrdDisSummary_txtheadReqTitle').focus();")
                    Exit Sub
                ElseIf DirectCast(gvrow.FindControl("txtheadsortOrder"), TextBox).Text = "" Then
                    RunScript("ShowError('Error','Must Enter Sort Order');")
                    RunScript(" $('#GrdDisSummary_txtheadsortOrder').focus();")
                    Exit Sub
                ElseIf DirectCast(gvrow.FindControl("txtheadsortOrder"), TextBox).Text.Length > 2 Then
                    RunScript("ShowError('Error','Sort Order not be more than two digits');")
                    Exit Sub
                End If

                ' Only the titles, sort order, user, date, active status and department are
                ' filled. Report titles, type and column name are left at the DTO defaults.
                With disrptDtl
                    .Description = DirectCast(gvrow.FindControl("txtheadActualtitle"), TextBox).Text
                    .DisplayDesc = DirectCast(gvrow.FindControl("txtheadReqTitle"), TextBox).Text
                    .SortOrder = DirectCast(gvrow.FindControl("txtheadsortOrder"), TextBox).Text

                    .USCode = Session("UserCode")
                    .EDate = DateTime.Now.ToString()
                    .Status = "Y"
                    .DpCode = CmbDept.Value
                End With


                bCheck = disrptbll.SaveEditDischargeTempRpt(disrptDtl, "N")

                If bCheck Then
                    GrdDisSummary.EditIndex = -1
                    hdnMode.Value = ""
                    RunScript("ShowSuccess();")
                    LoadDischargeReport()
                Else
                    RunScript("ShowError('Error','Failed To Save Discharge Template Details')")
                End If

            End If
            RunScript(" $('#btnAddNew').attr('disabled', false);")
            RunScript(" Disablecontrols();")
        Catch ex As Exception
            Dim GenFunc As New GenFunction
            GenFunc.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex, "", "")
            RunScript("ShowError('Error','Failed to Add New Discharge Template.');")
        End Try
    End Sub

    ''' <summary>
    ''' The report grid is bound once before EditIndex is set, then again after it. The second
    ''' binding renders the chosen row with its edit template. Custom rows show the column-name
    ''' editor and also the delete row, while the status row is shown for every row.
    ''' </summary>
    Protected Sub GrdDisSummary_RowEditing(sender As Object, e As GridViewEditEventArgs) Handles GrdDisSummary.RowEditing
        LoadDischargeReport()
        Try  ''To set Editing

            If GrdDisSummary.Rows.Count > 0 Then
                GrdDisSummary.EditIndex = e.NewEditIndex
                Dim Rowindex As Integer = e.NewEditIndex
                Dim gr As GridViewRow = GrdDisSummary.Rows(Rowindex)
                LoadDischargeReport()

                Dim hdnCustom As HiddenField
                Dim txtEditReqTitle As TextBox = DirectCast(GrdDisSummary.Rows(gr.RowIndex).FindControl("txtEditReqTitle"), TextBox)
                Dim hid As HiddenField = DirectCast(GrdDisSummary.Rows(gr.RowIndex).FindControl("hidSlNo"), HiddenField)
                Dim txtSortOrder As TextBox = DirectCast(GrdDisSummary.Rows(gr.RowIndex).FindControl("txtSortOrder"), TextBox)
                Dim SelectStatus As HtmlSelect

                hdnCustom = CType(GrdDisSummary.Rows(gr.RowIndex).FindControl("hdnCustom"), HiddenField)
                Dim chkdelete As HtmlInputCheckBox = CType(GrdDisSummary.Rows(gr.RowIndex).FindControl("chkdelete"), HtmlInputCheckBox)
                SelectStatus = CType(GrdDisSummary.Rows(gr.RowIndex).FindControl("SelectStatus"), HtmlSelect)
                'Enabling  
                If hdnCustom.Value = "Y" Then
                    Dim txtEditColumnName As TextBox = DirectCast(GrdDisSummary.Rows(gr.RowIndex).FindControl("txtEditColumnName"), TextBox)
                    DirectCast(GrdDisSummary.Rows(gr.RowIndex).FindControl("txtEditColumnName"), TextBox).Visible = True
                    DirectCast(GrdDisSummary.Rows(gr.RowIndex).FindControl("txtEditColumnName"), TextBox).Focus()
                    RunScript("$('.RowcolumnName').show();")

                    RunScript("$('#RowDelete').show();")
                Else
                    txtEditReqTitle.Focus()
                    DirectCast(GrdDisSummary.Rows(gr.RowIndex).FindControl("txtEditColumnName"), TextBox).Visible = False

                End If

                RunScript("$('#RowStatus').show();")

            Else
                GrdDisSummary.EditIndex = -1
                RunScript("ShowError('Error','No Data Found For Editing Based On Particular Condition ');")
            End If
        Catch ex As Exception

            Dim GenFunc As New GenFunction
            GenFunc.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try
    End Sub

    ''' <summary>
    ''' Updates a report row identified by its hidden SlNo in mode "E". Validation matches
    ''' grdDischargeMast_RowUpdating: a non-blank required title and a sort order of one or two
    ''' characters. The status is always sent as "Y".
    ''' </summary>
    Protected Sub GrdDisSummary_RowUpdating(sender As Object, e As GridViewUpdateEventArgs) Handles GrdDisSummary.RowUpdating
        Dim rowIndex As Integer = e.RowIndex
        Dim ReqTitle As TextBox = DirectCast(GrdDisSummary.Rows(rowIndex).FindControl("txtEditReqTitle"), TextBox)
        Dim hidslno As HiddenField = DirectCast(GrdDisSummary.Rows(rowIndex).FindControl("hidSlNo"), HiddenField)
        Dim SortOrder As TextBox = DirectCast(GrdDisSummary.Rows(rowIndex).FindControl("txtSortOrder"), TextBox)

        Dim SelectStatus As HtmlSelect = CType(GrdDisSummary.Rows(rowIndex).FindControl("SelectStatus"), HtmlSelect)
        Dim dt As New DataTable
        Dim disrptDtl As New DischargeSummaryDto
        Dim disrptbll As New DischargeSummaryBLL

        Try

            Dim bCheck As Boolean

            If ReqTitle.Text.Trim.Length <= 0 Then
                RunScript("ShowError('Error','Must Enter Required Title');")
                Exit Sub

            End If
            If SortOrder.Text.Trim.Length <= 0 Then
                RunScript("ShowError('Error','Must Enter Sort Order ');")
                Exit Sub
            ElseIf SortOrder.Text.Trim.Length > 2 Then
                RunScript("ShowError('Error','Sort Order not more than two digits ');")
                Exit Sub
            End If

            With disrptDtl
                .DisplayDesc = ReqTitle.Text.Trim
                .SortOrder = SortOrder.Text.Trim
                .SlNo = hidslno.Value
                .Status = "Y"
                .DpCode = CmbDept.Value
                .USCode = Session("UserCode")

            End With
            bCheck = disrptbll.SaveEditDischargeTempRpt(disrptDtl, "E")

            If bCheck Then
                GrdDisSummary.EditIndex = -1
                hdnMode.Value = ""
                LoadDischargeReport()
            Else
                RunScript("ShowError('Error','Failed To Save Discharge Template Details')")
            End If

        Catch ex As Exception
            Dim GenFunc As New GenFunction
            GenFunc.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex, "", "")
            RunScript("ShowError('Error','Failed to Edit Discharge Template Details.');")

        Finally
            disrptDtl = Nothing
            disrptbll = Nothing
        End Try
    End Sub
    ''' <summary>
    ''' Fills CmbDept from GetDepartment, showing DPC_DESC and posting DP_CODE. It then preselects
    ''' the department linked to the session's doCode, taken from the first row returned by
    ''' GetDepartmentCode. When that lookup returns no rows, the selection is left as the control
    ''' sets it by default.
    ''' </summary>
    Public Sub LoadDepartment()
        Dim GenFunc As New GenFunction
        Dim dtdept As New DataTable
        Dim DisTempbll As New DischargeSummaryBLL
        Try
            dtdept = DisTempbll.GetDepartment
            CmbDept.DataSource = dtdept
            CmbDept.DataTextField = "DPC_DESC"
            CmbDept.DataValueField = "DP_CODE"
            CmbDept.DataBind()
            ' The blank item is added after DataBind, so it becomes the last entry in the list
            ' rather than the first.
            CmbDept.Items.Add("")
            dtdept = DisTempbll.GetDepartmentCode(Session("doCode"))
            If dtdept.Rows.Count > 0 Then
                CmbDept.Value = dtdept.Rows(0).Item("dp_code")

            End If
        Catch ex As Exception
            GenFunc.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex, "", "")
            dtdept.Dispose()
        Finally
            dtdept.Dispose()
            DisTempbll = Nothing

        End Try


    End Sub

    ''' <summary>
    ''' Reloads both grids for whatever department is currently selected in CmbDept.
    ''' </summary>
    Protected Sub BtnShow_ServerClick(sender As Object, e As EventArgs) Handles BtnShow.ServerClick

        LoadDischargeMaster()
        LoadDischargeReport()

    End Sub

    ''' <summary>
    ''' Collects every row of grdDischargeMast on the current page and sends them in one call to
    ''' SaveDischargeRpt with mode "N". Values are read from the read-mode labels. A row still in
    ''' edit mode has no such labels, so FindControl returns Nothing and reading .Text throws. That
    ''' exception lands in the Catch, which asks the user to update the edited row first.
    ''' </summary>
    Protected Sub btSave_Click(sender As Object, e As EventArgs) Handles btSave.Click
        Dim dtdisch As New DataTable
        Dim bCheck As Boolean
        Dim actualtitle As String = String.Empty
        Dim sortorderrpt As Integer = 0
        Dim gvrow As GridViewRow = GrdDisSummary.HeaderRow
        Dim disrptbll As New DischargeSummaryBLL
        Dim disrptDtlList As New List(Of DischargeSummaryDto)
        Try

            Dim disrptDtl As DischargeSummaryDto
            With grdDischargeMast
                ' Rows holds only the current page of the grid, so rows on other pages are not
                ' part of the saved list.
                For r As Integer = 0 To grdDischargeMast.Rows.Count - 1
                    disrptDtl = New DischargeSummaryDto

                    disrptDtl.Description = DirectCast(.Rows(r).FindControl("lblActualTitle"), Label).Text
                    disrptDtl.DisplayDesc = DirectCast(.Rows(r).FindControl("lblReqTile"), Label).Text
                    ' Val turns the label text into a number. "07" becomes 7, and an empty label
                    ' becomes 0.
                    disrptDtl.SortOrder = Val(DirectCast(.Rows(r).FindControl("lblSortOrder"), Label).Text)
                    disrptDtl.DisplayDescRpt = DirectCast(.Rows(r).FindControl("lblRptTile"), Label).Text
                    disrptDtl.SortOrderRpt = Val(DirectCast(.Rows(r).FindControl("lblSortOrderRpt"), Label).Text)
                    Dim chkTemplReqd As Boolean = DirectCast(.Rows(r).FindControl("chkTemplReqd"), HtmlInputCheckBox).Checked
                    If chkTemplReqd = True Then
                        disrptDtl.TemplateReqd = "Y"
                    Else
                        disrptDtl.TemplateReqd = "N"
                    End If

                    disrptDtl.SlNo = Val(DirectCast(.Rows(r).FindControl("hidSlNo"), HiddenField).Value)
                    disrptDtl.USCode = Session("UserCode")
                    disrptDtl.EDate = DateTime.Now.ToString()
                    disrptDtl.Status = "Y"
                    disrptDtl.DpCode = CmbDept.Value
                    disrptDtl.Type = DirectCast(.Rows(r).FindControl("hidType"), HiddenField).Value.Trim()
                    ' The chkSelect box is sent as Selected, 1 when checked and 0 otherwise, for
                    ' every row in the list.
                    If DirectCast(.Rows(r).FindControl("chkSelect"), HtmlInputCheckBox).Checked Then
                        disrptDtl.Selected = 1
                    Else
                        disrptDtl.Selected = 0
                    End If
                    ' As in RowUpdating, the death-summary flag is written only when the box is
                    ' checked.
                    Dim deathsummary As Boolean = DirectCast(.Rows(r).FindControl("chkDSelect"), HtmlInputCheckBox).Checked
                    If deathsummary = True Then
                        disrptDtl.DeathSumSel = "Y"
                    End If
                    disrptDtlList.Add(disrptDtl)
                Next
            End With

            bCheck = disrptbll.SaveDischargeRpt(disrptDtlList, "N")

            ' On success only the report grid is reloaded. grdDischargeMast keeps its current
            ' binding.
            If bCheck Then
                GrdDisSummary.EditIndex = -1
                hdnMode.Value = ""
                RunScript("ShowSuccess();")
                LoadDischargeReport()
            Else
                RunScript("ShowError('Error','Failed To Save Discharge Template Details')")
            End If

            RunScript(" $('#btnAddNew').attr('disabled', false);")
            RunScript(" Disablecontrols();")
        Catch ex As Exception
            Dim GenFunc As New GenFunction
            GenFunc.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex, "", "")
            RunScript("ShowError('Warning','Please update editted row');")
        End Try
    End Sub
End Class
