Partial Class Admin_PageTags_Add
    
    '''<summary>
    '''txtTagName control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtTagName As Global.System.Web.UI.WebControls.DropDownList
    
    '''<summary>
    '''div_methodDescribe control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents div_methodDescribe As Global.System.Web.UI.HtmlControls.HtmlTableCell
    
    '''<summary>
    '''div_parameters control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents div_parameters As Global.System.Web.UI.HtmlControls.HtmlTableCell
End Class
