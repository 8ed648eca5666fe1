Partial Public Class products_categories

    '''<summary>
    '''lblCategoryTree control.
    '''</summary>
    Protected WithEvents lblCategoryTree As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''lblError control.
    '''</summary>
    Protected WithEvents lblError As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''lblResponse control.
    '''</summary>
    Protected WithEvents lblResponse As Global.System.Web.UI.WebControls.Label
End Class
