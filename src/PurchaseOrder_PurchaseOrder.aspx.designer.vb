Partial Public Class PurchaseOrder_PurchaseOrder

    '''<summary>
    '''lblVendorID control.
    '''</summary>
    Protected WithEvents lblVendorID As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''lblScheduleStatus control.
    '''</summary>
    Protected WithEvents lblScheduleStatus As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''LblEmp control.
    '''</summary>
    Protected WithEvents LblEmp As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''Label1 control.
    '''</summary>
    Protected WithEvents Label1 As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''lblShipTo control.
    '''</summary>
    Protected WithEvents lblShipTo As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''txtShipToAjx control.
    '''</summary>
    Protected WithEvents txtShipToAjx As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''ImgListShipToAddress control.
    '''</summary>
    Protected WithEvents ImgListShipToAddress As Global.System.Web.UI.WebControls.Image

    '''<summary>
    '''Image2 control.
    '''</summary>
    Protected WithEvents Image2 As Global.System.Web.UI.WebControls.Image

    '''<summary>
    '''Image1 control.
    '''</summary>
    Protected WithEvents Image1 As Global.System.Web.UI.WebControls.Image

    '''<summary>
    '''Label2 control.
    '''</summary>
    Protected WithEvents Label2 As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''txtShipAddress control.
    '''</summary>
    Protected WithEvents txtShipAddress As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''lblMemo control.
    '''</summary>
    Protected WithEvents lblMemo As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''TxtAjxVendor control.
    '''</summary>
    Protected WithEvents TxtAjxVendor As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''imgListVendorID control.
    '''</summary>
    Protected WithEvents imgListVendorID As Global.System.Web.UI.WebControls.Image

    '''<summary>
    '''cmbShipTo control.
    '''</summary>
    Protected WithEvents cmbShipTo As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''cmbPaymenterm control.
    '''</summary>
    Protected WithEvents cmbPaymenterm As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''TxtPONOAjx control.
    '''</summary>
    Protected WithEvents TxtPONOAjx As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''DDPONo control.
    '''</summary>
    Protected WithEvents DDPONo As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''LnkBtnViewPO control.
    '''</summary>
    Protected WithEvents LnkBtnViewPO As Global.System.Web.UI.WebControls.LinkButton

    '''<summary>
    '''cmbDay control.
    '''</summary>
    Protected WithEvents cmbDay As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''cmbMonth control.
    '''</summary>
    Protected WithEvents cmbMonth As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''cmbYear control.
    '''</summary>
    Protected WithEvents cmbYear As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''Label5 control.
    '''</summary>
    Protected WithEvents Label5 As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''ChkIsActive control.
    '''</summary>
    Protected WithEvents ChkIsActive As Global.System.Web.UI.WebControls.CheckBox

    '''<summary>
    '''TxtBxAjxListPON control.
    '''</summary>
    Protected WithEvents TxtBxAjxListPON As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''FilterEmpVen control.
    '''</summary>
    Protected WithEvents FilterEmpVen As Global.System.Web.UI.WebControls.LinkButton

    '''<summary>
    '''txtDecPlaces control.
    '''</summary>
    Protected WithEvents txtDecPlaces As Global.System.Web.UI.WebControls.HiddenField

    '''<summary>
    '''ImgListPONOS control.
    '''</summary>
    Protected WithEvents ImgListPONOS As Global.System.Web.UI.WebControls.Image

    '''<summary>
    '''TxtMemmo control.
    '''</summary>
    Protected WithEvents TxtMemmo As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''FilterClient control.
    '''</summary>
    Protected WithEvents FilterClient As Global.System.Web.UI.WebControls.LinkButton

    '''<summary>
    '''FilterProjAddrs control.
    '''</summary>
    Protected WithEvents FilterProjAddrs As Global.System.Web.UI.WebControls.LinkButton

    '''<summary>
    '''pnlSchedule control.
    '''</summary>
    Protected WithEvents pnlSchedule As Global.System.Web.UI.WebControls.Panel

    '''<summary>
    '''Label6 control.
    '''</summary>
    Protected WithEvents Label6 As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''txtUnits control.
    '''</summary>
    Protected WithEvents txtUnits As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''txtrate control.
    '''</summary>
    Protected WithEvents txtrate As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''lblOTMul control.
    '''</summary>
    Protected WithEvents lblOTMul As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''txtProjectIDajxForPoDet control.
    '''</summary>
    Protected WithEvents txtProjectIDajxForPoDet As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''lblProjID control.
    '''</summary>
    Protected WithEvents lblProjID As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''lblMinHrs control.
    '''</summary>
    Protected WithEvents lblMinHrs As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''ImgListprojectForPoDet control.
    '''</summary>
    Protected WithEvents ImgListprojectForPoDet As Global.System.Web.UI.WebControls.Image

    '''<summary>
    '''txtItemIDajxForPoDet control.
    '''</summary>
    Protected WithEvents txtItemIDajxForPoDet As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''LBLItemID control.
    '''</summary>
    Protected WithEvents LBLItemID As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''ImgListItemForPoDet control.
    '''</summary>
    Protected WithEvents ImgListItemForPoDet As Global.System.Web.UI.WebControls.Image

    '''<summary>
    '''TxtDescription control.
    '''</summary>
    Protected WithEvents TxtDescription As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''Label3 control.
    '''</summary>
    Protected WithEvents Label3 As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''txtAmount control.
    '''</summary>
    Protected WithEvents txtAmount As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''Label4 control.
    '''</summary>
    Protected WithEvents Label4 As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''chkdServiceOrExp control.
    '''</summary>
    Protected WithEvents chkdServiceOrExp As Global.System.Web.UI.WebControls.CheckBox

    '''<summary>
    '''FilterAct control.
    '''</summary>
    Protected WithEvents FilterAct As Global.System.Web.UI.WebControls.LinkButton

    '''<summary>
    '''FilterProject control.
    '''</summary>
    Protected WithEvents FilterProject As Global.System.Web.UI.WebControls.LinkButton

    '''<summary>
    '''FilterExp control.
    '''</summary>
    Protected WithEvents FilterExp As Global.System.Web.UI.WebControls.LinkButton

    '''<summary>
    '''lnkAttachFiles control.
    '''</summary>
    Protected WithEvents lnkAttachFiles As Global.System.Web.UI.WebControls.LinkButton

    '''<summary>
    '''PanelEditPOdetail control.
    '''</summary>
    Protected WithEvents PanelEditPOdetail As Global.System.Web.UI.WebControls.Panel

    '''<summary>
    '''LnkSave control.
    '''</summary>
    Protected WithEvents LnkSave As Global.System.Web.UI.WebControls.LinkButton

    '''<summary>
    '''cmdSave control.
    '''</summary>
    Protected WithEvents cmdSave As Global.System.Web.UI.WebControls.ImageButton

    '''<summary>
    '''cmdHelp control.
    '''</summary>
    Protected WithEvents cmdHelp As Global.System.Web.UI.WebControls.ImageButton

    '''<summary>
    '''lnkHelp control.
    '''</summary>
    Protected WithEvents lnkHelp As Global.System.Web.UI.WebControls.LinkButton

    '''<summary>
    '''cmdPrint control.
    '''</summary>
    Protected WithEvents cmdPrint As Global.System.Web.UI.WebControls.ImageButton

    '''<summary>
    '''cmdDelete control.
    '''</summary>
    Protected WithEvents cmdDelete As Global.System.Web.UI.WebControls.ImageButton

    '''<summary>
    '''lnkCancel control.
    '''</summary>
    Protected WithEvents lnkCancel As Global.System.Web.UI.WebControls.LinkButton

    '''<summary>
    '''cmdCancel control.
    '''</summary>
    Protected WithEvents cmdCancel As Global.System.Web.UI.WebControls.ImageButton

    '''<summary>
    '''cmdUpdate control.
    '''</summary>
    Protected WithEvents cmdUpdate As Global.System.Web.UI.WebControls.ImageButton

    '''<summary>
    '''cmdNew control.
    '''</summary>
    Protected WithEvents cmdNew As Global.System.Web.UI.WebControls.ImageButton

    '''<summary>
    '''cmdClose control.
    '''</summary>
    Protected WithEvents cmdClose As Global.System.Web.UI.WebControls.ImageButton

    '''<summary>
    '''LnkNewRecord control.
    '''</summary>
    Protected WithEvents LnkNewRecord As Global.System.Web.UI.WebControls.LinkButton

    '''<summary>
    '''lnkUpdate control.
    '''</summary>
    Protected WithEvents lnkUpdate As Global.System.Web.UI.WebControls.LinkButton

    '''<summary>
    '''lnkDelete control.
    '''</summary>
    Protected WithEvents lnkDelete As Global.System.Web.UI.WebControls.LinkButton

    '''<summary>
    '''lnkPrint control.
    '''</summary>
    Protected WithEvents lnkPrint As Global.System.Web.UI.WebControls.LinkButton

    '''<summary>
    '''LnlClose control.
    '''</summary>
    Protected WithEvents LnlClose As Global.System.Web.UI.WebControls.LinkButton

    '''<summary>
    '''lblTotAmt control.
    '''</summary>
    Protected WithEvents lblTotAmt As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''CmdClone control.
    '''</summary>
    Protected WithEvents CmdClone As Global.System.Web.UI.WebControls.ImageButton

    '''<summary>
    '''LnkClone control.
    '''</summary>
    Protected WithEvents LnkClone As Global.System.Web.UI.WebControls.LinkButton

    '''<summary>
    '''chkFilters control.
    '''</summary>
    Protected WithEvents chkFilters As Global.System.Web.UI.WebControls.CheckBox

    '''<summary>
    '''CommandPanel control.
    '''</summary>
    Protected WithEvents CommandPanel As Global.System.Web.UI.WebControls.Panel

    '''<summary>
    '''GridPODetail control.
    '''</summary>
    Protected WithEvents GridPODetail As Global.System.Web.UI.WebControls.DataGrid

    '''<summary>
    '''lblAmount control.
    '''</summary>
    Protected WithEvents lblAmount As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''Label7 control.
    '''</summary>
    Protected WithEvents Label7 As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''Panel1 control.
    '''</summary>
    Protected WithEvents Panel1 As Global.System.Web.UI.WebControls.Panel

    '''<summary>
    '''form1 control.
    '''</summary>
    Protected WithEvents form1 As Global.System.Web.UI.HtmlControls.HtmlForm
End Class
