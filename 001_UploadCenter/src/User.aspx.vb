Partial Public Class User
    Inherits System.Web.UI.Page

End Class
