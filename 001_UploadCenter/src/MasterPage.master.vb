' Fills the master page's status labels on each load with the current user's details, the guest
' and member counts from the online-users report, and a link list of active users. The log-off
' button ends the session through Manager and returns to Default.aspx.
Imports GHDiamond.Web.UsersOnline
Imports System.Text

Public Class MasterPage
    Inherits System.Web.UI.MasterPage

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        Dim u = IUser.Current
        ' A missing current user is shown as Err-Guest rather than causing an error.
        If u Is Nothing Then
            lblUser.Text = "Username: Err-Guest"
        Else
            ' The username is HTML-encoded because it goes into label markup next to the literal
            ' br tags.
            lblUser.Text = String.Format("ID User: {0}<br/>Username: {1}<br/>IP: {2}<br/>RequestCount: {3}", u.ID_User, Server.HtmlEncode(u.Username), u.IPAddress, u.RequestCount)
        End If

        Dim rep As IReport = Manager.UsersCollection.Report
        Me.lblCounter.Text = String.Format("Guests Online: {0}<br/>Members Online: {1}", rep.GuestCount, rep.MemeberCount)
        Dim sb As New StringBuilder
        sb.Append("Currently Active Users (users online list): ")
        ' The loop reuses u as its control variable, and each snapshot entry becomes a link to
        ' User.aspx keyed by ID_User.
        For Each u In Manager.UsersCollection.CreateSnapshot(True)
            sb.AppendFormat("<a href='User.aspx?id={0}'>{1}</a>" & vbCrLf, u.ID_User, Server.HtmlEncode(u.Username))
        Next
        Me.lblOnlines.Text = sb.ToString
    End Sub

    Private Sub btnLogOff_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnLogOff.Click
        Manager.LogOff()
        Me.Response.Redirect("Default.aspx")
    End Sub
End Class
