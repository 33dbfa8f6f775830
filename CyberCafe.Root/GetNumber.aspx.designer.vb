Option Strict On
Option Explicit On

'''<summary>
'''GetNumber class.
'''</summary>
'''<remarks>
'''Auto-generated class.
'''</remarks>
Partial Public Class GetNumber

   '''<summary>
   '''lblAlert control.
   '''</summary>
   '''<remarks>
   '''Auto-generated field.
   '''To modify move field declaration from designer file to code-behind file.
   '''</remarks>
   Protected WithEvents lblAlert As Global.System.Web.UI.WebControls.Label

   '''<summary>
   '''lblCode control.
   '''</summary>
   '''<remarks>
   '''Auto-generated field.
   '''To modify move field declaration from designer file to code-behind file.
   '''</remarks>
   Protected WithEvents lblCode As Global.System.Web.UI.WebControls.Label

   '''<summary>
   '''lblTables control.
   '''</summary>
   '''<remarks>
   '''Auto-generated field.
   '''To modify move field declaration from designer file to code-behind file.
   '''</remarks>
   Protected WithEvents lblTables As Global.System.Web.UI.WebControls.Label

   '''<summary>
   '''cmbTables control.
   '''</summary>
   '''<remarks>
   '''Auto-generated field.
   '''To modify move field declaration from designer file to code-behind file.
   '''</remarks>
   Protected WithEvents cmbTables As Global.System.Web.UI.WebControls.DropDownList

   '''<summary>
   '''cmbTablesValidator control.
   '''</summary>
   '''<remarks>
   '''Auto-generated field.
   '''To modify move field declaration from designer file to code-behind file.
   '''</remarks>
   Protected WithEvents cmbTablesValidator As Global.System.Web.UI.WebControls.RequiredFieldValidator

   '''<summary>
   '''cmbTableGroups control.
   '''</summary>
   '''<remarks>
   '''Auto-generated field.
   '''To modify move field declaration from designer file to code-behind file.
   '''</remarks>
   Protected WithEvents cmbTableGroups As Global.System.Web.UI.WebControls.DropDownList

   '''<summary>
   '''lblPartners control.
   '''</summary>
   '''<remarks>
   '''Auto-generated field.
   '''To modify move field declaration from designer file to code-behind file.
   '''</remarks>
   Protected WithEvents lblPartners As Global.System.Web.UI.WebControls.Label

   '''<summary>
   '''cmbPartners control.
   '''</summary>
   '''<remarks>
   '''Auto-generated field.
   '''To modify move field declaration from designer file to code-behind file.
   '''</remarks>
   Protected WithEvents cmbPartners As Global.System.Web.UI.WebControls.DropDownList

   '''<summary>
   '''lblPassword control.
   '''</summary>
   '''<remarks>
   '''Auto-generated field.
   '''To modify move field declaration from designer file to code-behind file.
   '''</remarks>
   Protected WithEvents lblPassword As Global.System.Web.UI.WebControls.Label

   '''<summary>
   '''tbPassword control.
   '''</summary>
   '''<remarks>
   '''Auto-generated field.
   '''To modify move field declaration from designer file to code-behind file.
   '''</remarks>
   Protected WithEvents tbPassword As Global.System.Web.UI.WebControls.TextBox

   '''<summary>
   '''passwordValidator control.
   '''</summary>
   '''<remarks>
   '''Auto-generated field.
   '''To modify move field declaration from designer file to code-behind file.
   '''</remarks>
   Protected WithEvents passwordValidator As Global.System.Web.UI.WebControls.RequiredFieldValidator

   '''<summary>
   '''btnNew control.
   '''</summary>
   '''<remarks>
   '''Auto-generated field.
   '''To modify move field declaration from designer file to code-behind file.
   '''</remarks>
   Protected WithEvents btnNew As Global.System.Web.UI.WebControls.Button

   '''<summary>
   '''lblVersion control.
   '''</summary>
   '''<remarks>
   '''Auto-generated field.
   '''To modify move field declaration from designer file to code-behind file.
   '''</remarks>
   Protected WithEvents lblVersion As Global.System.Web.UI.WebControls.Label

   '''<summary>
   '''form1 control.
   '''</summary>
   '''<remarks>
   '''Auto-generated field.
   '''To modify move field declaration from designer file to code-behind file.
   '''</remarks>
   Protected WithEvents form1 As Global.System.Web.UI.HtmlControls.HtmlForm

   '''<summary>
   '''Profile property.
   '''</summary>
   '''<remarks>
   '''Auto-generated property.
   '''</remarks>
   Protected ReadOnly Property Profile() As Global.System.Web.Profile.DefaultProfile
      Get
         Return CType(Me.Context.Profile, Global.System.Web.Profile.DefaultProfile)
      End Get
   End Property

   '''<summary>
   '''ApplicationInstance property.
   '''</summary>
   '''<remarks>
   '''Auto-generated property.
   '''</remarks>
   Protected ReadOnly Property ApplicationInstance() As Global.ASP.global_asax
      Get
         Return CType(Me.Context.ApplicationInstance, Global.ASP.global_asax)
      End Get
   End Property
End Class
