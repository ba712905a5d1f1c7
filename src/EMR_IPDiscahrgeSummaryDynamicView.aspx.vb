Partial Public Class EMR_IPDiscahrgeSummaryDynamicView
    Inherits System.Web.UI.Page
    Implements System.Web.SessionState.IRequiresSessionState

    '''<summary>
    '''Head1 control.
    '''</summary>
    Protected WithEvents Head1 As Global.System.Web.UI.HtmlControls.HtmlHead

    '''<summary>
    '''scriptmanager1 control.
    '''</summary>
    Protected WithEvents scriptmanager1 As Global.System.Web.UI.ScriptManager

    '''<summary>
    '''hdnDsslno control.
    '''</summary>
    Protected WithEvents hdnDsslno As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''hdndivHeight control.
    '''</summary>
    Protected WithEvents hdndivHeight As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''hdnDigitalBill control.
    '''</summary>
    Protected WithEvents hdnDigitalBill As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''imgPdfPrint control.
    '''</summary>
    Protected WithEvents imgPdfPrint As Global.System.Web.UI.HtmlControls.HtmlImage

    '''<summary>
    '''imgDigitalBill control.
    '''</summary>
    Protected WithEvents imgDigitalBill As Global.System.Web.UI.HtmlControls.HtmlImage

    '''<summary>
    '''imgExport control.
    '''</summary>
    Protected WithEvents imgExport As Global.System.Web.UI.HtmlControls.HtmlImage

    '''<summary>
    '''imgPrint control.
    '''</summary>
    Protected WithEvents imgPrint As Global.System.Web.UI.HtmlControls.HtmlImage

    '''<summary>
    '''imgbtnclose control.
    '''</summary>
    Protected WithEvents imgbtnclose As Global.System.Web.UI.HtmlControls.HtmlImage

    '''<summary>
    '''btprint control.
    '''</summary>
    Protected WithEvents btprint As Global.System.Web.UI.HtmlControls.HtmlInputButton

    '''<summary>
    '''btnExport control.
    '''</summary>
    Protected WithEvents btnExport As Global.System.Web.UI.HtmlControls.HtmlInputButton

    '''<summary>
    '''divTools1 control.
    '''</summary>
    Protected WithEvents divTools1 As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''divLabResults control.
    '''</summary>
    Protected WithEvents divLabResults As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''divRadiologyResults control.
    '''</summary>
    Protected WithEvents divRadiologyResults As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''DivDsImages control.
    '''</summary>
    Protected WithEvents DivDsImages As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''DivApproved control.
    '''</summary>
    Protected WithEvents DivApproved As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''hdnDocSelEnable control.
    '''</summary>
    Protected WithEvents hdnDocSelEnable As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''hidTreatmentFDate control.
    '''</summary>
    Protected WithEvents hidTreatmentFDate As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''hidTreatmentTDate control.
    '''</summary>
    Protected WithEvents hidTreatmentTDate As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''hidmhcode control.
    '''</summary>
    Protected WithEvents hidmhcode As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''frmDisSummary control.
    '''</summary>
    Protected WithEvents frmDisSummary As Global.System.Web.UI.HtmlControls.HtmlForm

    ''' <summary>
    ''' ASP.NET creates the page through a parameterless constructor. Any constructor added with
    ''' parameters must keep this one, or the page can no longer be built for a request. Controls
    ''' declared above are not yet assigned here, so no setup that touches them belongs in this
    ''' constructor.
    ''' </summary>
    Public Sub New()
    End Sub

    '''<summary>
    '''Profile property.
    '''</summary>
    Protected ReadOnly Property Profile() As System.Web.Profile.DefaultProfile
        Get
            ' CType passes Nothing through unchanged, so a missing profile comes back as Nothing
            ' rather than throwing, and callers must check for it. A profile object that does not
            ' derive from DefaultProfile throws InvalidCastException the first time this property
            ' is read, not when the page loads.
            Return CType(Me.Context.Profile, System.Web.Profile.DefaultProfile)
        End Get
    End Property

    '''<summary>
    '''ApplicationInstance property.
    '''</summary>
    Protected ReadOnly Property ApplicationInstance() As Global.ASP.global_asax
        Get
            ' Global.ASP.global_asax is the class ASP.NET builds from Global.asax. The Global
            ' prefix makes the lookup start at the root namespace, so a nested namespace named ASP
            ' cannot shadow it. CType throws InvalidCastException if the running application
            ' instance is any other type. Code that reads members of Global.asax through this
            ' property relies on that cast holding.
            Return CType(Me.Context.ApplicationInstance, Global.ASP.global_asax)
        End Get
    End Property
End Class
