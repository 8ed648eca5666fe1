Option Strict On
Option Explicit On

Partial Public Class terms1

   '''<summary>
   '''dgPolicy control.
   '''</summary>
   '''<remarks>
   '''Auto-generated field.
   '''To modify move field declaration from designer file to code-behind file.
   '''</remarks>
   Protected WithEvents dgPolicy As Global.System.Web.UI.WebControls.DataGrid

   '''<summary>
   '''lblTitle control.
   '''</summary>
   '''<remarks>
   '''Auto-generated field.
   '''To modify move field declaration from designer file to code-behind file.
   '''</remarks>
   Protected WithEvents lblTitle As Global.System.Web.UI.WebControls.Label

   '''<summary>
   '''lblError control.
   '''</summary>
   '''<remarks>
   '''Auto-generated field.
   '''To modify move field declaration from designer file to code-behind file.
   '''</remarks>
   Protected WithEvents lblError As Global.System.Web.UI.WebControls.Label
End Class
