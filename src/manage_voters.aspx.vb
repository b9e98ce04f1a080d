Imports System.Data.OleDb

Public Class manage_voters
    Inherits System.Web.UI.Page

    Protected WithEvents Header_html1 As header_html
    Protected WithEvents Header1 As header
    Protected WithEvents Left_menu1 As left_menu

    ''' <summary>
    ''' Left empty unless the query string carries a recognised msg code.
    ''' </summary>
    Protected mesg_out As String = ""
    Protected d_list As New DataTable
    ''' <summary>
    ''' Resolves voting.mdb relative to this page's folder, once for each page instance, as the
    ''' field is initialised.
    ''' </summary>
    Private cs As String = "Provider=Microsoft.Jet.OLEDB.4.0; Data Source=" & Server.MapPath("voting.mdb") & ";"

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' The add/edit page redirects here with msg=radd or msg=redit; any other or missing value
        ' shows no message.
        If Request.QueryString("msg") = "radd" Then
            mesg_out = "Voter added; the login information is mailed to the voter."
        ElseIf Request.QueryString("msg") = "redit" Then
            mesg_out = "Voter updated."
        End If
        ' Fill opens and closes the connection by itself, loading every voter row into d_list in
        ' voter_id order.
        Dim da As New OleDbDataAdapter("select * from voter_master order by voter_id", New OleDbConnection(cs))
        da.Fill(d_list)
    End Sub

End Class
