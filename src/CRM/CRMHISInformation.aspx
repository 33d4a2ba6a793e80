<%@ Page Title="" Language="VB" MasterPageFile="~/CRM/CRMHome.master" AutoEventWireup="false" CodeBehind="CRMHISInformation.aspx.vb" Inherits="CRM_CRMHISInformation" %>

<asp:Content ID="Content1" ContentPlaceHolderID="head" runat="Server">
    <script type="text/javascript">
        $(document).ready(function () {

            $("a", "#DivTopMenuCRM").removeClass("SelectedMenu");
            var pathname = window.location.pathname
            $("a", "#DivTopMenuCRM").each(function (Mind, Mval) {
                if (pathname.indexOf($(Mval).attr("href").split('?')[0]) > -1) {
                    $("a", "#DivTopMenuCRM").removeClass("SelectedMenu");
                    $(Mval).addClass("SelectedMenu");
                }
            });

            $('body').on('keydown', '#txtSearchPatient', function (e) {
                if (e.keyCode == 13)
                {
                    e.preventDefault();
                    $('body').find('#btnSearchPatient').click();
                }
            });
            $("body").on('click', 'div[id*=DivMenu] ul li a', function (e) {
                e.preventDefault();

                $("input[id*=hdnReportID]").val($(this).data("menugroup"));
                $("input[id*=hdnTitle]").val($(this).text());
                $("input[id*=hdnIDToSelect]").val($(this).attr('id'));
                setSelected();
              
                $('body').find("input[id*=btnTempLoadMenu]").click();
            })

            $("body").on("click", ".CrmSubHead", function (e) {
                e.preventDefault();

                var url = $(this).attr("href");
                if (url == "#")
                {
              
                }
                else {
                    showModal(url)
                }
            });

            $('body').find("#MenuAll").click();

            $('body').on('click', '#btnSearchPatient', function () {

                var EnteredPatientNo = $('body').find("#txtSearchPatient").val();
                
                getPatientInfo(EnteredPatientNo)
            });
            $('body').on('click', '#btnClearPatient', function () {
                <%# Session("CRMPtno") = "" %>
                $('#txtSearchPatient').val("") 
                $('body').find("#txtPtId").text("");
                $('body').find("#txtPtName").text("");
                $('body').find("#txtPtGender").text("");
                $('body').find("#txtPtDob").text("");
                $('body').find("#txtPtAge").text("");
                $('body').find("#txtPtAdderss").text("");
                $('body').find("#txtPtMobile").text("");
                $('body').find("input[id*=btnHidClear]").click()
            });
        });

        function setCurrentPatient(ptno) {
            $('body').find('#txtSearchPatient').val(ptno);
            $('body').find('#btnSearchPatient').click();
        }

        function getPatientInfo(ptno)
        {
            var data = new Object();
            data.ptno = ptno;
            $.ajax({
                url: "CRMHISInformation.aspx/getPatientInformation",
                data: JSON.stringify(data),
                method: "POST",
                contentType: "application/json; chartset:utf-8",
                success: function (data) {
                    var Patient = JSON.parse(data.d)
                    
                    $('#txtSearchPatient').val(Patient.PtId)
                    $('body').find("#txtPtId").text(Patient.PtId);                
                    $('body').find("#txtPtName").text(Patient.PtName);
                    $('body').find("#txtPtGender").text(Patient.PtGender);
                    $('body').find("#txtPtDob").text(Patient.PtDob);
                    $('body').find("#txtPtAge").text(Patient.PtAge);
                    $('body').find("#txtPtAdderss").text(Patient.PtAddress);
                    $('body').find("#txtPtMobile").text(Patient.PtMobile);
                    
                },
                error: function () { },
                complete: function () { }
            })

        }
        function setSelected() {
            var title = $("input[id*=hdnReportID]").val();
            $("a", "div[id*=DivMenu]").removeClass("SelectedDivMenu");
            $('body').find("div[id *= DivMenu] ul li a[id*=" + $("input[id*=hdnIDToSelect]").val() + "]").addClass("SelectedDivMenu");
            $('body').find('#SubMenuTitle').html("<span>" + $("input[id*=hdnTitle]").val() + "  Reports</span><div class='patientSearch'><label>Search Patient:</label><input placeholder='Patient Id...' id='txtSearchPatient' type='text' /><input type='button' id='btnSearchPatient' value='Search' class='NewButton' /> <input type='button' id='btnClearPatient' value='Clear' class='NewButton' /> </div>");


        }

        function showModal(url) {
            $("#CallingPageDiv").text('');
            var wWidth = $(window).width() - 50;
            var wHeight = $(window).height() - 40;

            var dialogOpts = {
                modal: true,
                title: 'Patient Selection',
                position: ['center', 10],
                width: wWidth, height: wHeight,
                focus: function (event, ui) {
                    $('#dialogcloser').click(function () {
                        $dialog.dialog('close');

                    });
                },
                close: function () {
                    // Showalert();
                      
                    relodePatient();
                    $("#CallingPageDiv").attr("src", '../html/PageLoad.html');
                }
            };

         
            $("#CallingPageDiv").attr("src", url).dialog(dialogOpts);
            $("#CallingPageDiv").css({ width: wWidth + 'px', height: wHeight + 'px', padding: '0px' });
            if (url == '../MRD/DiseaseAnalysis.aspx') {
                $('.ui-dialog-titlebar').hide();
            }

            function relodePatient()
            {
                $("input[id*=bthHidGetPatient]").click();
              
            }
        }

    </script>
    <style type="text/css">
        div[id*=SubMenuTitle] {
            color: #FFFFFF;
            background-color: #8C4650;
            width: auto;
            height: 30px;
            position: absolute;
            left: 2px;
            width: 100%;
            top: 10em;
            line-height: 30px;
            text-decoration: none;
            font-weight: bold;
            font-size: 16px;
            padding: 5px;
        }

        div[id*=DivMenu] {
            width: auto;
            height: 30px;
            position: absolute;
            left: 2px;
            top: 95px;
            width: 100%;
        }


            div[id*=DivMenu] ul {
                list-style-type: none;
                height: 30px;
                width: auto;
                margin: auto;
            }

                div[id*=DivMenu] ul a {
                    background-position: right;
                    padding-right: 15px;
                    padding-left: 15px;
                    display: block;
                    line-height: 30px;
                    text-decoration: none;
                    font-weight: bold;
                    font-size: 12px;
                    color: #8C4650;
                    margin-right: 1px;
                    background-color: #FFFFFF;
                    /*border-right:  1px solid #8C4650;*/
                    transition: all 0.05s ease-in;
                    -webkit-transition: all 0.05s ease-in;
                    -moz-transition: all 0.05s ease-in;
                    -ms-transition: all 0.05s ease-in;
                    -o-transition: all 0.05s ease-in;
                }


                    div[id*=DivMenu] ul a:hover {
                        background-color: rgb(155, 146, 146);
                        transition: all 0.30s ease-in-out;
                        -webkit-transition: all 0.30s ease-in-out;
                        -moz-transition: all 0.30s ease-in-out;
                        -ms-transition: all 0.30s ease-in-out;
                        -o-transition: all 0.30s ease-in-out;
                        border-bottom: 2px rgb(255, 0, 0) solid;
                        color: rgb(255, 255, 255);
                    }

            div[id*=DivMenu] li {
                display: inline;
                float: left;
                text-decoration: none;
            }

        .SelectedDivMenu {
            background-color: #8C4650 !important;
            border-top: 2px rgb(231, 231, 231) solid !important;
            color: #ffffff !important;
        }

        .CrMDashboard {
            float: left;
            width: 45%;
            margin-left: 10px;
            margin-bottom: 10px;
            padding: 3px;
            color: gray;
            z-index: 1;
            background-color: rgba(255, 255, 255, 0.92);
        }

        .ReportHeadDiv {
            cursor: pointer;
        }

        .CrMDashboard ul li {
            padding: 3px;
        }

        .ReportGroup {
            /*text-align:left;
    font-size: 2.1em;
      border-bottom:1px solid #ccc;
    color: #8C4650;
    font-weight: bold;    
    display: inline-block;
    width:100%;*/
            text-align: left;
            font-size: 1.2em;
            margin-top: 5px;
            margin-bottom: 5px;
            padding: 5px;
            background-color: rgba(204, 204, 204, 0.49);
            border-bottom: 1px solid #ccc;
            color: #8C4650;
            font-weight: bold;
            display: inline-block;
            width: 100%;
        }

        .CrmSubHead {
            background-color: rgba(255, 255, 255, 0.92);
            font-size: 13px;
            color: #000000;
            width: 100%;
            line-height: 14px;
            margin: 0px;
            padding: 3px;
            text-decoration: none;
        }

            .CrmSubHead:hover {
                   color: #8C4650;
    background-color: #ECECE6;
            }
            .CrmSubHead[href='#'] {
            cursor:default;
            
            }

        .divNormalLoadMessage {
            font-weight: bolder;
            color: #FFFFFF;
            border-radius: .4em;
            text-align: center;
            padding: 1.5em;
            background-color: rgba(140, 70, 80,0.9);
            font-family: Arial,tahoma;
            font-size: 14px;
            margin-top: 23em;
            position: absolute;
            z-index: 1000000;
            left: 10%;
            right: 10%;
        }

        .DisabledTextbox {
            border: 1px solid #898A8B;
            font-size: 12px;
            font-family: Arial, Helvetica, sans-serif;
            padding: 3px;
            margin: 0px;
            outline: medium none;
            border-radius: 3px;
        }
        .patientSearch {
        width: 38%;display: inline-block;float: right;
        }
            .patientSearch input[type="text"] {
                border:1px solid;
                  border-radius:.2em;
                  width:8em;
            }
               .patientSearch input[type="button"] {
                border:1px solid;
                  border-radius:.2em;
                  width:6em;
            }
            .NewButton {
	background: -moz-linear-gradient(
		top,
		#ffffff 0%,
		#ebebeb 50%,
		#dbdbdb 50%,
		#ECEBEB);
	background: -webkit-gradient(
		linear, left top, left bottom, 
		from(#ffffff),
		color-stop(0.50, #ebebeb),
		color-stop(0.50, #dbdbdb),
		to(#ECEBEB));
	-moz-border-radius: 3px;
	-webkit-border-radius: 3px;
	border-radius: 3px;
	border: 1px solid #FFF;
	-moz-box-shadow: 0px 1px 3px rgba(000,000,000,0.5),	inset 0px 0px 1px rgba(255,255,255,1);
	-webkit-box-shadow:0px 1px 3px rgba(000,000,000,0.5),inset 0px 0px 1px rgba(255,255,255,1);
	box-shadow:	0px 1px 3px rgba(000,000,000,0.5),inset 0px 0px 1px rgba(255,255,255,1);	
	position: relative;
	line-height: 16px;
	font-size: 12px;
	font-weight: bold;
	padding: 4px 0px 4px 0px;
	margin-top: -5px;
	cursor:Pointer;
    bottom:2px;
	
}


 .NewButton:hover{
	background-color: #ececec;
	border: 1px solid rgb(245, 169, 9);
} 

 
 .NewButton img {
 	margin-bottom: -4px;
	padding-right: 5px;
 }
    </style>
</asp:Content>

<asp:Content ID="Content2" ContentPlaceHolderID="ContentPlaceHolder1" runat="Server">


    <asp:UpdateProgress ID="divLoadMessage" runat="server">
        <ProgressTemplate>
            <div class="divNormalMessage">
                Processing.. Please Wait...
            </div>
        </ProgressTemplate>
    </asp:UpdateProgress>
    <asp:UpdatePanel ID="UpdatePanel1" runat="server">
        <ContentTemplate>
            <div id="DivMenu" runat="server" class="bedshift_popup_lft LGShadow" style="width: 100%; float: left; top: 11em;"></div>
            <div id="SubMenuTitle"></div>
            <div id="MainContainer" runat="server" style="width: 100%; top: 16.6em; position: absolute; height: auto; min-height: 250px;">
            </div>


            <input type="button" id="btnTempLoadMenu" runat="server" style="display: none" />
            <input type="button" id="btnHidClear" runat="server" style="display:none" />
        </ContentTemplate>
        <Triggers>
            <asp:AsyncPostBackTrigger ControlID="btnTempLoadMenu" />
        </Triggers>
    </asp:UpdatePanel>
    <input type="hidden" id="hdnReportID" runat="server" value="" />
    <input type="hidden" id="hdnTitle" runat="server" value="" />
    <input type="hidden" id="hdnIDToSelect" runat="server" value="" />
     <input type="button" id="bthHidGetPatient" runat="server" style="display:none" />
    <iframe id="DivMainPageCRM" style="width: 600px; height: 500px; border: 0px; display: none"></iframe>
</asp:Content>
