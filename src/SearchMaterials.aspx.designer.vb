Partial Public Class Inventory_SearchMaterials

    '''<summary>
    '''lb1 control.
    '''</summary>
    Protected WithEvents lb1 As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''lb2 control.
    '''</summary>
    Protected WithEvents lb2 As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''RdoSearch control.
    '''</summary>
    Protected WithEvents RdoSearch As Global.System.Web.UI.WebControls.RadioButtonList

    '''<summary>
    '''lb3 control.
    '''</summary>
    Protected WithEvents lb3 As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''txtMaterialCode control.
    '''</summary>
    Protected WithEvents txtMaterialCode As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''lb4 control.
    '''</summary>
    Protected WithEvents lb4 As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''ddlMaterialGroup control.
    '''</summary>
    Protected WithEvents ddlMaterialGroup As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''lb5 control.
    '''</summary>
    Protected WithEvents lb5 As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''ddlMaterialDept control.
    '''</summary>
    Protected WithEvents ddlMaterialDept As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''btnSearch control.
    '''</summary>
    Protected WithEvents btnSearch As Global.System.Web.UI.HtmlControls.HtmlButton

    '''<summary>
    '''btnAddMultiMaterials control.
    '''</summary>
    Protected WithEvents btnAddMultiMaterials As Global.System.Web.UI.HtmlControls.HtmlButton

    '''<summary>
    '''responseText control.
    '''</summary>
    Protected WithEvents responseText As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''condition control.
    '''</summary>
    Protected WithEvents condition As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''msgResponse control.
    '''</summary>
    Protected WithEvents msgResponse As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''form1 control.
    '''</summary>
    Protected WithEvents form1 As Global.System.Web.UI.HtmlControls.HtmlForm

End Class
