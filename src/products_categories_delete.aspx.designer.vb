Partial Public Class products_categories_delete

    '''<summary>
    '''lblDeleteMessage control.
    '''</summary>
    Protected WithEvents lblDeleteMessage As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''btnCancel control.
    '''</summary>
    Protected WithEvents btnCancel As Global.System.Web.UI.WebControls.ImageButton

    '''<summary>
    '''btnDelete control.
    '''</summary>
    Protected WithEvents btnDelete As Global.System.Web.UI.WebControls.ImageButton

    '''<summary>
    '''lblCategoryName control.
    '''</summary>
    Protected WithEvents lblCategoryName As Global.System.Web.UI.WebControls.Label
End Class
