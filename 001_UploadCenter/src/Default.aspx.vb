Imports System
Imports System.Data
Imports System.Web
Imports System.Web.UI.WebControls
Imports UploadCenter.DAL

Partial Public Class _Default
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Binds every file record to the list. DataBind must finish inside the Using block because the
    ''' reader is disposed right after. When there are no files, Select returns Nothing.
    ''' </summary>
    Protected Overrides Sub OnLoad(ByVal e As EventArgs)
        MyBase.OnLoad(e)

        Using ua As FilesAdapter = New FilesAdapter()
            Using r As IDataReader = ua.Select()
                DataList1.DataSource = r
                DataList1.DataBind()
            End Using
        End Using
    End Sub

End Class
