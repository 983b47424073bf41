Imports System.Configuration
Imports Cylaza.Sysatro.CAS.Domain
Imports Npgsql

Namespace Cylaza.Sysatro.CAS.Core
    ''' <summary>The departments' discharge-summary templates and reports, kept in PostgreSQL (App_Data/schema.sql).</summary>
    Public Class DischargeSummaryBLL

        ''' <summary>
        ''' Returns the code and description of every department, sorted by description. Like each
        ''' read here, it goes through GetTable, which opens and closes its own connection.
        ''' </summary>
        Public Function GetDepartment() As DataTable
            Return GetTable("SELECT dp_code, dpc_desc FROM department ORDER BY dpc_desc")
        End Function

        ''' <summary>
        ''' Looks up the department of doctor DoCode. An unknown code gives a table with no rows,
        ''' not Nothing.
        ''' </summary>
        Public Function GetDepartmentCode(ByVal DoCode As String) As DataTable
            Return GetTable("SELECT dp_code FROM doctor WHERE do_code = @p0", DoCode)
        End Function

        ''' <summary>The department's templates; SlNo 0 gives all of them.</summary>
        Public Function GetDischargeTemplate(ByVal DpCode As String, ByVal SlNo As Integer) As DataTable
            ' The filter "@p1 = 0 OR slno = @p1" is true for every row when SlNo is 0, and matches
            ' only slno 7 when SlNo is 7. The secondary sort on slno keeps rows with equal
            ' dtn_sortorder in a fixed order.
            Return GetTable("SELECT * FROM discharge_template WHERE dp_code = @p0 AND (@p1 = 0 OR slno = @p1) ORDER BY dtn_sortorder, slno", DpCode, SlNo)
        End Function

        ''' <summary>The sections of the department's report; SlNo 0 gives all of them.</summary>
        Public Function GetDischargeReport(ByVal DpCode As String, ByVal SlNo As Integer) As DataTable
            ' The SlNo filter and the ordering work the same way as in GetDischargeTemplate, but
            ' on the report sections.
            Return GetTable("SELECT * FROM discharge_report WHERE dp_code = @p0 AND (@p1 = 0 OR slno = @p1) ORDER BY dtn_sortorder, slno", DpCode, SlNo)
        End Function

        ''' <summary>True when a template already uses that column name.</summary>
        Public Function SearchDisSumColumn(ByVal ColumnName As String) As Boolean
            ' Both sides are lower-cased, so "diagnosis" matches a stored "DIAGNOSIS". The check
            ' covers the templates of every department, not only one.
            Return GetTable("SELECT 1 FROM discharge_template WHERE lower(dtc_dbcolumnname) = lower(@p0)", ColumnName).Rows.Count > 0
        End Function

        Public Function DeleteDischargeTemp(ByVal SlNo As String, ByVal DpCode As String) As Boolean
            Using con As NpgsqlConnection = Connect()
                ' CInt throws on a non-numeric SlNo before any SQL runs. The result is True only
                ' when a row matched both slno and department, so deleting the same row a second
                ' time gives False.
                Return Execute(con, "DELETE FROM discharge_template WHERE slno = @p0 AND dp_code = @p1", CInt(SlNo), DpCode) > 0
            End Using
        End Function

        ''' <summary>Mode N adds a custom template to the department, mode E changes the template SlNo.</summary>
        Public Function SaveEditDischargeTemp(ByVal Dto As DischargeSummaryDto, ByVal Mode As String) As Boolean
            Using con As NpgsqlConnection = Connect()
                With Dto
                    ' The comparison is case-sensitive, and any Mode other than "N" falls through
                    ' to the UPDATE below.
                    If Mode = "N" Then
                        ' dtc_custom is fixed to 'Y' in the SQL, so the parameters after @p8 shift
                        ' by one: Status is @p9. SortOrderRpt goes through Val and then CInt, so
                        ' "" becomes 0 and "3.6" becomes 4. CDate throws if EDate does not parse
                        ' as a date.
                        Return Execute(con, "INSERT INTO discharge_template (dp_code, dtc_desc, dtc_dbcolumnname, dtc_displaydesc, dtn_sortorder, dtc_displaydescrpt, dtn_sortorderrpt, " &
                            "maintype, dtc_sourcetype, dtc_custom, dtc_status, dtc_uscode, dtd_eddate) VALUES (@p0, @p1, @p2, @p3, @p4, @p5, @p6, @p7, @p8, 'Y', @p9, @p10, @p11)",
                            .DpCode, .Description, .ColumnName, .DisplayDesc, .SortOrder, .DisplayDescRpt, CInt(Val(.SortOrderRpt)), .Type, .SourceType, .Status, .USCode, CDate(.EDate)) > 0
                    End If
                    ' Parameters are numbered by their place in the argument list, so @p0 is SlNo
                    ' and @p1 is DpCode even though they appear last in the SQL. A Nothing
                    ' ColumnName reaches the SQL as NULL, so COALESCE keeps the stored name. An
                    ' empty string is not NULL and replaces it.
                    Return Execute(con, "UPDATE discharge_template SET dtc_displaydesc = @p2, dtn_sortorder = @p3, dtc_status = @p4, dtc_displaydescrpt = @p5, dtn_sortorderrpt = @p6, " &
                        "dtc_template = @p7, maintype = @p8, dtc_dbcolumnname = COALESCE(@p9, dtc_dbcolumnname), dtc_deathsum = @p10, dtc_uscode = @p11, dtd_eddate = @p12 " &
                        "WHERE slno = @p0 AND dp_code = @p1",
                        .SlNo, .DpCode, .DisplayDesc, .SortOrder, .Status, .DisplayDescRpt, CInt(Val(.SortOrderRpt)), .TemplateReqd, .Type, .ColumnName, .DeathSumSel, .USCode, CDate(.EDate)) > 0
                End With
            End Using
        End Function

        ''' <summary>Mode N adds a section to the department's report, mode E changes the title and the order of the section SlNo.</summary>
        Public Function SaveEditDischargeTempRpt(ByVal Dto As DischargeSummaryDto, ByVal Mode As String) As Boolean
            Using con As NpgsqlConnection = Connect()
                With Dto
                    If Mode = "N" Then
                        ' This INSERT leaves dtc_tslno unset. SaveDischargeRpt deletes only rows
                        ' whose dtc_tslno equals a template's slno, so sections added here survive
                        ' its saves.
                        Return Execute(con, "INSERT INTO discharge_report (dp_code, dtc_desc, dtc_displaydesc, dtn_sortorder, dtc_status, dtc_uscode, dtd_eddate) VALUES (@p0, @p1, @p2, @p3, @p4, @p5, @p6)",
                            .DpCode, .Description, .DisplayDesc, .SortOrder, .Status, .USCode, CDate(.EDate)) > 0
                    End If
                    ' Only the title and the sort order change. Status, user and date stay as they
                    ' were.
                    Return Execute(con, "UPDATE discharge_report SET dtc_displaydesc = @p2, dtn_sortorder = @p3 WHERE slno = @p0 AND dp_code = @p1", .SlNo, .DpCode, .DisplayDesc, .SortOrder) > 0
                End With
            End Using
        End Function

        ''' <summary>Keeps each template's report fields, and makes the department's report hold the selected templates and not the others.</summary>
        Public Function SaveDischargeRpt(ByVal DtoList As List(Of DischargeSummaryDto), ByVal Mode As String) As Boolean
            ' PostgreSQL transactions belong to the session, so every command Execute runs on con
            ' falls inside tran. If any row throws, the Using disposes tran without a commit, and
            ' the changes of all earlier rows are rolled back.
            Using con As NpgsqlConnection = Connect(), tran As NpgsqlTransaction = con.BeginTransaction()
                For Each Dto As DischargeSummaryDto In DtoList
                    With Dto
                        ' This runs before the INSERT...SELECT below, so the report section copies
                        ' the new report title and report sort order rather than the old ones.
                        Execute(con, "UPDATE discharge_template SET dtc_displaydescrpt = @p2, dtn_sortorderrpt = @p3, dtc_template = @p4, dtc_deathsum = @p5 WHERE slno = @p0 AND dp_code = @p1",
                            .SlNo, .DpCode, .DisplayDescRpt, CInt(Val(.SortOrderRpt)), .TemplateReqd, .DeathSumSel)
                        ' Deleting before a possible re-insert means an unselected template leaves
                        ' the report, and a selected one appears exactly once, however often it is
                        ' saved.
                        Execute(con, "DELETE FROM discharge_report WHERE dtc_tslno = @p0 AND dp_code = @p1", .SlNo, .DpCode)
                        ' Only a value of exactly 1 puts the template into the report.
                        If .Selected = 1 Then
                            Execute(con, "INSERT INTO discharge_report (dp_code, dtc_tslno, dtc_desc, dtc_dbcolumnname, dtc_displaydesc, dtn_sortorder, dtc_status, dtc_uscode, dtd_eddate) " &
                                "SELECT dp_code, slno, dtc_desc, dtc_dbcolumnname, dtc_displaydescrpt, dtn_sortorderrpt, @p2, @p3, @p4 FROM discharge_template WHERE slno = @p0 AND dp_code = @p1",
                                .SlNo, .DpCode, .Status, .USCode, CDate(.EDate))
                        End If
                    End With
                Next
                tran.Commit()
            End Using
            ' The row counts of every Execute call are ignored. Any list that raises no exception,
            ' including an empty one, gives True.
            Return True
        End Function

        Private Function Connect() As NpgsqlConnection
            ' The caller owns the opened connection and must dispose it. A missing "EMR"
            ' connection string makes this line throw.
            Dim con As New NpgsqlConnection(ConfigurationManager.ConnectionStrings("EMR").ConnectionString)
            con.Open()
            Return con
        End Function

        Private Function Command(ByVal con As NpgsqlConnection, ByVal Sql As String, ByVal Values() As Object) As NpgsqlCommand
            Dim cmd As New NpgsqlCommand(Sql, con)
            For i As Integer = 0 To Values.Length - 1
                ' Parameter names follow the position in Values: p0, p1, and so on, which matches
                ' @p0, @p1 in the SQL. Nothing is sent as SQL NULL.
                cmd.Parameters.AddWithValue("p" & i, If(Values(i), DBNull.Value))
            Next
            Return cmd
        End Function

        ''' <summary>
        ''' Returns the number of rows affected. The caller's connection stays open for further
        ''' commands.
        ''' </summary>
        Private Function Execute(ByVal con As NpgsqlConnection, ByVal Sql As String, ByVal ParamArray Values() As Object) As Integer
            Using cmd As NpgsqlCommand = Command(con, Sql, Values)
                Return cmd.ExecuteNonQuery()
            End Using
        End Function

        Private Function GetTable(ByVal Sql As String, ByVal ParamArray Values() As Object) As DataTable
            Dim dt As New DataTable
            Using con As NpgsqlConnection = Connect(), cmd As NpgsqlCommand = Command(con, Sql, Values)
                ' Load reads every row before the connection closes, so the returned table still
                ' holds data after the Using ends.
                dt.Load(cmd.ExecuteReader())
            End Using
            Return dt
        End Function
    End Class
End Namespace
