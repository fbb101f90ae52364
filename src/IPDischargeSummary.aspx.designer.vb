Partial Public Class EMR_IPDischargeSummary

    '''<summary>
    '''hdnDsslno control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents hdnDsslno As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''IPDateSelDiv control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents IPDateSelDiv As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''imgPrint control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents imgPrint As Global.System.Web.UI.HtmlControls.HtmlImage

    '''<summary>
    '''imgbtnclose control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents imgbtnclose As Global.System.Web.UI.HtmlControls.HtmlImage

    '''<summary>
    '''divTools1 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents divTools1 As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''DivDischarge control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents DivDischarge As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''DivApproved control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents DivApproved As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''hdnDocSelEnable control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents hdnDocSelEnable As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''frmDisSummary control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents frmDisSummary As Global.System.Web.UI.HtmlControls.HtmlForm

End Class
