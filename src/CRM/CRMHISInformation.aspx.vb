Imports Cylaza.Mediware.CAS.Domain
Imports Cylaza.Mediware.CAS.Core
Imports System.Text
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.Script.Serialization


Partial Public Class CRM_CRMHISInformation
    Inherits System.Web.UI.Page
    Implements System.Web.SessionState.IRequiresSessionState

    ''' <summary>
    ''' Builds the CRM hospital-information page: a top bar of menu-group links, a panel of report
    ''' links for the chosen group, and a selected-patient panel. Menu rows come from
    ''' MenuBLL.GetUserMenuData for the session user, and only rows whose CMENU_UNIQUEID is
    ''' CRM_HIS_INFO_MENU are used. The browser picks a group by setting hdnReportID and posting
    ''' btnTempLoadMenu. It fetches patient details through the getPatientInformation page method,
    ''' which also stores the patient number in Session("CRMPtno"). The postbacks and the first load
    ''' read that key to re-select the patient in the browser, and btnHidClear removes it.
    ''' </summary>
    Private _genFun As New GenFunction


    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' The session check runs before anything else on every request, including postbacks.
        _genFun.CheckCRMSession()
        If Not IsPostBack Then
            ' The group bar is written only on the first load; on postbacks DivMenu is expected to
            ' keep its markup through view state.
            LoadTopMenu()
            If Not IsNothing(Session("CRMPtno")) Then
                ' JavaScriptStringEncode keeps the stored number inside the single-quoted script
                ' literal.
                _genFun.RunScript(Me, "setCurrentPatient('" & HttpUtility.JavaScriptStringEncode(Convert.ToString(Session("CRMPtno"))) & "');", True)
            End If
        End If
        ' Registered on every request so each postback re-applies the selection state in the
        ' browser.
        _genFun.RunScript(Me, " setSelected(); ", True)
    End Sub

    ''' <summary>
    ''' Receives either "MenuAll" or a MENUGROUP value taken from the clicked link's data-menugroup.
    ''' </summary>
    Private Sub LoadSelectedMenu(ByVal menuID As String)
        Dim _menuBll As New MenuBLL()
        Dim _userMenuDT As New DataTable()
        Dim _assessmentBll As New PAssessmentBLL
        Dim _billHistoryUrl As String = ""
        Try
            _userMenuDT = _menuBll.GetUserMenuData(Session("HoCode"), Session("UserCode"), Session("UserName"), "CM", "E", "UM")
            Dim ReportGroup As Object
            Dim _filteredMenuDT As DataTable
            If menuID = "MenuAll" Then
                ' CopyToDataTable throws when no row matches, so an empty filter drops into the
                ' Catch block and MainContainer keeps its previous markup.
                _filteredMenuDT = _userMenuDT.Select("CMENU_UNIQUEID='CRM_HIS_INFO_MENU'").CopyToDataTable
            Else
                _filteredMenuDT = _userMenuDT.Select("MENUGROUP='" & menuID & "' and CMENU_UNIQUEID='CRM_HIS_INFO_MENU'").CopyToDataTable
            End If
            ' ToTable(True, ...) gives the distinct group names in the order they first appear, so
            ' each group gets exactly one block.
            ReportGroup = (From x In _filteredMenuDT.DefaultView.ToTable(True, "MENUGROUP").Rows Select x(0) + "").ToArray
            Dim _sb As New StringBuilder
            _sb.Append("<Div style='width:58%; margin:5px;overflow-y:auto;float:left;'>")
            Dim _eachgroupMenuDT As DataTable
            Dim _eachmenuDR As DataRow
            Dim _listClass As String
            If Not IsNothing(ReportGroup) And ReportGroup.Length > 0 Then
                For i As Integer = 0 To ReportGroup.Length - 1
                    _sb.Append("<div class='CrMDashboard'>")
                    _sb.Append("<h3 class='ReportGroup'>&nbsp;" & ReportGroup(i) & "</h3>")
                    ' Each group's rows are filtered again from the already-filtered table; the
                    ' group name is placed inside quotes in the filter expression.
                    _eachgroupMenuDT = _filteredMenuDT.Select("MENUGROUP='" & ReportGroup(i) & "'").CopyToDataTable
                    If _eachgroupMenuDT.Rows.Count > 0 Then
                        _sb.Append("<ul>")
                        For Each _eachmenuDR In _eachgroupMenuDT.Rows

                            '************************************************************
                            'Added for including the icd10 code based disease analysis  modified on 20180918 to fix bill history not getting CRMHISINFOmenu
                            _listClass = ""
                            If _eachmenuDR("MenuUrl") = "[ICDWiseDiseaseAnalysis]" Then
                                _billHistoryUrl = _assessmentBll.GetBillHistoryUrl(Session("HoCode"))
                                ' Changing the DataRow only affects this in-memory copy and is
                                ' used just for the link below.
                                _eachmenuDR("MenuUrl") = _billHistoryUrl & "/IcdBasedReport.aspx?Pfrom=CRM&uId=" & HttpUtility.UrlEncode(Convert.ToString(Session("UserCode"))) & "&uName=" & HttpUtility.UrlEncode(Convert.ToString(Session("UserName")))
                                _listClass = "MenuClass"
                            End If
                            '************************************************************

                            _sb.Append("<li> <a href='" & If(_eachmenuDR("MenuUrl").ToString().Trim.Length > 0, _eachmenuDR("MenuUrl"), "#") & "' class='CrmSubHead' >&nbsp;&nbsp;" & _eachmenuDR("MenuName") & "</a></li>")
                        Next
                        _sb.Append("</ul>")
                    End If
                    _sb.Append("</div>")
                Next
                ' Closes the left report column. The right column is only rendered when at least
                ' one group exists.
                _sb.Append("</div>")
                _sb.Append("<div  style='width:38%; margin:5px;overflow-y:auto;float:right;background-color:rgba(140, 70, 80, 0.18)'>  ")
                _sb.Append("<div class='CrMDashboard' style='width:90%;background-color:transparent;'> ")
                _sb.Append("<h3 class='ReportGroup' style='    background-color: #8C4650;color: white;text-shadow: none;'>&nbsp;Selected Patient</h3>")
                _sb.Append("<table id='tblPatientDtl' class='CommonTable rulled' style='width:100%;color:black;font-size:1.4em;padding:.2em;margin-left:2px;'>")
                ' The label ids are rendered empty; nothing on the server writes into them, so
                ' filling them depends on script that reads getPatientInformation's JSON.
                _sb.Append("<tr><td>Patient Id:</td>          <td><label id='txtPtId'> </label></td></tr> ")
                _sb.Append("<tr><td>Patient Name:</td>          <td><label id='txtPtName'></label>  </td></tr> ")
                _sb.Append("<tr><td>Gender:</td>          <td><label id='txtPtGender'></label>    </td></tr> ")
                _sb.Append("<tr><td>DOB:</td>          <td><label id='txtPtDob'></label>     </td> ")
                _sb.Append("<tr><td>Age:</td>          <td><label id='txtPtAge'></label>     </td> ")
                _sb.Append(" <tr><td>Address:</td>         <td><label style='max-width: 10px;word-wrap: break-word;white-space: normal;' id='txtPtAdderss'></label> </td></tr>")
                _sb.Append(" <tr><td>Contacts:</td>         <td><label id='txtPtMobile'></label> </td></tr>")
                _sb.Append(" </table></div></div>")
                ' MainContainer is replaced wholesale, so switching groups discards the previous
                ' group's links.
                MainContainer.InnerHtml = _sb.ToString()
            End If
        Catch ex As Exception
            Dim _gen As New GenFunction()
            _gen.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try
    End Sub

    Private Sub LoadTopMenu()
        Dim _menuBll As New MenuBLL()
        Dim _userMenuDT As New DataTable()
        Dim _sb As New StringBuilder()
        Dim _loadURL As String = ""

        Try
            ' This is the same menu query as LoadSelectedMenu, so both menus list the same groups.
            _userMenuDT = _menuBll.GetUserMenuData(Session("HoCode"), Session("UserCode"), Session("UserName"), "CM", "E", "UM")
            If _userMenuDT.Rows.Count > 0 Then

                Dim _menuGroup As String = ""
                _sb.AppendLine("<ul>")
                Dim _index As Integer = 0
                ' The "All" entry uses _loadURL while it is still empty and carries the MenuAll
                ' value that LoadSelectedMenu recognises.
                _sb.AppendLine("<li><a href='" & _loadURL & "'  id='MenuAll' data-menugroup='MenuAll' data-index='0'> All</a></li>")
                For Each _dr As DataRow In _userMenuDT.Select()
                    If Not IsDBNull(_dr("CMENU_UNIQUEID")) AndAlso _dr("CMENU_UNIQUEID") = "CRM_HIS_INFO_MENU" Then
                        ' A link is added whenever MENUGROUP differs from the previous matching
                        ' row. A group therefore gets only one link when its rows arrive
                        ' consecutively.
                        If _menuGroup <> _dr("MENUGROUP") Then
                            _loadURL = _dr("MenuUrl")
                            ' The row's URL is overwritten at once, so group links never navigate;
                            ' the click is handled through data-menugroup instead.
                            _loadURL = "#"
                            ' Mid keeps the first 38 characters for the caption, while
                            ' data-menugroup keeps the full trimmed name used for filtering.
                            _sb.AppendLine("<li><a href='" & _loadURL & "'  id='" & _dr("MenuId") & "' data-menugroup='" & _dr("MENUGROUP").ToString.Trim & "' data-index='" & _index & "'>" & Mid(_dr("MENUGROUP").ToString, 1, 38) & "</a></li>")
                            _index += 1
                            _menuGroup = _dr("MENUGROUP")
                        End If
                    End If
                Next
                DivMenu.InnerHtml = _sb.ToString()

            End If
        Catch ex As Exception
            Dim _gen As New GenFunction()
            _gen.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try


    End Sub
    Protected Sub btnTempLoadMenu_ServerClick(sender As Object, e As EventArgs) Handles btnTempLoadMenu.ServerClick
        ' hdnReportID carries the group chosen in the top bar, for example "MenuAll" or a
        ' MENUGROUP name.
        LoadSelectedMenu(hdnReportID.Value.Trim())
        _genFun.RunScript(Me, " setSelected(); ", True)
    End Sub
    <System.Web.Services.WebMethod()>
    Public Shared Function getPatientInformation(ByVal ptno As String) As String
        Dim _cri As New Criteria
        Dim _patientdt As DataTable
        Dim _ptBll As New PatientBLL
        Dim _patinfo As CrmPatientInfo
        _patientdt = New DataTable
        If ptno.Trim.Length > 0 Then
            ' The converted number, not the raw input, is both queried and stored in the session,
            ' so later setCurrentPatient calls receive the normalised form.
            ptno = _ptBll.PatientNumberConvert(ptno)
            _cri.Add("PtNo", "=", ptno.Trim, "")
            HttpContext.Current.Session("CRMPtno") = ptno.Trim
            _patientdt = _ptBll.RetrieveAsDt(_cri, "", "")
        End If
        _patinfo = New CrmPatientInfo()
        ' If several rows match, each iteration overwrites the same object and the last row wins.
        For Each _dr As DataRow In _patientdt.Rows
            _patinfo.PtId = _dr("PtNo")
            _patinfo.PtName = _dr("Salutation") & " " & _dr("PtFullName")
            ' Any value other than "M", including other codes, is shown as Female.
            _patinfo.PtGender = If(_dr("PtGender") = "M", "Male", "Female")
            _patinfo.PtDob = If(Not IsDBNull(_dr("PtDOB")), New GenFunction().GetDateString(_dr("PtDOB"), "dd/MM/yyyy"), "")
            _patinfo.PtAge = If(Not IsDBNull(_dr("PtAge")), _dr("PtAge"), "")
            _patinfo.PtAddress = _dr("AddressAll")
            Dim _contacts As String
            ' Phone "2234" with mobile "98765" gives "2234 Mob:98765"; if only one is non-blank,
            ' that one is used alone.
            If _dr("PtPhone").ToString.Trim.Length > 0 And _dr("PtMobile").ToString.Trim.Length > 0 Then
                _contacts = _dr("PtPhone") & " Mob:" & _dr("PtMobile")
            ElseIf _dr("PtPhone").ToString.Trim.Length <= 0 And _dr("PtMobile").ToString.Trim.Length > 0 Then
                _contacts = _dr("PtMobile")
            ElseIf _dr("PtPhone").ToString.Trim.Length > 0 And _dr("PtMobile").ToString.Trim.Length <= 0 Then
                _contacts = _dr("PtPhone")
            Else
                ' Reached when both are blank; a DBNull mobile becomes an empty string so the JSON
                ' field is never null here.
                _contacts = If(IsDBNull(_dr("PtMobile")), "", _dr("PtMobile"))
            End If
            _patinfo.PtMobile = _contacts
        Next

        Return New JavaScriptSerializer().Serialize(_patinfo)
    End Function
    Protected Sub btnHidClear_ServerClick(sender As Object, e As EventArgs) Handles btnHidClear.ServerClick
        ' Clears the patient chosen earlier, so the next first load and setSelectedpatient no
        ' longer re-select it.
        Session.Remove("CRMPtno")
    End Sub

    Protected Sub bthHidGetPatient_ServerClick(sender As Object, e As EventArgs) Handles bthHidGetPatient.ServerClick
        setSelectedpatient()
    End Sub
    Public Sub setSelectedpatient()
        ' This emits the same script as the first load, letting the hidden button restore the
        ' stored patient after a postback.
        If Not IsNothing(Session("CRMPtno")) Then
            _genFun.RunScript(Me, "setCurrentPatient('" & HttpUtility.JavaScriptStringEncode(Convert.ToString(Session("CRMPtno"))) & "');", True)
        End If
    End Sub
End Class
