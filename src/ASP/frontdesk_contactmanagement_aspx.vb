Imports System.Globalization
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.HtmlControls
Imports System.Web.UI.WebControls

Namespace ASP

    Partial Public Class frontdesk_contactmanagement_aspx
        Inherits FrontDesk_switchboard

        ''' <summary>
        ''' The constructor sets only the virtual path. No control exists yet at this point. The
        ''' tree is built later, when the framework calls FrameworkInitialize on this instance, so
        ''' nothing here may touch the control fields.
        ''' </summary>
        Public Sub New()
            ' App-relative URLs such as "~/img/Edit.png" resolve against this path. Changing it
            ' moves where they point.
            Me.AppRelativeVirtualPath = "~/FrontDesk/ContactManagement.aspx"
        End Sub

        ''' <summary>
        ''' Returning False means handlers such as Page_Load are not bound by name, matching
        ''' AutoEventWireup="false". Page events need Handles clauses or AddHandler to run.
        ''' </summary>
        Protected Overrides ReadOnly Property SupportAutoEvents As Boolean
            Get
                ' The value is fixed by the class, so every request served by this page type runs
                ' with name-based event wiring turned off.
                Return False
            End Get
        End Property

        ''' <summary>
        ''' Creates the page's ScriptManager and stores it in the ScriptManger1 field. The form
        ''' builder then adds this same instance right after its opening whitespace literal. Code
        ''' elsewhere in the partial class reaches it through the field.
        ''' </summary>
        Private Function BuildControlScriptManger1() As ScriptManager
            Dim manager As New ScriptManager()
            ' The ScriptManager is added to the form before the UpdateProgress and the
            ' UpdatePanel. Both look it up and throw if the page has none.
            ScriptManger1 = manager
            ' The UpdatePanel and UpdateProgress locate the ScriptManager through the page, not
            ' through this ID. The ID matters only for FindControl and for the name the control
            ' renders under.
            manager.ID = "ScriptManger1"
            Return manager
        End Function

        ''' <summary>
        ''' Template body for the progress display: a single static literal with no server controls,
        ''' so nothing inside it needs binding or can be found by ID. Each time the template is
        ''' instantiated, a new LiteralControl is added to the container passed in.
        ''' </summary>
        Private Sub BuildLoadStatusTemplate(ByVal container As Control)
            Dim parser As IParserAccessor = container
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "            <div class=""divLoadStatus"">" & vbCrLf &
                "                Processing.. Please Wait..." & vbCrLf &
                "            </div>" & vbCrLf &
                "        "))
        End Sub

        ''' <summary>
        ''' Builds the progress display and stores it in the divLoadMessage field. Its content comes
        ''' only from the template below.
        ''' </summary>
        Private Function BuildControldivLoadMessage() As UpdateProgress
            Dim progress As New UpdateProgress()
            divLoadMessage = progress
            ' The CompiledTemplateBuilder defers the call to BuildLoadStatusTemplate until the
            ' UpdateProgress instantiates its ProgressTemplate, not while the tree is being built.
            progress.ProgressTemplate = New CompiledTemplateBuilder(New BuildTemplateMethod(AddressOf BuildLoadStatusTemplate))
            progress.ID = "divLoadMessage"
            Return progress
        End Function

        ''' <summary>
        ''' First of four hidden inputs placed at the top of DivLeftSelection. HtmlInputHidden reads
        ''' its value back from the posted form by name, so whatever client script writes into it
        ''' arrives in Value on the next postback.
        ''' </summary>
        Private Function BuildControlhidHeight() As HtmlInputHidden
            Dim hidden As New HtmlInputHidden()
            hidHeight = hidden
            Dim attributes As IAttributeAccessor = hidden
            attributes.SetAttribute("type", "hidden")
            hidden.ID = "hidHeight"
            Return hidden
        End Function

        ''' <summary>
        ''' hidEdit takes the same steps as hidHeight and then also sets an empty starting Value.
        ''' hidGrpEdit and hdCon_Code below repeat the same pattern.
        ''' </summary>
        Private Function BuildControlhidEdit() As HtmlInputHidden
            Dim hidden As New HtmlInputHidden()
            hidEdit = hidden
            Dim attributes As IAttributeAccessor = hidden
            attributes.SetAttribute("type", "hidden")
            hidden.ID = "hidEdit"
            ' The hidden inputs start empty. They sit inside UpdatePanel1, so their current values
            ' post back with every async postback and come back as the server rendered them.
            hidden.Value = ""
            Return hidden
        End Function

        Private Function BuildControlhidGrpEdit() As HtmlInputHidden
            Dim hidden As New HtmlInputHidden()
            hidGrpEdit = hidden
            Dim attributes As IAttributeAccessor = hidden
            attributes.SetAttribute("type", "hidden")
            hidden.ID = "hidGrpEdit"
            hidden.Value = ""
            Return hidden
        End Function

        ''' <summary>
        ''' A single page-level hidden input. It differs from the per-row hidcno fields in
        ''' grdContacts, each of which holds the CON_CODE of one row as set during binding.
        ''' </summary>
        Private Function BuildControlhdCon_Code() As HtmlInputHidden
            Dim hidden As New HtmlInputHidden()
            hdCon_Code = hidden
            Dim attributes As IAttributeAccessor = hidden
            attributes.SetAttribute("type", "hidden")
            hidden.ID = "hdCon_Code"
            hidden.Value = ""
            Return hidden
        End Function

        ''' <summary>
        ''' Provider name search box. Its rendered name comes from UniqueID, which equals the ID
        ''' here because no naming container below the page encloses it. The posted value therefore
        ''' arrives under the key txtProviderName.
        ''' </summary>
        Private Function BuildControltxtProviderName() As HtmlInputText
            Dim input As New HtmlInputText()
            txtProviderName = input
            Dim attributes As IAttributeAccessor = input
            attributes.SetAttribute("type", "text")
            ' input_single is the class shared by every single-line text box on the page. Search
            ' boxes and dialog boxes differ only by the added Mandatory class.
            attributes.SetAttribute("class", "input_single")
            attributes.SetAttribute("placeholder", "Provider Name")
            ' pasteable is not a standard HTML attribute. The browser ignores it, and it has an
            ' effect only if client script looks for it.
            attributes.SetAttribute("pasteable", "")
            input.Name = "txtProviderName"
            input.ID = "txtProviderName"
            ' The autofocus attribute puts the cursor in the provider name box when the page first
            ' loads.
            attributes.SetAttribute("autofocus", "")
            input.Value = ""
            ' The search box takes up to 500 characters in the browser, twice the 250 allowed in
            ' the location search box below.
            input.MaxLength = 500
            ' autocomplete="off" keeps the browser from offering earlier entries for this box.
            attributes.SetAttribute("autocomplete", "off")
            Return input
        End Function

        ''' <summary>
        ''' Location search box, built like the provider name box but without autofocus or
        ''' autocomplete="off". The browser may therefore offer earlier entries here.
        ''' </summary>
        Private Function BuildControltxtLocation() As HtmlInputText
            Dim input As New HtmlInputText()
            txtLocation = input
            Dim attributes As IAttributeAccessor = input
            attributes.SetAttribute("type", "text")
            attributes.SetAttribute("class", "input_single")
            attributes.SetAttribute("pasteable", "")
            input.Name = "txtLocation"
            input.ID = "txtLocation"
            attributes.SetAttribute("placeholder", "Location")
            input.Value = ""
            input.MaxLength = 250
            Return input
        End Function

        ''' <summary>
        ''' Starts with no options. A select without options sends nothing on submit, so the posted
        ''' form has no entry for it until options exist.
        ''' </summary>
        Private Function BuildControlcmbSerGroup() As HtmlSelect
            Dim combo As New HtmlSelect()
            cmbSerGroup = combo
            Dim attributes As IAttributeAccessor = combo
            ' W93 is added to input_single2 here and on the status select, so both selects in the
            ' search panel carry the same pair of classes.
            attributes.SetAttribute("class", "input_single2 W93")
            combo.ID = "cmbSerGroup"
            combo.Name = "cmbSerGroup"
            Return combo
        End Function

        ''' <summary>
        ''' Active item for the search status select. Each select on the page gets its own ListItem
        ''' pair from its own builder methods. Marking an item Selected in one list therefore does
        ''' not touch another list.
        ''' </summary>
        Private Function BuildMainSearchActiveItem() As ListItem
            Dim item As New ListItem()
            item.Value = "Y"
            item.Text = "Active"
            Return item
        End Function

        Private Function BuildMainSearchInactiveItem() As ListItem
            Dim item As New ListItem()
            item.Value = "N"
            item.Text = "Inactive"
            Return item
        End Function

        ''' <summary>
        ''' Active ("Y") is the first option. With no item marked selected, the browser shows and
        ''' posts the first option, so searches default to active contacts.
        ''' </summary>
        Private Function BuildControlcmbStatusMainSearch() As HtmlSelect
            Dim combo As New HtmlSelect()
            cmbStatusMainSearch = combo
            Dim attributes As IAttributeAccessor = combo
            attributes.SetAttribute("class", "input_single2 W93")
            combo.ID = "cmbStatusMainSearch"
            combo.Name = "cmbStatusMainSearch"
            ' HtmlSelect accepts ListItem children through AddParsedSubObject and appends them to
            ' Items in call order, which puts Y at index 0 and N at index 1. A child of any other
            ' type makes this call throw.
            Dim parser As IParserAccessor = combo
            parser.AddParsedSubObject(BuildMainSearchActiveItem())
            parser.AddParsedSubObject(BuildMainSearchInactiveItem())
            Return combo
        End Function

        ''' <summary>
        ''' The only Button control on the page, and the control named by UpdatePanel1's Click
        ''' trigger. Its ID must stay btnContactSearch for that trigger to find it.
        ''' </summary>
        Private Function BuildControlbtnContactSearch() As Button
            Dim searchButton As New Button()
            btnContactSearch = searchButton
            ' The stylesheet skin is applied first and the explicit settings after it. These
            ' values therefore win over any Button skin in a stylesheet theme.
            searchButton.ApplyStyleSheetSkin(Me)
            ' The ID is set after the skin is applied, so no skin can change the ID the trigger
            ' looks for.
            searchButton.ID = "btnContactSearch"
            searchButton.CssClass = "NewButton"
            searchButton.Text = "Search[Alt+R]"
            ' Submit behaviour renders type="submit". This is the first submit-type control in the
            ' form, so pressing Enter in a search field submits through this button.
            searchButton.UseSubmitBehavior = True
            Dim attributes As IAttributeAccessor = searchButton
            attributes.SetAttribute("Style", "width: 100px; height: 30px;")
            ' Renders accesskey="R". Most Windows browsers fire it with Alt+R, matching the button
            ' text. The clear button pairs with Alt+C the same way.
            searchButton.AccessKey = "R"
            searchButton.ToolTip = "Patient Search"
            Return searchButton
        End Function

        ''' <summary>
        ''' Clear button, an HtmlInputButton of type button, so the browser does not submit the form
        ''' when it is clicked. HtmlInputButton renders a postback onclick only when its ServerClick
        ''' event has a handler attached on the server.
        ''' </summary>
        Private Function BuildControlbtnClear() As HtmlInputButton
            Dim clearButton As New HtmlInputButton()
            btnClear = clearButton
            Dim attributes As IAttributeAccessor = clearButton
            attributes.SetAttribute("type", "button")
            clearButton.ID = "btnClear"
            attributes.SetAttribute("class", "NewButton")
            ' The line break inside the style value is whitespace to CSS, so the declarations
            ' still parse as one list.
            attributes.SetAttribute("style", "width: 100px;" & vbCrLf & "                                height: 30px; left: 13px; float: right; margin-right: 10px;")
            ' HtmlInputButton has no AccessKey property. The access key is therefore written as a
            ' raw attribute here, while the search button uses the Button property.
            attributes.SetAttribute("accesskey", "c")
            attributes.SetAttribute("title", "Click for Clear")
            clearButton.Value = "Clear[Alt+C]"
            Return clearButton
        End Function

        ''' <summary>
        ''' Search panel: static HTML literals interleaved with four hidden inputs, two text boxes,
        ''' two selects and two buttons, added in the order they render.
        ''' </summary>
        Private Function BuildControlPatientSearch() As HtmlGenericControl
            Dim panel As New HtmlGenericControl("div")
            PatientSearch = panel
            panel.TemplateControl = Me
            panel.ID = "PatientSearch"
            Dim attributes As IAttributeAccessor = panel
            ' The negative top margin pulls the panel 20 px up into the space above it. The 8 px
            ' padding and border-box sizing keep the 100% width from overflowing its parent.
            attributes.SetAttribute("style", "color: #000; height: 100%; width: 100%;" & vbCrLf & "                    box-sizing: border-box; padding: 8px; margin-top: -20px;")
            Dim parser As IParserAccessor = panel
            ' Opens DivLeftSelection. Its closing tag is in the last literal of this method, so
            ' every control added in between renders inside it.
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "                    <div id=""DivLeftSelection"" class=""LGBorder"" style=""width: 100%; margin-top: 14px;" & vbCrLf &
                "                        background-color: rgba(133, 133, 133, 0.04); height: 100%;"">" & vbCrLf &
                "                        "))
            ' The four hidden inputs come first, ahead of any visible field, so they add nothing
            ' to the layout and are skipped in tab order.
            parser.AddParsedSubObject(BuildControlhidHeight())
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "                        "))
            parser.AddParsedSubObject(BuildControlhidEdit())
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "                        "))
            parser.AddParsedSubObject(BuildControlhidGrpEdit())
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "                        "))
            parser.AddParsedSubObject(BuildControlhdCon_Code())
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "                        <div class=""input_div marginp"">" & vbCrLf &
                "                            <p>" & vbCrLf &
                "                                Provider Name" & vbCrLf &
                "                            </p>" & vbCrLf &
                "                            "))
            ' Each visible field sits in its own input_div block under a paragraph caption. Only
            ' the provider name block also carries the marginp class.
            parser.AddParsedSubObject(BuildControltxtProviderName())
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "                        </div>" & vbCrLf &
                "                        <div class=""input_div"">" & vbCrLf &
                "                            <p>" & vbCrLf &
                "                                Location" & vbCrLf &
                "                            </p>" & vbCrLf &
                "                            "))
            parser.AddParsedSubObject(BuildControltxtLocation())
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "                        </div>" & vbCrLf &
                "                        <div class=""input_div"">" & vbCrLf &
                "                            <p>" & vbCrLf &
                "                                Contacts Group" & vbCrLf &
                "                            </p>" & vbCrLf &
                "                            "))
            ' The group select goes between Location and Status. At render time it still has no
            ' options unless code fills it before then.
            parser.AddParsedSubObject(BuildControlcmbSerGroup())
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "                        </div>" & vbCrLf &
                "                        <div class=""input_div"">" & vbCrLf &
                "                            <p>" & vbCrLf &
                "                                Status" & vbCrLf &
                "                            </p>" & vbCrLf &
                "                            "))
            parser.AddParsedSubObject(BuildControlcmbStatusMainSearch())
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "                        </div>" & vbCrLf &
                "                        "))
            ' The search button follows the status select directly. In tab order it therefore
            ' comes after all four search fields and before the clear button.
            parser.AddParsedSubObject(BuildControlbtnContactSearch())
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "                            "))
            parser.AddParsedSubObject(BuildControlbtnClear())
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "                    </div>" & vbCrLf &
                "                "))
            Return panel
        End Function

        ''' <summary>
        ''' Rows of grdContacts render 25 px tall. The export grid's row style uses the same height.
        ''' </summary>
        Private Sub BuildContactsRowStyle(ByVal rowStyle As TableItemStyle)
            rowStyle.Height = New Unit(25.0R, UnitType.Pixel)
        End Sub

        ''' <summary>
        ''' In NumericFirstLast mode the pager draws numbered page links and can add First and Last
        ''' links at the ends, captioned from FirstPageText and LastPageText.
        ''' </summary>
        Private Sub BuildContactsPagerSettings(ByVal settings As PagerSettings)
            settings.Mode = PagerButtons.NumericFirstLast
            settings.FirstPageText = "First"
            settings.NextPageText = "Next"
            settings.PreviousPageText = "Prev."
            settings.LastPageText = "Last"
        End Sub

        ''' <summary>
        ''' The pgr class goes on the pager row, so its look comes from the stylesheet rather than
        ''' from style properties set here.
        ''' </summary>
        Private Sub BuildContactsPagerStyle(ByVal pagerStyle As TableItemStyle)
            pagerStyle.CssClass = "pgr"
        End Sub

        ''' <summary>
        ''' Builds a new serial literal each time the serial template is instantiated, once per data
        ''' row. The DataBinding handler fills its one bound slot.
        ''' </summary>
        Private Function BuildContactsSerialLiteral() As DataBoundLiteralControl
            ' Two static strings around one bound slot render as static 0, then bound 0, then
            ' static 1. For row 13 that is a line break, "13", then another line break.
            Dim literal As New DataBoundLiteralControl(2, 1)
            literal.TemplateControl = Me
            literal.SetStaticString(0, vbCrLf & "                                        ")
            literal.SetStaticString(1, vbCrLf & "                                        ")
            ' DataBoundLiteralControl keeps its bound strings in view state. After a postback that
            ' does not rebind the grid, each row therefore still shows the number from the last
            ' binding.
            AddHandler literal.DataBinding, AddressOf DataBindContactsSerialLiteral
            Return literal
        End Function

        ''' <summary>
        ''' Numbers each row from the grid's binding container rather than from the data item, so
        ''' the data source needs no field for it.
        ''' </summary>
        Public Sub DataBindContactsSerialLiteral(ByVal sender As Object, ByVal e As EventArgs)
            Dim literal As DataBoundLiteralControl = CType(sender, DataBoundLiteralControl)
            ' Both casts assume the literal sits inside a data item container. Placed elsewhere,
            ' the cast throws InvalidCastException, or the next line fails with a null reference
            ' if BindingContainer is Nothing.
            Dim container As IDataItemContainer = CType(literal.BindingContainer, IDataItemContainer)
            ' DataItemIndex counts across the whole data source, so numbering continues from page
            ' to page. With PageSize 10, the third row on page 2 shows 13 (index 12 plus one).
            literal.SetDataBoundString(0, Convert.ToString(container.DataItemIndex + 1, CultureInfo.CurrentCulture))
        End Sub

        ''' <summary>
        ''' Every row gets a HiddenField with the ID hidcno. The row is a naming container, so the
        ''' rendered names differ from row to row, while FindControl("hidcno") on a single row still
        ''' returns that row's field.
        ''' </summary>
        Private Function BuildContactsCodeHidden() As HiddenField
            Dim hidden As New HiddenField()
            hidden.TemplateControl = Me
            hidden.ID = "hidcno"
            AddHandler hidden.DataBinding, AddressOf DataBindingContactsCodeHidden
            Return hidden
        End Function

        ''' <summary>
        ''' Me.Eval reads the current item from the page's data-binding context. That context is set
        ''' only while the grid binds a row, and Eval throws InvalidOperationException if it is
        ''' called at any other time.
        ''' </summary>
        Public Sub DataBindingContactsCodeHidden(ByVal sender As Object, ByVal e As EventArgs)
            Dim hidden As HiddenField = CType(sender, HiddenField)
            ' Page.Eval reads from the data item currently being bound, here the contact row.
            ' Convert.ToString turns DBNull and Nothing into an empty string, so a missing
            ' CON_CODE leaves the field empty instead of failing. The value posts back with the
            ' form, so a row's contact key can be read through FindControl("hidcno") on that row.
            hidden.Value = Convert.ToString(Me.Eval("CON_CODE"), CultureInfo.CurrentCulture)
        End Sub

        ''' <summary>
        ''' Puts the serial literal and the hidden CON_CODE field into the same cell. Column 0
        ''' therefore carries both the visible row number and the row key, with the literal at index
        ''' 0 of the cell's Controls and hidcno at index 1.
        ''' </summary>
        Private Sub BuildContactsSerialTemplate(ByVal container As Control)
            Dim parser As IParserAccessor = container
            parser.AddParsedSubObject(BuildContactsSerialLiteral())
            parser.AddParsedSubObject(BuildContactsCodeHidden())
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "                                    "))
        End Sub

        ''' <summary>
        ''' Column 0 of grdContacts. The builder calls BuildContactsSerialTemplate once for each
        ''' data row the grid creates.
        ''' </summary>
        Private Function BuildContactsSerialField() As TemplateField
            Dim field As New TemplateField()
            ' Passing Nothing as the extract method gives one-way binding only. Values shown
            ' through Eval are never pulled back out of the row by the grid's update handling.
            field.ItemTemplate = New CompiledBindableTemplateBuilder(New BuildTemplateMethod(AddressOf BuildContactsSerialTemplate), Nothing)
            field.HeaderText = "Sl#"
            Return field
        End Function

        Private Sub BuildContactsGroupCodeHeaderStyle(ByVal headerStyle As TableItemStyle)
            headerStyle.HorizontalAlign = HorizontalAlign.Left
        End Sub

        Private Sub BuildContactsGroupCodeItemStyle(ByVal itemStyle As TableItemStyle)
            itemStyle.HorizontalAlign = HorizontalAlign.Left
        End Sub

        ''' <summary>
        ''' Column 1 of grdContacts, bound to CGN_CODE. Its header text "contactGROUPno" is the key
        ''' for any lookup of this column by header.
        ''' </summary>
        Private Function BuildContactsGroupCodeField() As BoundField
            Dim field As New BoundField()
            field.DataField = "CGN_CODE"
            field.HeaderText = "contactGROUPno"
            field.HeaderStyle.CssClass = "hideit"
            field.ItemStyle.CssClass = "hideit"
            field.HeaderStyle.HorizontalAlign = HorizontalAlign.Left
            field.ItemStyle.HorizontalAlign = HorizontalAlign.Left
            ' Visible = False keeps this column out of the HTML entirely, so the hideit class and
            ' the alignments have no visible effect while it stays False. The field still counts
            ' in Columns and its cell still exists in each row. Columns(2) is therefore Provider
            ' Name, and cell positions stay stable.
            field.Visible = False
            ' These style builders run after the CssClass settings above and change only
            ' alignment, so the hideit classes stay in place.
            BuildContactsGroupCodeHeaderStyle(field.HeaderStyle)
            BuildContactsGroupCodeItemStyle(field.ItemStyle)
            Return field
        End Function

        ''' <summary>
        ''' Builds one Label per row. Every row's label has the ID lblProviderName, and the row's
        ''' naming container keeps them apart, so code reads a given row's label with FindControl on
        ''' that row.
        ''' </summary>
        Private Function BuildProviderNameLabel() As Label
            Dim nameLabel As New Label()
            nameLabel.TemplateControl = Me
            nameLabel.ApplyStyleSheetSkin(Me)
            nameLabel.ID = "lblProviderName"
            Dim attributes As IAttributeAccessor = nameLabel
            attributes.SetAttribute("class", "spnPatientName")
            AddHandler nameLabel.DataBinding, AddressOf DataBindingProviderNameLabel
            Return nameLabel
        End Function

        ''' <summary>
        ''' Label stores Text in view state. After a postback that does not rebind the grid, each
        ''' row still shows the name it was bound with.
        ''' </summary>
        Public Sub DataBindingProviderNameLabel(ByVal sender As Object, ByVal e As EventArgs)
            Dim nameLabel As Label = CType(sender, Label)
            ' A null COC_NAME renders as an empty label, not an error, for the same
            ' Convert.ToString reason.
            nameLabel.Text = Convert.ToString(Me.Eval("COC_NAME"), CultureInfo.CurrentCulture)
        End Sub

        ''' <summary>
        ''' Surrounds the label with two whitespace literals, so the cell holds three controls with
        ''' the label at index 1 of the cell's Controls.
        ''' </summary>
        Private Sub BuildProviderNameTemplate(ByVal container As Control)
            Dim parser As IParserAccessor = container
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "                                        "))
            parser.AddParsedSubObject(BuildProviderNameLabel())
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "                                    "))
        End Sub

        Private Sub BuildProviderNameHeaderStyle(ByVal headerStyle As TableItemStyle)
            headerStyle.HorizontalAlign = HorizontalAlign.Left
        End Sub

        Private Sub BuildProviderNameItemStyle(ByVal itemStyle As TableItemStyle)
            itemStyle.HorizontalAlign = HorizontalAlign.Left
            ' Of grdContacts' columns, only the Provider Name, Contact Person, Address and
            ' Alternative Contact cells get these two classes. The bound Phone, Mobile, Email and
            ' Location cells get left alignment alone.
            itemStyle.CssClass = "PInfoTd wrapcontent"
        End Sub

        ''' <summary>
        ''' Column 2 of grdContacts. As a TemplateField, its cell holds a Label that can be found by
        ''' ID instead of plain text.
        ''' </summary>
        Private Function BuildProviderNameField() As TemplateField
            Dim field As New TemplateField()
            field.ItemTemplate = New CompiledBindableTemplateBuilder(New BuildTemplateMethod(AddressOf BuildProviderNameTemplate), Nothing)
            field.HeaderText = "Provider Name"
            BuildProviderNameHeaderStyle(field.HeaderStyle)
            BuildProviderNameItemStyle(field.ItemStyle)
            Return field
        End Function

        ''' <summary>
        ''' Contact person label, built the same way as the provider name label but with the ID
        ''' lblContactPerson.
        ''' </summary>
        Private Function BuildContactPersonLabel() As Label
            Dim personLabel As New Label()
            personLabel.TemplateControl = Me
            personLabel.ApplyStyleSheetSkin(Me)
            personLabel.ID = "lblContactPerson"
            Dim attributes As IAttributeAccessor = personLabel
            attributes.SetAttribute("class", "spnPatientName")
            AddHandler personLabel.DataBinding, AddressOf DataBindingContactPersonLabel
            Return personLabel
        End Function

        Public Sub DataBindingContactPersonLabel(ByVal sender As Object, ByVal e As EventArgs)
            Dim personLabel As Label = CType(sender, Label)
            ' Same rule for COC_CONTACTPERSON: null becomes an empty label.
            personLabel.Text = Convert.ToString(Me.Eval("COC_CONTACTPERSON"), CultureInfo.CurrentCulture)
        End Sub

        ''' <summary>
        ''' Same three-control cell layout as the provider name column, so lblContactPerson also
        ''' sits at index 1.
        ''' </summary>
        Private Sub BuildContactPersonTemplate(ByVal container As Control)
            Dim parser As IParserAccessor = container
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "                                        "))
            parser.AddParsedSubObject(BuildContactPersonLabel())
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "                                    "))
        End Sub

        Private Sub BuildContactPersonHeaderStyle(ByVal headerStyle As TableItemStyle)
            headerStyle.HorizontalAlign = HorizontalAlign.Left
        End Sub

        Private Sub BuildContactPersonItemStyle(ByVal itemStyle As TableItemStyle)
            itemStyle.HorizontalAlign = HorizontalAlign.Left
            itemStyle.CssClass = "PInfoTd wrapcontent"
        End Sub

        ''' <summary>
        ''' Column 3 of grdContacts.
        ''' </summary>
        Private Function BuildContactPersonField() As TemplateField
            Dim field As New TemplateField()
            field.ItemTemplate = New CompiledBindableTemplateBuilder(New BuildTemplateMethod(AddressOf BuildContactPersonTemplate), Nothing)
            field.HeaderText = "Contact Person"
            BuildContactPersonHeaderStyle(field.HeaderStyle)
            BuildContactPersonItemStyle(field.ItemStyle)
            Return field
        End Function

        Private Sub BuildPhoneHeaderStyle(ByVal headerStyle As TableItemStyle)
            headerStyle.HorizontalAlign = HorizontalAlign.Left
        End Sub

        Private Sub BuildPhoneItemStyle(ByVal itemStyle As TableItemStyle)
            itemStyle.HorizontalAlign = HorizontalAlign.Left
        End Sub

        ''' <summary>
        ''' Column 4 of grdContacts. As a plain BoundField, the cell's text is COC_PHONE,
        ''' HTML-encoded because HtmlEncode defaults to True, and the cell holds no control for
        ''' FindControl to return.
        ''' </summary>
        Private Function BuildPhoneField() As BoundField
            Dim field As New BoundField()
            ' The bound data must expose COC_PHONE, or binding throws an HttpException that names
            ' the missing field. Each BoundField in both grids has the same rule for its own field
            ' name.
            field.DataField = "COC_PHONE"
            field.HeaderText = "Phone"
            field.HeaderStyle.HorizontalAlign = HorizontalAlign.Left
            field.ItemStyle.HorizontalAlign = HorizontalAlign.Left
            BuildPhoneHeaderStyle(field.HeaderStyle)
            BuildPhoneItemStyle(field.ItemStyle)
            Return field
        End Function

        Private Sub BuildMobileHeaderStyle(ByVal headerStyle As TableItemStyle)
            headerStyle.HorizontalAlign = HorizontalAlign.Left
        End Sub

        Private Sub BuildMobileItemStyle(ByVal itemStyle As TableItemStyle)
            itemStyle.HorizontalAlign = HorizontalAlign.Left
        End Sub

        ''' <summary>
        ''' Column 5 of grdContacts, bound to COC_MOBILE, with the same encoding and missing-field
        ''' rules as the phone column.
        ''' </summary>
        Private Function BuildMobileField() As BoundField
            Dim field As New BoundField()
            field.DataField = "COC_MOBILE"
            field.HeaderText = "Mobile"
            field.HeaderStyle.HorizontalAlign = HorizontalAlign.Left
            field.ItemStyle.HorizontalAlign = HorizontalAlign.Left
            BuildMobileHeaderStyle(field.HeaderStyle)
            BuildMobileItemStyle(field.ItemStyle)
            Return field
        End Function

        Private Sub BuildEmailHeaderStyle(ByVal headerStyle As TableItemStyle)
            headerStyle.HorizontalAlign = HorizontalAlign.Left
        End Sub

        Private Sub BuildEmailItemStyle(ByVal itemStyle As TableItemStyle)
            itemStyle.HorizontalAlign = HorizontalAlign.Left
        End Sub

        ''' <summary>
        ''' Column 6 of grdContacts, bound to COC_EMAIL.
        ''' </summary>
        Private Function BuildEmailField() As BoundField
            Dim field As New BoundField()
            field.DataField = "COC_EMAIL"
            field.HeaderText = "Email"
            field.HeaderStyle.HorizontalAlign = HorizontalAlign.Left
            field.ItemStyle.HorizontalAlign = HorizontalAlign.Left
            BuildEmailHeaderStyle(field.HeaderStyle)
            BuildEmailItemStyle(field.ItemStyle)
            Return field
        End Function

        Private Sub BuildLocationHeaderStyle(ByVal headerStyle As TableItemStyle)
            headerStyle.HorizontalAlign = HorizontalAlign.Left
        End Sub

        Private Sub BuildLocationItemStyle(ByVal itemStyle As TableItemStyle)
            itemStyle.HorizontalAlign = HorizontalAlign.Left
        End Sub

        ''' <summary>
        ''' Column 7 of grdContacts, bound to COC_LOCATION.
        ''' </summary>
        Private Function BuildLocationField() As BoundField
            Dim field As New BoundField()
            field.DataField = "COC_LOCATION"
            field.HeaderText = "Location"
            field.HeaderStyle.HorizontalAlign = HorizontalAlign.Left
            field.ItemStyle.HorizontalAlign = HorizontalAlign.Left
            BuildLocationHeaderStyle(field.HeaderStyle)
            BuildLocationItemStyle(field.ItemStyle)
            Return field
        End Function

        ''' <summary>
        ''' Address label for each row, with the ID lblAddress, built like the other template-column
        ''' labels.
        ''' </summary>
        Private Function BuildAddressLabel() As Label
            Dim addressLabel As New Label()
            addressLabel.TemplateControl = Me
            addressLabel.ApplyStyleSheetSkin(Me)
            addressLabel.ID = "lblAddress"
            Dim attributes As IAttributeAccessor = addressLabel
            attributes.SetAttribute("class", "spnPatientName")
            AddHandler addressLabel.DataBinding, AddressOf DataBindingAddressLabel
            Return addressLabel
        End Function

        Public Sub DataBindingAddressLabel(ByVal sender As Object, ByVal e As EventArgs)
            Dim addressLabel As Label = CType(sender, Label)
            ' Same rule for COC_ADDRESS: null becomes an empty label.
            addressLabel.Text = Convert.ToString(Me.Eval("COC_ADDRESS"), CultureInfo.CurrentCulture)
        End Sub

        Private Sub BuildAddressTemplate(ByVal container As Control)
            Dim parser As IParserAccessor = container
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "                                        "))
            parser.AddParsedSubObject(BuildAddressLabel())
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "                                    "))
        End Sub

        Private Sub BuildAddressHeaderStyle(ByVal headerStyle As TableItemStyle)
            headerStyle.HorizontalAlign = HorizontalAlign.Left
        End Sub

        Private Sub BuildAddressItemStyle(ByVal itemStyle As TableItemStyle)
            itemStyle.HorizontalAlign = HorizontalAlign.Left
            itemStyle.CssClass = "PInfoTd wrapcontent"
        End Sub

        ''' <summary>
        ''' Column 8 of grdContacts. It is a template column like Provider Name, so the address is
        ''' read from lblAddress rather than from the cell text.
        ''' </summary>
        Private Function BuildAddressField() As TemplateField
            Dim field As New TemplateField()
            field.ItemTemplate = New CompiledBindableTemplateBuilder(New BuildTemplateMethod(AddressOf BuildAddressTemplate), Nothing)
            field.HeaderText = "Address"
            BuildAddressHeaderStyle(field.HeaderStyle)
            BuildAddressItemStyle(field.ItemStyle)
            Return field
        End Function

        ''' <summary>
        ''' Alternative contact label for each row, with the ID lblAltContact.
        ''' </summary>
        Private Function BuildAltContactLabel() As Label
            Dim altLabel As New Label()
            altLabel.TemplateControl = Me
            altLabel.ApplyStyleSheetSkin(Me)
            altLabel.ID = "lblAltContact"
            Dim attributes As IAttributeAccessor = altLabel
            attributes.SetAttribute("class", "spnPatientName")
            AddHandler altLabel.DataBinding, AddressOf DataBindingAltContactLabel
            Return altLabel
        End Function

        Public Sub DataBindingAltContactLabel(ByVal sender As Object, ByVal e As EventArgs)
            Dim altLabel As Label = CType(sender, Label)
            ' Same rule for COC_ALTCONTACT: null becomes an empty label.
            altLabel.Text = Convert.ToString(Me.Eval("COC_ALTCONTACT"), CultureInfo.CurrentCulture)
        End Sub

        Private Sub BuildAltContactTemplate(ByVal container As Control)
            Dim parser As IParserAccessor = container
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "                                        "))
            parser.AddParsedSubObject(BuildAltContactLabel())
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "                                    "))
        End Sub

        Private Sub BuildAltContactHeaderStyle(ByVal headerStyle As TableItemStyle)
            headerStyle.HorizontalAlign = HorizontalAlign.Left
        End Sub

        Private Sub BuildAltContactItemStyle(ByVal itemStyle As TableItemStyle)
            itemStyle.HorizontalAlign = HorizontalAlign.Left
            itemStyle.CssClass = "PInfoTd wrapcontent"
        End Sub

        ''' <summary>
        ''' Column 9 of grdContacts, the last data column before the edit button.
        ''' </summary>
        Private Function BuildAltContactField() As TemplateField
            Dim field As New TemplateField()
            field.ItemTemplate = New CompiledBindableTemplateBuilder(New BuildTemplateMethod(AddressOf BuildAltContactTemplate), Nothing)
            field.HeaderText = "Alternative Contact"
            BuildAltContactHeaderStyle(field.HeaderStyle)
            BuildAltContactItemStyle(field.ItemStyle)
            Return field
        End Function

        ''' <summary>
        ''' Edit button for each row of grdContacts. An ImageButton renders as input type="image",
        ''' which submits the form when clicked and raises the grid's RowCommand on the server.
        ''' </summary>
        Private Function BuildContactsEditImage() As ImageButton
            Dim editImage As New ImageButton()
            editImage.TemplateControl = Me
            editImage.ApplyStyleSheetSkin(Me)
            editImage.ID = "imgEdit"
            ' NewButton is the class every button on the page carries, both server and static.
            editImage.CssClass = "NewButton"
            ' The command name is "Edit1", not "Edit". GridView treats "Edit" as its built-in edit
            ' command: it puts the row into edit mode and raises RowEditing. "Edit1" reaches only
            ' RowCommand, with the row position in CommandArgument.
            editImage.CommandName = "Edit1"
            Dim attributes As IAttributeAccessor = editImage
            attributes.SetAttribute("title", "Edit Contacts")
            editImage.ImageUrl = "~/img/Edit.png"
            ' The inline !important rules remove margin and padding even where a stylesheet rule
            ' for the NewButton class sets them.
            attributes.SetAttribute("Style", "margin: 0 !important; padding: 0 !important;")
            AddHandler editImage.DataBinding, AddressOf DataBindingContactsEditImage
            Return editImage
        End Function

        ''' <summary>
        ''' The CommandArgument is kept in the button's view state, so it survives postbacks that do
        ''' not rebind. A RowCommand handler gets it back as a string to parse.
        ''' </summary>
        Public Sub DataBindingContactsEditImage(ByVal sender As Object, ByVal e As EventArgs)
            Dim editImage As ImageButton = CType(sender, ImageButton)
            Dim container As IDataItemContainer = CType(editImage.BindingContainer, IDataItemContainer)
            ' RowIndex counts rows on the current page only, 0 to 9 with PageSize 10. The third
            ' row on page 2 gets "2", not "12". grdContacts.Rows(2) finds that row as is, but
            ' reaching the item in the whole result needs PageIndex * PageSize added (2 + 1 * 10 =
            ' 12).
            editImage.CommandArgument = Convert.ToString(CType(container, GridViewRow).RowIndex, CultureInfo.CurrentCulture)
        End Sub

        Private Sub BuildContactsEditTemplate(ByVal container As Control)
            Dim parser As IParserAccessor = container
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "                                        "))
            parser.AddParsedSubObject(BuildContactsEditImage())
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "                                    "))
        End Sub

        ''' <summary>
        ''' Column 10 of grdContacts. It has no HeaderText, so its header cell is empty. The grid
        ''' applies ControlStyle to the WebControls in the column's cells, which sizes the
        ''' ImageButton to 15 by 15 pixels.
        ''' </summary>
        Private Function BuildContactsEditField() As TemplateField
            Dim field As New TemplateField()
            field.ItemTemplate = New CompiledBindableTemplateBuilder(New BuildTemplateMethod(AddressOf BuildContactsEditTemplate), Nothing)
            field.ControlStyle.Height = New Unit(15.0R, UnitType.Pixel)
            field.ControlStyle.Width = New Unit(15.0R, UnitType.Pixel)
            Return field
        End Function

        ''' <summary>
        ''' Column order fixes the cell indexes: 0 Sl#, 1 CGN_CODE, 2 Provider Name, 3 Contact
        ''' Person, 4 Phone, 5 Mobile, 6 Email, 7 Location, 8 Address, 9 Alternative Contact, 10
        ''' edit. Code that reads row.Cells(n) depends on this order, so inserting a column moves
        ''' every index after it.
        ''' </summary>
        Private Sub BuildContactsColumns(ByVal columns As DataControlFieldCollection)
            columns.Add(BuildContactsSerialField())
            columns.Add(BuildContactsGroupCodeField())
            columns.Add(BuildProviderNameField())
            columns.Add(BuildContactPersonField())
            columns.Add(BuildPhoneField())
            columns.Add(BuildMobileField())
            columns.Add(BuildEmailField())
            columns.Add(BuildLocationField())
            columns.Add(BuildAddressField())
            columns.Add(BuildAltContactField())
            columns.Add(BuildContactsEditField())
        End Sub

        ''' <summary>
        ''' Results grid, stored in grdContacts. Its columns come only from BuildContactsColumns.
        ''' </summary>
        Private Function BuildControlgrdContacts() As GridView
            Dim grid As New GridView()
            grdContacts = grid
            ' Same order as the button: skin first, so the grid settings below override the skin.
            grid.ApplyStyleSheetSkin(Me)
            grid.ID = "grdContacts"
            ' The export grid carries the same three classes, so both grids share their stylesheet
            ' rules.
            grid.CssClass = "CommonTable dataTable grdPatient"
            grid.BorderStyle = BorderStyle.None
            ' With CellSpacing 0 the table renders with border-collapse: collapse, so neighbouring
            ' cell borders from the stylesheet merge into one line.
            grid.CellSpacing = 0
            grid.CellPadding = 4
            ' When paging a DataSource assigned in code rather than through DataSourceID, GridView
            ' throws an HttpException if PageIndexChanging fires with no handler attached.
            grid.AllowPaging = True
            ' With automatic columns off, only the eleven columns added below render, and any
            ' other fields in the data source are ignored.
            grid.AutoGenerateColumns = False
            ' Ten rows per page. The serial column and the edit button's CommandArgument both
            ' depend on this size, as the examples in their binding handlers show.
            grid.PageSize = 10
            ' The grid draws no lines between cells of its own, so any such lines come from the
            ' CssClass rules.
            grid.GridLines = GridLines.None
            ' The 100% width fills divPatientGrid. When the eleven columns need more room, that
            ' div's overflow-x setting decides whether it scrolls.
            grid.Width = New Unit(100.0R, UnitType.Percentage)
            BuildContactsRowStyle(grid.RowStyle)
            BuildContactsPagerSettings(grid.PagerSettings)
            BuildContactsPagerStyle(grid.PagerStyle)
            BuildContactsColumns(grid.Columns)
            Return grid
        End Function

        ''' <summary>
        ''' Wraps the results grid in SearchListDiv and an inner divPatientGrid. Both sit inside
        ''' UpdatePanel1, so a partial postback replaces them along with the grid.
        ''' </summary>
        Private Function BuildControlSearchListDiv() As HtmlGenericControl
            Dim panel As New HtmlGenericControl("div")
            SearchListDiv = panel
            panel.TemplateControl = Me
            panel.ID = "SearchListDiv"
            Dim attributes As IAttributeAccessor = panel
            ' Taking 93% of the height leaves room under the grid inside the panel's area.
            attributes.SetAttribute("style", "height: 93%; margin: 0px; padding: 0px;" & vbCrLf & "                    box-sizing: border-box;")
            Dim parser As IParserAccessor = panel
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "                    <div id=""divPatientGrid"" style=""box-sizing: border-box; width: 99%; padding: 0px;" & vbCrLf &
                "                        margin: 0px; left: 10px; overflow-x: auto; overflow-y: hidden;"">" & vbCrLf &
                "                        "))
            ' divPatientGrid scrolls sideways when the table is wider than it, while overflow-y:
            ' hidden clips anything taller.
            parser.AddParsedSubObject(BuildControlgrdContacts())
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "                    </div>" & vbCrLf & "                "))
            Return panel
        End Function

        ''' <summary>
        ''' Starts empty like the search group list. It is styled Mandatory, but nothing here
        ''' enforces a choice.
        ''' </summary>
        Private Function BuildControlcmbConGrop() As HtmlSelect
            Dim combo As New HtmlSelect()
            cmbConGrop = combo
            combo.TemplateControl = Me
            Dim attributes As IAttributeAccessor = combo
            attributes.SetAttribute("class", "input_single2 Mandatory")
            combo.ID = "cmbConGrop"
            combo.Name = "cmbConGrop"
            Return combo
        End Function

        ''' <summary>
        ''' Name box of the contact dialog. Like the provider name search box it allows 500
        ''' characters, but it has no autofocus, pasteable or autocomplete attributes.
        ''' </summary>
        Private Function BuildControltxtName() As HtmlInputText
            Dim input As New HtmlInputText()
            txtName = input
            input.TemplateControl = Me
            Dim attributes As IAttributeAccessor = input
            attributes.SetAttribute("type", "text")
            attributes.SetAttribute("class", "input_single Mandatory")
            input.MaxLength = 500
            input.Name = "txtName"
            input.ID = "txtName"
            input.Value = ""
            attributes.SetAttribute("placeholder", "Provider Name")
            Return input
        End Function

        Private Function BuildControltxtCGLocation() As HtmlInputText
            Dim input As New HtmlInputText()
            txtCGLocation = input
            input.TemplateControl = Me
            Dim attributes As IAttributeAccessor = input
            attributes.SetAttribute("type", "text")
            attributes.SetAttribute("class", "input_single Mandatory")
            ' MaxLength renders as the maxlength attribute, which only the browser enforces. The
            ' dialog limits location to 20 characters, while the search box allows 250.
            input.MaxLength = 20
            attributes.SetAttribute("placeholder", "Location")
            input.Name = "txtCGLocation"
            input.ID = "txtCGLocation"
            input.Value = ""
            Return input
        End Function

        ''' <summary>
        ''' Contact person box, marked Mandatory and limited to 250 characters. The placeholder
        ''' begins with a space, which the browser shows as written.
        ''' </summary>
        Private Function BuildControltxtContactPerson() As HtmlInputText
            Dim input As New HtmlInputText()
            txtContactPerson = input
            input.TemplateControl = Me
            Dim attributes As IAttributeAccessor = input
            attributes.SetAttribute("type", "text")
            attributes.SetAttribute("class", "input_single Mandatory")
            input.MaxLength = 250
            attributes.SetAttribute("placeholder", " Contact person")
            input.Name = "txtContactPerson"
            input.ID = "txtContactPerson"
            input.Value = ""
            Return input
        End Function

        ''' <summary>
        ''' Phone box of the contact dialog, marked Mandatory.
        ''' </summary>
        Private Function BuildControltxtPhone() As HtmlInputText
            Dim input As New HtmlInputText()
            txtPhone = input
            input.TemplateControl = Me
            Dim attributes As IAttributeAccessor = input
            attributes.SetAttribute("type", "text")
            attributes.SetAttribute("class", "input_single Mandatory")
            ' An inline keypress handler that returns false cancels the key. Characters that
            ' numOnly rejects never reach the box.
            attributes.SetAttribute("onkeypress", "return numOnly(event)")
            ' The 20-character limit matches the location box of the same dialog.
            input.MaxLength = 20
            attributes.SetAttribute("placeholder", "Phone Number")
            input.Name = "txtPhone"
            input.ID = "txtPhone"
            input.Value = ""
            Return input
        End Function

        ''' <summary>
        ''' Email is neither marked Mandatory nor filtered by key. Only the 150-character browser
        ''' limit applies to it.
        ''' </summary>
        Private Function BuildControltxtEmail() As HtmlInputText
            Dim input As New HtmlInputText()
            txtEmail = input
            input.TemplateControl = Me
            Dim attributes As IAttributeAccessor = input
            attributes.SetAttribute("type", "text")
            attributes.SetAttribute("class", "input_single")
            input.Name = "txtEmail"
            attributes.SetAttribute("placeholder", "Email")
            input.MaxLength = 150
            input.ID = "txtEmail"
            input.Value = ""
            Return input
        End Function

        ''' <summary>
        ''' Mobile box, marked Mandatory and sharing the phone box's key filter.
        ''' </summary>
        Private Function BuildControltxtMobile() As HtmlInputText
            Dim input As New HtmlInputText()
            txtMobile = input
            input.TemplateControl = Me
            Dim attributes As IAttributeAccessor = input
            attributes.SetAttribute("type", "text")
            attributes.SetAttribute("class", "input_single Mandatory")
            ' Same keypress filter as the phone box. MaxLength 15 applies here, against 20 for
            ' phone.
            attributes.SetAttribute("onkeypress", "return numOnly(event)")
            attributes.SetAttribute("placeholder", "Mobile")
            input.Name = "txtMobile"
            input.MaxLength = 15
            input.ID = "txtMobile"
            input.Value = ""
            Return input
        End Function

        ''' <summary>
        ''' Alternative contact box, not marked Mandatory, with a 250-character browser limit.
        ''' </summary>
        Private Function BuildControltxtAltContacts() As HtmlInputText
            Dim input As New HtmlInputText()
            txtAltContacts = input
            input.TemplateControl = Me
            Dim attributes As IAttributeAccessor = input
            attributes.SetAttribute("type", "text")
            attributes.SetAttribute("class", "input_single")
            input.MaxLength = 250
            attributes.SetAttribute("placeholder", "Alternative Contact")
            input.Name = "txtAltContacts"
            input.ID = "txtAltContacts"
            input.Value = ""
            Return input
        End Function

        ''' <summary>
        ''' Address box, not marked Mandatory, with a 500-character browser limit. It is a
        ''' single-line input, so the browser lets no line breaks be typed into it.
        ''' </summary>
        Private Function BuildControltxtAddress() As HtmlInputText
            Dim input As New HtmlInputText()
            txtAddress = input
            input.TemplateControl = Me
            Dim attributes As IAttributeAccessor = input
            attributes.SetAttribute("type", "text")
            attributes.SetAttribute("class", "input_single")
            input.Name = "txtAddress"
            attributes.SetAttribute("placeholder", "Address")
            input.MaxLength = 500
            input.ID = "txtAddress"
            input.Value = ""
            Return input
        End Function

        ''' <summary>
        ''' Active item for the contact dialog's status select. It is a separate instance from the
        ''' search panel's Active item.
        ''' </summary>
        Private Function BuildContactStatusActiveItem() As ListItem
            Dim item As New ListItem()
            item.Value = "Y"
            item.Text = "Active"
            Return item
        End Function

        Private Function BuildContactStatusInactiveItem() As ListItem
            Dim item As New ListItem()
            item.Value = "N"
            item.Text = "Inactive"
            Return item
        End Function

        ''' <summary>
        ''' Same default as the search status: Active ("Y") is posted unless another item is
        ''' selected.
        ''' </summary>
        Private Function BuildControlcmbStatus() As HtmlSelect
            ' Status select of the contact dialog. Its inline style fixes it at 100 px instead of
            ' the full-width W93 class used in the search panel.
            Dim combo As New HtmlSelect()
            cmbStatus = combo
            combo.TemplateControl = Me
            Dim attributes As IAttributeAccessor = combo
            attributes.SetAttribute("class", "input_single2")
            attributes.SetAttribute("style", "width: 100px;")
            combo.ID = "cmbStatus"
            Dim parser As IParserAccessor = combo
            ' Items go in in call order, Y at index 0 and N at index 1. With none selected,
            ' SelectedIndex reads as 0 and the select posts Y.
            parser.AddParsedSubObject(BuildContactStatusActiveItem())
            parser.AddParsedSubObject(BuildContactStatusInactiveItem())
            Return combo
        End Function

        ''' <summary>
        ''' Save button of the contact dialog. It is type button, so it posts back only if a
        ''' ServerClick handler is attached on the server or client script submits the form.
        ''' </summary>
        Private Function BuildControlbtnContactsSave() As HtmlInputButton
            Dim saveButton As New HtmlInputButton()
            btnContactsSave = saveButton
            saveButton.TemplateControl = Me
            Dim attributes As IAttributeAccessor = saveButton
            attributes.SetAttribute("type", "button")
            saveButton.ID = "btnContactsSave"
            saveButton.Name = "btnContactsSave"
            attributes.SetAttribute("class", "NewButton")
            attributes.SetAttribute("style", "width: 100px; height: 30px;")
            saveButton.Value = "Save"
            Return saveButton
        End Function

        ''' <summary>
        ''' Close button of the contact dialog, built like the save button, with the same size and
        ''' class.
        ''' </summary>
        Private Function BuildControlbtnCloseContacts() As HtmlInputButton
            Dim closeButton As New HtmlInputButton()
            btnCloseContacts = closeButton
            closeButton.TemplateControl = Me
            Dim attributes As IAttributeAccessor = closeButton
            attributes.SetAttribute("type", "button")
            closeButton.ID = "btnCloseContacts"
            closeButton.Name = "btnCloseContacts"
            attributes.SetAttribute("class", "NewButton")
            attributes.SetAttribute("style", "width: 100px; height: 30px;")
            closeButton.Value = "Close"
            Return closeButton
        End Function

        ''' <summary>
        ''' Group name box of the group dialog, limited to 50 characters in the browser and 96% wide
        ''' to fill its table cell.
        ''' </summary>
        Private Function BuildControltxtCGConName() As HtmlInputText
            Dim input As New HtmlInputText()
            txtCGConName = input
            input.TemplateControl = Me
            Dim attributes As IAttributeAccessor = input
            attributes.SetAttribute("type", "text")
            attributes.SetAttribute("style", "width: 96%;")
            attributes.SetAttribute("class", "input_single Mandatory")
            input.MaxLength = 50
            input.Name = "txtCGConName"
            input.ID = "txtCGConName"
            input.Value = ""
            attributes.SetAttribute("placeholder", "Add New Contact Group")
            Return input
        End Function

        ''' <summary>
        ''' Active item for the group status select.
        ''' </summary>
        Private Function BuildGroupStatusActiveItem() As ListItem
            Dim item As New ListItem()
            item.Value = "Y"
            item.Text = "Active"
            Return item
        End Function

        Private Function BuildGroupStatusInactiveItem() As ListItem
            Dim item As New ListItem()
            item.Value = "N"
            item.Text = "Inactive"
            Return item
        End Function

        ''' <summary>
        ''' A new group defaults to Active ("Y") for the same first-option reason.
        ''' </summary>
        Private Function BuildControlcmbGroupStatus() As HtmlSelect
            Dim combo As New HtmlSelect()
            cmbGroupStatus = combo
            combo.TemplateControl = Me
            Dim attributes As IAttributeAccessor = combo
            attributes.SetAttribute("class", "input_single2")
            ' Unlike the contact dialog's 100 px status select, this one fills its cell.
            attributes.SetAttribute("style", "width: 100%;")
            combo.ID = "cmbGroupStatus"
            Dim parser As IParserAccessor = combo
            parser.AddParsedSubObject(BuildGroupStatusActiveItem())
            parser.AddParsedSubObject(BuildGroupStatusInactiveItem())
            Return combo
        End Function

        ''' <summary>
        ''' Group select of the group dialog. It starts without options, so it posts nothing until
        ''' options exist.
        ''' </summary>
        Private Function BuildControlcmbCGConGroup() As HtmlSelect
            Dim combo As New HtmlSelect()
            cmbCGConGroup = combo
            combo.TemplateControl = Me
            Dim attributes As IAttributeAccessor = combo
            attributes.SetAttribute("class", "input_single2")
            attributes.SetAttribute("style", "width: 96%;")
            combo.ID = "cmbCGConGroup"
            Return combo
        End Function

        ''' <summary>
        ''' Group edit button, placed next to cmbCGConGroup. As an ImageButton it renders input
        ''' type="image", which submits the whole form when clicked, unlike the type button inputs
        ''' around it. It sits in no grid, so it raises no RowCommand.
        ''' </summary>
        Private Function BuildControlImgEditConGroup() As ImageButton
            Dim editImage As New ImageButton()
            ImgEditConGroup = editImage
            editImage.TemplateControl = Me
            editImage.ApplyStyleSheetSkin(Me)
            editImage.ID = "ImgEditConGroup"
            Dim attributes As IAttributeAccessor = editImage
            attributes.SetAttribute("class", "NewButton")
            editImage.ImageUrl = "~/img/Edit.png"
            Return editImage
        End Function

        ''' <summary>
        ''' Labelled Search like the panel's search button, but it is an HtmlInputButton with its
        ''' own ID. UpdatePanel1's Click trigger names only btnContactSearch and does not apply to
        ''' it.
        ''' </summary>
        Private Function BuildControlbtnViewConGroup() As HtmlInputButton
            Dim viewButton As New HtmlInputButton()
            btnViewConGroup = viewButton
            viewButton.TemplateControl = Me
            Dim attributes As IAttributeAccessor = viewButton
            attributes.SetAttribute("type", "button")
            viewButton.ID = "btnViewConGroup"
            viewButton.Name = "btnViewConGroup"
            attributes.SetAttribute("class", "NewButton")
            attributes.SetAttribute("style", "width: 100px; height: 30px;")
            viewButton.Value = "Search"
            Return viewButton
        End Function

        ''' <summary>
        ''' Save button of the group dialog, same size and class as the other dialog buttons.
        ''' </summary>
        Private Function BuildControlbtnSaveConGroup() As HtmlInputButton
            Dim saveButton As New HtmlInputButton()
            btnSaveConGroup = saveButton
            saveButton.TemplateControl = Me
            Dim attributes As IAttributeAccessor = saveButton
            attributes.SetAttribute("type", "button")
            saveButton.ID = "btnSaveConGroup"
            saveButton.Name = "btnSaveConGroup"
            attributes.SetAttribute("class", "NewButton")
            attributes.SetAttribute("style", "width: 100px; height: 30px;")
            saveButton.Value = "Save"
            Return saveButton
        End Function

        ''' <summary>
        ''' Close button of the group dialog.
        ''' </summary>
        Private Function BuildControlbtnCloseGroups() As HtmlInputButton
            Dim closeButton As New HtmlInputButton()
            btnCloseGroups = closeButton
            closeButton.TemplateControl = Me
            Dim attributes As IAttributeAccessor = closeButton
            attributes.SetAttribute("type", "button")
            closeButton.ID = "btnCloseGroups"
            closeButton.Name = "btnCloseGroups"
            attributes.SetAttribute("class", "NewButton")
            attributes.SetAttribute("style", "width: 100px; height: 30px;")
            closeButton.Value = "Close"
            Return closeButton
        End Function

        ''' <summary>
        ''' Content of UpdatePanel1. login-box1 holds ten inputs and two buttons for one contact.
        ''' login-box2 holds a name box, two selects, an image button and three buttons for contact
        ''' groups.
        ''' </summary>
        Private Sub BuildUpdatePanel1Content(ByVal container As Control)
            Dim parser As IParserAccessor = container
            ' Children are added in render order. Each LiteralControl carries the static HTML
            ' between two server controls, so reordering these calls reorders the page.
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "                "))
            parser.AddParsedSubObject(BuildControlPatientSearch())
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "                "))
            ' The result list follows the search panel directly. Both come before the two dialogs,
            ' which render last inside the panel.
            parser.AddParsedSubObject(BuildControlSearchListDiv())
            ' Both dialog divs start with display: none and stay hidden until client script shows
            ' them.
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "                <div id=""login-box1"" title=""Contact Groups"" style=""display: none;"">" & vbCrLf &
                "                    <table style=""width: 100%;"">" & vbCrLf &
                "                        <tr>" & vbCrLf &
                "                            <td>" & vbCrLf &
                "                                Contact Group" & vbCrLf &
                "                            </td>" & vbCrLf &
                "                            <td>" & vbCrLf &
                "                                "))
            ' The first row of login-box1 holds only the group select. The next four rows each
            ' pair two fields, and the last row holds the status select alone.
            parser.AddParsedSubObject(BuildControlcmbConGrop())
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "                            </td>" & vbCrLf &
                "                        </tr>" & vbCrLf &
                "                        <tr>" & vbCrLf &
                "                            <td>" & vbCrLf &
                "                                Name" & vbCrLf &
                "                            </td>" & vbCrLf &
                "                            <td>" & vbCrLf &
                "                                "))
            parser.AddParsedSubObject(BuildControltxtName())
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "                            </td>" & vbCrLf &
                "                            <td>" & vbCrLf &
                "                                Location" & vbCrLf &
                "                            </td>" & vbCrLf &
                "                            <td>" & vbCrLf &
                "                                "))
            parser.AddParsedSubObject(BuildControltxtCGLocation())
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "                            </td>" & vbCrLf &
                "                        </tr>" & vbCrLf &
                "                        <tr>" & vbCrLf &
                "                            <td>" & vbCrLf &
                "                                Contact Person" & vbCrLf &
                "                            </td>" & vbCrLf &
                "                            <td>" & vbCrLf &
                "                                "))
            parser.AddParsedSubObject(BuildControltxtContactPerson())
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "                            </td>" & vbCrLf &
                "                            <td>" & vbCrLf &
                "                                Phone" & vbCrLf &
                "                            </td>" & vbCrLf &
                "                            <td>" & vbCrLf &
                "                                "))
            parser.AddParsedSubObject(BuildControltxtPhone())
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "                            </td>" & vbCrLf &
                "                        </tr>" & vbCrLf &
                "                        <tr>" & vbCrLf &
                "                            <td>" & vbCrLf &
                "                                Email" & vbCrLf &
                "                            </td>" & vbCrLf &
                "                            <td>" & vbCrLf &
                "                                "))
            parser.AddParsedSubObject(BuildControltxtEmail())
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "                            </td>" & vbCrLf &
                "                            <td>" & vbCrLf &
                "                                Mobile" & vbCrLf &
                "                            </td>" & vbCrLf &
                "                            <td>" & vbCrLf &
                "                                "))
            parser.AddParsedSubObject(BuildControltxtMobile())
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "                            </td>" & vbCrLf &
                "                        </tr>" & vbCrLf &
                "                        <tr>" & vbCrLf &
                "                            <td>" & vbCrLf &
                "                                Alternative Contact" & vbCrLf &
                "                            </td>" & vbCrLf &
                "                            <td>" & vbCrLf &
                "                                "))
            parser.AddParsedSubObject(BuildControltxtAltContacts())
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "                            </td>" & vbCrLf &
                "                            <td>" & vbCrLf &
                "                                Address" & vbCrLf &
                "                            </td>" & vbCrLf &
                "                            <td>" & vbCrLf &
                "                                "))
            ' Address is the second field of the fifth row, paired with the alternative contact
            ' box.
            parser.AddParsedSubObject(BuildControltxtAddress())
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "                            </td>" & vbCrLf &
                "                        </tr>" & vbCrLf &
                "                        <tr>" & vbCrLf &
                "                            <td>" & vbCrLf &
                "                                Status" & vbCrLf &
                "                            </td>" & vbCrLf &
                "                            <td>" & vbCrLf &
                "                                "))
            parser.AddParsedSubObject(BuildControlcmbStatus())
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "                            </td>" & vbCrLf &
                "                        </tr>" & vbCrLf &
                "                    </table>" & vbCrLf &
                "                    <ul class=""ftr_btn"" style=""border-top: 0px; text-align: right; padding: 8px; background-color: #e4e4e4;"">" & vbCrLf &
                "                        <li>" & vbCrLf &
                "                            "))
            ' Save and Close sit in an ftr_btn list whose inline style matches the btnDiv list
            ' below the panel.
            parser.AddParsedSubObject(BuildControlbtnContactsSave())
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "                        </li>" & vbCrLf &
                "                        <li>" & vbCrLf &
                "                            "))
            parser.AddParsedSubObject(BuildControlbtnCloseContacts())
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "                        </li>" & vbCrLf &
                "                    </ul>" & vbCrLf &
                "                </div>" & vbCrLf &
                "                <div id=""login-box2"" title=""Contact Groups"" style=""display: none;"">" & vbCrLf &
                "                    <table style=""width: 100%;"">" & vbCrLf &
                "                        <tr id=""trGrp1"">" & vbCrLf &
                "                            <td>" & vbCrLf &
                "                                Contact Group Name *" & vbCrLf &
                "                            </td>" & vbCrLf &
                "                            <td>" & vbCrLf &
                "                                "))
            ' The rows of login-box2 carry the ids trGrp1 to trGrp3, so each row can be reached on
            ' its own in the browser. The asterisk in the caption is plain text, not a validator.
            parser.AddParsedSubObject(BuildControltxtCGConName())
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "                            </td>" & vbCrLf &
                "                        </tr>" & vbCrLf &
                "                        <tr id=""trGrp2"">" & vbCrLf &
                "                            <td>" & vbCrLf &
                "                                Status" & vbCrLf &
                "                            </td>" & vbCrLf &
                "                            <td>" & vbCrLf &
                "                                "))
            parser.AddParsedSubObject(BuildControlcmbGroupStatus())
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "                            </td>" & vbCrLf &
                "                        </tr>" & vbCrLf &
                "                        <tr id=""trGrp3"">" & vbCrLf &
                "                            <td>" & vbCrLf &
                "                                Contact Group" & vbCrLf &
                "                            </td>" & vbCrLf &
                "                            <td>" & vbCrLf &
                "                                "))
            parser.AddParsedSubObject(BuildControlcmbCGConGroup())
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "                            </td>" & vbCrLf &
                "                            <td>" & vbCrLf &
                "                                "))
            ' The group edit image shares the trGrp3 row with cmbCGConGroup, in its own cell.
            parser.AddParsedSubObject(BuildControlImgEditConGroup())
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "                            </td>" & vbCrLf &
                "                        </tr>" & vbCrLf &
                "                    </table>" & vbCrLf &
                "                    <ul class=""ftr_btn"" style=""border-top: 0px; text-align: right; padding: 8px; background-color: #e4e4e4;"">" & vbCrLf &
                "                        <li>" & vbCrLf &
                "                            "))
            ' login-box2 has three buttons, Search, Save and Close, in that order, each in its own
            ' li.
            parser.AddParsedSubObject(BuildControlbtnViewConGroup())
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "                        </li>" & vbCrLf &
                "                        <li>" & vbCrLf &
                "                            "))
            parser.AddParsedSubObject(BuildControlbtnSaveConGroup())
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "                        </li>" & vbCrLf &
                "                        <li>" & vbCrLf &
                "                            "))
            parser.AddParsedSubObject(BuildControlbtnCloseGroups())
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "                        </li>" & vbCrLf &
                "                    </ul>" & vbCrLf &
                "                </div>" & vbCrLf &
                "            "))
        End Sub

        ''' <summary>
        ''' Naming the search button's Click as an async trigger makes it refresh UpdatePanel1 by
        ''' partial postback instead of a full page load. ControlID is matched within the page's
        ''' naming container. UpdatePanel is not a naming container, so the plain IDs of controls
        ''' inside it resolve.
        ''' </summary>
        Private Function BuildSearchTrigger() As AsyncPostBackTrigger
            Dim trigger As New AsyncPostBackTrigger()
            trigger.ControlID = "btnContactSearch"
            trigger.EventName = "Click"
            Return trigger
        End Function

        ''' <summary>
        ''' Registers btnClear as the second async trigger of UpdatePanel1, keyed to the HTML
        ''' button's ServerClick event.
        ''' </summary>
        Private Function BuildClearTrigger() As AsyncPostBackTrigger
            Dim trigger As New AsyncPostBackTrigger()
            trigger.ControlID = "btnClear"
            ' HtmlInputButton raises ServerClick, not Click. The trigger throws at runtime if
            ' EventName names an event the control lacks.
            trigger.EventName = "ServerClick"
            Return trigger
        End Function

        ''' <summary>
        ''' Adds the search trigger first and the clear trigger second. Both name controls that sit
        ''' inside the panel itself.
        ''' </summary>
        Private Sub BuildUpdatePanel1Triggers(ByVal triggers As UpdatePanelTriggerCollection)
            triggers.Add(BuildSearchTrigger())
            triggers.Add(BuildClearTrigger())
        End Sub

        ''' <summary>
        ''' UpdatePanel1 leaves ChildrenAsTriggers at True. Postbacks from controls inside it, such
        ''' as the grid's pager links and row edit buttons, are therefore partial as well.
        ''' </summary>
        Private Function BuildControlUpdatePanel1() As UpdatePanel
            Dim panel As New UpdatePanel()
            UpdatePanel1 = panel
            ' The content template holds the search panel, the result grid and both dialogs. Under
            ' the panel's default Always mode, every async postback replaces all of them in the
            ' browser with what the server rendered, including the hidden inputs.
            panel.ContentTemplate = New CompiledTemplateBuilder(New BuildTemplateMethod(AddressOf BuildUpdatePanel1Content))
            panel.ID = "UpdatePanel1"
            ' Triggers are added while the tree is still being built. Each resolves its ControlID
            ' later, when the panel initializes, by which time the named buttons exist.
            BuildUpdatePanel1Triggers(panel.Triggers)
            Return panel
        End Function

        Private Function BuildControlbtnExportExcel() As HtmlInputButton
            Dim exportButton As New HtmlInputButton()
            btnExportExcel = exportButton
            Dim attributes As IAttributeAccessor = exportButton
            attributes.SetAttribute("type", "button")
            exportButton.ID = "btnExportExcel"
            attributes.SetAttribute("class", "NewButton")
            exportButton.Value = "Export to Excel"
            attributes.SetAttribute("title", "Click to Download as Excel")
            Return exportButton
        End Function

        ''' <summary>
        ''' Back button in the bar below the panel. At 70 px it is narrower than the 100 px buttons
        ''' elsewhere on the page.
        ''' </summary>
        Private Function BuildControlimgViewSearch() As HtmlInputButton
            Dim backButton As New HtmlInputButton()
            imgViewSearch = backButton
            Dim attributes As IAttributeAccessor = backButton
            attributes.SetAttribute("type", "button")
            backButton.ID = "imgViewSearch"
            attributes.SetAttribute("class", "NewButton")
            attributes.SetAttribute("style", "width: 70px;")
            backButton.Value = "Back"
            attributes.SetAttribute("title", "Back to Search Screen")
            Return backButton
        End Function

        ''' <summary>
        ''' Server-side ul holding the export and back buttons, each in its own li. As an
        ''' HtmlGenericControl it renders its own tag and attributes around the children added here.
        ''' </summary>
        Private Function BuildControlbtnDiv() As HtmlGenericControl
            Dim list As New HtmlGenericControl("ul")
            btnDiv = list
            list.ID = "btnDiv"
            Dim attributes As IAttributeAccessor = list
            attributes.SetAttribute("class", "ftr_btn")
            attributes.SetAttribute("style", "border-top: 0px; text-align: right;" & vbCrLf & "                padding: 8px; background-color: #e4e4e4;")
            Dim parser As IParserAccessor = list
            ' The export and back buttons are type="button". They never submit the form by
            ' themselves.
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "                <li>" & vbCrLf & "                    "))
            parser.AddParsedSubObject(BuildControlbtnExportExcel())
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "                </li>" & vbCrLf & "                <li>" & vbCrLf & "                    "))
            parser.AddParsedSubObject(BuildControlimgViewSearch())
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "                </li>" & vbCrLf & "            "))
            Return list
        End Function

        ''' <summary>
        ''' divdemmy sits outside UpdatePanel1. Partial postbacks therefore leave its display state
        ''' as client script last set it. It starts hidden with display: none.
        ''' </summary>
        Private Function BuildControldivdemmy() As HtmlGenericControl
            Dim panel As New HtmlGenericControl("div")
            divdemmy = panel
            panel.ID = "divdemmy"
            Dim attributes As IAttributeAccessor = panel
            ' position: fixed with bottom: 23px keeps the bar 23 px above the bottom of the window
            ' however far the page scrolls, once script makes it visible.
            attributes.SetAttribute("style", "height: 20px; position: fixed; bottom: 23px;" & vbCrLf & "            text-align: center; width: 100%; display: none;")
            Dim parser As IParserAccessor = panel
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "            "))
            ' btnDiv is the only child control of divdemmy apart from whitespace, so showing or
            ' hiding divdemmy shows or hides both buttons together.
            parser.AddParsedSubObject(BuildControlbtnDiv())
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "        "))
            Return panel
        End Function

        ''' <summary>
        ''' Same 25 px row height as grdContacts.
        ''' </summary>
        Private Sub BuildExportRowStyle(ByVal rowStyle As TableItemStyle)
            rowStyle.Height = New Unit(25.0R, UnitType.Pixel)
        End Sub

        ''' <summary>
        ''' Same pager mode and captions as grdContacts, so both grids page the same way.
        ''' </summary>
        Private Sub BuildExportPagerSettings(ByVal settings As PagerSettings)
            settings.Mode = PagerButtons.NumericFirstLast
            settings.FirstPageText = "First"
            settings.NextPageText = "Next"
            settings.PreviousPageText = "Prev."
            settings.LastPageText = "Last"
        End Sub

        Private Sub BuildExportPagerStyle(ByVal pagerStyle As TableItemStyle)
            pagerStyle.CssClass = "pgr"
        End Sub

        Private Function BuildExportSerialLiteral() As DataBoundLiteralControl
            ' Same layout as the display grid's serial literal, with different whitespace.
            Dim literal As New DataBoundLiteralControl(2, 1)
            literal.TemplateControl = Me
            literal.SetStaticString(0, vbCrLf & "                    ")
            literal.SetStaticString(1, vbCrLf & "                ")
            AddHandler literal.DataBinding, AddressOf DataBindExportSerialLiteral
            Return literal
        End Function

        Public Sub DataBindExportSerialLiteral(ByVal sender As Object, ByVal e As EventArgs)
            Dim literal As DataBoundLiteralControl = CType(sender, DataBoundLiteralControl)
            Dim container As IDataItemContainer = CType(literal.BindingContainer, IDataItemContainer)
            ' Numbering again runs across pages, 1 to N over the whole bound source.
            literal.SetDataBoundString(0, Convert.ToString(container.DataItemIndex + 1, CultureInfo.CurrentCulture))
        End Sub

        ''' <summary>
        ''' The export serial cell holds only the number literal. There is no hidcno field here,
        ''' unlike the display grid.
        ''' </summary>
        Private Sub BuildExportSerialTemplate(ByVal container As Control)
            Dim parser As IParserAccessor = container
            parser.AddParsedSubObject(BuildExportSerialLiteral())
        End Sub

        ''' <summary>
        ''' Column 0 of ExportGrid, with the same Sl# header as the display grid.
        ''' </summary>
        Private Function BuildExportSerialField() As TemplateField
            Dim field As New TemplateField()
            field.ItemTemplate = New CompiledBindableTemplateBuilder(New BuildTemplateMethod(AddressOf BuildExportSerialTemplate), Nothing)
            field.HeaderText = "Sl#"
            Return field
        End Function

        ''' <summary>
        ''' Unlike the group code column in grdContacts, this one is not set invisible. It is
        ''' rendered and only the hideit class hides it, so the CGN_CODE value is present in the
        ''' HTML of this grid.
        ''' </summary>
        Private Function BuildExportGroupCodeField() As BoundField
            Dim field As New BoundField()
            field.DataField = "CGN_CODE"
            ' Both CSS-hidden columns of this grid carry the header text "contactno". A lookup by
            ' header text finds this CGN_CODE column before the CON_CODE one.
            field.HeaderText = "contactno"
            field.HeaderStyle.CssClass = "hideit"
            field.ItemStyle.CssClass = "hideit"
            field.HeaderStyle.HorizontalAlign = HorizontalAlign.Left
            field.ItemStyle.HorizontalAlign = HorizontalAlign.Left
            Return field
        End Function

        ''' <summary>
        ''' Column 2 of ExportGrid: plain HTML-encoded text from COC_NAME, where grdContacts uses a
        ''' Label. The same holds for the contact person, address and alternative contact columns
        ''' below.
        ''' </summary>
        Private Function BuildExportProviderNameField() As BoundField
            Dim field As New BoundField()
            field.DataField = "COC_NAME"
            field.HeaderText = "Provider Name"
            field.HeaderStyle.HorizontalAlign = HorizontalAlign.Left
            field.ItemStyle.HorizontalAlign = HorizontalAlign.Left
            Return field
        End Function

        ''' <summary>
        ''' Column 3, COC_CONTACTPERSON as cell text.
        ''' </summary>
        Private Function BuildExportContactPersonField() As BoundField
            Dim field As New BoundField()
            field.DataField = "COC_CONTACTPERSON"
            field.HeaderText = "Contact Person"
            field.HeaderStyle.HorizontalAlign = HorizontalAlign.Left
            field.ItemStyle.HorizontalAlign = HorizontalAlign.Left
            Return field
        End Function

        Private Function BuildExportPhoneField() As BoundField
            Dim field As New BoundField()
            field.DataField = "COC_PHONE"
            field.HeaderText = "Phone"
            field.HeaderStyle.HorizontalAlign = HorizontalAlign.Left
            field.ItemStyle.HorizontalAlign = HorizontalAlign.Left
            Return field
        End Function

        Private Function BuildExportMobileField() As BoundField
            Dim field As New BoundField()
            field.DataField = "COC_MOBILE"
            field.HeaderText = "Mobile"
            field.HeaderStyle.HorizontalAlign = HorizontalAlign.Left
            field.ItemStyle.HorizontalAlign = HorizontalAlign.Left
            Return field
        End Function

        Private Function BuildExportEmailField() As BoundField
            Dim field As New BoundField()
            field.DataField = "COC_EMAIL"
            field.HeaderText = "Email"
            field.HeaderStyle.HorizontalAlign = HorizontalAlign.Left
            field.ItemStyle.HorizontalAlign = HorizontalAlign.Left
            Return field
        End Function

        Private Function BuildExportLocationField() As BoundField
            Dim field As New BoundField()
            field.DataField = "COC_LOCATION"
            field.HeaderText = "Location"
            field.HeaderStyle.HorizontalAlign = HorizontalAlign.Left
            field.ItemStyle.HorizontalAlign = HorizontalAlign.Left
            Return field
        End Function

        ''' <summary>
        ''' Column 8, COC_ADDRESS as cell text, encoded like the other bound columns.
        ''' </summary>
        Private Function BuildExportAddressField() As BoundField
            Dim field As New BoundField()
            field.DataField = "COC_ADDRESS"
            field.HeaderText = "Address"
            field.HeaderStyle.HorizontalAlign = HorizontalAlign.Left
            field.ItemStyle.HorizontalAlign = HorizontalAlign.Left
            Return field
        End Function

        ''' <summary>
        ''' Column 9, the last visible data column of ExportGrid.
        ''' </summary>
        Private Function BuildExportAltContactField() As BoundField
            Dim field As New BoundField()
            field.DataField = "COC_ALTCONTACT"
            field.HeaderText = "Alternative Contact"
            field.HeaderStyle.HorizontalAlign = HorizontalAlign.Left
            field.ItemStyle.HorizontalAlign = HorizontalAlign.Left
            Return field
        End Function

        ''' <summary>
        ''' Column 10 holds CON_CODE and is hidden only by the hideit class. Each row's contact key
        ''' is therefore present in this grid's HTML as cell text.
        ''' </summary>
        Private Function BuildExportContactCodeField() As BoundField
            Dim field As New BoundField()
            field.DataField = "CON_CODE"
            field.HeaderText = "contactno"
            field.HeaderStyle.CssClass = "hideit"
            field.ItemStyle.CssClass = "hideit"
            field.HeaderStyle.HorizontalAlign = HorizontalAlign.Left
            field.ItemStyle.HorizontalAlign = HorizontalAlign.Left
            Return field
        End Function

        ''' <summary>
        ''' Uses the same ID "imgEdit" as the grdContacts button. Each GridViewRow is a naming
        ''' container, so the IDs do not clash across rows or grids.
        ''' </summary>
        Private Function BuildExportEditImage() As ImageButton
            Dim editImage As New ImageButton()
            editImage.TemplateControl = Me
            editImage.ApplyStyleSheetSkin(Me)
            editImage.ID = "imgEdit"
            editImage.CommandName = "Edit1"
            Dim attributes As IAttributeAccessor = editImage
            attributes.SetAttribute("class", "NewButton")
            editImage.ImageUrl = "~/img/Edit.png"
            AddHandler editImage.DataBinding, AddressOf DataBindingExportEditImage
            Return editImage
        End Function

        ''' <summary>
        ''' RowIndex again counts within the current page only, as in grdContacts.
        ''' </summary>
        Public Sub DataBindingExportEditImage(ByVal sender As Object, ByVal e As EventArgs)
            Dim editImage As ImageButton = CType(sender, ImageButton)
            Dim container As IDataItemContainer = CType(editImage.BindingContainer, IDataItemContainer)
            editImage.CommandArgument = Convert.ToString(CType(container, GridViewRow).RowIndex, CultureInfo.CurrentCulture)
        End Sub

        Private Sub BuildExportEditTemplate(ByVal container As Control)
            Dim parser As IParserAccessor = container
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "                    "))
            parser.AddParsedSubObject(BuildExportEditImage())
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "                "))
        End Sub

        ''' <summary>
        ''' Column 11, the edit button. No ControlStyle size is set here, so the image keeps its
        ''' natural size unless CSS sets one.
        ''' </summary>
        Private Function BuildExportEditField() As TemplateField
            Dim field As New TemplateField()
            field.ItemTemplate = New CompiledBindableTemplateBuilder(New BuildTemplateMethod(AddressOf BuildExportEditTemplate), Nothing)
            Return field
        End Function

        ''' <summary>
        ''' Cell indexes of ExportGrid: 0 Sl#, 1 CGN_CODE, 2 Provider Name, 3 Contact Person, 4
        ''' Phone, 5 Mobile, 6 Email, 7 Location, 8 Address, 9 Alternative Contact, 10 CON_CODE, 11
        ''' edit. The extra CON_CODE column moves the edit button from index 10 in grdContacts to 11
        ''' here.
        ''' </summary>
        Private Sub BuildExportColumns(ByVal columns As DataControlFieldCollection)
            columns.Add(BuildExportSerialField())
            columns.Add(BuildExportGroupCodeField())
            columns.Add(BuildExportProviderNameField())
            columns.Add(BuildExportContactPersonField())
            columns.Add(BuildExportPhoneField())
            columns.Add(BuildExportMobileField())
            columns.Add(BuildExportEmailField())
            columns.Add(BuildExportLocationField())
            columns.Add(BuildExportAddressField())
            columns.Add(BuildExportAltContactField())
            columns.Add(BuildExportContactCodeField())
            columns.Add(BuildExportEditField())
        End Sub

        ''' <summary>
        ''' Second copy of the contact list, made only of plain BoundFields, so its cells hold text
        ''' rather than Label controls. It sits outside UpdatePanel1, so an async postback from the
        ''' panel's triggers never re-renders it.
        ''' </summary>
        Private Function BuildControlExportGrid() As GridView
            Dim grid As New GridView()
            ExportGrid = grid
            ' Skin first and explicit settings after, as for grdContacts, so the settings below
            ' win over any GridView skin.
            grid.ApplyStyleSheetSkin(Me)
            grid.ID = "ExportGrid"
            grid.CssClass = "CommonTable dataTable grdPatient"
            grid.BorderStyle = BorderStyle.None
            grid.CellSpacing = 0
            grid.CellPadding = 4
            ' With AllowPaging on, one render holds only the current page of at most 10 rows. The
            ' full list appears only if paging is switched off before binding.
            grid.AllowPaging = True
            grid.AutoGenerateColumns = False
            grid.PageSize = 10
            grid.GridLines = GridLines.None
            grid.Width = New Unit(100.0R, UnitType.Percentage)
            ' Visible = False keeps this grid out of every response until code sets it visible
            ' before render.
            grid.Visible = False
            BuildExportRowStyle(grid.RowStyle)
            BuildExportPagerSettings(grid.PagerSettings)
            BuildExportPagerStyle(grid.PagerStyle)
            ' Columns are added after the styles and pager settings. Twelve fields go in, one more
            ' than in grdContacts.
            BuildExportColumns(grid.Columns)
            Return grid
        End Function

        ''' <summary>
        ''' Builds the form in render order: the ScriptManager, a static overlay div, the progress
        ''' display, then a wrapper div with two static buttons, UpdatePanel1 and divdemmy.
        ''' ExportGrid follows after the wrapper closes.
        ''' </summary>
        Private Function BuildControlfrmContactManagemant() As HtmlForm
            Dim form As New HtmlForm()
            frmContactManagemant = form
            ' The form's ID is all it sets. It keeps the default method and action, so it posts
            ' back to this page.
            form.ID = "frmContactManagemant"
            Dim parser As IParserAccessor = form
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "    "))
            parser.AddParsedSubObject(BuildControlScriptManger1())
            ' The overlay div is static HTML, not a server control, so server code cannot reach
            ' it. It starts hidden with z-index 1.
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "    <div class=""ui-widget-overlay ui-front"" id=""divdialogoverlay"" style=""display: none;" & vbCrLf &
                "        z-index: 1;"">" & vbCrLf &
                "    </div>" & vbCrLf &
                "    "))
            ' With no AssociatedUpdatePanelID, this progress template shows during any async
            ' postback on the page, after the default 500 ms delay.
            parser.AddParsedSubObject(BuildControldivLoadMessage())
            ' addGrp and btnContactGroups are plain HTML inputs of type button. They have no
            ' server fields and sit outside UpdatePanel1, so partial postbacks leave them
            ' untouched.
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "    <div style=""height: 100%; width: 100%;"">" & vbCrLf &
                "        <input type=""button"" id=""addGrp"" class=""NewButton"" value=""New Contact"" />" & vbCrLf &
                "        <input type=""button"" id=""btnContactGroups"" class=""NewButton"" value=""Contact Groups"" />" & vbCrLf &
                "        "))
            parser.AddParsedSubObject(BuildControlUpdatePanel1())
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "        "))
            ' divdemmy follows UpdatePanel1 inside the same wrapper div, outside the panel's
            ' content.
            parser.AddParsedSubObject(BuildControldivdemmy())
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "    </div>" & vbCrLf & "    "))
            ' The export grid is the last child of the form, outside both the main div and
            ' UpdatePanel1.
            parser.AddParsedSubObject(BuildControlExportGrid())
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "    "))
            Return form
        End Function

        Private Sub BuildControlTree(ByVal pageControl As frontdesk_contactmanagement_aspx)
            ' Event validation is off for the whole page, so ASP.NET does not check posted values
            ' and event arguments against the ones it rendered. A select whose options are added
            ' in the browser can then post a value the server never emitted, and the postback is
            ' not rejected as an invalid postback or callback argument.
            pageControl.EnableEventValidation = False
            ' Sets the thread culture from the page's Culture and UICulture before any control
            ' exists. The CurrentCulture passed to Convert.ToString in the binding handlers is
            ' then already the page's culture.
            InitializeCulture()
            ' The page's AddParsedSubObject appends to its Controls. This method adds, in order,
            ' the doctype and head literal, the form, and the closing literal.
            Dim parser As IParserAccessor = pageControl
            ' jQuery loads first because select2, the jQuery UI file and jquery.confirm extend it.
            ' Each must find it already defined when its own script runs.
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & vbCrLf & "<!DOCTYPE html>" & vbCrLf &
                "<html style=""background-color: #fff;"">" & vbCrLf &
                "<head>" & vbCrLf &
                "    <title></title>" & vbCrLf &
                "    <link rel=""Stylesheet"" type=""text/css"" href=""../resources/JQSelect20/select2.min.css"" />" & vbCrLf &
                "    <link href=""../Theme/New_style.css"" rel=""stylesheet"" type=""text/css"" />" & vbCrLf &
                "    <link href=""../Theme/Patient_Management.css"" rel=""stylesheet"" type=""text/css"" />" & vbCrLf &
                "    <link href=""../Theme/css/jquery.confirm.css"" rel=""stylesheet"" type=""text/css"" />" & vbCrLf &
                "    <script src=""../resources/JQuery/jquery-1.11.3.min.js"" type=""text/javascript""></script>" & vbCrLf &
                "    <script src=""../resources/JQSelect20/select2.min.js"" type=""text/javascript""></script>" & vbCrLf &
                "    <script src=""../resources/ajaxjs/ajaxtypeahead.js"" type=""text/javascript""></script>" & vbCrLf &
                "    <script src=""js/Common/common.js"" type=""text/javascript""></script>" & vbCrLf &
                "    <script src=""../resources/JQDateTimePicker/jquery-ui.js"" type=""text/javascript""></script>" & vbCrLf &
                "    <script type=""text/javascript"" src=""../resources/JQGrid/exportToExcel.js""></script>" & vbCrLf &
                "    <script src=""js/ContactManagement.js"" type=""text/javascript""></script>" & vbCrLf &
                "    <script type=""text/javascript"" src=""../Theme/js/CookiesActiveTabs.js""></script>" & vbCrLf &
                "    <script src=""../Theme/js/jquery.confirm.js"" type=""text/javascript""></script>" & vbCrLf &
                "</head>" & vbCrLf &
                "<body id=""MediBody"">" & vbCrLf &
                "    "))
            ' The form is the only server control this method adds directly to the page.
            ' Everything else at this level is static text.
            parser.AddParsedSubObject(BuildControlfrmContactManagemant())
            ' Closes body and html. Any control added to the page after this call would render
            ' after the closing html tag.
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "</body>" & vbCrLf & "</html>" & vbCrLf))
        End Sub

        Protected Overrides Sub FrameworkInitialize()
            ' Base initialization runs first, then the control tree is built, then input
            ' validation is switched on. All three finish before view state or post data are
            ' loaded.
            MyBase.FrameworkInitialize()
            BuildControlTree(Me)
            ' Turns on request validation for this request. From here on, reading Form,
            ' QueryString or Cookies throws HttpRequestValidationException when a value looks like
            ' markup. It runs after the tree is built and before post data is loaded, so every
            ' control that reads its posted value goes through the check.
            Request.ValidateInput()
        End Sub

        ''' <summary>
        ''' This fixed number is the page's type hash. It feeds the view state generator value the
        ''' page writes out and the view state MAC checked on postback. Changing it makes view state
        ''' from pages already open in a browser fail that check.
        ''' </summary>
        Public Overrides Function GetTypeHashCode() As Integer
            Return 710299014
        End Function

    End Class

End Namespace
