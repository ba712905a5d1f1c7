
    <script src="../jqueryui/js/jquery.min.js" type="text/javascript"></script>
    <script src="../jqueryui/js/jquery-ui.min.js" type="text/javascript"></script>
                                                                                                      
    <style type="text/css">
        #PGBorder { margin-top: 5px; }
        #topbar, #DivPageToolBar { background-color: #2F5F8F; color: white; padding: 5px 10px; font-size: 12px; }
        #topbar { margin-top: 0 !important; } /* the title bar stays at the top of the page */
        .TitleDisplay { font-size: 15px; font-weight: bold; }
        .Caption { color: #E0E0E0; }
        #divprintpdfformat { float: right; cursor: pointer; }
        .PrevDischargeList { overflow: hidden; }
        #IPDateSelDiv ul li { list-style: none; float: left; margin: 3px; border: 1px solid #C0C0C0; cursor: pointer; }
        #IPDateSelDiv ul li.MenuActive { background-color: #D6E6F5; }
        .MHClass { margin-left: 8px; }
        .cssNoContent { display: none; padding: 40px; text-align: center; font-weight: bold; }
        #DivDischarge, #DivApproved { -webkit-user-select: none; user-select: none; }
        #DivDischarge.SelectText, #DivApproved.SelectText { -webkit-user-select: text; user-select: text; }
    </style>
    <script type="text/javascript">
        var PageUrl = "IPDiscahrgeSummaryDynamicView.aspx";

        // Counts the print of the shown summary through the page method SavePrintcount.
        function printcount() {
            $.ajax({
                type: "POST",
                url: PageUrl + "/SavePrintcount",
                contentType: "application/json; charset=utf-8",
                dataType: "json",
                data: JSON.stringify({ dsslno: $("#hdnDsslno").val() })
            });
        }

        // Shows the patient's e-mail and mobile and the link of the digital summary. The link's
        // parameters come joined with "!!"; the link shown opens that URL with them as a query string.
        function ShowDigitalBillDialog(type, ipNo, doCode, email, mobile, ptNo, url) {
            var link = new URL(url.split("!!").join("&"), window.location.href).href;
            var dialog = $("<div title='Digital Summary'></div>");
            $("<p></p>").text("E-mail : " + email).appendTo(dialog);
            $("<p></p>").text("Mobile : " + mobile).appendTo(dialog);
            $("<p style='word-break: break-all;'></p>").append($("<a target='_blank'></a>").attr("href", link).text(link)).appendTo(dialog);
            dialog.dialog({ modal: true, width: 500, close: function () { $(this).dialog("destroy").remove(); } });
        }

        // Fills the lab and radiology results of the chosen discharge: the page for that discharge
        // renders them (HtmlReport=Y: without asking for them again), and their HTML is copied here.
        function LoadLabResults(ptNo, ipNo, doCode, dsSlno, admitDate, type, fromDate, toDate, opIp, callFrom) {
            var url = PageUrl + "?Pt_No=" + encodeURIComponent(ptNo) + "&IpNo=" + encodeURIComponent(ipNo) +
                "&DoCode=" + encodeURIComponent(doCode) + "&DsSlno=" + encodeURIComponent(dsSlno) +
                "&AdmitDate=" + encodeURIComponent(admitDate) + "&CallFrom=WEDISCH&Call=PREVLOAD&HtmlReport=Y";
            $.get(url, function (html) {
                var page = new DOMParser().parseFromString(html, "text/html");
                $("#divLabResults").html($(page).find("#divLabResults").html());
                $("#divRadiologyResults").html($(page).find("#divRadiologyResults").html());
            }, "text");
        }

        // Makes the summary's text selectable (the doctor's setting).
        function AddSelectClass() {
            $("#DivDischarge, #DivApproved").addClass("SelectText");
        }

        $(document).ready(function () {
            $("#imgbtnclose").click(function () {
                window.close();
            });
            if ($("#imgPdfPrint").length == 0) {
                $("#divprintpdfformat").hide();
            }
                                                                                                                                                                                                                                                                                                                                                                                                                                                                                                                                                                                                                                                                                                                                                                                                                                                                                                                                                                                                                                                                                                                                                                                                                                                                                                                                                                                                                                                                                                                                                                                                                                                                                                                                                                                                                                                                                                                                                                                                                                                                                                                                                                                                                                                                                                                                                                                                                                                                                                                                                                                                                                                                                                                                                     if ('' != "PreDischargeSummary") {
                $(".aDigitalBill").show();
            }
                                                                                                                                                                                                                                                                                                                                                                                                                                                                             if ('' != "") {
                    $('.TitleDisplay,#imgbtnclose').hide();
                }
            }
                                                                                                                                                        if ('' != "WEDISCH") {
                $('#DivPageToolBar').hide();
            } else {
                                                                                                                                                                                                                                                                                                                                                                                                                                                                                                                                                                                                                                         if ('' == "PREVLOAD"                                                                                                                                                                                                                                                                                                                                                                                                                                                                                                                                            && '') {
                            $(this).addClass('MenuActive');
                            // the header shows the chosen discharge, as the server does for the newest
                            $('#spnDate').text($(this).attr('data-disdate'));
                            $('#spnDoctor').text($(this).find('.DDClass').text());
                            $('#SpnHospital').text($(this).find('.MHClass').text().replace('Hospital/Clinic : ', ''));
                        }
                    });
                }
                $('#IPDateSelDiv ul li').click(function () {
                                                                                                                                                                                                                                                                                                                                                                                                                                                                                                                                                                                                                                                                                                                                                                                                                        var RequestUrl = PageUrl + "?IpNo=" + encodeURIComponent($(this).attr('data-ipno')) +
                        "&DoCode=" + encodeURIComponent($(this).attr('data-docode')) +
                        "&DsSlno=" + encodeURIComponent($(this).attr('data-dsslno')) +
                        "&AdmitDate=" + encodeURIComponent($(this).attr('data-admdate')) + "&PATFIRST=" + '' +                                                                                              "&Fdate=" + encodeURIComponent($(this).attr('data-admdate')) +
                        "&Tdate=" + encodeURIComponent($(this).attr('data-disdate')) + "&DeptOnly=" + '' == "IP") {
                $('.TitleDisplay').hide();
            }
                                                                                                                                                                                                                                                                                                                                                                                                                     if ('' == "Y") {
                $('#topbar').hide();
            }
                                                                                                                                                                                                                                                                                                                                                                                                                                                                                                                                                                                                   if ('' != "") {
                    $('#divTools1').hide();
                }
            }
        });

        // Opens the summary as PDF (Pdfprint=Y).
        function PrintDSpdf() {
                                                                                                                                                                                                                                                                                                                                                                                                                                                                                                                                                                                                                                                                                                                                                                                                                                                                                                                                                                                                                                                                                                                                                                                                                                                                                                                                                                                                                                                                                                                                                                       var url = PageUrl + "?Pt_No=" + '';
            // the side panel is part of another page: the PDF opens in a window of its own
                                                                                                                                                                                                                                                                                                                                                                                                                                                                                                                                                                                                                                                                                                                                                                                                                                                                                                                                                 if ('' == "Y") {
                window.open(url, '_blank');
            } else {
                window.open(url, '_self');
            }
        }

        // The digital summary: its link, with the parameters joined by "!!", in the dialog.
        function PrintDigitalBill() {
                                                                                                                                                                                                                                                                                     var url = PageUrl + "?Pt_No=" + '', url);
        }
    </script>
                                                                                                                                                                                                                                                                                                                                                                                                                                                                                                                                                                                                                                                                                                                                                                                                                                                                                                                                                                                                                                                                                                                                                                
                                                                                                                                                                                                                                                                              
    <div id="PGBorder">
    <div id="topbar"><div id="divprintpdfformat" title="Print PDF format">PDF</div><span class="TitleDisplay">Discharge Summary</span></div>
    <div id="DivPageToolBar"><span class="Caption">Date :</span>                                                                                                      
    </div>
    <div class="PrevDischargeList">
                                                                                                                                                                                                                                                                                                                                                                                                                                                                                                                                                                                                                                                                                                                                                                                                                                     