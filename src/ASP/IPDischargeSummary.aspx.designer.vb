Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.HtmlControls

Namespace ASP
    Public Class emr_ipdischargesummary_aspx
        Inherits Global.EMR_IPDischargeSummary
        Implements System.Web.SessionState.IRequiresSessionState

        Private Shared __initialized As Boolean

        Private Shared __fileDependencies As Object

        <DebuggerNonUserCode()>
        Public Sub New()
            MyBase.New()
            Me.AppRelativeVirtualPath = "~/EMR/IPDischargeSummary.aspx"
            If Not __initialized Then
                Dim dependencies(1) As String
                dependencies(0) = "~/EMR/IPDischargeSummary.aspx"
                dependencies(1) = "~/EMR/IPDischargeSummary.aspx.vb"
                __fileDependencies = Me.GetWrappedFileDependencies(dependencies)
                __initialized = True
            End If
        End Sub

        Protected Overrides ReadOnly Property SupportAutoEvents() As Boolean
            Get
                Return False
            End Get
        End Property

        <DebuggerNonUserCode()>
        Private Function __BuildControl__control3() As HtmlTitle
            Dim __ctrl As HtmlTitle = New HtmlTitle()
            Return __ctrl
        End Function

        <DebuggerNonUserCode()>
        Private Function __BuildControl__control4() As HtmlLink
            Dim __ctrl As HtmlLink = New HtmlLink()
            __ctrl.Href = "../CSS/StyleReport.css"
            CType(__ctrl, IAttributeAccessor).SetAttribute("rel", "stylesheet")
            CType(__ctrl, IAttributeAccessor).SetAttribute("type", "text/css")
            Return __ctrl
        End Function

        <DebuggerNonUserCode()>
        Private Function __BuildControl__control5() As HtmlLink
            Dim __ctrl As HtmlLink = New HtmlLink()
            __ctrl.Href = "../CSS/EMRPatientRecord.css"
            CType(__ctrl, IAttributeAccessor).SetAttribute("rel", "Stylesheet")
            CType(__ctrl, IAttributeAccessor).SetAttribute("type", "text/css")
            Return __ctrl
        End Function

        <DebuggerNonUserCode()>
        Private Function __BuildControl__control6() As HtmlLink
            Dim __ctrl As HtmlLink = New HtmlLink()
            __ctrl.Href = "../css/EMRStyle.css"
            CType(__ctrl, IAttributeAccessor).SetAttribute("rel", "stylesheet")
            CType(__ctrl, IAttributeAccessor).SetAttribute("type", "text/css")
            Return __ctrl
        End Function

        <DebuggerNonUserCode()>
        Private Function __BuildControl__control2() As HtmlHead
            Dim __ctrl As HtmlHead = New HtmlHead("head")
            Dim __ctrl1 As HtmlTitle = Me.__BuildControl__control3()
            Dim __ctrl2, __ctrl3, __ctrl4 As HtmlLink
            Dim __parser As IParserAccessor = CType(__ctrl, IParserAccessor)
            __parser.AddParsedSubObject(__ctrl1)
            __ctrl2 = Me.__BuildControl__control4()
            __parser.AddParsedSubObject(__ctrl2)
            __ctrl3 = Me.__BuildControl__control5()
            __parser.AddParsedSubObject(__ctrl3)
            __ctrl4 = Me.__BuildControl__control6()
            __parser.AddParsedSubObject(__ctrl4)
            __ctrl.SetRenderMethodDelegate(New RenderMethod(AddressOf Me.__Render__control2))
            Return __ctrl
        End Function

        Private Sub __Render__control2(ByVal __w As HtmlTextWriter, ByVal parameterContainer As Control)
            parameterContainer.Controls(0).RenderControl(__w)
            parameterContainer.Controls(1).RenderControl(__w)
            parameterContainer.Controls(2).RenderControl(__w)
            __w.Write(vbCrLf & "    <script type=""text/javascript"" src=""../jqueryui/js/jquery-1.9.0.js""></script>" & vbCrLf & "    ")
            parameterContainer.Controls(3).RenderControl(__w)
            __w.Write(vbCrLf & "   " & vbCrLf & "    <script type=""text/javascript"">" & vbCrLf & "    $(document).ready(function () {" & vbCrLf & "            if ('")
            __w.Write(HttpUtility.JavaScriptStringEncode(Request("Disdate")))
            __w.Write("' != """") {" & vbCrLf & "                $('#IPDateSelDiv ul li').removeClass('MenuActive');" & vbCrLf & "                $('#IPDateSelDiv ul li').each(function () {" & vbCrLf & "                    if ($(this).attr('data-disdate') == '")
            __w.Write(HttpUtility.JavaScriptStringEncode(Request("Disdate")))
            __w.Write("') {" & vbCrLf & "                        $(this).addClass('MenuActive');" & vbCrLf & "                    }" & vbCrLf & "                });" & vbCrLf & "            }" & vbCrLf & "            ////            if ('")
            __w.Write(HttpUtility.JavaScriptStringEncode(Request("CallFrom")))
            __w.Write("' == ""PreDischargeSummary"") {" & vbCrLf & vbCrLf & "            ////                RequestUrl = ""LabResults.aspx?Pt_No="" + '")
            __w.Write(HttpUtility.JavaScriptStringEncode(Request("pt_no")))
            __w.Write("' + ""&IpNo="" + '")
            __w.Write(HttpUtility.JavaScriptStringEncode(Request("IpNo")))
            __w.Write("' + ""&DoCode="" + '")
            __w.Write(HttpUtility.JavaScriptStringEncode(Request("DoCode")))
            __w.Write("' + ""&AdmitDate="" + '")
            __w.Write(HttpUtility.JavaScriptStringEncode(Request("AdmitDate")))
            __w.Write("' + ""&Page=Treatment&Fdate="" + '")
            __w.Write(HttpUtility.JavaScriptStringEncode(Request("AdmitDate")))
            __w.Write("' + ""&Tdate="" + '")
            __w.Write(DateTime.Today.ToString("dd/MM/yyyy"))
            __w.Write("';" & vbCrLf & "            ////                window.open(RequestUrl, '_self');" & vbCrLf & "            ////            }" & vbCrLf & "            ////            else {" & vbCrLf & vbCrLf & "            ////                RequestUrl = ""LabResults.aspx?Pt_No="" + '")
            __w.Write(HttpUtility.JavaScriptStringEncode(Request("pt_no")))
            __w.Write("' + ""&IpNo="" + '")
            __w.Write(HttpUtility.JavaScriptStringEncode(Request("IpNo")))
            __w.Write("' + ""&DoCode="" + '")
            __w.Write(HttpUtility.JavaScriptStringEncode(Request("DoCode")))
            __w.Write("' + ""&AdmitDate="" + '")
            __w.Write(HttpUtility.JavaScriptStringEncode(Request("AdmitDate")))
            __w.Write("' + ""&Page=Treatment&Fdate="" + '")
            __w.Write(HttpUtility.JavaScriptStringEncode(Request("AdmitDate")))
            __w.Write("' + ""&Tdate="" + '")
            __w.Write(DateTime.Today.ToString("dd/MM/yyyy"))
            __w.Write("';" & vbCrLf & "            ////                window.open(RequestUrl, '_self');" & vbCrLf & vbCrLf & "            ////            }" & vbCrLf & "            RequestUrl = ""LabResults.aspx?Pt_No="" + '")
            __w.Write(HttpUtility.JavaScriptStringEncode(Request("pt_no")))
            __w.Write("' + ""&IpNo="" + '")
            __w.Write(HttpUtility.JavaScriptStringEncode(Request("IpNo")))
            __w.Write("' + ""&DoCode="" + '")
            __w.Write(HttpUtility.JavaScriptStringEncode(Request("DoCode")))
            __w.Write("' + ""&AdmitDate="" + '")
            __w.Write(HttpUtility.JavaScriptStringEncode(Request("AdmitDate")))
            __w.Write("' + ""&Page=Treatment&Fdate="" + '")
            __w.Write(HttpUtility.JavaScriptStringEncode(Request("AdmitDate")))
            __w.Write("' + ""&Tdate="" + '")
            __w.Write(DateTime.Today.ToString("dd/MM/yyyy"))
            __w.Write("';" & vbCrLf & "            window.open(RequestUrl, '_self');" & vbCrLf & "            " & vbCrLf & "            });" & vbCrLf & vbCrLf & "            function ShowLabResults() {" & vbCrLf & "                RequestUrl = ""LabResults.aspx?Pt_No="" + '")
            __w.Write(HttpUtility.JavaScriptStringEncode(Request("pt_no")))
            __w.Write("' + ""&IpNo="" + '")
            __w.Write(HttpUtility.JavaScriptStringEncode(Request("IpNo")))
            __w.Write("' + ""&DoCode="" + '")
            __w.Write(HttpUtility.JavaScriptStringEncode(Request("DoCode")))
            __w.Write("' + ""&AdmitDate="" + '")
            __w.Write(HttpUtility.JavaScriptStringEncode(Request("AdmitDate")))
            __w.Write("' + ""&Page=Treatment&Fdate="" + '")
            __w.Write(HttpUtility.JavaScriptStringEncode(Request("AdmitDate")))
            __w.Write("' + ""&Tdate="" + '")
            __w.Write(DateTime.Today.ToString("dd/MM/yyyy"))
            __w.Write("';" & vbCrLf & "                window.open(RequestUrl, '_self');" & vbCrLf & "            }" & vbCrLf & vbCrLf & "            function AddSelectClass() {" & vbCrLf & "                $('#DivDischarge,#DivApproved').css({ '-webkit-user-select': 'text', '-moz-user-select': 'text', '-ms-user-select': 'text', 'user-select': 'text' });" & vbCrLf & "            }" & vbCrLf & vbCrLf & "            $(document).on('click', '#imgbtnclose', function () {" & vbCrLf & "                RequestUrl = ""EMRPatientRecord.aspx?Pt_No="" + '")
            __w.Write(HttpUtility.JavaScriptStringEncode(Request("Pt_No")))
            __w.Write("' + ""&ViewType="" + '")
            __w.Write(HttpUtility.JavaScriptStringEncode(Request("ViewType")))
            __w.Write("';" & vbCrLf & "                window.open(RequestUrl, '_self');" & vbCrLf & vbCrLf & "            });" & vbCrLf & vbCrLf & "            if ('")
            __w.Write(HttpUtility.JavaScriptStringEncode(Request("Popup")))
            __w.Write("' == ""1"") {" & vbCrLf & "                $('.inPat .allPat').removeClass('allPat').addClass('DivPat');" & vbCrLf & "                $('.allFoot .DivCon').removeClass('DivCon').addClass('DivFoot');" & vbCrLf & "                " & vbCrLf & "                $('.inPat .DivPat').each(function (i, o) {" & vbCrLf & "                    if ((i + 1) % 2 == 0) {" & vbCrLf & "                        $(this).css({ 'background-color': 'WhiteSmoke' });" & vbCrLf & "                    }" & vbCrLf & "                });" & vbCrLf & "                $('.allFoot .DivFoot').each(function (i, o) {" & vbCrLf & "                    if ((i + 1) % 2 == 0) {" & vbCrLf & "                        $(this).css({ 'background-color': 'WhiteSmoke' });" & vbCrLf & "                    }" & vbCrLf & "                });" & vbCrLf & "                function DC() {" & vbCrLf & "                    $('.inPat').append($('.divLable2').width());" & vbCrLf & "                    $('.allFoot').append($('.divLable2').width());" & vbCrLf & "                }" & vbCrLf & "            }" & vbCrLf & "       " & vbCrLf & "    </script>" & vbCrLf)
        End Sub

        <DebuggerNonUserCode()>
        Private Function __BuildControlhdnDsslno() As HtmlInputHidden
            Dim __ctrl As HtmlInputHidden = New HtmlInputHidden()
            Me.hdnDsslno = __ctrl
            CType(__ctrl, IAttributeAccessor).SetAttribute("type", "hidden")
            __ctrl.ID = "hdnDsslno"
            Return __ctrl
        End Function

        <DebuggerNonUserCode()>
        Private Function __BuildControlIPDateSelDiv() As HtmlGenericControl
            Dim __ctrl As HtmlGenericControl = New HtmlGenericControl("div")
            Me.IPDateSelDiv = __ctrl
            __ctrl.ID = "IPDateSelDiv"
            Dim __parser As IParserAccessor = CType(__ctrl, IParserAccessor)
            __parser.AddParsedSubObject(New LiteralControl(vbCrLf & "        "))
            Return __ctrl
        End Function

        <DebuggerNonUserCode()>
        Private Function __BuildControlimgPrint() As HtmlImage
            Dim __ctrl As HtmlImage = New HtmlImage()
            Me.imgPrint = __ctrl
            __ctrl.Src = "../Img/Icon_Print.jpg"
            __ctrl.Alt = "Print"
            CType(__ctrl, IAttributeAccessor).SetAttribute("title", "Print Report")
            CType(__ctrl, IAttributeAccessor).SetAttribute("style", "border: none;float:right")
            __ctrl.ID = "imgPrint"
            Return __ctrl
        End Function

        <DebuggerNonUserCode()>
        Private Function __BuildControlimgbtnclose() As HtmlImage
            Dim __ctrl As HtmlImage = New HtmlImage()
            Me.imgbtnclose = __ctrl
            __ctrl.ID = "imgbtnclose"
            __ctrl.Alt = "Close"
            CType(__ctrl, IAttributeAccessor).SetAttribute("title", "Close")
            __ctrl.Src = "../img/Icon_Close.jpg"
            CType(__ctrl, IAttributeAccessor).SetAttribute("style", "border: none;float:right")
            CType(__ctrl, IAttributeAccessor).SetAttribute("onclick", "")
            Return __ctrl
        End Function

        <DebuggerNonUserCode()>
        Private Function __BuildControldivTools1() As HtmlGenericControl
            Dim __ctrl As HtmlGenericControl = New HtmlGenericControl("div")
            Me.divTools1 = __ctrl
            __ctrl.ID = "divTools1"
            CType(__ctrl, IAttributeAccessor).SetAttribute("class", "tblReportTools")
            CType(__ctrl, IAttributeAccessor).SetAttribute("style", "vertical-align: middle;")
            Dim __ctrl1, __ctrl2 As HtmlImage
            Dim __parser As IParserAccessor = CType(__ctrl, IParserAccessor)
            __parser.AddParsedSubObject(New LiteralControl(vbCrLf & "        <a href=""javascript:window.print();"">" & vbCrLf & "            "))
            __ctrl1 = Me.__BuildControlimgPrint()
            __parser.AddParsedSubObject(__ctrl1)
            __parser.AddParsedSubObject(New LiteralControl("</a> <a href=""javascript:$('#imgbtnclose').click();"">" & vbCrLf & "                    "))
            __ctrl2 = Me.__BuildControlimgbtnclose()
            __parser.AddParsedSubObject(__ctrl2)
            __parser.AddParsedSubObject(New LiteralControl("</a>" & vbCrLf & "    "))
            Return __ctrl
        End Function

        <DebuggerNonUserCode()>
        Private Function __BuildControlDivDischarge() As HtmlGenericControl
            Dim __ctrl As HtmlGenericControl = New HtmlGenericControl("div")
            Me.DivDischarge = __ctrl
            __ctrl.ID = "DivDischarge"
            CType(__ctrl, IAttributeAccessor).SetAttribute("style", "height: 96%; width: 100%; padding: 0px;display:table;")
            Dim __parser As IParserAccessor = CType(__ctrl, IParserAccessor)
            __parser.AddParsedSubObject(New LiteralControl(vbCrLf & "    "))
            Return __ctrl
        End Function

        <DebuggerNonUserCode()>
        Private Function __BuildControlDivApproved() As HtmlGenericControl
            Dim __ctrl As HtmlGenericControl = New HtmlGenericControl("div")
            Me.DivApproved = __ctrl
            __ctrl.ID = "DivApproved"
            CType(__ctrl, IAttributeAccessor).SetAttribute("style", "width: 100%; padding: 0px; float: left; padding-top: 5px;")
            Dim __parser As IParserAccessor = CType(__ctrl, IParserAccessor)
            __parser.AddParsedSubObject(New LiteralControl(vbCrLf & "    "))
            Return __ctrl
        End Function

        <DebuggerNonUserCode()>
        Private Function __BuildControlhdnDocSelEnable() As HtmlInputHidden
            Dim __ctrl As HtmlInputHidden = New HtmlInputHidden()
            Me.hdnDocSelEnable = __ctrl
            CType(__ctrl, IAttributeAccessor).SetAttribute("type", "hidden")
            __ctrl.ID = "hdnDocSelEnable"
            Return __ctrl
        End Function

        <DebuggerNonUserCode()>
        Private Function __BuildControlfrmDisSummary() As HtmlForm
            Dim __ctrl As HtmlForm = New HtmlForm()
            Me.frmDisSummary = __ctrl
            __ctrl.ID = "frmDisSummary"
            CType(__ctrl, IAttributeAccessor).SetAttribute("style", "padding-top: 40px;")
            Dim __ctrl1 As HtmlInputHidden
            Dim __ctrl2, __ctrl3, __ctrl4, __ctrl5 As HtmlGenericControl
            Dim __ctrl6 As HtmlInputHidden
            Dim __parser As IParserAccessor = CType(__ctrl, IParserAccessor)
            __parser.AddParsedSubObject(New LiteralControl(vbCrLf & "    "))
            __ctrl1 = Me.__BuildControlhdnDsslno()
            __parser.AddParsedSubObject(__ctrl1)
            __parser.AddParsedSubObject(New LiteralControl(vbCrLf & "    <div id=""DivPageToolBar"" style=""display: none;"">" & vbCrLf & "    "))
            __ctrl2 = Me.__BuildControlIPDateSelDiv()
            __parser.AddParsedSubObject(__ctrl2)
            __parser.AddParsedSubObject(New LiteralControl(vbCrLf & "    </div>" & vbCrLf & "    "))
            __ctrl3 = Me.__BuildControldivTools1()
            __parser.AddParsedSubObject(__ctrl3)
            __parser.AddParsedSubObject(New LiteralControl(vbCrLf & "    "))
            __ctrl4 = Me.__BuildControlDivDischarge()
            __parser.AddParsedSubObject(__ctrl4)
            __parser.AddParsedSubObject(New LiteralControl(vbCrLf & "    <div class='DashContent' style='margin-bottom: 0px; overflow: visible;'>" & vbCrLf & "        <div id='divLabResults'>" & vbCrLf & "        </div>" & vbCrLf & "        <div id='divRadiologyResults'>" & vbCrLf & "        </div>" & vbCrLf & "    </div>" & vbCrLf & "        "))
            __ctrl5 = Me.__BuildControlDivApproved()
            __parser.AddParsedSubObject(__ctrl5)
            __parser.AddParsedSubObject(New LiteralControl(vbCrLf & "    "))
            __ctrl6 = Me.__BuildControlhdnDocSelEnable()
            __parser.AddParsedSubObject(__ctrl6)
            __parser.AddParsedSubObject(New LiteralControl(vbCrLf & "    "))
            Return __ctrl
        End Function

        <DebuggerNonUserCode()>
        Private Sub __BuildControlTree(ByVal __ctrl As emr_ipdischargesummary_aspx)
            Me.InitializeCulture()
            Dim __ctrl1 As HtmlHead
            Dim __ctrl2 As HtmlForm
            Dim __parser As IParserAccessor = CType(__ctrl, IParserAccessor)
            __parser.AddParsedSubObject(New LiteralControl(vbCrLf & vbCrLf & "<!DOCTYPE html PUBLIC ""-//W3C//DTD XHTML 1.0 Transitional//EN"" ""http://www.w3.org/TR/xhtml1/DTD/xhtml1-transitional.dtd"">" & vbCrLf & "<html xmlns=""http://www.w3.org/1999/xhtml"">" & vbCrLf))
            __ctrl1 = Me.__BuildControl__control2()
            __parser.AddParsedSubObject(__ctrl1)
            __parser.AddParsedSubObject(New LiteralControl(vbCrLf & "<body>" & vbCrLf & "    "))
            __ctrl2 = Me.__BuildControlfrmDisSummary()
            __parser.AddParsedSubObject(__ctrl2)
            __parser.AddParsedSubObject(New LiteralControl(vbCrLf & "</body>" & vbCrLf & "</html>" & vbCrLf))
        End Sub

        <DebuggerNonUserCode()>
        Protected Overrides Sub FrameworkInitialize()
            MyBase.FrameworkInitialize()
            Me.__BuildControlTree(Me)
            Me.AddWrappedFileDependencies(__fileDependencies)
            Me.Request.ValidateInput()
        End Sub

        <DebuggerNonUserCode()>
        Public Overrides Function GetTypeHashCode() As Integer
            Return -965222686
        End Function

        <DebuggerNonUserCode()>
        Public Overrides Sub ProcessRequest(ByVal context As HttpContext)
            MyBase.ProcessRequest(context)
        End Sub
    End Class
End Namespace
