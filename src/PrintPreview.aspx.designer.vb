Option Strict On
Option Explicit On

Partial Public Class EMR_PrintPreview
    Inherits System.Web.UI.Page
    Implements System.Web.SessionState.IRequiresSessionState

    Public Sub New()
    End Sub

    '''<summary>
    '''stlCustom control.
    '''</summary>
    Protected WithEvents stlCustom As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''spTitle control.
    '''</summary>
    Protected WithEvents spTitle As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''divtitle control.
    '''</summary>
    Protected WithEvents divtitle As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''imgPrint control.
    '''</summary>
    Protected WithEvents imgPrint As Global.System.Web.UI.HtmlControls.HtmlImage

    '''<summary>
    '''imgPrintCertificate control.
    '''</summary>
    Protected WithEvents imgPrintCertificate As Global.System.Web.UI.HtmlControls.HtmlImage

    '''<summary>
    '''lblInvestOn control.
    '''</summary>
    Protected WithEvents lblInvestOn As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''lblFrom control.
    '''</summary>
    Protected WithEvents lblFrom As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''lblInvgstTo control.
    '''</summary>
    Protected WithEvents lblInvgstTo As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''lblTo control.
    '''</summary>
    Protected WithEvents lblTo As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''txtFrom control.
    '''</summary>
    Protected WithEvents txtFrom As Global.System.Web.UI.HtmlControls.HtmlInputText

    '''<summary>
    '''txtTo control.
    '''</summary>
    Protected WithEvents txtTo As Global.System.Web.UI.HtmlControls.HtmlInputText

    '''<summary>
    '''divPeriod control.
    '''</summary>
    Protected WithEvents divPeriod As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''grdList control.
    '''</summary>
    Protected WithEvents grdList As Global.System.Web.UI.WebControls.GridView

    '''<summary>
    '''PrintAreaDiv control.
    '''</summary>
    Protected WithEvents PrintAreaDiv As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''btSort control.
    '''</summary>
    Protected WithEvents btSort As Global.System.Web.UI.HtmlControls.HtmlInputButton

    '''<summary>
    '''hidFdte control.
    '''</summary>
    Protected WithEvents hidFdte As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''hidTdte control.
    '''</summary>
    Protected WithEvents hidTdte As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''hidOpnKey control.
    '''</summary>
    Protected WithEvents hidOpnKey As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''hiduserRights control.
    '''</summary>
    Protected WithEvents hiduserRights As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''hdnPatEmail control.
    '''</summary>
    Protected WithEvents hdnPatEmail As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''frmPrintPreview control.
    '''</summary>
    Protected WithEvents frmPrintPreview As Global.System.Web.UI.HtmlControls.HtmlForm

    '''<summary>
    '''Profile property.
    '''</summary>
    Protected ReadOnly Property Profile() As Global.System.Web.Profile.DefaultProfile
        Get
            Return CType(Context.Profile, Global.System.Web.Profile.DefaultProfile)
        End Get
    End Property

    '''<summary>
    '''ApplicationInstance property.
    '''</summary>
    Protected ReadOnly Property ApplicationInstance() As Global.ASP.global_asax
        Get
            Return CType(Context.ApplicationInstance, Global.ASP.global_asax)
        End Get
    End Property
End Class
