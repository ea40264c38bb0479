Partial Public Class _Default

    '''<summary>
    '''DataList1 control.
    '''</summary>
    Protected WithEvents DataList1 As Global.System.Web.UI.WebControls.DataList
End Class
