Imports System.Data.OleDb
Imports System.Configuration
Imports System.Web.Mail

Public Class add_edit_voters
    Inherits System.Web.UI.Page

    Protected WithEvents Header_html1 As header_html
    Protected WithEvents Header1 As header
    Protected WithEvents Left_menu1 As left_menu

    Protected mesg_out As String = ""
    Protected action_out As String = "add"
    Protected d_list As New DataTable
    Protected voter_user_name As String
    Protected voter_name As String
    Protected voter_email_id As String
    Private tmp_obj As Object
    Private conn As OleDbConnection
    Private comm As OleDbCommand
    Private dr As OleDbDataReader
    Private da As OleDbDataAdapter
    Private tmp_int As Integer

    Private SMTPMailServer As String = get_config_var("smtp_server")
    Private strAdminEmail As String = get_config_var("admin_email")
    Private username As String = get_config_var("smtp_username")
    Private password As String = get_config_var("smtp_password")
    Private cs As String = "Provider=Microsoft.Jet.OLEDB.4.0; Data Source=" & Server.MapPath("voting.mdb") & ";"


    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Try
            Dim sql(5) As String
            Dim mesg_body As String
            sql(1) = " insert into voter_master (voter_user_name,voter_name,voter_email_id,voter_pin) values(?,?,?,?)"
            sql(2) = " update voter_master set voter_user_name=?,voter_name=?,voter_email_id=? where voter_id=?"
            sql(3) = " select * from voter_master where voter_id=?"
            sql(4) = " select count(*) from voter_master where voter_user_name=?"
            If Request.Form("action") = "add" Then
                set_query_params(Request.Form("voter_user_name"))
                ' The count query gets only the user name. A count above zero stops the insert and
                ' shows a message instead.
                If db_exec_scalar(sql(4)) > 0 Then
                    mesg_out = "User Name is aleady present.please enter another name."
                Else
                    ' The six-character password is stored and also mailed to the voter. Only the
                    ' mailed copy shows it in plain text.
                    Dim str_pass As String = generate_password(6)
                    ' OleDb binds "?" placeholders by position, so this order must match the
                    ' column list of the insert: user name, name, e-mail, pin.
                    set_query_params(Request.Form("voter_user_name"), Request.Form("voter_name"), Request.Form("voter_email_id"), str_pass)
                    db_exec(sql(1))
                    mesg_body = "<htm><head><style type='text/css'>.border {border: 1px solid #000000;}.salutation {font-family: Arial, Helvetica, sans-serif;font-size: 12px;font-weight: bold;color: #666666;padding: 0px 0px 0px 15px;}"
                    mesg_body &= ".p {font-family: Arial, Helvetica, sans-serif;font-size: 12px;color: #333333;text-align: justify;padding: 0px 15px 0px 15px;}"
                    mesg_body &= ".footer {font-family: Arial, Helvetica, sans-serif;	font-size: 12px;color: #710E00;padding: 0px 0px 15px 25px;}</style>"
                    mesg_body &= "</head><body>"
                    ' Everything the voter typed is HTML-encoded before it goes into the mail. The
                    ' password comes from a GUID's hex digits and is used as is.
                    mesg_body &= "<table width='650px' cellspacing='0' cellpadding='10' align='center' class='border' id='Table1'><tr><td>&nbsp;</td></tr>" ' Table 1 starts here
                    mesg_body += "<tr><td class='p'> Dear &nbsp;<b>" & Server.HtmlEncode(Request.Form("voter_user_name")) & "</b>"
                    mesg_body += "<tr><td class='p'> User Name : <b>" & Server.HtmlEncode(Request.Form("voter_user_name")) & "</b><br /><br />"
                    mesg_body += "Password : <b>" & str_pass & "</b>"
                    mesg_body &= "</td></tr></table></body></html>"
                    ' A failure while sending mail is caught here, so the voter row stays inserted
                    ' and the redirect below still happens.
                    Try
                        SendMail(strAdminEmail, Trim(Request.Form("voter_email_id")), "Login Information", mesg_body)
                    Catch ex As Exception

                    End Try
                    Response.Redirect("manage_voters.aspx?msg=radd")
                End If
            ElseIf Request.Form("action") = "edit" Then ' edit mode on
                ' The voter_id comes from the query string, not the form. As the fourth parameter
                ' it binds to the where clause of the update.
                set_query_params(Request.Form("voter_user_name"), Request.Form("voter_name"), Request.Form("voter_email_id"), Request.QueryString("voter_id"))
                db_exec(sql(2))
                Response.Redirect("manage_voters.aspx?msg=redit")
            ElseIf Request.QueryString("action") = "edit" And Request.QueryString("voter_id") <> Nothing Then
                set_query_params(Request.QueryString("voter_id"))
                db_fill_table(d_list, sql(3))
                ' If no row matches, the fields stay Nothing and action_out stays "add", so the
                ' page shows an empty add form.
                If d_list.Rows.Count > 0 Then
                    voter_user_name = d_list.Rows(0)("voter_user_name")
                    voter_name = d_list.Rows(0)("voter_name")
                    voter_email_id = d_list.Rows(0)("voter_email_id")
                    action_out = "edit"
                End If
            End If
        Catch ex As Exception
            ' Errors go into an HTML comment in the page output, so the visible page still
            ' renders.
            Response.Write("<!--" & ex.Message & "-->")
        End Try
    End Sub

    ' sets the positional parameters of the shared command
    Private Sub set_query_params(ByVal ParamArray values() As String)
        ' One command object is shared by every query on the page, so old parameters must be
        ' cleared. Otherwise the insert would inherit the count query's parameter.
        comm.Parameters.Clear()
        For Each value As String In values
            ' A missing form or query value (Nothing) is bound as an empty string rather than
            ' null.
            comm.Parameters.AddWithValue("?", If(value, ""))
        Next
    End Sub

    ''' <summary>
    ''' The pool is a new GUID in its default 36-character form, so a length of 6 returns the first
    ''' six hex digits of its first group.
    ''' </summary>
    Function generate_password(ByVal length As Integer) As String
        ' generates a random password string of specified length
        Dim Char_pool As String = System.Guid.NewGuid().ToString()
        ' Allowed lengths run from 1 to 36, the length of the GUID string.
        If length <= 0 OrElse length > Char_pool.Length Then
            Throw New System.ArgumentException("Length must be between 1 and " & Char_pool.Length)
        End If
        Return Char_pool.Substring(0, length)
    End Function

    ' class constructor 
    Sub New()
        initialise()
    End Sub

    Sub New(ByVal connstring As String)
        ' The field initializer has already built cs from Server.MapPath. This overrides it before
        ' initialise creates the connection.
        cs = connstring
        initialise()
    End Sub

    Private Sub initialise()
        ' Initialise database connection
        conn = New OleDbConnection(cs)
        ' The command and adapter start with empty text. Each db_ method sets CommandText before
        ' it runs.
        comm = New OleDbCommand("", conn)
        da = New OleDbDataAdapter("", conn)
    End Sub

    ' open connection function
    Sub openconn()
        ' The state check lets callers call openconn repeatedly without an error.
        If conn.State <> ConnectionState.Open Then
            conn.Open()
        End If
    End Sub

    ' close connection function
    Sub closeconn()
        ' Closing an open reader first matters because the connection cannot close cleanly while
        ' db_exec_reader's reader still uses it.
        If Not (dr Is Nothing) Then
            If Not (dr.IsClosed) Then
                dr.Close()
            End If
        End If
        If conn.State <> ConnectionState.Closed Then
            conn.Close()
        End If
    End Sub

    ' generic sql execute non query function
    Function db_exec(ByVal query As String) As Integer
        Try
            openconn()
            comm.CommandText = query
            ' The result is the number of rows affected.
            tmp_int = comm.ExecuteNonQuery()
            closeconn()
            Return tmp_int
        Catch ex As Exception
            Throw
        Finally
            ' closeconn also runs here after the close inside Try. Its state checks make the
            ' second call do nothing.
            closeconn()
        End Try
    End Function

    ' generic sql execute scalar function
    Public Function db_exec_scalar(ByVal query As String) As Object
        Try
            openconn()
            comm.CommandText = query
            ' For the count query this is an Integer. Page_Load compares it with zero through late
            ' binding.
            tmp_obj = comm.ExecuteScalar()
            closeconn()
            Return tmp_obj
        Catch ex As Exception
            Throw
        Finally
            closeconn()
        End Try
    End Function

    ' generic sql execute reader
    Public Sub db_exec_reader(ByVal query As String)
        Try
            openconn()
            comm.CommandText = query
            ' The connection is left open so the caller can read dr. Only closeconn closes the
            ' reader and the connection.
            dr = comm.ExecuteReader()

        Catch ex As Exception

        End Try
    End Sub

    ' fills a dattable
    Public Sub db_fill_table(ByRef dt As DataTable, ByVal query As String)
        Try
            comm.CommandText = query
            da.SelectCommand = comm
            ' Fill opens and closes the connection itself when it is closed, so no openconn call
            ' is needed here. Rows are appended to dt.
            da.Fill(dt)
        Catch ex As Exception
            Throw
        End Try
    End Sub


    Function SendMail(Optional ByVal From As [String] = "", Optional ByVal strTo As [String] = "", Optional ByVal Subject As [String] = "", Optional ByVal Body As [String] = "", Optional ByVal mailType As MailFormat = MailFormat.Html, Optional ByVal bcc As [String] = "")
        '   Initialize a new instance of the MailMessage class
        Dim oMsg As New System.Web.Mail.MailMessage()

        'Instance the MailMessage Class and assign the values
        With oMsg
            ' In the CDO fields, a value of 1 asks for basic SMTP authentication, using the
            ' configured user name and password.
            .Fields.Add("http://schemas.microsoft.com/cdo/configuration/smtpauthenticate", 1)
            .Fields.Add("http://schemas.microsoft.com/cdo/configuration/sendusername", username)
            .Fields.Add("http://schemas.microsoft.com/cdo/configuration/sendpassword", password)
            ' The From argument is not read. The sender is always the configured admin address.
            .From = strAdminEmail
            .To = strTo
            .Subject = Subject
            .Body = Body
            .BodyFormat = mailType
            If bcc.Length > 0 Then
                .Bcc = bcc
            End If
        End With
        ' SmtpServer is a shared setting, so it applies to every send in the process.
        System.Web.Mail.SmtpMail.SmtpServer = SMTPMailServer
        System.Web.Mail.SmtpMail.Send(oMsg)
    End Function

    Function get_config_var(ByVal varname As String) As String
        ' A key missing from appSettings returns Nothing.
        Return ConfigurationSettings.AppSettings(varname)
    End Function

End Class
