Imports System.Globalization
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.HtmlControls
Imports System.Web.UI.WebControls

Namespace ASP
    ''' <summary>
    ''' Builds the TreatmentBoard page's control tree in code and writes its head script. It sits on
    ''' EMR_TreatmentBoard, and the inherited class reaches the server controls through fields such
    ''' as Head1, hdnMoreDetails, the two allergy repeaters and divViewVisitDatesHistory. Static
    ''' markup comes from slices of one shared string resource, and each slice starts exactly where
    ''' the previous one ended.
    ''' </summary>
    Public Class emr_treatmentboard_aspx
        Inherits Global.EMR_TreatmentBoard

        ''' <summary>
        ''' The first constructor call sets this flag. From then on, the string resource and the
        ''' dependency list are loaded once and reused by every later instance in the same
        ''' application domain.
        ''' </summary>
        Private Shared __initialized As Boolean
        ''' <summary>
        ''' Holds the page's string resource. FrameworkInitialize points the page at it before any
        ''' resource-based literal is created or written.
        ''' </summary>
        Private Shared __stringResource As Object
        ''' <summary>
        ''' Wrapped form of the two dependency paths. FrameworkInitialize registers it with each
        ''' page instance after the control tree is built.
        ''' </summary>
        Private Shared __fileDependencies As Object

        ''' <summary>
        ''' Sets the virtual path on every instance. The shared state is filled only while
        ''' __initialized is still False.
        ''' </summary>
        <DebuggerNonUserCode()> Public Sub New()
            Me.AppRelativeVirtualPath = "~/EMR/TreatmentBoard.aspx"
            If Not __initialized Then
                __stringResource = Me.ReadStringResource()
                ' An upper bound of 1 gives two slots: one for the markup file and one for its
                ' code file.
                Dim dependencies As String() = New String(1) {}
                dependencies(0) = "~/EMR/TreatmentBoard.aspx"
                dependencies(1) = "~/EMR/TreatmentBoard.aspx.vb"
                __fileDependencies = GetWrappedFileDependencies(dependencies)
                ' The flag is set last, after both shared values have been assigned.
                __initialized = True
            End If
        End Sub

        ''' <summary>
        ''' Returning False turns off automatic wiring of Page_ named handlers. Page events reach
        ''' the inherited class only through handlers it attaches itself.
        ''' </summary>
        Protected Overrides ReadOnly Property SupportAutoEvents() As Boolean
            Get
                Return False
            End Get
        End Property

        ''' <summary>
        ''' Title element with no text of its own. It becomes child 0 of the head, and __RenderHead1
        ''' renders it by that index.
        ''' </summary>
        <DebuggerNonUserCode()> Private Function __BuildControl__control2() As HtmlTitle
            Dim title As New HtmlTitle()
            Return title
        End Function

        ''' <summary>
        ''' First stylesheet link, child 1 of the head. Attributes set through IAttributeAccessor
        ''' are written onto the link tag as given.
        ''' </summary>
        <DebuggerNonUserCode()> Private Function __BuildControl__control3() As HtmlLink
            Dim link As New HtmlLink()
            link.Href = "../css/EMRStyle.css"
            CType(link, IAttributeAccessor).SetAttribute("rel", "stylesheet")
            CType(link, IAttributeAccessor).SetAttribute("type", "text/css")
            Return link
        End Function

        ''' <summary>
        ''' Second stylesheet link, child 2 of the head. It follows the first link, so its rules
        ''' come later in the cascade.
        ''' </summary>
        <DebuggerNonUserCode()> Private Function __BuildControl__control4() As HtmlLink
            Dim link As New HtmlLink()
            link.Href = "../css/EMRPatientRecord.css"
            CType(link, IAttributeAccessor).SetAttribute("rel", "stylesheet")
            CType(link, IAttributeAccessor).SetAttribute("type", "text/css")
            Return link
        End Function

        ''' <summary>
        ''' jQuery UI theme link, child 3 of the head. Unlike the other two links, it sets no type
        ''' attribute.
        ''' </summary>
        <DebuggerNonUserCode()> Private Function __BuildControl__control5() As HtmlLink
            Dim link As New HtmlLink()
            link.Href = "../jqueryui/css/cupertino/jquery-ui-1.10.0.custom.css"
            CType(link, IAttributeAccessor).SetAttribute("rel", "stylesheet")
            Return link
        End Function

        ''' <summary>
        ''' Creates the server head element, hands it to the inherited Head1 field, and adds the
        ''' title and three links in a fixed order. That order is an index contract with
        ''' __RenderHead1, which renders Controls(0) to Controls(3). Inserting or moving a child
        ''' here shifts those indexes. Removing one makes Controls(3) fail at render time.
        ''' </summary>
        <DebuggerNonUserCode()> Private Function __BuildControlHead1() As HtmlHead
            Dim headControl As New HtmlHead("head")
            Head1 = headControl
            headControl.ID = "Head1"
            Dim title As HtmlTitle = __BuildControl__control2()
            Dim styleLink As HtmlLink
            Dim recordLink As HtmlLink
            Dim themeLink As HtmlLink
            ' AddParsedSubObject appends to the head's Controls collection in call order. The four
            ' calls below therefore fix indexes 0 to 3.
            Dim parser As IParserAccessor = headControl
            parser.AddParsedSubObject(title)
            styleLink = __BuildControl__control3()
            parser.AddParsedSubObject(styleLink)
            recordLink = __BuildControl__control4()
            parser.AddParsedSubObject(recordLink)
            themeLink = __BuildControl__control5()
            parser.AddParsedSubObject(themeLink)
            ' Replacing the render method means the head's children are no longer rendered
            ' automatically. __RenderHead1 takes over all of the head's inner output.
            headControl.SetRenderMethodDelegate(New RenderMethod(AddressOf __RenderHead1))
            Return headControl
        End Function

        ''' <summary>
        ''' Writes the head contents: the four child controls, then script text that alternates
        ''' between fixed resource slices and request values. Each request value goes through
        ''' JavaScriptStringEncode, which escapes quotes, backslashes and control characters so the
        ''' value stays inside the single-quoted script string it lands in. A key missing from the
        ''' request gives Nothing, which is written as an empty string.
        ''' </summary>
        Private Sub __RenderHead1(ByVal __w As HtmlTextWriter, ByVal parameterContainer As Control)
            parameterContainer.Controls(0).RenderControl(__w)
            parameterContainer.Controls(1).RenderControl(__w)
            parameterContainer.Controls(2).RenderControl(__w)
            parameterContainer.Controls(3).RenderControl(__w)
            ' Resource slices are addressed by offset and length and follow one another with no
            ' gaps. 0 plus 658 gives 658, the next offset, and 658 plus 702 gives 1360, the one
            ' after that. Any change to the resource text moves every later offset.
            Me.WriteUTF8ResourceString(__w, 0, 658, True)
            ' Request(...) searches the query string, form, cookies and server variables in turn.
            ' A value of the same name in any of those sources can fill this slot.
            __w.Write(HttpUtility.JavaScriptStringEncode(Request("MenuName")))
            Me.WriteUTF8ResourceString(__w, 658, 702, True)
            ' The next five values are joined with ', ' separators. This makes them consecutive
            ' single-quoted arguments of one script call, whose surrounding text comes from the
            ' slices before and after.
            __w.Write(HttpUtility.JavaScriptStringEncode(Request("pt_no")))
            __w.Write("', '")
            __w.Write(HttpUtility.JavaScriptStringEncode(Request("VisitNo")))
            __w.Write("', '")
            __w.Write(HttpUtility.JavaScriptStringEncode(Request("DoCode")))
            __w.Write("', '")
            __w.Write(HttpUtility.JavaScriptStringEncode(Request("MultiVitals")))
            __w.Write("', '")
            __w.Write(HttpUtility.JavaScriptStringEncode(Request("DistinctData")))
            Me.WriteUTF8ResourceString(__w, 1360, 625, True)
            ' Same argument list as the previous call without DistinctData: four values and three
            ' separators.
            __w.Write(HttpUtility.JavaScriptStringEncode(Request("pt_no")))
            __w.Write("', '")
            __w.Write(HttpUtility.JavaScriptStringEncode(Request("VisitNo")))
            __w.Write("', '")
            __w.Write(HttpUtility.JavaScriptStringEncode(Request("DoCode")))
            __w.Write("', '")
            __w.Write(HttpUtility.JavaScriptStringEncode(Request("MultiVitals")))
            Me.WriteUTF8ResourceString(__w, 1985, 420, True)
            ' The five-value argument list again, ending with DistinctData before the
            ' 2412-character slice at offset 2405.
            __w.Write(HttpUtility.JavaScriptStringEncode(Request("pt_no")))
            __w.Write("', '")
            __w.Write(HttpUtility.JavaScriptStringEncode(Request("VisitNo")))
            __w.Write("', '")
            __w.Write(HttpUtility.JavaScriptStringEncode(Request("DoCode")))
            __w.Write("', '")
            __w.Write(HttpUtility.JavaScriptStringEncode(Request("MultiVitals")))
            __w.Write("', '")
            __w.Write(HttpUtility.JavaScriptStringEncode(Request("DistinctData")))
            Me.WriteUTF8ResourceString(__w, 2405, 2412, True)
            ' DistinctData is written alone here, between the slice ending at 4817 and the
            ' 279-character slice that starts there.
            __w.Write(HttpUtility.JavaScriptStringEncode(Request("DistinctData")))
            Me.WriteUTF8ResourceString(__w, 4817, 279, True)
            __w.Write(HttpUtility.JavaScriptStringEncode(Request("pt_no")))
            __w.Write("', '")
            __w.Write(HttpUtility.JavaScriptStringEncode(Request("VisitNo")))
            __w.Write("', '")
            __w.Write(HttpUtility.JavaScriptStringEncode(Request("DoCode")))
            __w.Write("', '")
            __w.Write(HttpUtility.JavaScriptStringEncode(Request("MultiVitals")))
            ' The fixed script text is written inline here. It closes a call that passes the four
            ' request values, then the browser variables DataDistinct and cntrlID, the literal 'Y'
            ' and 100. It then calls event.preventDefault(), closes the enclosing function block,
            ' and opens a LoadTreatBoard call whose arguments follow.
            __w.Write("', DataDistinct, cntrlID, 'Y', 100);" & vbCrLf & "                event.preventDefault();" & vbCrLf & vbCrLf & "            });" & vbCrLf & "            LoadTreatBoard('")
            ' LoadTreatBoard receives pt_no, VisitNo, DoCode, MultiVitals and DistinctData in that
            ' order. The slice at 5096 that follows supplies the rest of the call.
            __w.Write(HttpUtility.JavaScriptStringEncode(Request("pt_no")))
            __w.Write("', '")
            __w.Write(HttpUtility.JavaScriptStringEncode(Request("VisitNo")))
            __w.Write("', '")
            __w.Write(HttpUtility.JavaScriptStringEncode(Request("DoCode")))
            __w.Write("', '")
            __w.Write(HttpUtility.JavaScriptStringEncode(Request("MultiVitals")))
            __w.Write("', '")
            __w.Write(HttpUtility.JavaScriptStringEncode(Request("DistinctData")))
            ' The longest slice, 18524 characters from offset 5096, ends at 23620, where the next
            ' slice starts.
            Me.WriteUTF8ResourceString(__w, 5096, 18524, True)
            ' Here the request values become pieces of a script expression that concatenates a
            ' query string. For a pt_no of 123 the output reads '123' + "&VisitNo=" + '…'. Each
            ' value is therefore its own quoted script string, joined to the next parameter name.
            __w.Write(HttpUtility.JavaScriptStringEncode(Request("pt_no")))
            __w.Write("' + ""&VisitNo="" + '")
            __w.Write(HttpUtility.JavaScriptStringEncode(Request("VisitNo")))
            __w.Write("' + ""&DoCode="" + '")
            __w.Write(HttpUtility.JavaScriptStringEncode(Request("DoCode")))
            ' Fdate and Tdate come from data.d in the browser at run time, not from the request.
            ' Page=Treatment and Module=WE are fixed text.
            __w.Write("' + ""&Page=Treatment&Fdate="" + data.d[""DateFrom""] + ""&Tdate="" + data.d[""DateTo""] + ""&Module=WE&ViewType="" + '")
            ' ViewType is the last value spliced in before the 2431-character slice at offset
            ' 23620.
            __w.Write(HttpUtility.JavaScriptStringEncode(Request("ViewType")))
            Me.WriteUTF8ResourceString(__w, 23620, 2431, True)
            ' Another query string. Here docode, opnkey, visitdate and VisitNo are script
            ' variables evaluated in the browser. pt_no, From, EntryFrom, MultiVitals and Cmodule
            ' are request values fixed when the page renders.
            __w.Write(HttpUtility.JavaScriptStringEncode(Request("pt_no")))
            __w.Write("' + ""&DoCode="" + docode + ""&opn_key="" + opnkey + ""&VisitDate="" + visitdate + ""&From="" + '")
            __w.Write(HttpUtility.JavaScriptStringEncode(Request("From")))
            __w.Write("' + ""&EntryFrom="" + '")
            __w.Write(HttpUtility.JavaScriptStringEncode(Request("EntryFrom")))
            __w.Write("' + ""&VisitNo="" + VisitNo + ""&MultiVitals="" + '")
            __w.Write(HttpUtility.JavaScriptStringEncode(Request("MultiVitals")))
            ' VisitSlNo reuses the browser variable VisitNo, so the same visit number is sent
            ' under both VisitNo and VisitSlNo.
            __w.Write("' + ""&VisitSlNo="" + VisitNo + ""&Cmodule="" + '")
            __w.Write(HttpUtility.JavaScriptStringEncode(Request("Cmodule")))
            ' Closes the first branch of a script if/else. The alternative branch assigns
            ' RequestUrl to the Treatment_Summary request on ../AjaxRequest.aspx.
            __w.Write("';" & vbCrLf & "                } else {" & vbCrLf & "                    RequestUrl = ""../AjaxRequest.aspx?ReqType=Treatment_Summary&pt_no="" + '")
            __w.Write(HttpUtility.JavaScriptStringEncode(Request("pt_no")))
            ' In this branch VisitNo is sent as IpNo, Mode is the fixed string 'IP', and visitdate
            ' fills both IpDate and AdmitDate.
            __w.Write("' + ""&DoCode="" + docode + ""&opn_key="" + opnkey + ""&IpNo="" + VisitNo + ""&Mode="" + 'IP' + ""&IpDate="" + visitdate + ""&AdmitDate="" + visitdate + ""&CvSlno="" + '")
            ' CvSlno and TrSlno are taken from the request only in this branch of the script.
            __w.Write(HttpUtility.JavaScriptStringEncode(Request("CvSlno")))
            __w.Write("' + ""&TrSlno="" + '")
            __w.Write(HttpUtility.JavaScriptStringEncode(Request("TrSlno")))
            ' Slice of 2555 characters from offset 26051, ending at 28606.
            Me.WriteUTF8ResourceString(__w, 26051, 2555, True)
            __w.Write(HttpUtility.JavaScriptStringEncode(Request("pt_no")))
            __w.Write("' + ""&VisitNo="" + '")
            __w.Write(HttpUtility.JavaScriptStringEncode(Request("VisitNo")))
            __w.Write("' + ""&DoCode="" + '")
            __w.Write(HttpUtility.JavaScriptStringEncode(Request("DoCode")))
            ' Dates here are read in the browser through jQuery from the hidTreatmentTDate and
            ' hidTreatmentFDate elements. The To date fills both VisitDate and Tdate.
            __w.Write("' + ""&VisitDate="" + $('#hidTreatmentTDate').val() + ""&Page=Treatment&Fdate="" + $(""#hidTreatmentFDate"").val() + ""&Tdate="" + $(""#hidTreatmentTDate"").val() + ""&Module=WE&ViewType="" + '")
            __w.Write(HttpUtility.JavaScriptStringEncode(Request("ViewType")))
            ' Short slice of 422 characters between two query strings, ending at 29028.
            Me.WriteUTF8ResourceString(__w, 28606, 422, True)
            __w.Write(HttpUtility.JavaScriptStringEncode(Request("pt_no")))
            __w.Write("' + ""&VisitNo="" + '")
            __w.Write(HttpUtility.JavaScriptStringEncode(Request("VisitNo")))
            __w.Write("' + ""&DoCode="" + '")
            __w.Write(HttpUtility.JavaScriptStringEncode(Request("DoCode")))
            ' Like the previous query string, but with From=TREATMENT fixed and no Module or
            ' ViewType. OraConn is appended from the request.
            __w.Write("' + ""&VisitDate="" + $('#hidTreatmentTDate').val() + ""&Page=Treatment&Fdate="" + $(""#hidTreatmentFDate"").val() + ""&Tdate="" + $(""#hidTreatmentTDate"").val() + ""&From=TREATMENT"" + ""&OraConn="" + '")
            __w.Write(HttpUtility.JavaScriptStringEncode(Request("OraConn")))
            ' Final head slice, 4371 characters ending at 33399. That is exactly where the drug
            ' allergy header's resource literal begins.
            Me.WriteUTF8ResourceString(__w, 29028, 4371, True)
        End Sub

        ''' <summary>
        ''' Server-side hidden input exposed through the inherited hdnMoreDetails field. As a server
        ''' control it loads its posted value back on postback.
        ''' </summary>
        <DebuggerNonUserCode()> Private Function __BuildControlhdnMoreDetails() As HtmlInputHidden
            Dim hidden As New HtmlInputHidden()
            hdnMoreDetails = hidden
            CType(hidden, IAttributeAccessor).SetAttribute("type", "hidden")
            hidden.ID = "hdnMoreDetails"
            Return hidden
        End Function

        ''' <summary>
        ''' Title div of the drug allergy header. Its ID divdrgAllergies is unique within the header
        ''' item's naming container.
        ''' </summary>
        <DebuggerNonUserCode()> Private Function __BuildControl__control7() As HtmlGenericControl
            Dim div As New HtmlGenericControl("div")
            div.TemplateControl = Me
            CType(div, IAttributeAccessor).SetAttribute("class", "SubText")
            CType(div, IAttributeAccessor).SetAttribute("style", "padding: 2px; margin-top: 7px; margin-bottom: -7px;")
            div.ID = "divdrgAllergies"
            Dim parser As IParserAccessor = div
            parser.AddParsedSubObject(New LiteralControl("Drug Allergies "))
            Return div
        End Function

        ''' <summary>
        ''' Header template of the drug allergy repeater. When the repeater builds its header item,
        ''' this method adds leading whitespace, the title div and the 2576-character resource slice
        ''' at 33399.
        ''' </summary>
        <DebuggerNonUserCode()> Private Sub __BuildControl__control6(ByVal __ctrl As Control)
            Dim titleDiv As HtmlGenericControl
            Dim parser As IParserAccessor = __ctrl
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "                                     "))
            titleDiv = __BuildControl__control7()
            parser.AddParsedSubObject(titleDiv)
            parser.AddParsedSubObject(Me.CreateResourceBasedLiteralControl(33399, 2576, True))
        End Sub

        ''' <summary>
        ''' Opening markup of each drug allergy row. The control is created with 2 static strings
        ''' and 1 bound string and renders them as static 0, bound 0, static 1. Static 0 opens the
        ''' row and its first cell. Bound 0 is the external-medicine marker. Static 1 closes that
        ''' cell and opens the cell that holds the start date label.
        ''' </summary>
        <DebuggerNonUserCode()> Private Function __BuildControl__control9() As DataBoundLiteralControl
            Dim literal As New DataBoundLiteralControl(2, 1)
            literal.TemplateControl = Me
            literal.SetStaticString(0, vbCrLf & "                                    <tr class=""TableData"" style=""height: 30px;"">" & vbCrLf & "                                        <td nowrap align=""left"" width=""1%"" style=""width:1%; text-align:left;word-break: break-word; white-space: normal; line-height: 12px; "" >" & vbCrLf & "                                            ")
            literal.SetStaticString(1, "                                  " & vbCrLf & "                                        </td>" & vbCrLf & "                                        <td  align=""left"" style=""word-break: break-word; white-space: normal; text-align:left; width:11%; line-height: 12px; padding-left:3px; vertical-align:top; padding-top:5px;"">" & vbCrLf & "                                            ")
            AddHandler literal.DataBinding, AddressOf __DataBind__control9
            Return literal
        End Function

        ''' <summary>
        ''' Runs when the row is data bound. BindingContainer is the RepeaterItem, and DataItem is
        ''' read by column name. A value equal to "Y" in ExternalMedicine gives a red bold E, and
        ''' any other value gives an empty string. IIf evaluates both branches, and both are
        ''' constants here.
        ''' </summary>
        Public Sub __DataBind__control9(ByVal sender As Object, ByVal e As EventArgs)
            Dim literal As DataBoundLiteralControl = CType(sender, DataBoundLiteralControl)
            Dim Container As RepeaterItem = CType(literal.BindingContainer, RepeaterItem)
            literal.SetDataBoundString(0, Convert.ToString(IIf(Container.DataItem("ExternalMedicine") = "Y", "<span style='color:red;text-align:right;font-weight:bold;'> E </span>", ""), CultureInfo.CurrentCulture))
        End Sub

        ''' <summary>
        ''' Start date label. The same bind-by-column-name pattern repeats for every label in this
        ''' row.
        ''' </summary>
        <DebuggerNonUserCode()> Private Function __BuildControl__control10() As Label
            Dim label As New Label()
            label.TemplateControl = Me
            label.ApplyStyleSheetSkin(Me)
            label.ID = "lblDrgSrtDt"
            AddHandler label.DataBinding, AddressOf __DataBinding__control10
            Return label
        End Function

        ''' <summary>
        ''' Convert.ToString turns DBNull or Nothing into an empty string, so a missing StartDate
        ''' leaves the label empty. Other values are formatted with the current culture; a date
        ''' value, for example, follows that culture's date pattern.
        ''' </summary>
        Public Sub __DataBinding__control10(ByVal sender As Object, ByVal e As EventArgs)
            Dim boundLabel As Label = CType(sender, Label)
            Dim Container As RepeaterItem = CType(boundLabel.BindingContainer, RepeaterItem)
            boundLabel.Text = Convert.ToString(Container.DataItem("StartDate"), CultureInfo.CurrentCulture)
        End Sub

        <DebuggerNonUserCode()> Private Function __BuildControl__control11() As Label
            Dim label As New Label()
            label.TemplateControl = Me
            label.ApplyStyleSheetSkin(Me)
            label.ID = "lblDrgEdDt"
            AddHandler label.DataBinding, AddressOf __DataBinding__control11
            Return label
        End Function

        ''' <summary>
        ''' End date binding, the same as the start date but reading the EndDate column.
        ''' </summary>
        Public Sub __DataBinding__control11(ByVal sender As Object, ByVal e As EventArgs)
            Dim boundLabel As Label = CType(sender, Label)
            Dim Container As RepeaterItem = CType(boundLabel.BindingContainer, RepeaterItem)
            boundLabel.Text = Convert.ToString(Container.DataItem("EndDate"), CultureInfo.CurrentCulture)
        End Sub

        <DebuggerNonUserCode()> Private Function __BuildControl__control12() As Label
            Dim label As New Label()
            label.TemplateControl = Me
            label.ApplyStyleSheetSkin(Me)
            label.ID = "lblDrgGnm"
            AddHandler label.DataBinding, AddressOf __DataBinding__control12
            Return label
        End Function

        ''' <summary>
        ''' Binds GenericName into the generic name label.
        ''' </summary>
        Public Sub __DataBinding__control12(ByVal sender As Object, ByVal e As EventArgs)
            Dim boundLabel As Label = CType(sender, Label)
            Dim Container As RepeaterItem = CType(boundLabel.BindingContainer, RepeaterItem)
            boundLabel.Text = Convert.ToString(Container.DataItem("GenericName"), CultureInfo.CurrentCulture)
        End Sub

        <DebuggerNonUserCode()> Private Function __BuildControl__control13() As Label
            Dim label As New Label()
            label.TemplateControl = Me
            label.ApplyStyleSheetSkin(Me)
            label.ID = "lblDrgGItm"
            AddHandler label.DataBinding, AddressOf __DataBinding__control13
            Return label
        End Function

        ''' <summary>
        ''' Binds MedicineItem, the last visible field of the row's second cell.
        ''' </summary>
        Public Sub __DataBinding__control13(ByVal sender As Object, ByVal e As EventArgs)
            Dim boundLabel As Label = CType(sender, Label)
            Dim Container As RepeaterItem = CType(boundLabel.BindingContainer, RepeaterItem)
            boundLabel.Text = Convert.ToString(Container.DataItem("MedicineItem"), CultureInfo.CurrentCulture)
        End Sub

        ''' <summary>
        ''' Hidden input carrying each row's GenericCode. It sits inside the template, so every row
        ''' gets its own copy under its repeater item's naming container.
        ''' </summary>
        <DebuggerNonUserCode()> Private Function __BuildControl__control14() As HtmlInputHidden
            Dim hidden As New HtmlInputHidden()
            hidden.TemplateControl = Me
            hidden.ID = "hidGenericCode"
            CType(hidden, IAttributeAccessor).SetAttribute("type", "hidden")
            AddHandler hidden.DataBinding, AddressOf __DataBinding__control14
            Return hidden
        End Function

        ''' <summary>
        ''' Binds the code into Value rather than Text, so it is posted back but not shown.
        ''' </summary>
        Public Sub __DataBinding__control14(ByVal sender As Object, ByVal e As EventArgs)
            Dim boundHidden As HtmlInputHidden = CType(sender, HtmlInputHidden)
            Dim Container As RepeaterItem = CType(boundHidden.BindingContainer, RepeaterItem)
            boundHidden.Value = Convert.ToString(Container.DataItem("GenericCode"), CultureInfo.CurrentCulture)
        End Sub

        ''' <summary>
        ''' Remarks label, built without setting TemplateControl, unlike the date and name labels.
        ''' It is placed inside the Td1 server cell.
        ''' </summary>
        <DebuggerNonUserCode()> Private Function __BuildControl__control16() As Label
            Dim label As New Label()
            label.ApplyStyleSheetSkin(Me)
            label.ID = "lblDrgRmrk"
            AddHandler label.DataBinding, AddressOf __DataBinding__control16
            Return label
        End Function

        ''' <summary>
        ''' Reads the remarks column in lowercase, whereas the other-allergy remarks label reads
        ''' Remarks.
        ''' </summary>
        Public Sub __DataBinding__control16(ByVal sender As Object, ByVal e As EventArgs)
            Dim boundLabel As Label = CType(sender, Label)
            Dim Container As RepeaterItem = CType(boundLabel.BindingContainer, RepeaterItem)
            boundLabel.Text = Convert.ToString(Container.DataItem("remarks"), CultureInfo.CurrentCulture)
        End Sub

        ''' <summary>
        ''' Server table cell Td1 that holds the remarks label between whitespace literals. Its
        ''' inline style is written as given.
        ''' </summary>
        <DebuggerNonUserCode()> Private Function __BuildControl__control15() As HtmlTableCell
            Dim cell As New HtmlTableCell("td")
            cell.TemplateControl = Me
            cell.ID = "Td1"
            cell.Align = "left"
            CType(cell, IAttributeAccessor).SetAttribute("style", "word-break: break-word; white-space: normal; text-align:left; width:18%; line-height: 12px; padding-left:3px; vertical-align:top; padding-top:5px;")
            Dim remarksLabel As Label
            Dim parser As IParserAccessor = cell
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "                                            "))
            remarksLabel = __BuildControl__control16()
            parser.AddParsedSubObject(remarksLabel)
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & vbCrLf & "                                        "))
            Return cell
        End Function

        ''' <summary>
        ''' Reason label bound to PAC_REASON and placed in cell Td2.
        ''' </summary>
        <DebuggerNonUserCode()> Private Function __BuildControl__control18() As Label
            Dim label As New Label()
            label.ApplyStyleSheetSkin(Me)
            label.ID = "lblReason"
            AddHandler label.DataBinding, AddressOf __DataBinding__control18
            Return label
        End Function

        Public Sub __DataBinding__control18(ByVal sender As Object, ByVal e As EventArgs)
            Dim boundLabel As Label = CType(sender, Label)
            Dim Container As RepeaterItem = CType(boundLabel.BindingContainer, RepeaterItem)
            boundLabel.Text = Convert.ToString(Container.DataItem("PAC_REASON"), CultureInfo.CurrentCulture)
        End Sub

        <DebuggerNonUserCode()> Private Function __BuildControl__control17() As HtmlTableCell
            Dim cell As New HtmlTableCell("td")
            cell.TemplateControl = Me
            cell.ID = "Td2"
            cell.Align = "left"
            CType(cell, IAttributeAccessor).SetAttribute("style", "word-break: break-word; white-space: normal; text-align:left; width:18%; line-height: 12px; padding-left:3px; vertical-align:top; padding-top:5px;")
            Dim reasonLabel As Label
            Dim parser As IParserAccessor = cell
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "                                            "))
            reasonLabel = __BuildControl__control18()
            parser.AddParsedSubObject(reasonLabel)
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "                                        "))
            Return cell
        End Function

        ''' <summary>
        ''' User name label. The other repeater uses the same ID, which is allowed because each
        ''' repeater item is its own naming container.
        ''' </summary>
        <DebuggerNonUserCode()> Private Function __BuildControl__control20() As Label
            Dim label As New Label()
            label.ApplyStyleSheetSkin(Me)
            label.ID = "lblusername"
            AddHandler label.DataBinding, AddressOf __DataBinding__control20
            Return label
        End Function

        Public Sub __DataBinding__control20(ByVal sender As Object, ByVal e As EventArgs)
            Dim boundLabel As Label = CType(sender, Label)
            Dim Container As RepeaterItem = CType(boundLabel.BindingContainer, RepeaterItem)
            boundLabel.Text = Convert.ToString(Container.DataItem("UserName"), CultureInfo.CurrentCulture)
        End Sub

        <DebuggerNonUserCode()> Private Function __BuildControl__control19() As HtmlTableCell
            Dim cell As New HtmlTableCell("td")
            cell.TemplateControl = Me
            cell.ID = "Td3"
            cell.Align = "left"
            CType(cell, IAttributeAccessor).SetAttribute("style", "word-break: break-word; white-space: normal; text-align:left; width:18%; line-height: 12px; padding-left:3px; vertical-align:top; padding-top:5px;")
            Dim userLabel As Label
            Dim parser As IParserAccessor = cell
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "                                            "))
            userLabel = __BuildControl__control20()
            parser.AddParsedSubObject(userLabel)
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "                                        "))
            Return cell
        End Function

        ''' <summary>
        ''' Item template for drug allergy rows. Controls are added in markup order: opening
        ''' literal, start date, a slice, end date, a slice, generic name, a slice, medicine item,
        ''' hidden code, then three server cells and the closing &lt;/tr&gt;. The three slices are
        ''' 308 characters each and sit back to back at 35975, 36283 and 36591.
        ''' </summary>
        <DebuggerNonUserCode()> Private Sub __BuildControl__control8(ByVal __ctrl As Control)
            Dim markerLiteral As DataBoundLiteralControl = __BuildControl__control9()
            Dim startLabel As Label
            Dim endLabel As Label
            Dim genericLabel As Label
            Dim medicineLabel As Label
            Dim genericCode As HtmlInputHidden
            Dim remarksCell As HtmlTableCell
            Dim reasonCell As HtmlTableCell
            Dim userCell As HtmlTableCell
            Dim parser As IParserAccessor = __ctrl
            parser.AddParsedSubObject(markerLiteral)
            startLabel = __BuildControl__control10()
            parser.AddParsedSubObject(startLabel)
            parser.AddParsedSubObject(Me.CreateResourceBasedLiteralControl(35975, 308, True))
            endLabel = __BuildControl__control11()
            parser.AddParsedSubObject(endLabel)
            parser.AddParsedSubObject(Me.CreateResourceBasedLiteralControl(36283, 308, True))
            genericLabel = __BuildControl__control12()
            parser.AddParsedSubObject(genericLabel)
            parser.AddParsedSubObject(Me.CreateResourceBasedLiteralControl(36591, 308, True))
            medicineLabel = __BuildControl__control13()
            parser.AddParsedSubObject(medicineLabel)
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "                                            "))
            genericCode = __BuildControl__control14()
            parser.AddParsedSubObject(genericCode)
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "                                        </td>" & vbCrLf & "                                        "))
            remarksCell = __BuildControl__control15()
            parser.AddParsedSubObject(remarksCell)
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "                                         "))
            reasonCell = __BuildControl__control17()
            parser.AddParsedSubObject(reasonCell)
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "                                        "))
            userCell = __BuildControl__control19()
            parser.AddParsedSubObject(userCell)
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "                                    </tr>" & vbCrLf & "                                "))
        End Sub

        ''' <summary>
        ''' Single cell for the empty-list message, spanning 8 columns and centred.
        ''' </summary>
        <DebuggerNonUserCode()> Private Function __BuildControl__control24() As HtmlTableCell
            Dim cell As New HtmlTableCell("td")
            cell.ColSpan = 8
            cell.Align = "center"
            Dim parser As IParserAccessor = cell
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "                No records found." & vbCrLf & "            "))
            Return cell
        End Function

        ''' <summary>
        ''' Adds the message cell through the row's Cells collection instead of the parser
        ''' interface.
        ''' </summary>
        <DebuggerNonUserCode()> Private Sub __BuildControl__control23(ByVal __ctrl As HtmlTableCellCollection)
            Dim cell As HtmlTableCell = __BuildControl__control24()
            __ctrl.Add(cell)
        End Sub

        ''' <summary>
        ''' Row trEmpty is created hidden. It renders only if code finds it in the footer item and
        ''' sets Visible to True.
        ''' </summary>
        <DebuggerNonUserCode()> Private Function __BuildControl__control22() As HtmlTableRow
            Dim row As New HtmlTableRow()
            row.TemplateControl = Me
            row.ID = "trEmpty"
            row.Visible = False
            __BuildControl__control23(row.Cells)
            Return row
        End Function

        ''' <summary>
        ''' Footer template: the hidden empty row, then the closing &lt;/table&gt; tag and trailing
        ''' whitespace.
        ''' </summary>
        <DebuggerNonUserCode()> Private Sub __BuildControl__control21(ByVal __ctrl As Control)
            Dim emptyRow As HtmlTableRow
            Dim parser As IParserAccessor = __ctrl
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "        "))
            emptyRow = __BuildControl__control22()
            parser.AddParsedSubObject(emptyRow)
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "        </table>" & vbCrLf & "    "))
        End Sub

        ''' <summary>
        ''' Creates the drug allergy repeater and hands it to the inherited rptDrugAllergyHistory
        ''' field. Each template is a CompiledTemplateBuilder, so the repeater calls the matching
        ''' build method for the header, every data item and the footer when it binds.
        ''' </summary>
        <DebuggerNonUserCode()> Private Function __BuildControlrptDrugAllergyHistory() As Repeater
            Dim repeater As New Repeater()
            rptDrugAllergyHistory = repeater
            repeater.HeaderTemplate = New CompiledTemplateBuilder(New BuildTemplateMethod(AddressOf __BuildControl__control6))
            repeater.ItemTemplate = New CompiledTemplateBuilder(New BuildTemplateMethod(AddressOf __BuildControl__control8))
            repeater.FooterTemplate = New CompiledTemplateBuilder(New BuildTemplateMethod(AddressOf __BuildControl__control21))
            repeater.ID = "rptDrugAllergyHistory"
            Return repeater
        End Function

        ''' <summary>
        ''' Title div of the other allergies header, styled the same way as the drug allergy title.
        ''' </summary>
        <DebuggerNonUserCode()> Private Function __BuildControl__control26() As HtmlGenericControl
            Dim div As New HtmlGenericControl("div")
            div.TemplateControl = Me
            CType(div, IAttributeAccessor).SetAttribute("class", "SubText")
            CType(div, IAttributeAccessor).SetAttribute("style", "padding: 2px; margin-top: 7px; margin-bottom: -7px;")
            div.ID = "divotherAllergies"
            Dim parser As IParserAccessor = div
            parser.AddParsedSubObject(New LiteralControl("Other Allergies "))
            Return div
        End Function

        ''' <summary>
        ''' Header template of the other allergy repeater. Its 1906-character slice starts at 36899,
        ''' right after the last drug item slice.
        ''' </summary>
        <DebuggerNonUserCode()> Private Sub __BuildControl__control25(ByVal __ctrl As Control)
            Dim titleDiv As HtmlGenericControl
            Dim parser As IParserAccessor = __ctrl
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "                                    "))
            titleDiv = __BuildControl__control26()
            parser.AddParsedSubObject(titleDiv)
            parser.AddParsedSubObject(Me.CreateResourceBasedLiteralControl(36899, 1906, True))
        End Sub

        ''' <summary>
        ''' Start date label. Rows of this repeater have no external-medicine marker, and their
        ''' opening markup comes from the slice at 38805.
        ''' </summary>
        <DebuggerNonUserCode()> Private Function __BuildControl__control28() As Label
            Dim label As New Label()
            label.TemplateControl = Me
            label.ApplyStyleSheetSkin(Me)
            label.ID = "lblOthrSrtDt"
            AddHandler label.DataBinding, AddressOf __DataBinding__control28
            Return label
        End Function

        Public Sub __DataBinding__control28(ByVal sender As Object, ByVal e As EventArgs)
            Dim boundLabel As Label = CType(sender, Label)
            Dim Container As RepeaterItem = CType(boundLabel.BindingContainer, RepeaterItem)
            boundLabel.Text = Convert.ToString(Container.DataItem("StartDate"), CultureInfo.CurrentCulture)
        End Sub

        <DebuggerNonUserCode()> Private Function __BuildControl__control29() As Label
            Dim label As New Label()
            label.TemplateControl = Me
            label.ApplyStyleSheetSkin(Me)
            label.ID = "lblOthrEdDt"
            AddHandler label.DataBinding, AddressOf __DataBinding__control29
            Return label
        End Function

        Public Sub __DataBinding__control29(ByVal sender As Object, ByVal e As EventArgs)
            Dim boundLabel As Label = CType(sender, Label)
            Dim Container As RepeaterItem = CType(boundLabel.BindingContainer, RepeaterItem)
            boundLabel.Text = Convert.ToString(Container.DataItem("EndDate"), CultureInfo.CurrentCulture)
        End Sub

        <DebuggerNonUserCode()> Private Function __BuildControl__control30() As Label
            Dim label As New Label()
            label.TemplateControl = Me
            label.ApplyStyleSheetSkin(Me)
            label.ID = "lblOthrGType"
            AddHandler label.DataBinding, AddressOf __DataBinding__control30
            Return label
        End Function

        ''' <summary>
        ''' Binds the ALGYTYPE column as the allergy type text.
        ''' </summary>
        Public Sub __DataBinding__control30(ByVal sender As Object, ByVal e As EventArgs)
            Dim boundLabel As Label = CType(sender, Label)
            Dim Container As RepeaterItem = CType(boundLabel.BindingContainer, RepeaterItem)
            boundLabel.Text = Convert.ToString(Container.DataItem("ALGYTYPE"), CultureInfo.CurrentCulture)
        End Sub

        <DebuggerNonUserCode()> Private Function __BuildControl__control31() As Label
            Dim label As New Label()
            label.TemplateControl = Me
            label.ApplyStyleSheetSkin(Me)
            label.ID = "lblOthrAllergy"
            AddHandler label.DataBinding, AddressOf __DataBinding__control31
            Return label
        End Function

        ''' <summary>
        ''' Binds the OtherAllergy column, the last visible field before the server cells.
        ''' </summary>
        Public Sub __DataBinding__control31(ByVal sender As Object, ByVal e As EventArgs)
            Dim boundLabel As Label = CType(sender, Label)
            Dim Container As RepeaterItem = CType(boundLabel.BindingContainer, RepeaterItem)
            boundLabel.Text = Convert.ToString(Container.DataItem("OtherAllergy"), CultureInfo.CurrentCulture)
        End Sub

        <DebuggerNonUserCode()> Private Function __BuildControl__control33() As Label
            Dim label As New Label()
            label.ApplyStyleSheetSkin(Me)
            label.ID = "lblOthrRmrk"
            AddHandler label.DataBinding, AddressOf __DataBinding__control33
            Return label
        End Function

        Public Sub __DataBinding__control33(ByVal sender As Object, ByVal e As EventArgs)
            Dim boundLabel As Label = CType(sender, Label)
            Dim Container As RepeaterItem = CType(boundLabel.BindingContainer, RepeaterItem)
            boundLabel.Text = Convert.ToString(Container.DataItem("Remarks"), CultureInfo.CurrentCulture)
        End Sub

        ''' <summary>
        ''' Server cell Td4 for remarks. NoWrap renders the nowrap attribute, and the inline style
        ''' is written next to it.
        ''' </summary>
        <DebuggerNonUserCode()> Private Function __BuildControl__control32() As HtmlTableCell
            Dim cell As New HtmlTableCell("td")
            cell.TemplateControl = Me
            cell.ID = "Td4"
            cell.Align = "left"
            cell.NoWrap = True
            CType(cell, IAttributeAccessor).SetAttribute("style", "line-height: 12px; width: 18%; word-break: break-word; white-space: normal; padding-left:3px; vertical-align:top; padding-top:5px;")
            Dim remarksLabel As Label
            Dim parser As IParserAccessor = cell
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "                                            "))
            remarksLabel = __BuildControl__control33()
            parser.AddParsedSubObject(remarksLabel)
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "                                        "))
            Return cell
        End Function

        <DebuggerNonUserCode()> Private Function __BuildControl__control35() As Label
            Dim label As New Label()
            label.ApplyStyleSheetSkin(Me)
            label.ID = "lblOtherReason"
            AddHandler label.DataBinding, AddressOf __DataBinding__control35
            Return label
        End Function

        Public Sub __DataBinding__control35(ByVal sender As Object, ByVal e As EventArgs)
            Dim boundLabel As Label = CType(sender, Label)
            Dim Container As RepeaterItem = CType(boundLabel.BindingContainer, RepeaterItem)
            boundLabel.Text = Convert.ToString(Container.DataItem("PAC_REASON"), CultureInfo.CurrentCulture)
        End Sub

        ''' <summary>
        ''' Reuses the ID Td2 from the drug repeater. The two cells live in items of different
        ''' repeaters, so their IDs do not collide.
        ''' </summary>
        <DebuggerNonUserCode()> Private Function __BuildControl__control34() As HtmlTableCell
            Dim cell As New HtmlTableCell("td")
            cell.TemplateControl = Me
            cell.ID = "Td2"
            cell.Align = "left"
            cell.NoWrap = True
            CType(cell, IAttributeAccessor).SetAttribute("style", "line-height: 12px; width: 18%; word-break: break-word; white-space: normal; padding-left:3px;vertical-align:top; padding-top:5px;")
            Dim reasonLabel As Label
            Dim parser As IParserAccessor = cell
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "                                            "))
            reasonLabel = __BuildControl__control35()
            parser.AddParsedSubObject(reasonLabel)
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "                                        "))
            Return cell
        End Function

        <DebuggerNonUserCode()> Private Function __BuildControl__control37() As Label
            Dim label As New Label()
            label.ApplyStyleSheetSkin(Me)
            label.ID = "lblusername"
            AddHandler label.DataBinding, AddressOf __DataBinding__control37
            Return label
        End Function

        Public Sub __DataBinding__control37(ByVal sender As Object, ByVal e As EventArgs)
            Dim boundLabel As Label = CType(sender, Label)
            Dim Container As RepeaterItem = CType(boundLabel.BindingContainer, RepeaterItem)
            boundLabel.Text = Convert.ToString(Container.DataItem("UserName"), CultureInfo.CurrentCulture)
        End Sub

        <DebuggerNonUserCode()> Private Function __BuildControl__control36() As HtmlTableCell
            Dim cell As New HtmlTableCell("td")
            cell.TemplateControl = Me
            cell.ID = "Td5"
            cell.Align = "left"
            CType(cell, IAttributeAccessor).SetAttribute("style", "word-break: break-word; white-space: normal; text-align:left; width:18%; line-height: 12px; padding-left:3px; vertical-align:top; padding-top:5px;")
            Dim userLabel As Label
            Dim parser As IParserAccessor = cell
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "                                            "))
            userLabel = __BuildControl__control37()
            parser.AddParsedSubObject(userLabel)
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "                                        "))
            Return cell
        End Function

        ''' <summary>
        ''' Item template for other allergy rows. It follows the drug row order, with allergy type
        ''' and allergy name in place of generic name and medicine item. The four slices chain as
        ''' 38805+321=39126, +298=39424, +298=39722 and +297=40019.
        ''' </summary>
        <DebuggerNonUserCode()> Private Sub __BuildControl__control27(ByVal __ctrl As Control)
            Dim startLabel As Label
            Dim endLabel As Label
            Dim typeLabel As Label
            Dim allergyLabel As Label
            Dim remarksCell As HtmlTableCell
            Dim reasonCell As HtmlTableCell
            Dim userCell As HtmlTableCell
            Dim parser As IParserAccessor = __ctrl
            parser.AddParsedSubObject(Me.CreateResourceBasedLiteralControl(38805, 321, True))
            startLabel = __BuildControl__control28()
            parser.AddParsedSubObject(startLabel)
            parser.AddParsedSubObject(Me.CreateResourceBasedLiteralControl(39126, 298, True))
            endLabel = __BuildControl__control29()
            parser.AddParsedSubObject(endLabel)
            parser.AddParsedSubObject(Me.CreateResourceBasedLiteralControl(39424, 298, True))
            typeLabel = __BuildControl__control30()
            parser.AddParsedSubObject(typeLabel)
            parser.AddParsedSubObject(Me.CreateResourceBasedLiteralControl(39722, 297, True))
            allergyLabel = __BuildControl__control31()
            parser.AddParsedSubObject(allergyLabel)
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "                                        </td>" & vbCrLf & "                                        "))
            remarksCell = __BuildControl__control32()
            parser.AddParsedSubObject(remarksCell)
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "                                         "))
            reasonCell = __BuildControl__control34()
            parser.AddParsedSubObject(reasonCell)
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "                                          "))
            userCell = __BuildControl__control36()
            parser.AddParsedSubObject(userCell)
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "                                    </tr>" & vbCrLf & "                                "))
        End Sub

        ''' <summary>
        ''' Empty-list message cell spanning 7 columns, one fewer than the drug table's message
        ''' cell.
        ''' </summary>
        <DebuggerNonUserCode()> Private Function __BuildControl__control41() As HtmlTableCell
            Dim cell As New HtmlTableCell("td")
            cell.ColSpan = 7
            cell.Align = "center"
            Dim parser As IParserAccessor = cell
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "                No records found." & vbCrLf & "            "))
            Return cell
        End Function

        <DebuggerNonUserCode()> Private Sub __BuildControl__control40(ByVal __ctrl As HtmlTableCellCollection)
            Dim cell As HtmlTableCell = __BuildControl__control41()
            __ctrl.Add(cell)
        End Sub

        <DebuggerNonUserCode()> Private Function __BuildControl__control39() As HtmlTableRow
            Dim row As New HtmlTableRow()
            row.TemplateControl = Me
            row.ID = "trEmpty"
            row.Visible = False
            __BuildControl__control40(row.Cells)
            Return row
        End Function

        ''' <summary>
        ''' Footer for the other allergies table: the hidden empty row and the closing
        ''' &lt;/table&gt; tag, with no whitespace after it, unlike the drug footer.
        ''' </summary>
        <DebuggerNonUserCode()> Private Sub __BuildControl__control38(ByVal __ctrl As Control)
            Dim emptyRow As HtmlTableRow
            Dim parser As IParserAccessor = __ctrl
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "        "))
            emptyRow = __BuildControl__control39()
            parser.AddParsedSubObject(emptyRow)
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "        </table>"))
        End Sub

        ''' <summary>
        ''' Same wiring as the drug repeater, exposed through the inherited rptOtherAllergyHistory
        ''' field.
        ''' </summary>
        <DebuggerNonUserCode()> Private Function __BuildControlrptOtherAllergyHistory() As Repeater
            Dim repeater As New Repeater()
            rptOtherAllergyHistory = repeater
            repeater.HeaderTemplate = New CompiledTemplateBuilder(New BuildTemplateMethod(AddressOf __BuildControl__control25))
            repeater.ItemTemplate = New CompiledTemplateBuilder(New BuildTemplateMethod(AddressOf __BuildControl__control27))
            repeater.FooterTemplate = New CompiledTemplateBuilder(New BuildTemplateMethod(AddressOf __BuildControl__control38))
            repeater.ID = "rptOtherAllergyHistory"
            Return repeater
        End Function

        ''' <summary>
        ''' Positioned div exposed as divViewVisitDatesHistory. When built it holds only whitespace,
        ''' so any content has to be added later.
        ''' </summary>
        <DebuggerNonUserCode()> Private Function __BuildControldivViewVisitDatesHistory() As HtmlGenericControl
            Dim div As New HtmlGenericControl("div")
            divViewVisitDatesHistory = div
            div.ID = "divViewVisitDatesHistory"
            CType(div, IAttributeAccessor).SetAttribute("class", "LGBorder divConsultdate")
            CType(div, IAttributeAccessor).SetAttribute("style", "overflow-y: auto;position:absolute;top:61px;")
            Dim parser As IParserAccessor = div
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "        "))
            Return div
        End Function

        ''' <summary>
        ''' Builds the whole page tree in document order: doctype and html opening, the head,
        ''' resource markup, the hidden field, both repeaters, closing divs, the visit dates div and
        ''' the final slice. InitializeCulture runs first, so any culture it sets is in place before
        ''' controls are created.
        ''' </summary>
        <DebuggerNonUserCode()> Private Sub __BuildControlTree(ByVal __ctrl As emr_treatmentboard_aspx)
            InitializeCulture()
            Dim headControl As HtmlHead
            Dim moreDetails As HtmlInputHidden
            Dim drugRepeater As Repeater
            Dim otherRepeater As Repeater
            Dim visitDatesDiv As HtmlGenericControl
            Dim parser As IParserAccessor = __ctrl
            ' The doctype and html opening are inline strings. Later static markup comes from
            ' resource slices or short literals.
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & vbCrLf & "<!DOCTYPE html PUBLIC ""-//W3C//DTD XHTML 1.0 Transitional//EN"" ""http://www.w3.org/TR/xhtml1/DTD/xhtml1-transitional.dtd"">" & vbCrLf & "<html xmlns=""http://www.w3.org/1999/xhtml"">" & vbCrLf))
            headControl = __BuildControlHead1()
            parser.AddParsedSubObject(headControl)
            parser.AddParsedSubObject(Me.CreateResourceBasedLiteralControl(40019, 313, True))
            moreDetails = __BuildControlhdnMoreDetails()
            parser.AddParsedSubObject(moreDetails)
            parser.AddParsedSubObject(Me.CreateResourceBasedLiteralControl(40332, 365, True))
            drugRepeater = __BuildControlrptDrugAllergyHistory()
            parser.AddParsedSubObject(drugRepeater)
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & vbCrLf & vbCrLf & "                            "))
            otherRepeater = __BuildControlrptOtherAllergyHistory()
            parser.AddParsedSubObject(otherRepeater)
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & vbCrLf & "                        </div>" & vbCrLf & vbCrLf & "                    </div>" & vbCrLf & "            </div>" & vbCrLf & "         <div class=""divdisplay"">" & vbCrLf & "            </div>" & vbCrLf & "        "))
            visitDatesDiv = __BuildControldivViewVisitDatesHistory()
            parser.AddParsedSubObject(visitDatesDiv)
            ' Last slice, 1714 characters from offset 40697. It closes the page.
            parser.AddParsedSubObject(Me.CreateResourceBasedLiteralControl(40697, 1714, True))
        End Sub

        ''' <summary>
        ''' The order matters here. The base class initializes first. The string resource pointer
        ''' must be set before __BuildControlTree creates resource-based literals. Dependencies are
        ''' added once the tree exists. ValidateInput turns on request validation, so later reads of
        ''' Request values, including those in __RenderHead1, are checked.
        ''' </summary>
        <DebuggerNonUserCode()> Protected Overrides Sub FrameworkInitialize()
            MyBase.FrameworkInitialize()
            Me.SetStringResourcePointer(__stringResource, 0)
            __BuildControlTree(Me)
            AddWrappedFileDependencies(__fileDependencies)
            Request.ValidateInput()
        End Sub

        ''' <summary>
        ''' Returns a fixed value that the page framework uses as this page type's hash code. It
        ''' does not depend on any instance state.
        ''' </summary>
        <DebuggerNonUserCode()> Public Overrides Function GetTypeHashCode() As Integer
            Return -1488632849
        End Function

        ''' <summary>
        ''' Delegates entirely to the base handler, which runs the page life cycle, including
        ''' FrameworkInitialize and rendering.
        ''' </summary>
        <DebuggerNonUserCode()> Public Overrides Sub ProcessRequest(ByVal context As HttpContext)
            MyBase.ProcessRequest(context)
        End Sub
    End Class
End Namespace
