Imports System.Globalization
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.HtmlControls
Imports System.Web.UI.WebControls

Namespace ASP
    <System.Runtime.CompilerServices.CompilerGlobalScope()>
    Partial Public Class caredesk_patientsearch_aspx
        Inherits Global.CareDesk_PatientSearch

        ''' <summary>
        ''' Shared across every instance in the application domain, so only the first constructed
        ''' page builds the dependency list; later instances skip that block and reuse
        ''' fileDependencies.
        ''' </summary>
        Private Shared initialized As Boolean
        ''' <summary>
        ''' Holds the wrapped list from GetWrappedFileDependencies. FrameworkInitialize hands it to
        ''' AddWrappedFileDependencies on every request, so it must be set before any instance
        ''' reaches FrameworkInitialize.
        ''' </summary>
        Private Shared fileDependencies As Object

        ''' <summary>
        ''' Sets the page's virtual path and, once per application domain, the list of files it
        ''' depends on. It also raises the script timeout for this request.
        ''' </summary>
        Public Sub New()
            ' The app-relative path must match where the page lives. Relative URLs such as the
            ' ../Scripts and ../Img paths written below resolve against the page's own folder.
            Me.AppRelativeVirtualPath = "~/CareDesk/PatientSearch.aspx"
            If Not initialized Then
                ' A VB array declared with upper bound 7 holds eight slots, indices 0 through 7.
                ' Adding or removing a dependency means changing this bound and the indices
                ' together, or a slot stays Nothing or an index overflows.
                Dim dependencies(7) As String
                dependencies(0) = "~/CareDesk/PatientSearch.aspx"
                dependencies(1) = "~/CareDesk/CareDeskHome.master"
                dependencies(2) = "~/CareDesk/CareDeskHome.master.vb"
                dependencies(3) = "~/UIComponents/Alerts.ascx"
                dependencies(4) = "~/UIComponents/Alerts.ascx.vb"
                dependencies(5) = "~/UIComponents/ToolBar.ascx"
                dependencies(6) = "~/UIComponents/ToolBar.ascx.vb"
                dependencies(7) = "~/CareDesk/PatientSearch.aspx.vb"
                ' GetWrappedFileDependencies turns the virtual paths into the form
                ' AddWrappedFileDependencies expects, so the page is tied to changes in its
                ' markup, master page, user controls and their code files.
                fileDependencies = GetWrappedFileDependencies(dependencies)
                ' The flag is set only after fileDependencies has been assigned, so any instance
                ' that sees True also finds a filled list.
                initialized = True
            End If
            ' ScriptTimeout is in seconds and is set again on each request. The platform ignores
            ' this setting when compilation debug mode is on.
            Server.ScriptTimeout = 30000000
        End Sub

        ''' <summary>
        ''' Returning False turns off name-based event wiring. A handler such as Page_Load only runs
        ''' if it is attached explicitly, for example with a Handles clause or AddHandler.
        ''' </summary>
        Protected Overrides ReadOnly Property SupportAutoEvents As Boolean
            Get
                Return False
            End Get
        End Property

#Region "Head content"
        ''' <summary>
        ''' Runs when the "Masterhead" content template is instantiated. Instead of adding child
        ''' controls, it replaces the container's rendering with RenderHeadContent, so that content
        ''' is produced at render time and can read Request and Session.
        ''' </summary>
        Private Sub BuildHeadContent(ByVal ctrl As Control)
            ctrl.SetRenderMethodDelegate(New RenderMethod(AddressOf RenderHeadContent))
        End Sub

        ''' <summary>
        ''' Writes one inline script that sets page-wide JavaScript variables, then three script
        ''' includes and a small style block. The inline block comes first so LoggedModule, DoCode,
        ''' LoggedUser and MHCode already exist when the included files run.
        ''' </summary>
        Private Sub RenderHeadContent(ByVal writer As HtmlTextWriter, ByVal parameterContainer As Control)
            ' The emitted script removes the "helpMedID" sessionStorage entry unless it equals
            ' "MedID" or "MRNo". It then stores "currentpage" as the data-id value, " - ", and the
            ' last path segment; for a path ending /CareDesk/PatientSearch.aspx the segment is
            ' "PatientSearch.aspx".
            writer.Write(vbCrLf & vbCrLf & "    <script>" & vbCrLf & vbCrLf &
                "        // clear search field in help page" & vbCrLf &
                "        if (sessionStorage.getItem(""helpMedID"") != ""MedID"" && sessionStorage.getItem(""helpMedID"") != ""MRNo"") {" & vbCrLf & vbCrLf &
                "            sessionStorage.removeItem(""helpMedID"");" & vbCrLf &
                "        }" & vbCrLf & vbCrLf &
                "        var currentModule = $(this).attr('data-id');" & vbCrLf &
                "        var currentpage = currentModule + "" - "" + window.location.pathname.substr(window.location.pathname.lastIndexOf('/') + 1);" & vbCrLf & vbCrLf &
                "        // Help model" & vbCrLf &
                "        sessionStorage.setItem(""currentpage"", currentpage);" & vbCrLf & vbCrLf &
                "        var LoggedModule = """)
            ' Request(...) searches query string, form, cookies and server variables in turn.
            ' JavaScriptStringEncode escapes quotes, backslashes and control characters so the
            ' value stays inside the double-quoted literal, and a missing key (Nothing) encodes to
            ' an empty string, giving LoggedModule = "".
            writer.Write(HttpUtility.JavaScriptStringEncode(Request("DModule")))
            writer.Write("""; // Passing LoggedModule Token to JavaScript" & vbCrLf &
                "        var DoCode = """)
            ' Same lookup and encoding as DModule. An absent DoCode parameter yields an empty
            ' JavaScript string, not the text "null".
            writer.Write(HttpUtility.JavaScriptStringEncode(Request("DoCode")))
            writer.Write("""; // Passing LoggedUser Token to JavaScript" & vbCrLf &
                "        var LoggedUser = '")
            ' Writes the session value between the single quotes written around it. A missing
            ' session entry is Nothing, which the writer outputs as nothing, so the script gets
            ' LoggedUser = ''.
            writer.Write(Session("UserCode"))
            ' Closes the LoggedUser literal and opens MHCode. The extra spaces only affect the
            ' layout of the emitted script.
            writer.Write("';" & vbCrLf & vbCrLf & "                var MHCode = '")
            ' Same handling as UserCode: a missing "HoCode" entry renders MHCode as an empty
            ' string.
            writer.Write(Session("HoCode"))
            ' The script paths are relative, so they resolve under the Scripts folder one level
            ' above this page's folder. Their order is their load order.
            writer.Write("';" & vbCrLf &
                "    </script>" & vbCrLf &
                "    <script src='../Scripts/ManagePagingMarkup.js'></script>" & vbCrLf &
                "    <script src='../Scripts/Patientsearch.js'></script>" & vbCrLf &
                "    <script src='../Scripts/CareDeskHome.js'></script>" & vbCrLf & vbCrLf &
                "    <style>" & vbCrLf &
                "        #AppSearch" & vbCrLf &
                "        {" & vbCrLf &
                "            border-radius: 12px;" & vbCrLf &
                "        }" & vbCrLf &
                "    </style>" & vbCrLf)
        End Sub
#End Region

#Region "Search controls"
        ''' <summary>
        ''' Builds the hidden field that starts with the value "DD". The control is stored in
        ''' hdnModule before it is configured, so page code can read or change the value that posts
        ''' back.
        ''' </summary>
        Private Function BuildHdnModule() As HtmlInputHidden
            Dim hidden As New HtmlInputHidden()
            hdnModule = hidden
            hidden.TemplateControl = Me
            ' Setting "type" through IAttributeAccessor matches how the attribute appears in
            ' markup. HtmlInputHidden already fixes its type in its constructor, so this only
            ' restates it.
            CType(hidden, IAttributeAccessor).SetAttribute("type", "hidden")
            hidden.ID = "hdnModule"
            ' "DD" is only the initial value. Because the control keeps its Value across
            ' postbacks, whatever the client or server writes to it later is the value the next
            ' request sees.
            hidden.Value = "DD"
            Return hidden
        End Function

        ''' <summary>
        ''' Builds the first of the two radio buttons. It is checked at start, so on first load this
        ''' option is selected, not OptIP.
        ''' </summary>
        Private Function BuildOptOP() As HtmlInputRadioButton
            Dim radio As New HtmlInputRadioButton()
            OptOP = radio
            radio.TemplateControl = Me
            CType(radio, IAttributeAccessor).SetAttribute("type", "radio")
            radio.ID = "OptOP"
            ' For a radio button, Name sets the group name. The value shared with OptIP is what
            ' makes the pair mutually exclusive.
            radio.Name = "OptOP"
            radio.Checked = True
            Return radio
        End Function

        Private Function BuildOptIP() As HtmlInputRadioButton
            Dim radio As New HtmlInputRadioButton()
            OptIP = radio
            radio.TemplateControl = Me
            CType(radio, IAttributeAccessor).SetAttribute("type", "radio")
            radio.ID = "OptIP"
            ' OptIP deliberately uses the group name "OptOP". If the two names differ, both
            ' buttons can be checked at once and the posted value no longer tells which one was
            ' chosen.
            radio.Name = "OptOP"
            Return radio
        End Function

        ''' <summary>
        ''' The first search input. All the search inputs are stored in their fields as they are
        ''' built, so the fields hold the controls only after UpdatePanel1 has instantiated its
        ''' template.
        ''' </summary>
        Private Function BuildTxtSearchPatientID() As HtmlInputText
            Dim input As New HtmlInputText()
            txtSearchPatientID = input
            input.TemplateControl = Me
            ' HtmlInputControl's Name getter returns the control's UniqueID and its setter stores
            ' nothing. The rendered and posted name is therefore derived from ID and naming
            ' containers, not from "txtPatientID".
            input.Name = "txtPatientID"
            CType(input, IAttributeAccessor).SetAttribute("type", "text")
            input.ID = "txtSearchPatientID"
            ' The keypress handler's return value decides whether the key is accepted: returning
            ' false from onkeypress cancels that keystroke in the browser. Pasted text does not
            ' raise keypress, so it is not filtered this way.
            CType(input, IAttributeAccessor).SetAttribute("onkeypress", "return ValidAlphabet(event);")
            ' Renders as the maxlength attribute. It limits what the browser lets the user type;
            ' the control does not trim a longer value that is posted.
            input.MaxLength = 10
            CType(input, IAttributeAccessor).SetAttribute("placeholder", "PatientID")
            CType(input, IAttributeAccessor).SetAttribute("class", "AppSearchText")
            ' Most search inputs use 18% width and the select uses 19%. Changing one width shifts
            ' how many controls fit on a row inside the fixed-height BLsearch box.
            CType(input, IAttributeAccessor).SetAttribute("style", "width: 18%")
            Return input
        End Function

        ''' <summary>
        ''' Mobile search field. It uses a different key filter and allows 25 characters, so numbers
        ''' with a leading plus or separators fit.
        ''' </summary>
        Private Function BuildTxtSearchMobile() As HtmlInputText
            Dim input As New HtmlInputText()
            txtSearchMobile = input
            input.TemplateControl = Me
            ' As with the patient ID field, this Name assignment has no effect; the posted name
            ' comes from UniqueID.
            input.Name = "txtSearchMobile"
            CType(input, IAttributeAccessor).SetAttribute("type", "text")
            input.ID = "txtSearchMobile"
            CType(input, IAttributeAccessor).SetAttribute("onkeypress", "return numPlusOnly(event);")
            input.MaxLength = 25
            CType(input, IAttributeAccessor).SetAttribute("placeholder", "Mobile")
            CType(input, IAttributeAccessor).SetAttribute("class", "AppSearchText")
            CType(input, IAttributeAccessor).SetAttribute("style", "width: 18%")
            Return input
        End Function

        ''' <summary>
        ''' Name-search field, up to 40 characters. It has no Name assignment, which changes nothing
        ''' because the Name setter on this control type stores nothing.
        ''' </summary>
        Private Function BuildTxtSearchFullName() As HtmlInputText
            Dim input As New HtmlInputText()
            txtSearchFullName = input
            input.TemplateControl = Me
            CType(input, IAttributeAccessor).SetAttribute("type", "text")
            input.ID = "txtSearchFullName"
            CType(input, IAttributeAccessor).SetAttribute("onkeypress", "return ValidAlphabet(event);")
            input.MaxLength = 40
            CType(input, IAttributeAccessor).SetAttribute("placeholder", "Patient Name")
            CType(input, IAttributeAccessor).SetAttribute("class", "AppSearchText")
            ' The style value contains a line break and 52 spaces. Whitespace between CSS
            ' declarations is ignored, so this renders the same as "width: 18%; margin-top: 3px;".
            CType(input, IAttributeAccessor).SetAttribute("style", "width: 18%;" & vbCrLf & Space(52) & "margin-top: 3px;")
            Return input
        End Function

        ''' <summary>
        ''' Doctor field, up to 30 characters, with no keypress filter. The extra class
        ''' "clsDictList" gives client code a hook separate from the common "AppSearchText" class,
        ''' and the trailing space in the class list is harmless.
        ''' </summary>
        Private Function BuildTxtDoctor() As HtmlInputText
            Dim input As New HtmlInputText()
            txtDoctor = input
            input.TemplateControl = Me
            CType(input, IAttributeAccessor).SetAttribute("type", "text")
            input.ID = "txtDoctor"
            CType(input, IAttributeAccessor).SetAttribute("placeholder", "Doctor")
            CType(input, IAttributeAccessor).SetAttribute("class", "AppSearchText clsDictList ")
            input.MaxLength = 30
            CType(input, IAttributeAccessor).SetAttribute("style", "width: 18%; margin-top: 3px;")
            Return input
        End Function

        ''' <summary>
        ''' Option with value "OP" and display text "Out - Patient". The value, not the text, is
        ''' what the select posts.
        ''' </summary>
        Private Function BuildOutPatientItem() As ListItem
            Dim item As New ListItem()
            item.Value = "OP"
            item.Text = "Out - Patient"
            Return item
        End Function

        ''' <summary>
        ''' Option with value "IP" and display text "In - Patient".
        ''' </summary>
        Private Function BuildInPatientItem() As ListItem
            Dim item As New ListItem()
            item.Value = "IP"
            item.Text = "In - Patient"
            Return item
        End Function

        ''' <summary>
        ''' Builds a select that starts hidden (display: none) and carries the "Mandatory" class.
        ''' Neither option is marked selected, so a browser shows and posts the first option, "OP",
        ''' until another is chosen.
        ''' </summary>
        Private Function BuildSelOPIPFilter() As HtmlSelect
            Dim selectList As New HtmlSelect()
            selOPIPFilter = selectList
            selectList.TemplateControl = Me
            selectList.ID = "selOPIPFilter"
            CType(selectList, IAttributeAccessor).SetAttribute("class", "AppSearchText Mandatory")
            CType(selectList, IAttributeAccessor).SetAttribute("style", "width: 19%; margin-top: 3px;" & vbCrLf & Space(52) & "display: none")
            ' AddParsedSubObject on an HtmlSelect accepts ListItem objects and appends them to
            ' Items. The two calls below therefore fix the option order, and the first one is the
            ' default choice.
            Dim parser As IParserAccessor = selectList
            parser.AddParsedSubObject(BuildOutPatientItem())
            parser.AddParsedSubObject(BuildInPatientItem())
            Return selectList
        End Function

        ''' <summary>
        ''' DOB field. MaxLength 10 is exactly the length of the dd/mm/yyyy pattern shown in the
        ''' placeholder: 2 + 1 + 2 + 1 + 4 = 10. No key filter or format check is attached here.
        ''' </summary>
        Private Function BuildTxtSearchDOB() As HtmlInputText
            Dim input As New HtmlInputText()
            txtSearchDOB = input
            input.TemplateControl = Me
            CType(input, IAttributeAccessor).SetAttribute("type", "text")
            input.ID = "txtSearchDOB"
            input.MaxLength = 10
            CType(input, IAttributeAccessor).SetAttribute("placeholder", "DOB [dd/mm/yyyy]")
            CType(input, IAttributeAccessor).SetAttribute("class", "AppSearchText")
            CType(input, IAttributeAccessor).SetAttribute("style", "width: 18%; margin-top: 3px;")
            Return input
        End Function

        ''' <summary>
        ''' Email field, up to 70 characters, with no keypress filter.
        ''' </summary>
        Private Function BuildTxtSearchEmail() As HtmlInputText
            Dim input As New HtmlInputText()
            txtSearchEmail = input
            input.TemplateControl = Me
            CType(input, IAttributeAccessor).SetAttribute("type", "text")
            input.ID = "txtSearchEmail"
            CType(input, IAttributeAccessor).SetAttribute("placeholder", "Email")
            CType(input, IAttributeAccessor).SetAttribute("class", "AppSearchText")
            input.MaxLength = 70
            CType(input, IAttributeAccessor).SetAttribute("style", "width: 18%; margin-top: 3px;")
            Return input
        End Function

        ''' <summary>
        ''' Nationality field, up to 20 characters, filtered by a different client function than the
        ''' patient ID and name fields.
        ''' </summary>
        Private Function BuildTxtSearchNationality() As HtmlInputText
            Dim input As New HtmlInputText()
            txtSearchNationality = input
            input.TemplateControl = Me
            CType(input, IAttributeAccessor).SetAttribute("type", "text")
            input.ID = "txtSearchNationality"
            CType(input, IAttributeAccessor).SetAttribute("onkeypress", "return alphabetOnly(event);")
            input.MaxLength = 20
            CType(input, IAttributeAccessor).SetAttribute("placeholder", "Nationality")
            CType(input, IAttributeAccessor).SetAttribute("class", "AppSearchText")
            CType(input, IAttributeAccessor).SetAttribute("style", "width: 18%;" & vbCrLf & Space(52) & "margin-top: 3px;")
            Return input
        End Function

        ''' <summary>
        ''' National ID field, up to 50 characters, using the same key filter as the patient ID and
        ''' name fields.
        ''' </summary>
        Private Function BuildTxtSearchNationalId() As HtmlInputText
            Dim input As New HtmlInputText()
            txtSearchNationalId = input
            input.TemplateControl = Me
            CType(input, IAttributeAccessor).SetAttribute("type", "text")
            input.ID = "txtSearchNationalId"
            CType(input, IAttributeAccessor).SetAttribute("onkeypress", "return ValidAlphabet(event);")
            input.MaxLength = 50
            CType(input, IAttributeAccessor).SetAttribute("placeholder", "National Id")
            CType(input, IAttributeAccessor).SetAttribute("class", "AppSearchText")
            CType(input, IAttributeAccessor).SetAttribute("style", "width: 18%;" & vbCrLf & Space(52) & "margin-top: 3px;")
            Return input
        End Function

        ''' <summary>
        ''' Gender field limited to a single character. The placeholder lists the letters M, F, T
        ''' and O, but nothing here restricts input to those letters.
        ''' </summary>
        Private Function BuildTxtSearchGender() As HtmlInputText
            Dim input As New HtmlInputText()
            txtSearchGender = input
            input.TemplateControl = Me
            CType(input, IAttributeAccessor).SetAttribute("type", "text")
            input.ID = "txtSearchGender"
            CType(input, IAttributeAccessor).SetAttribute("onkeypress", "return ValidAlphabet(event);")
            CType(input, IAttributeAccessor).SetAttribute("placeholder", "Gender [M/F/T/O]")
            CType(input, IAttributeAccessor).SetAttribute("class", "AppSearchText")
            input.MaxLength = 1
            ' text-transform: capitalize only changes how the letter is displayed. A typed "m"
            ' shows as "M" but is still posted as "m", so server code comparing the value must
            ' allow for either case.
            CType(input, IAttributeAccessor).SetAttribute("style", "width: 18%;" & vbCrLf & Space(52) & "margin-top: 3px; text-transform: capitalize;")
            Return input
        End Function

        ''' <summary>
        ''' The checkbox starts hidden and has no default checked state. Unless client code shows
        ''' and ticks it, an unchecked box posts nothing and its Checked property reads False.
        ''' </summary>
        Private Function BuildChkVisitSearch() As HtmlInputCheckBox
            Dim checkBox As New HtmlInputCheckBox()
            chkVisitSearch = checkBox
            checkBox.TemplateControl = Me
            CType(checkBox, IAttributeAccessor).SetAttribute("type", "checkbox")
            checkBox.ID = "chkVisitSearch"
            CType(checkBox, IAttributeAccessor).SetAttribute("style", "display: none; float: left;margin-left:5%;")
            Return checkBox
        End Function

        ''' <summary>
        ''' Label paired with chkVisitSearch, hidden at start together with it. Its text comes from
        ''' a LiteralControl child, not from an attribute.
        ''' </summary>
        Private Function BuildLblVisitSearch() As HtmlGenericControl
            Dim visitLabel As New HtmlGenericControl("label")
            lblVisitSearch = visitLabel
            visitLabel.TemplateControl = Me
            ' The "for" value is a fixed string and must equal the checkbox's rendered id, or
            ' clicking the label will not toggle the box. That id depends on the enclosing naming
            ' containers and the ClientIDMode they inherit, so renaming the content placeholder or
            ' the checkbox breaks the pairing.
            CType(visitLabel, IAttributeAccessor).SetAttribute("for", "DoctorContentPlaceHolder_chkVisitSearch")
            visitLabel.ID = "lblVisitSearch"
            CType(visitLabel, IAttributeAccessor).SetAttribute("style", "display: none;padding-left: 5%;font-weight:bold;margin-left: 5%;")
            Dim parser As IParserAccessor = visitLabel
            parser.AddParsedSubObject(New LiteralControl("Enable Visit Search"))
            Return visitLabel
        End Function

        ''' <summary>
        ''' Search button. Its type is "button", not "submit", so pressing it never submits the form
        ''' by itself. Any postback comes through the ServerClick wiring, which is also named in
        ''' UpdatePanel2's triggers.
        ''' </summary>
        Private Function BuildBtnSearch() As HtmlInputButton
            Dim searchButton As New HtmlInputButton()
            btnSearch = searchButton
            searchButton.TemplateControl = Me
            searchButton.ID = "btnSearch"
            CType(searchButton, IAttributeAccessor).SetAttribute("type", "button")
            ' The caption advertises the key set in accesskey just below. Which modifier key a
            ' browser uses for accesskey varies, so "Alt" in the text may not hold in every
            ' browser.
            searchButton.Value = "Search [Alt+R]"
            CType(searchButton, IAttributeAccessor).SetAttribute("accesskey", "R")
            CType(searchButton, IAttributeAccessor).SetAttribute("class", "NewButton")
            CType(searchButton, IAttributeAccessor).SetAttribute("style", "width: 100px; float: left; left: 5%; top: 0px;")
            Return searchButton
        End Function

        ''' <summary>
        ''' Clear button, built the same way as the search button with accesskey "C". UpdatePanel2
        ''' also lists its ServerClick as a trigger, so a clear refreshes the grid panel.
        ''' </summary>
        Private Function BuildBtnClear() As HtmlInputButton
            Dim clearButton As New HtmlInputButton()
            btnClear = clearButton
            clearButton.TemplateControl = Me
            clearButton.ID = "btnClear"
            CType(clearButton, IAttributeAccessor).SetAttribute("type", "button")
            clearButton.Value = "Clear [Alt+C]"
            CType(clearButton, IAttributeAccessor).SetAttribute("accesskey", "C")
            CType(clearButton, IAttributeAccessor).SetAttribute("class", "NewButton")
            CType(clearButton, IAttributeAccessor).SetAttribute("style", "width: 100px; float: left; left: 10%;")
            Return clearButton
        End Function

        ''' <summary>
        ''' Hidden field with no initial value; whatever value it holds after a postback is what the
        ''' client set.
        ''' </summary>
        Private Function BuildHidHeight() As HtmlInputHidden
            Dim hidden As New HtmlInputHidden()
            hidHeight = hidden
            hidden.TemplateControl = Me
            CType(hidden, IAttributeAccessor).SetAttribute("type", "hidden")
            hidden.ID = "hidHeight"
            Return hidden
        End Function

        ''' <summary>
        ''' Template body of UpdatePanel1, run when that panel instantiates its content. The call
        ''' order below is the on-page and tab order of the search controls, and the whitespace
        ''' literals between them keep the gaps that inline elements show in the browser.
        ''' </summary>
        Private Sub BuildSearchPanelContent(ByVal ctrl As Control)
            Dim parser As IParserAccessor = ctrl
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & Space(48)))
            parser.AddParsedSubObject(BuildTxtSearchPatientID())
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & Space(48)))
            parser.AddParsedSubObject(BuildTxtSearchMobile())
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & Space(48)))
            parser.AddParsedSubObject(BuildTxtSearchFullName())
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & Space(48)))
            parser.AddParsedSubObject(BuildTxtDoctor())
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & Space(48)))
            parser.AddParsedSubObject(BuildSelOPIPFilter())
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & Space(48)))
            parser.AddParsedSubObject(BuildTxtSearchDOB())
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & Space(48)))
            parser.AddParsedSubObject(BuildTxtSearchEmail())
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & Space(48)))
            parser.AddParsedSubObject(BuildTxtSearchNationality())
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & Space(48)))
            parser.AddParsedSubObject(BuildTxtSearchNationalId())
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & Space(48)))
            parser.AddParsedSubObject(BuildTxtSearchGender())
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & Space(48)))
            ' The checkbox and its label are added after the last text input, so revealing them
            ' puts them after the gender field and before the buttons.
            parser.AddParsedSubObject(BuildChkVisitSearch())
            ' This literal uses 52 spaces instead of 48. It only changes the indentation of the
            ' emitted HTML; the rendered page is the same.
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & Space(52)))
            parser.AddParsedSubObject(BuildLblVisitSearch())
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & Space(48)))
            parser.AddParsedSubObject(BuildBtnSearch())
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & Space(48)))
            parser.AddParsedSubObject(BuildBtnClear())
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & Space(48)))
            ' The height field is the last control in the search panel, so it posts back with
            ' every asynchronous request from this panel.
            parser.AddParsedSubObject(BuildHidHeight())
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & Space(20)))
        End Sub

        ''' <summary>
        ''' Creates the search UpdatePanel. Its ContentTemplate wraps BuildSearchPanelContent, so
        ''' the search controls and their fields are created only when the panel instantiates the
        ''' template, not when this function runs.
        ''' </summary>
        Private Function BuildUpdatePanel1() As UpdatePanel
            Dim searchPanel As New UpdatePanel()
            UpdatePanel1 = searchPanel
            searchPanel.ContentTemplate = New CompiledTemplateBuilder(New BuildTemplateMethod(AddressOf BuildSearchPanelContent))
            searchPanel.ID = "UpdatePanel1"
            Return searchPanel
        End Function

        ''' <summary>
        ''' Wraps UpdatePanel1 in a div. The inline border-radius repeats the #AppSearch rule
        ''' written in the head, so the corners stay rounded even if the rendered id gets a
        ''' container prefix and that rule no longer matches.
        ''' </summary>
        Private Function BuildAppSearch() As HtmlGenericControl
            Dim div As New HtmlGenericControl("div")
            AppSearch = div
            div.ID = "AppSearch"
            CType(div, IAttributeAccessor).SetAttribute("style", "border-radius: 12px;")
            Dim parser As IParserAccessor = div
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & Space(16)))
            parser.AddParsedSubObject(BuildUpdatePanel1())
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & Space(12)))
            Return div
        End Function

        ''' <summary>
        ''' Progress template with only static markup. It is shown and hidden by the UpdateProgress,
        ''' not by page code.
        ''' </summary>
        Private Sub BuildLoadMessageContent(ByVal ctrl As Control)
            Dim parser As IParserAccessor = ctrl
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & Space(20) & "<div class=""divLoadStatus"">" & vbCrLf &
                Space(24) & "Processing.. Please Wait...</div>" & vbCrLf & Space(16)))
        End Sub

        ''' <summary>
        ''' No AssociatedUpdatePanelID is set, so this progress display appears during an
        ''' asynchronous postback from any UpdatePanel on the page, including searches that refresh
        ''' UpdatePanel2.
        ''' </summary>
        Private Function BuildDivLoadMessage() As UpdateProgress
            Dim progress As New UpdateProgress()
            divLoadMessage = progress
            progress.ProgressTemplate = New CompiledTemplateBuilder(New BuildTemplateMethod(AddressOf BuildLoadMessageContent))
            progress.ID = "divLoadMessage"
            Return progress
        End Function

        ''' <summary>
        ''' Outer search block. Its height is fixed at 85px with box-sizing: border-box and 8px
        ''' padding, which leaves 85 - 2 × 8 = 69px for content, and any borders from the CSS
        ''' classes come out of that as well. Extra rows of search controls overflow this box.
        ''' </summary>
        Private Function BuildBLsearch() As HtmlGenericControl
            Dim div As New HtmlGenericControl("div")
            BLsearch = div
            div.TemplateControl = Me
            div.ID = "BLsearch"
            CType(div, IAttributeAccessor).SetAttribute("class", "LGShadow LGBorder")
            CType(div, IAttributeAccessor).SetAttribute("style", "color: #000; height: 85px;" & vbCrLf & Space(12) & "width: 100%; box-sizing: border-box; padding: 8px;")
            Dim parser As IParserAccessor = div
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & Space(12)))
            parser.AddParsedSubObject(BuildAppSearch())
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & Space(12)))
            parser.AddParsedSubObject(BuildDivLoadMessage())
            ' These elements are plain HTML, not server controls, so their ids render exactly as
            ' written and no server field refers to them. hdnPtRecordSelect has no name attribute,
            ' so browsers never include it in a form post; only client script can use its value.
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & Space(12) & "<div id=""divMessage"" class=""divLoadStatus"" style=""display: none"">" & vbCrLf &
                Space(12) & "</div>" & vbCrLf &
                Space(12) & "<input type=""hidden"" id=""hdnPtRecordSelect"" value="""" />" & vbCrLf & Space(8)))
            Return div
        End Function
#End Region

#Region "Patients grid"
        ''' <summary>
        ''' Hidden field placed at the top of the grid panel, so it refreshes and posts back with
        ''' UpdatePanel2 rather than with the search panel.
        ''' </summary>
        Private Function BuildHdnAllDocVisitSearch() As HtmlInputHidden
            Dim hidden As New HtmlInputHidden()
            hdnAllDocVisitSearch = hidden
            hidden.TemplateControl = Me
            CType(hidden, IAttributeAccessor).SetAttribute("type", "hidden")
            hidden.ID = "hdnAllDocVisitSearch"
            Return hidden
        End Function

        ''' <summary>
        ''' With NumericFirstLast, the pager shows numbered page links plus First and Last links.
        ''' The Next and Prev. captions are used only by the next/previous pager modes, so here only
        ''' FirstPageText and LastPageText appear.
        ''' </summary>
        Private Sub BuildPatientsPager(ByVal pager As PagerSettings)
            pager.Mode = PagerButtons.NumericFirstLast
            pager.FirstPageText = "First"
            pager.NextPageText = "Next"
            pager.PreviousPageText = "Prev."
            pager.LastPageText = "Last"
        End Sub

        ''' <summary>
        ''' All three grids give their pager row the class "pgr", so one stylesheet rule styles
        ''' every pager.
        ''' </summary>
        Private Sub BuildPatientsPagerStyle(ByVal style As TableItemStyle)
            style.CssClass = "pgr"
        End Sub

        ''' <summary>
        ''' A BoundField HTML-encodes its value by default, so the patient number is shown as text.
        ''' Its DataField must exist in each bound row or binding throws.
        ''' </summary>
        Private Function BuildPatientsIdColumn() As BoundField
            Dim column As New BoundField()
            column.DataField = "PtNo"
            column.HeaderText = "Patient ID"
            column.HeaderStyle.HorizontalAlign = HorizontalAlign.Left
            column.ItemStyle.HorizontalAlign = HorizontalAlign.Left
            Return column
        End Function

        ''' <summary>
        ''' A DataBoundLiteralControl sized (7, 6) holds 7 static pieces and 6 bound slots, rendered
        ''' as static0, bound0, static1 … bound5, static6. Adding or removing a data attribute means
        ''' changing both counts and moving the later indices in this function and in
        ''' BindPatientsPhotoLiteral together.
        ''' </summary>
        Private Function BuildPatientsPhotoLiteral() As DataBoundLiteralControl
            Dim literal As New DataBoundLiteralControl(7, 6)
            literal.TemplateControl = Me
            literal.SetStaticString(0, vbCrLf & Space(40) & "<img id=""imgPatient"" class=""PLink"" style=""width: 20px;"" src='")
            literal.SetStaticString(1, "'" & vbCrLf & Space(44) & "data-ptno='")
            literal.SetStaticString(2, "' data-docode='")
            literal.SetStaticString(3, "'" & vbCrLf & Space(44) & "data-vscslno='")
            literal.SetStaticString(4, "' data-visidate='")
            literal.SetStaticString(5, "'" & vbCrLf & Space(44) & "data-opip='")
            literal.SetStaticString(6, "' />" & vbCrLf & Space(40))
            AddHandler literal.DataBinding, AddressOf BindPatientsPhotoLiteral
            Return literal
        End Function

        ''' <summary>
        ''' Runs on DataBinding once for each grid row. Eval reads named fields from the current
        ''' row's data item, and a field that is absent from the data source makes the bind throw.
        ''' It fills, in order, src, data-ptno, data-docode, data-vscslno, data-visidate and
        ''' data-opip.
        ''' </summary>
        Public Sub BindPatientsPhotoLiteral(ByVal sender As Object, ByVal e As EventArgs)
            Dim literal As DataBoundLiteralControl = CType(sender, DataBoundLiteralControl)
            ' If PTPHOTO converts to an empty string, including DBNull, whose ToString is empty,
            ' the placeholder image is used; otherwise Photo and PTPHOTO are concatenated, e.g.
            ' "../Uploads/" & "p1.jpg" gives "../Uploads/p1.jpg". IIf evaluates both branches, so
            ' the Photo field must exist even for rows with no photo.
            literal.SetDataBoundString(0, Convert.ToString(IIf(Eval("PTPHOTO").ToString() = "", "../Img/nophoto.png", Eval("Photo") & Eval("PTPHOTO")), CultureInfo.CurrentCulture))
            literal.SetDataBoundString(1, Convert.ToString(Eval("PtNo"), CultureInfo.CurrentCulture))
            ' DBNull DoCode becomes an empty attribute value. IIf evaluates both arguments, so
            ' Eval("DoCode").ToString() also runs; for DBNull it returns an empty string, so the
            ' same result comes out either way.
            literal.SetDataBoundString(2, Convert.ToString(IIf(IsDBNull(Eval("DoCode")), "", Eval("DoCode").ToString()), CultureInfo.CurrentCulture))
            literal.SetDataBoundString(3, Convert.ToString(Eval("vsc_slno"), CultureInfo.CurrentCulture))
            ' Convert.ToString with CurrentCulture formats a DateTime in that culture's general
            ' date-and-time pattern. The attribute text therefore changes with the culture chosen
            ' in InitializeCulture.
            literal.SetDataBoundString(4, Convert.ToString(Eval("vsd_date"), CultureInfo.CurrentCulture))
            literal.SetDataBoundString(5, Convert.ToString(Eval("OPIP"), CultureInfo.CurrentCulture))
        End Sub

        ''' <summary>
        ''' Name label. It gets the same ID in every row; that is allowed because each GridViewRow
        ''' is its own naming container, which makes the rendered ids unique.
        ''' </summary>
        Private Function BuildPatientsNameLabel() As Label
            Dim nameLabel As New Label()
            nameLabel.TemplateControl = Me
            nameLabel.ApplyStyleSheetSkin(Me)
            nameLabel.ID = "lblPatientName"
            CType(nameLabel, IAttributeAccessor).SetAttribute("class", "spnPatientName")
            AddHandler nameLabel.DataBinding, AddressOf BindPatientsNameLabel
            Return nameLabel
        End Function

        ''' <summary>
        ''' Strips every period from the salutation, then appends ". " and the full name: "Dr."
        ''' gives "Dr. " followed by the name, and "Mrs" also gains a period. An empty or DBNull
        ''' salutation leaves the name starting with ". ".
        ''' </summary>
        Public Sub BindPatientsNameLabel(ByVal sender As Object, ByVal e As EventArgs)
            Dim nameLabel As Label = CType(sender, Label)
            nameLabel.Text = Convert.ToString((Eval("Salutation").ToString().Replace(".", "") & ". ") & Eval("PtFullName"), CultureInfo.CurrentCulture)
        End Sub

        ''' <summary>
        ''' Item template body for the Name column, run once per row. The photo image comes before
        ''' the name label, so the thumbnail appears to the left of the text in the same cell.
        ''' </summary>
        Private Sub BuildPatientsNameContent(ByVal ctrl As Control)
            Dim parser As IParserAccessor = ctrl
            parser.AddParsedSubObject(BuildPatientsPhotoLiteral())
            parser.AddParsedSubObject(BuildPatientsNameLabel())
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & Space(36)))
        End Sub

        Private Sub BuildPatientsNameHeaderStyle(ByVal style As TableItemStyle)
            style.HorizontalAlign = HorizontalAlign.Left
        End Sub

        Private Sub BuildPatientsNameItemStyle(ByVal style As TableItemStyle)
            style.HorizontalAlign = HorizontalAlign.Left
            style.CssClass = "PInfoTd wrapcontent"
        End Sub

        ''' <summary>
        ''' CompiledBindableTemplateBuilder is given Nothing as its value extractor, so the template
        ''' has no two-way bindings; edits inside it are never collected back into field values.
        ''' </summary>
        Private Function BuildPatientsNameColumn() As TemplateField
            Dim field As New TemplateField()
            field.ItemTemplate = New CompiledBindableTemplateBuilder(New BuildTemplateMethod(AddressOf BuildPatientsNameContent), Nothing)
            field.HeaderText = "Name"
            BuildPatientsNameHeaderStyle(field.HeaderStyle)
            BuildPatientsNameItemStyle(field.ItemStyle)
            Return field
        End Function

        ''' <summary>
        ''' Gender column reads the "SEX" field, unlike the visit grids, which read "PtGender"; the
        ''' three grids expect different result shapes.
        ''' </summary>
        Private Function BuildPatientsGenderColumn() As BoundField
            Dim column As New BoundField()
            column.DataField = "SEX"
            column.HeaderText = "Gender"
            column.HeaderStyle.HorizontalAlign = HorizontalAlign.Left
            column.ItemStyle.HorizontalAlign = HorizontalAlign.Left
            Return column
        End Function

        Private Function BuildPatientsDobColumn() As BoundField
            Dim column As New BoundField()
            column.DataField = "PtDOB"
            column.HeaderText = "DOB"
            column.HeaderStyle.HorizontalAlign = HorizontalAlign.Left
            column.ItemStyle.HorizontalAlign = HorizontalAlign.Left
            Return column
        End Function

        ''' <summary>
        ''' vsd_date appears here as its own column and again inside the Consult/Admit Date template
        ''' and the data attributes. All of them must be present in the row data for binding to
        ''' succeed.
        ''' </summary>
        Private Function BuildPatientsConsultDateColumn() As BoundField
            Dim column As New BoundField()
            column.DataField = "vsd_date"
            column.HeaderText = "Consult Date"
            column.HeaderStyle.HorizontalAlign = HorizontalAlign.Left
            column.ItemStyle.HorizontalAlign = HorizontalAlign.Left
            Return column
        End Function

        ''' <summary>
        ''' Doctor and Email columns get a 10% width and the "wrapcontent" class, so long values
        ''' wrap instead of widening the table.
        ''' </summary>
        Private Function BuildPatientsDoctorColumn() As BoundField
            Dim column As New BoundField()
            column.DataField = "DocName"
            column.HeaderText = "Doctor"
            column.HeaderStyle.HorizontalAlign = HorizontalAlign.Left
            column.ItemStyle.HorizontalAlign = HorizontalAlign.Left
            column.ItemStyle.CssClass = "wrapcontent"
            column.ItemStyle.Width = New Unit(10.0, UnitType.Percentage)
            Return column
        End Function

        Private Function BuildPatientsMobileColumn() As BoundField
            Dim column As New BoundField()
            column.DataField = "PtMobile"
            column.HeaderText = "Mobile No"
            column.HeaderStyle.HorizontalAlign = HorizontalAlign.Left
            column.ItemStyle.HorizontalAlign = HorizontalAlign.Left
            Return column
        End Function

        Private Function BuildPatientsEmailColumn() As BoundField
            Dim column As New BoundField()
            column.DataField = "PtEmail"
            column.HeaderText = "Email"
            column.HeaderStyle.HorizontalAlign = HorizontalAlign.Left
            column.ItemStyle.HorizontalAlign = HorizontalAlign.Left
            column.ItemStyle.CssClass = "wrapcontent"
            column.ItemStyle.Width = New Unit(10.0, UnitType.Percentage)
            Return column
        End Function

        Private Function BuildPatientsNationalityColumn() As BoundField
            Dim column As New BoundField()
            column.DataField = "PtNationality"
            column.HeaderText = "Nationality"
            column.HeaderStyle.HorizontalAlign = HorizontalAlign.Left
            column.ItemStyle.HorizontalAlign = HorizontalAlign.Left
            Return column
        End Function

        Private Function BuildPatientsNationalIdColumn() As BoundField
            Dim column As New BoundField()
            column.DataField = "PtNationalId"
            column.HeaderText = "National ID"
            column.HeaderStyle.HorizontalAlign = HorizontalAlign.Left
            column.ItemStyle.HorizontalAlign = HorizontalAlign.Left
            Return column
        End Function

        Private Function BuildPatientsVisitDateLabel() As Label
            Dim dateLabel As New Label()
            dateLabel.TemplateControl = Me
            dateLabel.ApplyStyleSheetSkin(Me)
            dateLabel.ID = "lblVsdDate"
            AddHandler dateLabel.DataBinding, AddressOf BindPatientsVisitDateLabel
            Return dateLabel
        End Function

        ''' <summary>
        ''' Eval looks up field names without regard to case, so "Vsd_Date" finds the same field as
        ''' the "vsd_date" used elsewhere in this grid.
        ''' </summary>
        Public Sub BindPatientsVisitDateLabel(ByVal sender As Object, ByVal e As EventArgs)
            Dim dateLabel As Label = CType(sender, Label)
            dateLabel.Text = Convert.ToString(Eval("Vsd_Date"), CultureInfo.CurrentCulture)
        End Sub

        ''' <summary>
        ''' Sized (6, 5): a spacer span and the start of the menu image, then five bound slots for
        ''' data-ptno, data-docode, data-vscslno, data-visidate and data-opip. These match the photo
        ''' literal's data attributes, so client code can read the same keys from either image.
        ''' </summary>
        Private Function BuildPatientsMenuLiteral() As DataBoundLiteralControl
            Dim literal As New DataBoundLiteralControl(6, 5)
            literal.TemplateControl = Me
            literal.SetStaticString(0, "<span" & vbCrLf & Space(44) & "style=""display: inline-block; width: 20%;""> </span>" & vbCrLf &
                Space(40) & "<img id=""imgs"" class=""ssMenuDet"" style=""width: 20px;"" src=""../img/MenuSelector.png""" & vbCrLf &
                Space(44) & "title=""Select Menu"" data-ptno='")
            literal.SetStaticString(1, "' data-docode='")
            literal.SetStaticString(2, "'" & vbCrLf & Space(44) & "data-vscslno='")
            literal.SetStaticString(3, "' data-visidate='")
            literal.SetStaticString(4, "'" & vbCrLf & Space(44) & "data-opip='")
            literal.SetStaticString(5, "' />" & vbCrLf & Space(36))
            AddHandler literal.DataBinding, AddressOf BindPatientsMenuLiteral
            Return literal
        End Function

        ''' <summary>
        ''' Fills the menu image's data attributes in the order the static pieces expect. Slot 1
        ''' uses the same DBNull guard as the photo literal, so a missing doctor code renders as an
        ''' empty string.
        ''' </summary>
        Public Sub BindPatientsMenuLiteral(ByVal sender As Object, ByVal e As EventArgs)
            Dim literal As DataBoundLiteralControl = CType(sender, DataBoundLiteralControl)
            literal.SetDataBoundString(0, Convert.ToString(Eval("PtNo"), CultureInfo.CurrentCulture))
            literal.SetDataBoundString(1, Convert.ToString(IIf(IsDBNull(Eval("DoCode")), "", Eval("DoCode").ToString()), CultureInfo.CurrentCulture))
            literal.SetDataBoundString(2, Convert.ToString(Eval("vsc_slno"), CultureInfo.CurrentCulture))
            literal.SetDataBoundString(3, Convert.ToString(Eval("vsd_date"), CultureInfo.CurrentCulture))
            literal.SetDataBoundString(4, Convert.ToString(Eval("OPIP"), CultureInfo.CurrentCulture))
        End Sub

        ''' <summary>
        ''' The visit-date label comes before the menu image, so the date text and the selector icon
        ''' share one cell.
        ''' </summary>
        Private Sub BuildPatientsMenuContent(ByVal ctrl As Control)
            Dim parser As IParserAccessor = ctrl
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & Space(40)))
            parser.AddParsedSubObject(BuildPatientsVisitDateLabel())
            parser.AddParsedSubObject(BuildPatientsMenuLiteral())
        End Sub

        Private Sub BuildPatientsMenuHeaderStyle(ByVal style As TableItemStyle)
            style.HorizontalAlign = HorizontalAlign.Left
        End Sub

        ''' <summary>
        ''' The cell class "ssMenu" is applied to every item cell in this column, giving client code
        ''' and CSS a way to find the menu cells.
        ''' </summary>
        Private Sub BuildPatientsMenuItemStyle(ByVal style As TableItemStyle)
            style.HorizontalAlign = HorizontalAlign.Left
            style.CssClass = "ssMenu"
        End Sub

        Private Function BuildPatientsMenuColumn() As TemplateField
            Dim field As New TemplateField()
            field.ItemTemplate = New CompiledBindableTemplateBuilder(New BuildTemplateMethod(AddressOf BuildPatientsMenuContent), Nothing)
            field.HeaderText = "Consult/Admit Date"
            BuildPatientsMenuHeaderStyle(field.HeaderStyle)
            BuildPatientsMenuItemStyle(field.ItemStyle)
            Return field
        End Function

        ''' <summary>
        ''' A BoundField with Visible False is not rendered at all, so its value is not in the HTML
        ''' table. Client code gets the visit number from the data-vscslno attributes instead.
        ''' </summary>
        Private Function BuildPatientsVisitNoColumn() As BoundField
            Dim column As New BoundField()
            column.DataField = "Vsc_Slno"
            column.HeaderText = ""
            column.HeaderStyle.HorizontalAlign = HorizontalAlign.Left
            column.Visible = False
            column.ItemStyle.HorizontalAlign = HorizontalAlign.Left
            Return column
        End Function

        ''' <summary>
        ''' Sized (4, 3) for the Medical Record button's data-ptno, data-docode and data-visidate.
        ''' The button's id is fixed text, so every row renders the same id value.
        ''' </summary>
        Private Function BuildPatientsRecordLiteral() As DataBoundLiteralControl
            Dim literal As New DataBoundLiteralControl(4, 3)
            literal.TemplateControl = Me
            literal.SetStaticString(0, vbCrLf & Space(40) & "<input type=""button"" id=""BtnPR"" value=""Medical Record"" title=""View medical record"" class=""NewButton"" data-ptno='")
            literal.SetStaticString(1, "'" & vbCrLf & Space(44) & "data-docode='")
            literal.SetStaticString(2, "'" & vbCrLf & Space(44) & "data-visidate='")
            literal.SetStaticString(3, "'" & vbCrLf & Space(44) & "style=""margin-top: 0px;"" />" & vbCrLf & Space(36))
            AddHandler literal.DataBinding, AddressOf BindPatientsRecordLiteral
            Return literal
        End Function

        Public Sub BindPatientsRecordLiteral(ByVal sender As Object, ByVal e As EventArgs)
            Dim literal As DataBoundLiteralControl = CType(sender, DataBoundLiteralControl)
            literal.SetDataBoundString(0, Convert.ToString(Eval("PtNo"), CultureInfo.CurrentCulture))
            literal.SetDataBoundString(1, Convert.ToString(IIf(IsDBNull(Eval("DoCode")), "", Eval("DoCode").ToString()), CultureInfo.CurrentCulture))
            ' Both DoCode and vsd_date fall back to an empty attribute when DBNull; otherwise the
            ' date is formatted by ToString under the current culture.
            literal.SetDataBoundString(2, Convert.ToString(IIf(IsDBNull(Eval("vsd_date")), "", Eval("vsd_date").ToString()), CultureInfo.CurrentCulture))
        End Sub

        Private Sub BuildPatientsRecordContent(ByVal ctrl As Control)
            Dim parser As IParserAccessor = ctrl
            parser.AddParsedSubObject(BuildPatientsRecordLiteral())
        End Sub

        Private Sub BuildPatientsRecordHeaderStyle(ByVal style As TableItemStyle)
            style.HorizontalAlign = HorizontalAlign.Left
        End Sub

        Private Sub BuildPatientsRecordItemStyle(ByVal style As TableItemStyle)
            style.HorizontalAlign = HorizontalAlign.Left
        End Sub

        Private Function BuildPatientsRecordColumn() As TemplateField
            Dim field As New TemplateField()
            field.ItemTemplate = New CompiledBindableTemplateBuilder(New BuildTemplateMethod(AddressOf BuildPatientsRecordContent), Nothing)
            BuildPatientsRecordHeaderStyle(field.HeaderStyle)
            BuildPatientsRecordItemStyle(field.ItemStyle)
            Return field
        End Function

        ''' <summary>
        ''' Column order here is cell order. Patient ID is cell 0 and the Medical Record column is
        ''' cell 12 of the 13 cells, counting the hidden visit-number column at 11. Code that reads
        ''' cells by index must change if this order changes.
        ''' </summary>
        Private Sub BuildPatientsColumns(ByVal columns As DataControlFieldCollection)
            columns.Add(BuildPatientsIdColumn())
            columns.Add(BuildPatientsNameColumn())
            columns.Add(BuildPatientsGenderColumn())
            columns.Add(BuildPatientsDobColumn())
            columns.Add(BuildPatientsConsultDateColumn())
            columns.Add(BuildPatientsDoctorColumn())
            columns.Add(BuildPatientsMobileColumn())
            columns.Add(BuildPatientsEmailColumn())
            columns.Add(BuildPatientsNationalityColumn())
            columns.Add(BuildPatientsNationalIdColumn())
            columns.Add(BuildPatientsMenuColumn())
            columns.Add(BuildPatientsVisitNoColumn())
            columns.Add(BuildPatientsRecordColumn())
        End Sub

        ''' <summary>
        ''' grdPatients is built first and sits in divPatientGrid, above the visit-search grids in
        ''' the same UpdatePanel.
        ''' </summary>
        Private Function BuildGrdPatients() As GridView
            Dim grid As New GridView()
            grdPatients = grid
            grid.TemplateControl = Me
            grid.ApplyStyleSheetSkin(Me)
            grid.ID = "grdPatients"
            ' Static client ID mode renders the table id as exactly "grdPatients", whatever
            ' containers enclose it, so client script and CSS can select it by that id.
            grid.ClientIDMode = ClientIDMode.Static
            grid.CssClass = "CommonTable dataTable"
            grid.AllowSorting = True
            grid.AutoGenerateColumns = False
            grid.BorderStyle = BorderStyle.None
            grid.CellPadding = 4
            ' With paging on and PageSize 10, 25 rows give 3 pages (10, 10, 5). The pager row
            ' appears only when there is more than one page.
            grid.AllowPaging = True
            ' ShowHeaderWhenEmpty keeps the header row visible when the grid is bound to zero
            ' rows, so an empty search still shows the column titles.
            grid.ShowHeaderWhenEmpty = True
            grid.GridLines = GridLines.None
            grid.Width = New Unit(98.0, UnitType.Percentage)
            grid.PageSize = 10
            BuildPatientsPager(grid.PagerSettings)
            BuildPatientsPagerStyle(grid.PagerStyle)
            BuildPatientsColumns(grid.Columns)
            Return grid
        End Function
#End Region

#Region "Outpatient visits grid"
        Private Sub BuildOPVisitPager(ByVal pager As PagerSettings)
            pager.Mode = PagerButtons.NumericFirstLast
            pager.FirstPageText = "First"
            pager.NextPageText = "Next"
            pager.PreviousPageText = "Prev."
            pager.LastPageText = "Last"
        End Sub

        Private Sub BuildOPVisitPagerStyle(ByVal style As TableItemStyle)
            style.CssClass = "pgr"
        End Sub

        ''' <summary>
        ''' The outpatient visit grid has the same first column as grdPatients, but its other fields
        ''' use different names: "PatientPhoto", "sac_alias", "PatientName", "PtGender" and
        ''' "doc_name".
        ''' </summary>
        Private Function BuildOPVisitIdColumn() As BoundField
            Dim column As New BoundField()
            column.DataField = "PtNo"
            column.HeaderText = "Patient ID"
            column.HeaderStyle.HorizontalAlign = HorizontalAlign.Left
            column.ItemStyle.HorizontalAlign = HorizontalAlign.Left
            Return column
        End Function

        ''' <summary>
        ''' Sized (3, 2): unlike grdPatients, this image carries only src and data-ptno, with no
        ''' visit or doctor attributes.
        ''' </summary>
        Private Function BuildOPVisitPhotoLiteral() As DataBoundLiteralControl
            Dim literal As New DataBoundLiteralControl(3, 2)
            literal.TemplateControl = Me
            literal.SetStaticString(0, vbCrLf & Space(44) & "<img id=""imgPatient"" class=""PLink"" style=""width: 20px;"" src='")
            literal.SetStaticString(1, "'" & vbCrLf & Space(48) & "data-ptno='")
            literal.SetStaticString(2, "' />" & vbCrLf & Space(44))
            AddHandler literal.DataBinding, AddressOf BindOPVisitPhotoLiteral
            Return literal
        End Function

        Public Sub BindOPVisitPhotoLiteral(ByVal sender As Object, ByVal e As EventArgs)
            Dim literal As DataBoundLiteralControl = CType(sender, DataBoundLiteralControl)
            ' Uses the same empty-photo fallback as grdPatients but reads "PatientPhoto". As
            ' before, IIf evaluates both branches, so "Photo" must also exist in this grid's rows.
            literal.SetDataBoundString(0, Convert.ToString(IIf(Eval("PatientPhoto").ToString() = "", "../Img/nophoto.png", Eval("Photo") & Eval("PatientPhoto")), CultureInfo.CurrentCulture))
            literal.SetDataBoundString(1, Convert.ToString(Eval("PtNo"), CultureInfo.CurrentCulture))
        End Sub

        Private Function BuildOPVisitNameLabel() As Label
            Dim nameLabel As New Label()
            nameLabel.TemplateControl = Me
            nameLabel.ApplyStyleSheetSkin(Me)
            nameLabel.ID = "lblPatientName"
            AddHandler nameLabel.DataBinding, AddressOf BindOPVisitNameLabel
            Return nameLabel
        End Function

        Public Sub BindOPVisitNameLabel(ByVal sender As Object, ByVal e As EventArgs)
            Dim nameLabel As Label = CType(sender, Label)
            ' Same salutation rule as grdPatients, with "sac_alias" as the salutation and
            ' "PatientName" as the name; "Mr" or "Mr." both render as "Mr. ".
            nameLabel.Text = Convert.ToString((Eval("sac_alias").ToString().Replace(".", "") & ". ") & Eval("PatientName"), CultureInfo.CurrentCulture)
        End Sub

        Private Sub BuildOPVisitNameContent(ByVal ctrl As Control)
            Dim parser As IParserAccessor = ctrl
            parser.AddParsedSubObject(BuildOPVisitPhotoLiteral())
            parser.AddParsedSubObject(BuildOPVisitNameLabel())
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & Space(40)))
        End Sub

        Private Sub BuildOPVisitNameHeaderStyle(ByVal style As TableItemStyle)
            style.HorizontalAlign = HorizontalAlign.Left
        End Sub

        Private Sub BuildOPVisitNameItemStyle(ByVal style As TableItemStyle)
            style.HorizontalAlign = HorizontalAlign.Left
            style.CssClass = "PInfoTd wrapcontent"
        End Sub

        Private Function BuildOPVisitNameColumn() As TemplateField
            Dim field As New TemplateField()
            field.ItemTemplate = New CompiledBindableTemplateBuilder(New BuildTemplateMethod(AddressOf BuildOPVisitNameContent), Nothing)
            field.HeaderText = "Name"
            BuildOPVisitNameHeaderStyle(field.HeaderStyle)
            BuildOPVisitNameItemStyle(field.ItemStyle)
            Return field
        End Function

        Private Function BuildOPVisitGenderColumn() As BoundField
            Dim column As New BoundField()
            column.DataField = "PtGender"
            column.HeaderText = "Gender"
            column.HeaderStyle.HorizontalAlign = HorizontalAlign.Left
            column.ItemStyle.HorizontalAlign = HorizontalAlign.Left
            Return column
        End Function

        Private Function BuildOPVisitDobColumn() As BoundField
            Dim column As New BoundField()
            column.DataField = "PtDOB"
            column.HeaderText = "DOB"
            column.HeaderStyle.HorizontalAlign = HorizontalAlign.Left
            column.ItemStyle.HorizontalAlign = HorizontalAlign.Left
            Return column
        End Function

        ''' <summary>
        ''' The visit date comes from "vsd_date", while the record and notes buttons read
        ''' "VisitDate". Both fields must be present in the bound data.
        ''' </summary>
        Private Function BuildOPVisitDateColumn() As BoundField
            Dim column As New BoundField()
            column.DataField = "vsd_date"
            column.HeaderText = "Visit Date"
            column.HeaderStyle.HorizontalAlign = HorizontalAlign.Left
            column.ItemStyle.HorizontalAlign = HorizontalAlign.Left
            Return column
        End Function

        Private Function BuildOPVisitDoctorColumn() As BoundField
            Dim column As New BoundField()
            column.DataField = "doc_name"
            column.HeaderText = "Doctor"
            column.HeaderStyle.HorizontalAlign = HorizontalAlign.Left
            column.ItemStyle.HorizontalAlign = HorizontalAlign.Left
            Return column
        End Function

        Private Function BuildOPVisitMobileColumn() As BoundField
            Dim column As New BoundField()
            column.DataField = "PtMobile"
            column.HeaderText = "Mobile No"
            column.HeaderStyle.HorizontalAlign = HorizontalAlign.Left
            column.ItemStyle.HorizontalAlign = HorizontalAlign.Left
            Return column
        End Function

        Private Function BuildOPVisitEmailColumn() As BoundField
            Dim column As New BoundField()
            column.DataField = "PtEmail"
            column.HeaderText = "Email"
            column.HeaderStyle.HorizontalAlign = HorizontalAlign.Left
            column.ItemStyle.HorizontalAlign = HorizontalAlign.Left
            Return column
        End Function

        Private Function BuildOPVisitNationalityColumn() As BoundField
            Dim column As New BoundField()
            column.DataField = "PtNationality"
            column.HeaderText = "Nationality"
            column.HeaderStyle.HorizontalAlign = HorizontalAlign.Left
            column.ItemStyle.HorizontalAlign = HorizontalAlign.Left
            Return column
        End Function

        Private Function BuildOPVisitNationalIdColumn() As BoundField
            Dim column As New BoundField()
            column.DataField = "PtNationalId"
            column.HeaderText = "National ID"
            column.HeaderStyle.HorizontalAlign = HorizontalAlign.Left
            column.ItemStyle.HorizontalAlign = HorizontalAlign.Left
            Return column
        End Function

        ''' <summary>
        ''' Hidden visit-number column bound to "VisitSlno". It is not rendered, so the client reads
        ''' the visit number from the notes button's data-visitno instead.
        ''' </summary>
        Private Function BuildOPVisitNoColumn() As BoundField
            Dim column As New BoundField()
            column.DataField = "VisitSlno"
            column.HeaderText = ""
            column.HeaderStyle.HorizontalAlign = HorizontalAlign.Left
            column.Visible = False
            column.ItemStyle.HorizontalAlign = HorizontalAlign.Left
            Return column
        End Function

        ''' <summary>
        ''' Sized (4, 3). This button's attribute is data-visitdate, whereas grdPatients uses
        ''' data-visidate, so client code reading the date must use the key that matches the grid.
        ''' </summary>
        Private Function BuildOPVisitRecordLiteral() As DataBoundLiteralControl
            Dim literal As New DataBoundLiteralControl(4, 3)
            literal.TemplateControl = Me
            literal.SetStaticString(0, vbCrLf & Space(44) & "<input type=""button"" id=""BtnPR"" title=""View medical record"" value=""Medical Record"" class=""NewButton"" data-ptno='")
            literal.SetStaticString(1, "'" & vbCrLf & Space(48) & "data-docode='")
            literal.SetStaticString(2, "'" & vbCrLf & Space(48) & "data-visitdate='")
            literal.SetStaticString(3, "'" & vbCrLf & Space(48) & "style=""margin-top: 0px;"" />" & vbCrLf & Space(40))
            AddHandler literal.DataBinding, AddressOf BindOPVisitRecordLiteral
            Return literal
        End Function

        Public Sub BindOPVisitRecordLiteral(ByVal sender As Object, ByVal e As EventArgs)
            Dim literal As DataBoundLiteralControl = CType(sender, DataBoundLiteralControl)
            literal.SetDataBoundString(0, Convert.ToString(Eval("PtNo"), CultureInfo.CurrentCulture))
            literal.SetDataBoundString(1, Convert.ToString(IIf(IsDBNull(Eval("DoCode")), "", Eval("DoCode").ToString()), CultureInfo.CurrentCulture))
            ' DBNull VisitDate renders as an empty attribute. Otherwise the full date-time text is
            ' written, unlike the notes button, which keeps only the part before the first space.
            literal.SetDataBoundString(2, Convert.ToString(IIf(IsDBNull(Eval("VisitDate")), "", Eval("VisitDate").ToString()), CultureInfo.CurrentCulture))
        End Sub

        Private Sub BuildOPVisitRecordContent(ByVal ctrl As Control)
            Dim parser As IParserAccessor = ctrl
            parser.AddParsedSubObject(BuildOPVisitRecordLiteral())
        End Sub

        Private Sub BuildOPVisitRecordHeaderStyle(ByVal style As TableItemStyle)
            style.HorizontalAlign = HorizontalAlign.Left
        End Sub

        Private Sub BuildOPVisitRecordItemStyle(ByVal style As TableItemStyle)
            style.HorizontalAlign = HorizontalAlign.Left
        End Sub

        Private Function BuildOPVisitRecordColumn() As TemplateField
            Dim field As New TemplateField()
            field.ItemTemplate = New CompiledBindableTemplateBuilder(New BuildTemplateMethod(AddressOf BuildOPVisitRecordContent), Nothing)
            BuildOPVisitRecordHeaderStyle(field.HeaderStyle)
            BuildOPVisitRecordItemStyle(field.ItemStyle)
            Return field
        End Function

        ''' <summary>
        ''' Sized (6, 5) for data-ptno, data-visitno, data-docode, data-visitdate and data-cvslno.
        ''' The class "OPNotesBtn" is shared with the inpatient notes button, so one client handler
        ''' can serve both grids.
        ''' </summary>
        Private Function BuildOPVisitNotesLiteral() As DataBoundLiteralControl
            Dim literal As New DataBoundLiteralControl(6, 5)
            literal.TemplateControl = Me
            literal.SetStaticString(0, vbCrLf & Space(44) & "<input type=""button"" id=""btnOPOperationNotes"" value=""OP Operation Notes"" class=""NewButton OPNotesBtn""" & vbCrLf &
                Space(48) & "data-ptno='")
            literal.SetStaticString(1, "' data-visitno='")
            literal.SetStaticString(2, "' data-docode='")
            literal.SetStaticString(3, "'" & vbCrLf & Space(48) & "data-visitdate='")
            literal.SetStaticString(4, "' data-cvslno='")
            literal.SetStaticString(5, "'" & vbCrLf & Space(48) & "style=""display: block"" />" & vbCrLf & Space(40))
            AddHandler literal.DataBinding, AddressOf BindOPVisitNotesLiteral
            Return literal
        End Function

        Public Sub BindOPVisitNotesLiteral(ByVal sender As Object, ByVal e As EventArgs)
            Dim literal As DataBoundLiteralControl = CType(sender, DataBoundLiteralControl)
            literal.SetDataBoundString(0, Convert.ToString(Eval("PtNo"), CultureInfo.CurrentCulture))
            literal.SetDataBoundString(1, Convert.ToString(Eval("VisitSlno"), CultureInfo.CurrentCulture))
            ' No DBNull guard here, but Convert.ToString turns DBNull into an empty string, so a
            ' missing doctor code renders the same as in the guarded bindings.
            literal.SetDataBoundString(2, Convert.ToString(Eval("DoCode"), CultureInfo.CurrentCulture))
            ' Keeps the text before the first space of the culture-formatted date. A general
            ' date-time string such as "dd/MM/yyyy HH:mm:ss" becomes "dd/MM/yyyy", DBNull becomes
            ' "", and text with no space is kept whole. A culture whose date pattern itself
            ' contains spaces would be cut inside the date.
            literal.SetDataBoundString(3, Convert.ToString(Eval("VisitDate").ToString().Split(" "c)(0), CultureInfo.CurrentCulture))
            literal.SetDataBoundString(4, Convert.ToString(Eval("CV_SLNO"), CultureInfo.CurrentCulture))
        End Sub

        Private Sub BuildOPVisitNotesContent(ByVal ctrl As Control)
            Dim parser As IParserAccessor = ctrl
            parser.AddParsedSubObject(BuildOPVisitNotesLiteral())
        End Sub

        Private Sub BuildOPVisitNotesHeaderStyle(ByVal style As TableItemStyle)
            style.HorizontalAlign = HorizontalAlign.Left
        End Sub

        Private Sub BuildOPVisitNotesItemStyle(ByVal style As TableItemStyle)
            style.HorizontalAlign = HorizontalAlign.Left
        End Sub

        Private Function BuildOPVisitNotesColumn() As TemplateField
            Dim field As New TemplateField()
            field.ItemTemplate = New CompiledBindableTemplateBuilder(New BuildTemplateMethod(AddressOf BuildOPVisitNotesContent), Nothing)
            BuildOPVisitNotesHeaderStyle(field.HeaderStyle)
            BuildOPVisitNotesItemStyle(field.ItemStyle)
            Return field
        End Function

        ''' <summary>
        ''' Thirteen columns. The hidden visit number sits at cell 10, before the two button columns
        ''' at 11 and 12.
        ''' </summary>
        Private Sub BuildOPVisitColumns(ByVal columns As DataControlFieldCollection)
            columns.Add(BuildOPVisitIdColumn())
            columns.Add(BuildOPVisitNameColumn())
            columns.Add(BuildOPVisitGenderColumn())
            columns.Add(BuildOPVisitDobColumn())
            columns.Add(BuildOPVisitDateColumn())
            columns.Add(BuildOPVisitDoctorColumn())
            columns.Add(BuildOPVisitMobileColumn())
            columns.Add(BuildOPVisitEmailColumn())
            columns.Add(BuildOPVisitNationalityColumn())
            columns.Add(BuildOPVisitNationalIdColumn())
            columns.Add(BuildOPVisitNoColumn())
            columns.Add(BuildOPVisitRecordColumn())
            columns.Add(BuildOPVisitNotesColumn())
        End Sub

        ''' <summary>
        ''' Same grid settings as grdPatients, and the static client ID keeps the rendered id
        ''' "GrdViewOPVisitSearch" for client code.
        ''' </summary>
        Private Function BuildGrdViewOPVisitSearch() As GridView
            Dim grid As New GridView()
            GrdViewOPVisitSearch = grid
            grid.TemplateControl = Me
            grid.ApplyStyleSheetSkin(Me)
            grid.ID = "GrdViewOPVisitSearch"
            grid.ClientIDMode = ClientIDMode.Static
            grid.CssClass = "CommonTable dataTable"
            grid.AllowSorting = True
            grid.AutoGenerateColumns = False
            grid.BorderStyle = BorderStyle.None
            grid.CellPadding = 4
            grid.AllowPaging = True
            grid.ShowHeaderWhenEmpty = True
            grid.GridLines = GridLines.None
            grid.Width = New Unit(98.0, UnitType.Percentage)
            grid.PageSize = 10
            BuildOPVisitPager(grid.PagerSettings)
            BuildOPVisitPagerStyle(grid.PagerStyle)
            BuildOPVisitColumns(grid.Columns)
            Return grid
        End Function
#End Region

#Region "Inpatient visits grid"
        Private Sub BuildIPVisitPager(ByVal pager As PagerSettings)
            pager.Mode = PagerButtons.NumericFirstLast
            pager.FirstPageText = "First"
            pager.NextPageText = "Next"
            pager.PreviousPageText = "Prev."
            pager.LastPageText = "Last"
        End Sub

        Private Sub BuildIPVisitPagerStyle(ByVal style As TableItemStyle)
            style.CssClass = "pgr"
        End Sub

        Private Function BuildIPVisitIdColumn() As BoundField
            Dim column As New BoundField()
            column.DataField = "PtNo"
            column.HeaderText = "Patient ID"
            column.HeaderStyle.HorizontalAlign = HorizontalAlign.Left
            column.ItemStyle.HorizontalAlign = HorizontalAlign.Left
            Return column
        End Function

        ''' <summary>
        ''' Same photo cell as the outpatient grid, reading "PatientPhoto", with the placeholder
        ''' image for an empty value.
        ''' </summary>
        Private Function BuildIPVisitPhotoLiteral() As DataBoundLiteralControl
            Dim literal As New DataBoundLiteralControl(3, 2)
            literal.TemplateControl = Me
            literal.SetStaticString(0, vbCrLf & Space(44) & "<img id=""imgPatient"" class=""PLink"" style=""width: 20px;"" src='")
            literal.SetStaticString(1, "'" & vbCrLf & Space(48) & "data-ptno='")
            literal.SetStaticString(2, "' />" & vbCrLf & Space(44))
            AddHandler literal.DataBinding, AddressOf BindIPVisitPhotoLiteral
            Return literal
        End Function

        Public Sub BindIPVisitPhotoLiteral(ByVal sender As Object, ByVal e As EventArgs)
            Dim literal As DataBoundLiteralControl = CType(sender, DataBoundLiteralControl)
            literal.SetDataBoundString(0, Convert.ToString(IIf(Eval("PatientPhoto").ToString() = "", "../Img/nophoto.png", Eval("Photo") & Eval("PatientPhoto")), CultureInfo.CurrentCulture))
            literal.SetDataBoundString(1, Convert.ToString(Eval("PtNo"), CultureInfo.CurrentCulture))
        End Sub

        Private Function BuildIPVisitNameLabel() As Label
            Dim nameLabel As New Label()
            nameLabel.TemplateControl = Me
            nameLabel.ApplyStyleSheetSkin(Me)
            nameLabel.ID = "lblPatientName"
            AddHandler nameLabel.DataBinding, AddressOf BindIPVisitNameLabel
            Return nameLabel
        End Function

        Public Sub BindIPVisitNameLabel(ByVal sender As Object, ByVal e As EventArgs)
            Dim nameLabel As Label = CType(sender, Label)
            ' The salutation comes from "sac_alias" like the outpatient grid, but the name comes
            ' from "PtFullName" like grdPatients.
            nameLabel.Text = Convert.ToString((Eval("sac_alias").ToString().Replace(".", "") & ". ") & Eval("PtFullName"), CultureInfo.CurrentCulture)
        End Sub

        Private Sub BuildIPVisitNameContent(ByVal ctrl As Control)
            Dim parser As IParserAccessor = ctrl
            parser.AddParsedSubObject(BuildIPVisitPhotoLiteral())
            parser.AddParsedSubObject(BuildIPVisitNameLabel())
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & Space(40)))
        End Sub

        Private Sub BuildIPVisitNameHeaderStyle(ByVal style As TableItemStyle)
            style.HorizontalAlign = HorizontalAlign.Left
        End Sub

        Private Sub BuildIPVisitNameItemStyle(ByVal style As TableItemStyle)
            style.HorizontalAlign = HorizontalAlign.Left
            style.CssClass = "PInfoTd wrapcontent"
        End Sub

        Private Function BuildIPVisitNameColumn() As TemplateField
            Dim field As New TemplateField()
            field.ItemTemplate = New CompiledBindableTemplateBuilder(New BuildTemplateMethod(AddressOf BuildIPVisitNameContent), Nothing)
            field.HeaderText = "Name"
            BuildIPVisitNameHeaderStyle(field.HeaderStyle)
            BuildIPVisitNameItemStyle(field.ItemStyle)
            Return field
        End Function

        Private Function BuildIPVisitGenderColumn() As BoundField
            Dim column As New BoundField()
            column.DataField = "PtGender"
            column.HeaderText = "Gender"
            column.HeaderStyle.HorizontalAlign = HorizontalAlign.Left
            column.ItemStyle.HorizontalAlign = HorizontalAlign.Left
            Return column
        End Function

        Private Function BuildIPVisitDobColumn() As BoundField
            Dim column As New BoundField()
            column.DataField = "PtDOB"
            column.HeaderText = "DOB"
            column.HeaderStyle.HorizontalAlign = HorizontalAlign.Left
            column.ItemStyle.HorizontalAlign = HorizontalAlign.Left
            Return column
        End Function

        ''' <summary>
        ''' This grid reads "Doc_Name". Eval ignores case, so a data source that returns "doc_name"
        ''' also binds.
        ''' </summary>
        Private Function BuildIPVisitDoctorColumn() As BoundField
            Dim column As New BoundField()
            column.DataField = "Doc_Name"
            column.HeaderText = "Doctor"
            column.HeaderStyle.HorizontalAlign = HorizontalAlign.Left
            column.ItemStyle.HorizontalAlign = HorizontalAlign.Left
            Return column
        End Function

        Private Function BuildIPVisitMobileColumn() As BoundField
            Dim column As New BoundField()
            column.DataField = "PtMobile"
            column.HeaderText = "Mobile No"
            column.HeaderStyle.HorizontalAlign = HorizontalAlign.Left
            column.ItemStyle.HorizontalAlign = HorizontalAlign.Left
            Return column
        End Function

        Private Function BuildIPVisitEmailColumn() As BoundField
            Dim column As New BoundField()
            column.DataField = "PtEmail"
            column.HeaderText = "Email"
            column.HeaderStyle.HorizontalAlign = HorizontalAlign.Left
            column.ItemStyle.HorizontalAlign = HorizontalAlign.Left
            Return column
        End Function

        Private Function BuildIPVisitNationalityColumn() As BoundField
            Dim column As New BoundField()
            column.DataField = "PtNationality"
            column.HeaderText = "Nationality"
            column.HeaderStyle.HorizontalAlign = HorizontalAlign.Left
            column.ItemStyle.HorizontalAlign = HorizontalAlign.Left
            Return column
        End Function

        Private Function BuildIPVisitNationalIdColumn() As BoundField
            Dim column As New BoundField()
            column.DataField = "PtNationalId"
            column.HeaderText = "National ID"
            column.HeaderStyle.HorizontalAlign = HorizontalAlign.Left
            column.ItemStyle.HorizontalAlign = HorizontalAlign.Left
            Return column
        End Function

        Private Function BuildIPVisitNoColumn() As BoundField
            Dim column As New BoundField()
            column.DataField = "VisitSlno"
            column.HeaderText = ""
            column.HeaderStyle.HorizontalAlign = HorizontalAlign.Left
            column.Visible = False
            column.ItemStyle.HorizontalAlign = HorizontalAlign.Left
            Return column
        End Function

        ''' <summary>
        ''' Sized (4, 3). Here the third attribute is data-admitdate, filled from "AdmitDate", where
        ''' the other grids use a visit date.
        ''' </summary>
        Private Function BuildIPVisitRecordLiteral() As DataBoundLiteralControl
            Dim literal As New DataBoundLiteralControl(4, 3)
            literal.TemplateControl = Me
            literal.SetStaticString(0, vbCrLf & Space(44) & "<input type=""button"" id=""BtnPR"" title=""View medical record"" value=""Medical Record"" class=""NewButton"" data-ptno='")
            literal.SetStaticString(1, "'" & vbCrLf & Space(48) & "data-docode='")
            literal.SetStaticString(2, "'" & vbCrLf & Space(48) & "data-admitdate='")
            literal.SetStaticString(3, "'" & vbCrLf & Space(48) & "style=""margin-top: 0px;"" />" & vbCrLf & Space(40))
            AddHandler literal.DataBinding, AddressOf BindIPVisitRecordLiteral
            Return literal
        End Function

        Public Sub BindIPVisitRecordLiteral(ByVal sender As Object, ByVal e As EventArgs)
            Dim literal As DataBoundLiteralControl = CType(sender, DataBoundLiteralControl)
            literal.SetDataBoundString(0, Convert.ToString(Eval("PtNo"), CultureInfo.CurrentCulture))
            literal.SetDataBoundString(1, Convert.ToString(IIf(IsDBNull(Eval("DoCode")), "", Eval("DoCode").ToString()), CultureInfo.CurrentCulture))
            literal.SetDataBoundString(2, Convert.ToString(IIf(IsDBNull(Eval("AdmitDate")), "", Eval("AdmitDate").ToString()), CultureInfo.CurrentCulture))
        End Sub

        Private Sub BuildIPVisitRecordContent(ByVal ctrl As Control)
            Dim parser As IParserAccessor = ctrl
            parser.AddParsedSubObject(BuildIPVisitRecordLiteral())
        End Sub

        Private Sub BuildIPVisitRecordHeaderStyle(ByVal style As TableItemStyle)
            style.HorizontalAlign = HorizontalAlign.Left
        End Sub

        Private Sub BuildIPVisitRecordItemStyle(ByVal style As TableItemStyle)
            style.HorizontalAlign = HorizontalAlign.Left
        End Sub

        Private Function BuildIPVisitRecordColumn() As TemplateField
            Dim field As New TemplateField()
            field.ItemTemplate = New CompiledBindableTemplateBuilder(New BuildTemplateMethod(AddressOf BuildIPVisitRecordContent), Nothing)
            BuildIPVisitRecordHeaderStyle(field.HeaderStyle)
            BuildIPVisitRecordItemStyle(field.ItemStyle)
            Return field
        End Function

        ''' <summary>
        ''' Sized (7, 6), one slot more than the outpatient notes button, for data-trslno. The
        ''' button id "btnIPOperationNotes" differs from the outpatient one, while the shared
        ''' "OPNotesBtn" class lets one handler serve both.
        ''' </summary>
        Private Function BuildIPVisitNotesLiteral() As DataBoundLiteralControl
            Dim literal As New DataBoundLiteralControl(7, 6)
            literal.TemplateControl = Me
            literal.SetStaticString(0, vbCrLf & Space(44) & "<input type=""button"" id=""btnIPOperationNotes"" value=""IP Operation Notes"" class=""NewButton OPNotesBtn""" & vbCrLf &
                Space(48) & "data-ptno='")
            literal.SetStaticString(1, "' data-visitno='")
            literal.SetStaticString(2, "' data-docode='")
            literal.SetStaticString(3, "'" & vbCrLf & Space(48) & "data-admitdate='")
            literal.SetStaticString(4, "' data-cvslno='")
            literal.SetStaticString(5, "'" & vbCrLf & Space(48) & "data-trslno='")
            literal.SetStaticString(6, "' style=""display: block"" />" & vbCrLf & Space(40))
            AddHandler literal.DataBinding, AddressOf BindIPVisitNotesLiteral
            Return literal
        End Function

        Public Sub BindIPVisitNotesLiteral(ByVal sender As Object, ByVal e As EventArgs)
            Dim literal As DataBoundLiteralControl = CType(sender, DataBoundLiteralControl)
            literal.SetDataBoundString(0, Convert.ToString(Eval("PtNo"), CultureInfo.CurrentCulture))
            ' data-visitno comes from "IpNo" here, not from "VisitSlno" as in the outpatient notes
            ' button, even though this grid's hidden column is bound to "VisitSlno".
            literal.SetDataBoundString(1, Convert.ToString(Eval("IpNo"), CultureInfo.CurrentCulture))
            literal.SetDataBoundString(2, Convert.ToString(Eval("Docode"), CultureInfo.CurrentCulture))
            ' Same truncation as the outpatient notes button: only the text before the first space
            ' of the culture-formatted AdmitDate is kept.
            literal.SetDataBoundString(3, Convert.ToString(Eval("AdmitDate").ToString().Split(" "c)(0), CultureInfo.CurrentCulture))
            literal.SetDataBoundString(4, Convert.ToString(Eval("CV_SLNO"), CultureInfo.CurrentCulture))
            literal.SetDataBoundString(5, Convert.ToString(Eval("TR_SLNO"), CultureInfo.CurrentCulture))
        End Sub

        Private Sub BuildIPVisitNotesContent(ByVal ctrl As Control)
            Dim parser As IParserAccessor = ctrl
            parser.AddParsedSubObject(BuildIPVisitNotesLiteral())
        End Sub

        Private Sub BuildIPVisitNotesHeaderStyle(ByVal style As TableItemStyle)
            style.HorizontalAlign = HorizontalAlign.Left
        End Sub

        Private Sub BuildIPVisitNotesItemStyle(ByVal style As TableItemStyle)
            style.HorizontalAlign = HorizontalAlign.Left
        End Sub

        Private Function BuildIPVisitNotesColumn() As TemplateField
            Dim field As New TemplateField()
            field.ItemTemplate = New CompiledBindableTemplateBuilder(New BuildTemplateMethod(AddressOf BuildIPVisitNotesContent), Nothing)
            BuildIPVisitNotesHeaderStyle(field.HeaderStyle)
            BuildIPVisitNotesItemStyle(field.ItemStyle)
            Return field
        End Function

        ''' <summary>
        ''' Twelve columns: this grid has no separate visit-date column, so the hidden visit number
        ''' is at cell 9 and the buttons are at 10 and 11.
        ''' </summary>
        Private Sub BuildIPVisitColumns(ByVal columns As DataControlFieldCollection)
            columns.Add(BuildIPVisitIdColumn())
            columns.Add(BuildIPVisitNameColumn())
            columns.Add(BuildIPVisitGenderColumn())
            columns.Add(BuildIPVisitDobColumn())
            columns.Add(BuildIPVisitDoctorColumn())
            columns.Add(BuildIPVisitMobileColumn())
            columns.Add(BuildIPVisitEmailColumn())
            columns.Add(BuildIPVisitNationalityColumn())
            columns.Add(BuildIPVisitNationalIdColumn())
            columns.Add(BuildIPVisitNoColumn())
            columns.Add(BuildIPVisitRecordColumn())
            columns.Add(BuildIPVisitNotesColumn())
        End Sub

        ''' <summary>
        ''' Same grid settings as the other two, with the rendered id fixed as
        ''' "GrdViewIPVisitSearch".
        ''' </summary>
        Private Function BuildGrdViewIPVisitSearch() As GridView
            Dim grid As New GridView()
            GrdViewIPVisitSearch = grid
            grid.TemplateControl = Me
            grid.ApplyStyleSheetSkin(Me)
            grid.ID = "GrdViewIPVisitSearch"
            grid.ClientIDMode = ClientIDMode.Static
            grid.CssClass = "CommonTable dataTable"
            grid.AllowSorting = True
            grid.AutoGenerateColumns = False
            grid.BorderStyle = BorderStyle.None
            grid.CellPadding = 4
            grid.AllowPaging = True
            grid.ShowHeaderWhenEmpty = True
            grid.GridLines = GridLines.None
            grid.Width = New Unit(98.0, UnitType.Percentage)
            grid.PageSize = 10
            BuildIPVisitPager(grid.PagerSettings)
            BuildIPVisitPagerStyle(grid.PagerStyle)
            BuildIPVisitColumns(grid.Columns)
            Return grid
        End Function
#End Region

#Region "Grid panel and page"
        ''' <summary>
        ''' Hidden field that sits inside UpdatePanel2, so its value is replaced whenever that panel
        ''' is refreshed by an asynchronous postback.
        ''' </summary>
        Private Function BuildHdnDoCode() As HtmlInputHidden
            Dim hidden As New HtmlInputHidden()
            hdnDoCode = hidden
            hidden.TemplateControl = Me
            CType(hidden, IAttributeAccessor).SetAttribute("type", "hidden")
            hidden.ID = "hdnDoCode"
            Return hidden
        End Function

        ''' <summary>
        ''' Template body of UpdatePanel2. All three grids live in this one panel, patient list
        ''' first and then the outpatient and inpatient visit lists under SearchListByVisitDiv, so
        ''' one asynchronous refresh re-renders every grid and both hidden fields together.
        ''' </summary>
        Private Sub BuildGridPanelContent(ByVal ctrl As Control)
            Dim parser As IParserAccessor = ctrl
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & Space(20)))
            parser.AddParsedSubObject(BuildHdnAllDocVisitSearch())
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & Space(20) & vbCrLf & Space(20) & vbCrLf &
                Space(20) & "<div id=""divPatientGrid"" style=""box-sizing: border-box; width: 100%; height: 100%;" & vbCrLf &
                Space(24) & "padding: 0px;"">" & vbCrLf & Space(24)))
            parser.AddParsedSubObject(BuildGrdPatients())
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & Space(20) & "</div>" & vbCrLf & Space(20) & "<div id=""SearchListByVisitDiv"">" & vbCrLf &
                Space(24) & "<div id=""divOPListBS"">" & vbCrLf & Space(28)))
            parser.AddParsedSubObject(BuildGrdViewOPVisitSearch())
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & Space(24) & "</div>" & vbCrLf &
                Space(24) & "<div class=""Clear"">" & vbCrLf &
                Space(24) & "</div>" & vbCrLf &
                Space(24) & "<div id=""divPatientIPVisitList"">" & vbCrLf & Space(28)))
            parser.AddParsedSubObject(BuildGrdViewIPVisitSearch())
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & Space(24) & "</div>" & vbCrLf &
                Space(20) & "</div>" & vbCrLf & Space(20) & vbCrLf & Space(20)))
            parser.AddParsedSubObject(BuildHdnDoCode())
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & Space(16)))
        End Sub

        ''' <summary>
        ''' AsyncPostBackTrigger finds its control by ID at run time, so renaming the search
        ''' button's ID requires changing "btnSearch" here as well. EventName must name a real event
        ''' of that control.
        ''' </summary>
        Private Function BuildSearchTrigger() As AsyncPostBackTrigger
            Dim trigger As New AsyncPostBackTrigger()
            trigger.ControlID = "btnSearch"
            trigger.EventName = "ServerClick"
            Return trigger
        End Function

        ''' <summary>
        ''' Same lookup rule for the clear button. Together these two triggers let buttons outside
        ''' UpdatePanel2 refresh it asynchronously instead of reloading the whole page.
        ''' </summary>
        Private Function BuildClearTrigger() As AsyncPostBackTrigger
            Dim trigger As New AsyncPostBackTrigger()
            trigger.ControlID = "btnClear"
            trigger.EventName = "ServerClick"
            Return trigger
        End Function

        Private Sub BuildUpdatePanel2Triggers(ByVal triggers As UpdatePanelTriggerCollection)
            triggers.Add(BuildSearchTrigger())
            triggers.Add(BuildClearTrigger())
        End Sub

        ''' <summary>
        ''' Creates the grid UpdatePanel. Its controls, including the three grids and their fields,
        ''' exist only after the panel instantiates this template.
        ''' </summary>
        Private Function BuildUpdatePanel2() As UpdatePanel
            Dim gridPanel As New UpdatePanel()
            UpdatePanel2 = gridPanel
            gridPanel.ContentTemplate = New CompiledTemplateBuilder(New BuildTemplateMethod(AddressOf BuildGridPanelContent))
            gridPanel.ID = "UpdatePanel2"
            ' TryCast with ?. applies the style only if the panel implements IAttributeAccessor.
            ' Otherwise the line does nothing and raises no error, so the 100% sizing would be
            ' silently lost.
            TryCast(CObj(gridPanel), IAttributeAccessor)?.SetAttribute("style", "width: 100%; height: 100%;")
            BuildUpdatePanel2Triggers(gridPanel.Triggers)
            Return gridPanel
        End Function

        Private Function BuildBLgrid() As HtmlGenericControl
            Dim div As New HtmlGenericControl("div")
            BLgrid = div
            div.TemplateControl = Me
            div.ID = "BLgrid"
            ' display: flow-root makes this block contain its floated children, and height 77% is
            ' measured against the parent's height. The 2% left margin offsets the grids from the
            ' search block.
            CType(div, IAttributeAccessor).SetAttribute("style", "display: flow-root; margin-top: 18px; margin-left: 2%;" & vbCrLf & Space(12) & "box-sizing: border-box; padding: 0px; height: 77%;")
            Dim parser As IParserAccessor = div
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & Space(12)))
            parser.AddParsedSubObject(BuildUpdatePanel2())
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & Space(8)))
            Return div
        End Function

        ''' <summary>
        ''' Template body for the "DoctorContentPlaceHolder" region. It lays out, in order, an error
        ''' div, the module hidden field, a hidden OP/IP radio bar, the search block and the grid
        ''' block, all inside the "appcontrol" div.
        ''' </summary>
        Private Sub BuildMainContent(ByVal ctrl As Control)
            Dim parser As IParserAccessor = ctrl
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & Space(4) & "<div id=""divErrorMessage"">" & vbCrLf & Space(4) & "</div>" & vbCrLf & Space(4)))
            parser.AddParsedSubObject(BuildHdnModule())
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & Space(4) & "<div id=""appcontrol"">" & vbCrLf &
                Space(8) & "<div id=""DivOPIP"" style=""height: 31px; width: 99%; margin-bottom: 1px; background-color: #AEE4F1;" & vbCrLf &
                Space(12) & "position: absolute; padding-top: 10px; padding-left: 1%; display: none"">" & vbCrLf & Space(12)))
            parser.AddParsedSubObject(BuildOptOP())
            ' The label's "for" must equal OptOP's rendered id for a label click to select the
            ' radio. The id renders with any container prefix unless the containers keep it as
            ' written.
            parser.AddParsedSubObject(New LiteralControl("<label for=""OptOP""" & vbCrLf &
                Space(16) & "style=""font-size: 14px; color: white; font-weight: bold; position: relative;" & vbCrLf &
                Space(16) & "top: -2px; padding-right: 12px; cursor: pointer;"">OP</label>" & vbCrLf & Space(12)))
            parser.AddParsedSubObject(BuildOptIP())
            parser.AddParsedSubObject(New LiteralControl("<label for=""OptIP"" style=""font-size: 14px;" & vbCrLf &
                Space(16) & "color: white; font-weight: bold; position: relative; top: -2px; cursor: pointer;"">IP</label>" & vbCrLf &
                Space(8) & "</div>" & vbCrLf & Space(8)))
            ' The search block goes after the radio bar. The bar is absolutely positioned and
            ' hidden, so showing it overlays the top of the page instead of pushing the search
            ' block down.
            parser.AddParsedSubObject(BuildBLsearch())
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & Space(8)))
            parser.AddParsedSubObject(BuildBLgrid())
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & Space(8) & vbCrLf & Space(4) & "</div>" & vbCrLf))
        End Sub

        ''' <summary>
        ''' Assembles the page. MasterPageFile is set before the content templates are registered,
        ''' and InitializeCulture runs here, so the CurrentCulture used by the data-binding
        ''' conversions is already in place when rows are bound.
        ''' </summary>
        Private Sub BuildControlTree(ByVal target As caredesk_patientsearch_aspx)
            target.Title = ""
            target.MasterPageFile = "~/CareDesk/CareDeskHome.master"
            InitializeCulture()
            ' The names "Masterhead" and "DoctorContentPlaceHolder" must match ContentPlaceHolder
            ' IDs in the master page. A name with no match makes the page fail when the master is
            ' applied.
            AddContentTemplate("Masterhead", New CompiledTemplateBuilder(New BuildTemplateMethod(AddressOf BuildHeadContent)))
            AddContentTemplate("DoctorContentPlaceHolder", New CompiledTemplateBuilder(New BuildTemplateMethod(AddressOf BuildMainContent)))
            ' A page with a master may hold only content templates and whitespace at its top
            ' level. These two line breaks are the only literals added directly to the page.
            Dim parser As IParserAccessor = target
            parser.AddParsedSubObject(New LiteralControl(vbCrLf))
            parser.AddParsedSubObject(New LiteralControl(vbCrLf))
        End Sub

        ''' <summary>
        ''' The base call runs first, then the control tree is built and the file dependencies are
        ''' attached. ValidateInput comes last so the request validation it switches on applies to
        ''' later reads such as Request("DModule") in RenderHeadContent.
        ''' </summary>
        Protected Overrides Sub FrameworkInitialize()
            MyBase.FrameworkInitialize()
            BuildControlTree(Me)
            AddWrappedFileDependencies(fileDependencies)
            ' ValidateInput marks the form, query string and cookies for validation. A value the
            ' platform treats as dangerous raises an HttpRequestValidationException when that
            ' collection is read, not at this point.
            Request.ValidateInput()
        End Sub

        ''' <summary>
        ''' Returns a fixed number that the page framework uses as this page type's hash, for
        ''' example when validating view state. It must stay stable while the page's structure stays
        ''' the same.
        ''' </summary>
        Public Overrides Function GetTypeHashCode() As Integer
            Return 1725861433
        End Function

        ''' <summary>
        ''' Adds no behavior of its own and passes the whole request to the base page pipeline.
        ''' </summary>
        Public Overrides Sub ProcessRequest(ByVal context As HttpContext)
            MyBase.ProcessRequest(context)
        End Sub
#End Region

    End Class
End Namespace
