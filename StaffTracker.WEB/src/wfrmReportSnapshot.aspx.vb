Public Class wfrmReportSnapshot
    Inherits System.Web.UI.Page
    Protected WithEvents btnClose As System.Web.UI.WebControls.Button
    Protected WithEvents lblReportTitle2 As System.Web.UI.WebControls.Label
    Protected WithEvents lblReportTitle As System.Web.UI.WebControls.Label
    Protected WithEvents Label1 As System.Web.UI.WebControls.Label

#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    'NOTE: The following placeholder declaration is required by the Web Form Designer.
    'Do not delete or move it.
    Private designerPlaceholderDeclaration As System.Object

#End Region

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' A missing session username sends the user to the login page, and the report is not
        ' built.
        If Session("username") = "" Then
            Server.Transfer("wfrmLoadLogin.aspx")
        Else
            ' The report is built only on the first request, so a postback such as the Close
            ' button does not run the query again.
            If IsPostBack = False Then
                lblReportTitle.Style.Add("TEXT-ALIGN", "center")
                lblReportTitle2.Style.Add("TEXT-ALIGN", "center")
                lblReportTitle2.Text = "As at " & Now()
                msExecuteQuery()
            End If
            ' The title is written on every request, including postbacks.
            Response.Write("<TITLE>Staff Tracker.WEB : Current Status Snapshot (" & Server.HtmlEncode(Convert.ToString(Session("username"))) & ")</TITLE>")
        End If
    End Sub

    Private Sub msExecuteQuery()
        Dim cnSnapshot As System.Data.OleDb.OleDbConnection
        Dim cmdEmployee As System.Data.OleDb.OleDbCommand
        Dim rdrSnapshot As System.Data.OleDb.OleDbDataReader

        Dim strLocation As String
        Dim strPhoneExt As String
        Dim strDepartment As String
        Dim strName As String
        Dim strDueBack As String
        Dim strComments As String
        Dim strOrder As String

        cnSnapshot = New System.Data.OleDb.OleDbConnection
        Try
            Call Main()
            cnSnapshot.ConnectionString = gfGetDBConnectionString(ContFN)
            cnSnapshot.Open()

            'Only column names, separators and sort keywords are allowed in the ORDER BY clause.
            strOrder = System.Text.RegularExpressions.Regex.Replace(Convert.ToString(Session("reportsnapshot_order")), "[^\w\s,\[\]\.]", "")

            cmdEmployee = New System.Data.OleDb.OleDbCommand("SELECT * FROM tblLocation ORDER BY " & strOrder, cnSnapshot)
            rdrSnapshot = cmdEmployee.ExecuteReader()

            Response.Write("<HTML><BODY><DIV style='DISPLAY: inline; FONT-SIZE: x-small; Z-INDEX: 106; LEFT: 32px; WIDTH: 1200px; FONT-FAMILY: Courier New; POSITION: absolute; TOP: 120px;' ms_positioning='FlowLayout'>")
            Do While rdrSnapshot.Read
                ' Columns are read by position from SELECT *, so this depends on the column order
                ' in tblLocation: 1 location, 2 name, 3 phone ext, 4 department, 5 due back, 7 comments.
                strLocation = getDBFieldString(rdrSnapshot, 1)
                strName = getDBFieldString(rdrSnapshot, 2)
                strDueBack = getDBFieldString(rdrSnapshot, 5)
                strComments = getDBFieldString(rdrSnapshot, 7)
                strPhoneExt = getDBFieldString(rdrSnapshot, 3)
                strDepartment = getDBFieldString(rdrSnapshot, 4)

                ' Column widths are 15, 29, 11, 13, 13 and 32 characters, and they line up only
                ' because the DIV uses Courier New.
                Response.Write("<p>" & mfPad(strLocation.Trim, 15) & "&nbsp;" & mfPad(strName.Trim, 29) & "&nbsp;" & mfPad(strDueBack.Trim, 11) & "&nbsp;" & mfPad(strComments.Trim, 13) & "&nbsp;" & mfPad(strPhoneExt.Trim, 13) & "&nbsp;" & mfPad(strDepartment.Trim, 32) & "&nbsp;</p>")
            Loop

            Response.Write("</DIV></BODY></HTML>")

            rdrSnapshot.Close()
            cnSnapshot.Dispose()
            Return

        Catch Excep As System.Data.OleDb.OleDbException
            cnSnapshot.Dispose()
            Session.Add("txtWarn", "Staff Tracker.WEB was unable to continue (E180001)<p>")
            Server.Transfer("wfrmLoadhtmlWarn.aspx", False)
        End Try

    End Sub

    'Pad blanks to keep the columns even.
    Private Function mfPad(ByVal strIn As String, ByVal intLen As Integer) As String

        Dim intCounter As Integer
        Dim strW As String

        If Len(strIn) >= intLen Then
            ' Text that is too long is cut before encoding, so a 20-character location is trimmed
            ' to 15 characters.
            Return Server.HtmlEncode(Left(strIn, intLen))
        End If
        strW = "&nbsp;"

        mfPad = Server.HtmlEncode(strIn)
        ' This adds one &nbsp; for each missing character, so "Lobby" padded to 15 gets 10.
        For intCounter = 1 To intLen - Len(strIn)
            mfPad = mfPad & strW
        Next
    End Function

    Private Sub btnClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnClose.Click
        msTransferToMainMenu(Me)
    End Sub
End Class
