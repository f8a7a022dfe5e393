Imports System.Web
Imports System.Web.UI.WebControls
Partial Public Class _Default
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Footer text for the result total, built in SqlDataSource1_Selected and written straight into
    ''' Label1 inside ListView1.
    ''' </summary>
    Dim PageTotalLabel As String
    ''' <summary>
    ''' The filter clause for the current query. A new page object is made for each request, so this
    ''' starts as "" every time. The filter only survives between requests through ViewState (IDC
    ''' requests) and Session.
    ''' </summary>
    Dim lastSQLWherePar As String = ""
    Dim lastSQLOrder As String = ""

    ''' <summary>
    ''' Doubles every single quote so that a value can sit inside a quoted SQL literal. For example,
    ''' O'Hara becomes O''Hara. Nothing is passed through unchanged.
    ''' </summary>
    Private Shared Function SqlText(ByVal value As String) As String
        If value Is Nothing Then
            Return value
        End If
        Return value.Replace("'", "''")
    End Function

    ''' <summary>
    ''' Keeps only digits and commas, so "12, 7;x" becomes "12,7". An input with no digits gives "",
    ''' which leaves an empty IN () list.
    ''' </summary>
    Private Shared Function SafeIdList(ByVal value As String) As String
        If value Is Nothing Then
            Return value
        End If
        Dim result As New System.Text.StringBuilder()
        For Each ch As Char In value
            If Char.IsDigit(ch) OrElse ch = ","c Then
                result.Append(ch)
            End If
        Next
        Return result.ToString()
    End Function

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        ' Adds a P3P compact policy header on every request, postbacks included.
        HttpContext.Current.Response.AddHeader("P3P", "CP=""IDC DSP COR CURa ADMa OUR IND PHY ONL COM STA""")
        If Not IsPostBack Then
            Dim PROJECT = Request.QueryString("PROJECT")
            ' VB string comparison treats Nothing and "" as equal, so an empty PROJECT parameter
            ' also takes the Else path.
            If PROJECT <> Nothing Then
                Dim PROJECTS() As String = PROJECT.Split("@")
                PROJECT = ""
                For q = 0 To PROJECTS.Length - 1
                    PROJECT = PROJECT & " ""PROJECT"" = '" & SqlText(PROJECTS(q)) & "' OR"
                Next
                ' Drops the trailing " OR". For example, PROJECT=A@B gives "PROJECT" = 'A' OR
                ' "PROJECT" = 'B', which is then wrapped as AND (...).
                PROJECT = PROJECT.Substring(0, PROJECT.Length - 3)
                PROJECT = " AND (" & PROJECT & ")"
            Else
                PROJECT = ""
            End If
            CheckBox1.Visible = True
            If Request.QueryString("IDC") <> Nothing And Request.QueryString("searchString") = Nothing Then
                Dim IDC = Request.QueryString("IDC")
                ' The IDs arrive dot-separated, so "12.15.7" becomes "12,15,7" for the IN list.
                IDC = Replace(IDC, ".", ",")
                lastSQLWherePar = " WHERE ""IDC"" IN (" & SafeIdList(IDC) & ") " & PROJECT
                SqlDataSource1.SelectCommand = "SELECT ""IDC"", ""CONTEXT"", ""THUMBNAIL"", ""TITLE"", ""PROVIDER"", ""CONTEXTG"", ""PROJECT""  FROM """ & System.Web.Configuration.WebConfigurationManager.AppSettings("tableName").ToString() & """ " & lastSQLWherePar & " LIMIT 50000"
                ' This branch and the next are the only ones that write ViewState, so only IDC
                ' filters are kept for Button1_Click to extend later.
                ViewState("lastSQLWherePar") = lastSQLWherePar
            ElseIf Request.QueryString("searchString") <> Nothing And Request.QueryString("IDC") <> Nothing Then
                Dim IDC = Request.QueryString("IDC")
                IDC = Replace(IDC, ".", ",")
                ' The search string is lowercased before it is URL-decoded. Terms separated by @
                ' are ORed, so a row matching any one term is kept.
                Dim searchString = HttpUtility.UrlDecode(Request.QueryString("searchString").ToLower)
                Dim searchStrings() As String
                searchStrings = searchString.Split(New Char() {"@"c})
                Dim fts As String = "fts @@ plainto_tsquery('simple', '" & SqlText(searchStrings(0)) & "')"
                For q = 1 To searchStrings.Length - 1
                    fts = fts & " OR fts @@ plainto_tsquery('simple', '" & SqlText(searchStrings(q)) & "')"
                Next
                lastSQLWherePar = " WHERE ""IDC"" IN (" & SafeIdList(IDC) & ") AND (" & fts & ") " & PROJECT
                SqlDataSource1.SelectCommand = "SELECT ""IDC"", ""CONTEXT"", ""THUMBNAIL"", ""TITLE"", ""PROVIDER"", ""CONTEXTG"", ""PROJECT""  FROM """ & System.Web.Configuration.WebConfigurationManager.AppSettings("tableName").ToString() & """ " & lastSQLWherePar & " LIMIT 50000"
                ViewState("lastSQLWherePar") = lastSQLWherePar
            Else
                ' The ID branches read the user-area table. gid is aliased to IDC, TITLE is
                ' repeated as PROVIDER, and PROJECT is an empty literal, so that the ListView sees
                ' the same columns either way.
                If Request.QueryString("ID") <> Nothing And Request.QueryString("User") = Nothing Then
                    Dim ID = Request.QueryString("ID")
                    ID = Replace(ID, ".", ",")
                    lastSQLWherePar = "WHERE gid IN (" & SafeIdList(ID) & ")"
                    SqlDataSource1.SelectCommand = "SELECT gid as ""IDC"", ""CONTEXT"", ""THUMBNAIL"", ""TITLE"", ""TITLE"" as ""PROVIDER"", ""CONTEXTG"", '' as ""PROJECT"" FROM """ & System.Web.Configuration.WebConfigurationManager.AppSettings("featureNameUserArea").ToString() & """ " & lastSQLWherePar & " LIMIT 50000 "
                ElseIf Request.QueryString("ID") <> Nothing And Request.QueryString("User") <> Nothing Then
                    Dim ID = Request.QueryString("ID")
                    ID = Replace(ID, ".", ",")
                    lastSQLWherePar = " WHERE gid IN (" & SafeIdList(ID) & ") AND ""User"" = '" & SqlText(HttpUtility.UrlDecode(Request.QueryString("User"))) & "' AND ""Collection"" = '" & SqlText(HttpUtility.UrlDecode(Request.QueryString("Collection"))) & "' "
                    SqlDataSource1.SelectCommand = "SELECT gid as ""IDC"", ""CONTEXT"", ""THUMBNAIL"", ""TITLE"", ""TITLE"" as ""PROVIDER"", ""CONTEXTG"", '' as ""PROJECT"" FROM """ & System.Web.Configuration.WebConfigurationManager.AppSettings("featureNameUserArea").ToString() & """ " & lastSQLWherePar & " LIMIT 50000 "
                Else
                    ' With no recognised parameters, lastSQLWherePar is still "", so the whole
                    ' table is listed (up to 50000 rows) and CheckBox1 is hidden.
                    CheckBox1.Visible = False
                    SqlDataSource1.SelectCommand = "SELECT ""IDC"", ""CONTEXT"", ""THUMBNAIL"", ""TITLE"", ""PROVIDER"", ""CONTEXTG"", ""PROJECT""  FROM """ & System.Web.Configuration.WebConfigurationManager.AppSettings("tableName").ToString() & """ " & lastSQLWherePar & " LIMIT 50000 "
                End If
            End If
            ' After an ID or parameterless request, ViewState has no filter, so the session filter
            ' is empty as well. The order is reset so that postbacks start unsorted.
            Session("lastSQLWherePar") = ViewState("lastSQLWherePar")
            Session("lastSQLOrderPar") = ""
        Else
            ' On a postback, Page_Load rebuilds the query from the filter and order stored in
            ' Session, so paging keeps the last search. Button1_Click runs after this and replaces
            ' the command when a search is submitted.
            SqlDataSource1.SelectCommand = "SELECT ""IDC"", ""CONTEXT"", ""THUMBNAIL"", ""TITLE"", ""PROVIDER"", ""CONTEXTG"", ""PROJECT""  FROM """ & System.Web.Configuration.WebConfigurationManager.AppSettings("tableName").ToString() & """ " & Session("lastSQLWherePar") & Session("lastSQLOrderPar") & " LIMIT 50000 "
        End If


    End Sub
    ''' <summary>
    ''' Shortens titles longer than 30 characters to their first 30 plus "...", so a 45-character
    ''' title becomes 33 characters.
    ''' </summary>
    Public Function tooLongString1(ByVal TITLE As String) As String
        If TITLE.Length > 30 Then
            Return Left(TITLE, 30) + "..."
        Else
            Return TITLE
        End If
    End Function
    ''' <summary>
    ''' The same as tooLongString1 but with a 60-character cut.
    ''' </summary>
    Public Function tooLongString2(ByVal TITLE As String) As String
        If TITLE.Length > 60 Then
            Return Left(TITLE, 60) + "..."
        Else
            Return TITLE
        End If
    End Function
    Protected Sub SqlDataSource1_Selected(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.SqlDataSourceStatusEventArgs) Handles SqlDataSource1.Selected
        ' A total is shown only for 10 or more rows. For example, 120 rows gives "&nbsp; of 120".
        If e.AffectedRows > 9 Then
            PageTotalLabel = "&nbsp; of " & e.AffectedRows
            ' 50000 equals the LIMIT in every query, so hitting it means more rows may exist.
            If e.AffectedRows = 50000 Then
                PageTotalLabel = "&nbsp; of more than 50000"
            End If
            CType(ListView1.FindControl("Label1"), Label).Text = PageTotalLabel
        Else
            PageTotalLabel = ""
            CType(ListView1.FindControl("Label1"), Label).Text = PageTotalLabel
        End If
    End Sub
    Protected Sub Button1_Click(ByVal sender As Object, ByVal e As EventArgs) Handles Button1.Click
        Dim searchString = TextBox1.Text
        ' Val reads the leading number, so "1850abc" gives 1850 and non-numeric text gives 0.
        Dim searchYear As Integer = CInt(Val(TextBox2.Text))
        Dim beforeYear = RadioButton1.Checked
        Dim searchWhere = ""
        Dim searchYearWhere = ""
        If searchString.Length > 0 Then
            Dim fld = DropDownList1.SelectedValue
            Dim searchStrings() As String
            ' Terms separated by @ are ANDed here, unlike the query-string search, which ORs them.
            ' The dropdown value prefixes the column, so "title" searches title_fts.
            searchStrings = searchString.Split("@")
            Dim fts As String = fld & "_fts @@ plainto_tsquery('simple', '" & SqlText(searchStrings(0)) & "')"
            For q = 1 To searchStrings.Length - 1
                fts = fts & " AND " & fld & "_fts @@ plainto_tsquery('simple', '" & SqlText(searchStrings(q)) & "')"
            Next

            searchWhere = fts
        End If

        ' For an Integer, comparing with Nothing means comparing with 0, so a blank or zero year
        ' adds no date filter.
        If searchYear <> Nothing Then
            If beforeYear Then
                ' "Before" keeps rows whose ro_from is earlier than the year. Otherwise rows whose
                ' ro_to is later than the year are kept.
                searchYearWhere = " ro_from < " & searchYear
            Else
                searchYearWhere = " ro_to > " & searchYear
            End If
        End If
        ' The field is always "" at this point, so each search starts from the original IDC filter
        ' rather than stacking onto the previous search.
        lastSQLWherePar &= ViewState("lastSQLWherePar")
        ' The joining keyword is chosen by whether a WHERE already exists. For example, an IDC
        ' filter plus a text search gives "... WHERE "IDC" IN (...) AND title_fts @@ ...".
        If lastSQLWherePar.IndexOf("WHERE") > -1 Then
            If searchWhere <> "" Then
                lastSQLWherePar = lastSQLWherePar & " AND " & searchWhere
                If searchYearWhere <> "" Then
                    lastSQLWherePar = lastSQLWherePar & " AND " & searchYearWhere
                End If
            ElseIf searchYearWhere <> "" Then
                lastSQLWherePar = lastSQLWherePar & " AND " & searchYearWhere
            End If
        Else
            If searchWhere <> "" Then
                lastSQLWherePar = lastSQLWherePar & " WHERE " & searchWhere
                If searchYearWhere <> "" Then
                    lastSQLWherePar = lastSQLWherePar & " AND " & searchYearWhere
                End If
            ElseIf searchYearWhere <> "" Then
                lastSQLWherePar = lastSQLWherePar & " WHERE " & searchYearWhere
            End If
        End If

        If RadioButton4.Checked Then
            lastSQLOrder = " ORDER BY ro_to DESC"
        Else
            lastSQLOrder = " ORDER BY ro_from ASC"
        End If

        ' Page_Load reads these back on later postbacks, so paging through the results keeps this
        ' filter and order.
        Session("lastSQLWherePar") = lastSQLWherePar
        Session("lastSQLOrderPar") = lastSQLOrder

        Dim DataPager1 = CType(ListView1.FindControl("DataPager1"), DataPager)
        If Not DataPager1 Is Nothing Then
            ' Jumps back to the first page and rebinds, so a new search does not open on a stale
            ' page index.
            DataPager1.SetPageProperties(0, DataPager1.PageSize, True)
        End If

        SqlDataSource1.SelectCommand = "SELECT ""IDC"", ""CONTEXT"", ""THUMBNAIL"", ""TITLE"", ""PROVIDER"", ""CONTEXTG"", ""PROJECT""  FROM """ & System.Web.Configuration.WebConfigurationManager.AppSettings("tableName").ToString() & """ " & lastSQLWherePar & lastSQLOrder & " LIMIT 50000 "

    End Sub

End Class
