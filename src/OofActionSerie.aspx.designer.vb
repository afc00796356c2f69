Option Strict On
Option Explicit On


Partial Public Class OofActionSeriePage

    '''<summary>
    '''pnlSerie control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents pnlSerie As Global.System.Web.UI.WebControls.Panel

    '''<summary>
    '''cboPattern control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents cboPattern As Global.Telerik.Web.UI.RadComboBox

    '''<summary>
    '''lblSerieEnd control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblSerieEnd As Global.Telerik.Web.UI.RadLabel

    '''<summary>
    '''jsccSerieEndDate control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents jsccSerieEndDate As Global.Telerik.Web.UI.RadDatePicker
End Class
