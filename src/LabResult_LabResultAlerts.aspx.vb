' Shows lab test alerts for the current session's HoCode within a chosen date range, filtered to
' panic, abnormal or all results. On the first request, Page_Load fills both date boxes with today
' and copies the reqType query value into hdnpage. It then runs the search once. The search button
' reruns the same search on postback. FillMainRepeater parses both dates, picks a status code from
' hdnpage and the radio buttons, and fetches rows from LabResultBLL. It then shows either the
' repeater or the empty-result panel.
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Data
Imports Cylaza.Sysatro.CAS.Domain
Imports System.Globalization

Public Class LabResult_LabResultAlerts
    Inherits System.Web.UI.Page

    Protected WithEvents ScriptManager1 As Global.System.Web.UI.ScriptManager
    Protected WithEvents divLoadMessage As Global.System.Web.UI.UpdateProgress
    Protected WithEvents DivRightCloseButton11 As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents rbtnAbnormal As Global.System.Web.UI.WebControls.RadioButton
    Protected WithEvents rbtnPanic As Global.System.Web.UI.WebControls.RadioButton
    Protected WithEvents rbtnAll As Global.System.Web.UI.WebControls.RadioButton
    Protected WithEvents txtFromDate As Global.System.Web.UI.HtmlControls.HtmlInputText
    Protected WithEvents txtToDate As Global.System.Web.UI.HtmlControls.HtmlInputText
    Protected WithEvents btnSearch As Global.System.Web.UI.HtmlControls.HtmlInputButton
    Protected WithEvents btnPrint As Global.System.Web.UI.HtmlControls.HtmlInputButton
    Protected WithEvents btnClose As Global.System.Web.UI.HtmlControls.HtmlInputButton
    Protected WithEvents DivNoContent As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents RptLabAlerts As Global.System.Web.UI.WebControls.Repeater
    Protected WithEvents hdnpage As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents DivContentList As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents UpdatePanel1 As Global.System.Web.UI.UpdatePanel
    Protected WithEvents form1 As Global.System.Web.UI.HtmlControls.HtmlForm

    ''' <summary>
    ''' One helper instance per page request, used for client scripts, session checks, date parsing
    ''' and logging.
    ''' </summary>
    Dim _genFn As New GenFunction

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' These scripts are registered on every load, postbacks included, not only on the first
        ' request.
        _genFn.RunScript(Me, "FrDate();", True)
        _genFn.RunScript(Me, "ToDate();", True)
        If Not Page.IsPostBack Then
            _genFn.CheckSession()
            ' The invariant culture makes the "/" separators literal, so the text matches the
            ' "dd/MM/yyyy" format that FillMainRepeater parses.
            txtFromDate.Value = Date.Now.ToString("dd/MM/yyyy", CultureInfo.InvariantCulture)
            txtToDate.Value = Date.Now.ToString("dd/MM/yyyy", CultureInfo.InvariantCulture)
            ' The query value is held in a hidden field so FillMainRepeater can read it on this
            ' first request.
            hdnpage.Value = Request.QueryString("reqType")
            FillMainRepeater()
        End If
    End Sub

    Private Sub FillMainRepeater()
        Try
            Dim objLabResult As New LabResultBLL
            Dim dtMainData As New DataTable
            Dim strStatus As Integer = 0
            Dim dtFromDate As New Date
            ' An empty date shows a warning and leaves the list as it was, without a search.
            If txtFromDate.Value.Trim.Length > 0 Then
                If Not _genFn.ConvertToDate(txtFromDate.Value.Trim, dtFromDate, "dd/MM/yyyy") Then
                    ' Thrown parse errors go to the Catch block below, so a bad date is logged and
                    ' reported as a generic loading error.
                    Throw New Exception("Invalid From date format")
                End If
            Else
                _genFn.RunScript(Me, "ShowError('Warning','Please enter From date ');", True)
                txtFromDate.Focus()
                Exit Sub
            End If

            Dim dtToDate As New Date
            If txtToDate.Value.Trim.Length > 0 Then
                If Not _genFn.ConvertToDate(txtToDate.Value.Trim, dtToDate, "dd/MM/yyyy") Then
                    Throw New Exception("Invalid To date format")
                End If
            Else
                _genFn.RunScript(Me, "ShowError('Warning','Please enter To date ');", True)
                txtToDate.Focus()
                Exit Sub
            End If

            ' The query value is cleared once used, so later searches depend only on the radio
            ' buttons. For example, reqType=Abnormal gives status 1 on the first load only.
            If hdnpage.Value = "Panic" Then
                strStatus = 0
                hdnpage.Value = ""
            ElseIf hdnpage.Value = "Abnormal" Then
                strStatus = 1
                hdnpage.Value = ""
            End If
            ' A checked radio button overrides the query value. If neither sets it, the status
            ' stays 0: 0 is panic, 1 is abnormal and 2 is all.
            If rbtnPanic.Checked Then
                strStatus = 0
            ElseIf rbtnAbnormal.Checked Then
                strStatus = 1
            ElseIf rbtnAll.Checked Then
                strStatus = 2
            End If
            dtMainData = objLabResult.GetLabTestAlertDetails(CStr(Session("HoCode")), dtFromDate, dtToDate, strStatus)
            If dtMainData.Rows.Count > 0 Then
                RptLabAlerts.DataSource = dtMainData
                RptLabAlerts.DataBind()
                DivNoContent.Visible = False
                DivContentList.Visible = True
            Else
                ' Binding Nothing clears rows left from an earlier search before the empty panel
                ' is shown.
                RptLabAlerts.DataSource = Nothing
                RptLabAlerts.DataBind()
                DivNoContent.Visible = True
                DivContentList.Visible = False
            End If
            ' A checked Panic or Abnormal button always sets the status to 0 or 1, so status()
            ' runs for every status except 2 (all).
            If rbtnPanic.Checked = True Or rbtnAbnormal.Checked = True Or strStatus = 1 Or strStatus = 0 Then
                _genFn.RunScript(Me, " status();", True)
            End If
        Catch ex As Exception
            ' The log entry records the method name, the message and the raw request URL.
            _genFn.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod.Name & _
 " , Exception: " & ex.Message & " Exception Path : " & _
 System.Web.HttpContext.Current.Request.RawUrl(), ex, "", "")
            _genFn.RunScript(Me, "ShowError('Warning','Error on loading repeater');", True)
        End Try
    End Sub

    ''' <summary>
    ''' Search reruns the same fill with the current dates and radio selection.
    ''' </summary>
    Protected Sub btnSearch_ServerClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnSearch.ServerClick
        FillMainRepeater()
    End Sub
End Class
