Imports System.Globalization
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.HtmlControls
Imports System.Web.UI.WebControls

Namespace ASP
''' <summary>
''' Builds and renders a page whose form lets a user enter ICD diagnoses in an entry table, review
''' earlier diagnoses in a second list, and pick earlier free-text diagnoses from a hidden popup
''' list. FrameworkInitialize points the page at a shared string resource, then __BuildControlTree
''' calls the nested __BuildControl functions: each creates one control, stores it in a page field
''' where one exists, and returns it for its parent to add in markup order. Repeater header, item
''' and footer templates are builder delegates run once per created item. Each bound control's
''' DataBinding handler copies named columns from the item's DataItem into text, attributes or
''' hidden values. Rendering goes through __Render__control1, which writes resource slices with
''' encoded request values between them and then renders the form. The three shared fields are
''' filled by the first constructed instance and reused by all later ones.
''' </summary>
<System.Runtime.CompilerServices.CompilerGlobalScope()> _
Public Class emr_ipdiagnosis_aspx
    Inherits Global.EMR_IPDiagnosis
    Implements System.Web.SessionState.IRequiresSessionState

    ''' <summary>
    ''' Set by the first constructor once the resource and the dependency list are loaded. It is
    ''' shared by every instance of the page type, so later constructors skip the loading step.
    ''' </summary>
    Private Shared __initialized As Boolean
    ''' <summary>
    ''' Holds the markup text read by ReadStringResource. Every CreateResourceBasedLiteralControl
    ''' and WriteUTF8ResourceString call in this class reads from it by start offset and length, so
    ''' all the offsets hold only for this one resource.
    ''' </summary>
    Private Shared __stringResource As Object
    ''' <summary>
    ''' Wrapped dependencies on the markup file and its code file, built once and attached to each
    ''' instance in FrameworkInitialize.
    ''' </summary>
    Private Shared __fileDependencies As Object

    ''' <summary>
    ''' The constructor sets the virtual path first, because the resource read and the dependency
    ''' wrapping below both run on this same instance.
    ''' </summary>
    <DebuggerNonUserCode()> _
    Public Sub New()
        MyBase.New()
        ' The same path is also the first of the two dependencies recorded below.
        Me.AppRelativeVirtualPath = "~/EMR/IPDiagnosis.aspx"
        ' The shared resource and dependency list are filled on the first construction. Every
        ' later instance reuses them.
        If Not __initialized Then
            ' The resource is read through the first instance and kept in the shared field, so
            ' every later instance slices the same text.
            __stringResource = Me.ReadStringResource()
            ' A VB array bound of 1 gives two slots, index 0 and index 1, one for each file path.
            Dim dependencies(1) As String
            dependencies(0) = "~/EMR/IPDiagnosis.aspx"
            dependencies(1) = "~/EMR/IPDiagnosis.aspx.vb"
            __fileDependencies = Me.GetWrappedFileDependencies(dependencies)
            ' The flag is set only after both shared values are assigned, so a later instance
            ' never sees it set while either field is still empty.
            __initialized = True
        End If
        ' ScriptTimeout is counted in seconds. 30000000 seconds is about 347 days (30000000 /
        ' 86400 ≈ 347.2).
        Me.Server.ScriptTimeout = 30000000
    End Sub

    Protected Overrides ReadOnly Property SupportAutoEvents() As Boolean
        Get
            ' Returning False turns off name-based event wiring. A method named Page_Load runs
            ' only if it is attached with Handles or AddHandler.
            Return False
        End Get
    End Property

    ''' <summary>
    ''' Builds the hidden delete-rights field. Like the other builders with a matching page field,
    ''' it stores the new control in that field before returning it, so the field and the form tree
    ''' hold the same object.
    ''' </summary>
    <DebuggerNonUserCode()> _
    Private Function __BuildControlhdnDeleteRights() As HtmlInputHidden
        Dim ctrl As New HtmlInputHidden()
        Me.hdnDeleteRights = ctrl
        ' The type attribute goes through IAttributeAccessor, the same path used for every markup
        ' attribute in this class, so it renders exactly as written.
        CType(ctrl, IAttributeAccessor).SetAttribute("type", "hidden")
        ctrl.ID = "hdnDeleteRights"
        Return ctrl
    End Function

    <DebuggerNonUserCode()> _
    Private Function __BuildControlhdnAddRights() As HtmlInputHidden
        Dim ctrl As New HtmlInputHidden()
        Me.hdnAddRights = ctrl
        CType(ctrl, IAttributeAccessor).SetAttribute("type", "hidden")
        ctrl.ID = "hdnAddRights"
        Return ctrl
    End Function

    ''' <summary>
    ''' The script manager is added to the form ahead of updateProgress1 and both update panels,
    ''' which all depend on a script manager being on the page.
    ''' </summary>
    <DebuggerNonUserCode()> _
    Private Function __BuildControlScriptManager1() As ScriptManager
        Dim ctrl As New ScriptManager()
        Me.ScriptManager1 = ctrl
        ctrl.ID = "ScriptManager1"
        Return ctrl
    End Function

    ''' <summary>
    ''' Runs each time the progress template is instantiated and adds one literal holding the
    ''' loading message markup. The template holds no server controls.
    ''' </summary>
    <DebuggerNonUserCode()> _
    Private Sub __BuildControl__control2(ByVal __ctrl As Control)
        Dim parser As IParserAccessor = __ctrl
        parser.AddParsedSubObject(New LiteralControl(vbCrLf & "            <div class=""divLoadStatus"" style=""top: 40px"">" & vbCrLf & "                Working...Please Wait...</div>" & vbCrLf & "        "))
    End Sub

    <DebuggerNonUserCode()> _
    Private Function __BuildControlupdateProgress1() As UpdateProgress
        ' No associated panel is set, so this progress template shows during an async postback
        ' from either update panel.
        Dim ctrl As New UpdateProgress()
        Me.updateProgress1 = ctrl
        ' Wrapping the builder in a CompiledTemplateBuilder means __BuildControl__control2 runs
        ' only when the control instantiates its ProgressTemplate, not at this point.
        ctrl.ProgressTemplate = New CompiledTemplateBuilder(New BuildTemplateMethod(AddressOf Me.__BuildControl__control2))
        ctrl.ID = "updateProgress1"
        Return ctrl
    End Function

    ''' <summary>
    ''' Builds the display-all checkbox. It sits outside both update panels, so a partial postback
    ''' does not re-render it and the browser keeps its checked state.
    ''' </summary>
    <DebuggerNonUserCode()> _
    Private Function __BuildControlchkDispAll() As HtmlInputCheckBox
        Dim ctrl As New HtmlInputCheckBox()
        Me.chkDispAll = ctrl
        CType(ctrl, IAttributeAccessor).SetAttribute("type", "checkbox")
        ' The render script looks this box up with $("#chkDispAll"). It is a direct child of the
        ' form, so its client ID equals this ID, and renaming the ID breaks that lookup.
        ctrl.Name = "chkDispAll"
        ctrl.ID = "chkDispAll"
        ctrl.Checked = True
        Return ctrl
    End Function

    ''' <summary>
    ''' hdnChanged, hdnMode, hdnPrevIcdDelRights and hdnDispPrevOtherDiag are built alike: hidden,
    ''' with no starting value, and with TemplateControl set to the page because they live inside
    ''' updPanel1's content template.
    ''' </summary>
    <DebuggerNonUserCode()> _
    Private Function __BuildControlhdnChanged() As HtmlInputHidden
        Dim ctrl As New HtmlInputHidden()
        Me.hdnChanged = ctrl
        ctrl.TemplateControl = Me
        CType(ctrl, IAttributeAccessor).SetAttribute("type", "hidden")
        ctrl.ID = "hdnChanged"
        Return ctrl
    End Function

    <DebuggerNonUserCode()> _
    Private Function __BuildControlhdnMode() As HtmlInputHidden
        Dim ctrl As New HtmlInputHidden()
        Me.hdnMode = ctrl
        ctrl.TemplateControl = Me
        CType(ctrl, IAttributeAccessor).SetAttribute("type", "hidden")
        ctrl.ID = "hdnMode"
        Return ctrl
    End Function

    <DebuggerNonUserCode()> _
    Private Function __BuildControlhdnPrevIcdDelRights() As HtmlInputHidden
        Dim ctrl As New HtmlInputHidden()
        Me.hdnPrevIcdDelRights = ctrl
        ctrl.TemplateControl = Me
        CType(ctrl, IAttributeAccessor).SetAttribute("type", "hidden")
        ctrl.ID = "hdnPrevIcdDelRights"
        Return ctrl
    End Function

    <DebuggerNonUserCode()> _
    Private Function __BuildControlhdnDispPrevOtherDiag() As HtmlInputHidden
        Dim ctrl As New HtmlInputHidden()
        Me.hdnDispPrevOtherDiag = ctrl
        ctrl.TemplateControl = Me
        CType(ctrl, IAttributeAccessor).SetAttribute("type", "hidden")
        ctrl.ID = "hdnDispPrevOtherDiag"
        Return ctrl
    End Function

    <DebuggerNonUserCode()> _
    Private Sub __BuildControl__control4(ByVal __ctrl As Control)
        Dim parser As IParserAccessor = __ctrl
        ' The entry table's header is the first 1747 characters of the resource, starting at
        ' offset 0. It opens the table whose rows the item and footer templates add.
        parser.AddParsedSubObject(Me.CreateResourceBasedLiteralControl(0, 1747, True))
    End Sub

    <DebuggerNonUserCode()> _
    Private Function __BuildControl__control6() As DataBoundLiteralControl
        ' Three static strings alternate with two bound strings: static 0, serial, static 1,
        ' description, static 2. For the first item this gives the row and centred cell, "1", the
        ' cell break, the encoded ICD_DESC, and the opening of the next cell. The favourite image
        ' and control8 then fill that cell.
        Dim ctrl As New DataBoundLiteralControl(3, 2)
        ctrl.TemplateControl = Me
        ctrl.SetStaticString(0, vbCrLf & "                                    <tr class=""TableData"">" & vbCrLf & "                                        <td  align=""center"">" & vbCrLf & "                                            ")
        ctrl.SetStaticString(1, vbCrLf & "                                        </td>" & vbCrLf & "                                        <td >" & vbCrLf & "                                            ")
        ctrl.SetStaticString(2, vbCrLf & "                                        </td>" & vbCrLf & "                                        <td >" & vbCrLf & "                                            ")
        ' The handler fills the two bound slots each time the item is data bound. Until then only
        ' the three static strings exist.
        AddHandler ctrl.DataBinding, AddressOf Me.__DataBind__control6
        Return ctrl
    End Function

    ''' <summary>
    ''' Fills the serial and description slots of one entry row. BindingContainer is the
    ''' RepeaterItem the literal sits in, and DataItem is indexed by column name through late
    ''' binding, so each bound object must expose a string indexer, as a DataRowView does.
    ''' </summary>
    Public Sub __DataBind__control6(ByVal sender As Object, ByVal e As EventArgs)
        Dim target As DataBoundLiteralControl = CType(sender, DataBoundLiteralControl)
        Dim container As RepeaterItem = CType(target.BindingContainer, RepeaterItem)
        ' ItemIndex is zero-based, so the first row shows 1 and the tenth row shows 10.
        target.SetDataBoundString(0, Convert.ToString(container.ItemIndex + 1, CultureInfo.CurrentCulture))
        ' The description is written straight into the page markup, so it is HTML-encoded here.
        target.SetDataBoundString(1, HttpUtility.HtmlEncode(Convert.ToString(container.DataItem("ICD_DESC"), CultureInfo.CurrentCulture)))
    End Sub

    ''' <summary>
    ''' Builds the favourite icon for an entry row. It has no server event; its state is carried
    ''' only in the data-icdcode, data-ver and data-fav attributes and in the image source set when
    ''' the row binds.
    ''' </summary>
    <DebuggerNonUserCode()> _
    Private Function __BuildControl__control7() As HtmlImage
        Dim ctrl As New HtmlImage()
        ctrl.TemplateControl = Me
        CType(ctrl, IAttributeAccessor).SetAttribute("class", "Favourites")
        ' The ID imgFav repeats in every entry row and in every rptPrevDiagnosis row as well. Each
        ' RepeaterItem is a naming container, so the rendered IDs still differ.
        ctrl.ID = "imgFav"
        CType(ctrl, IAttributeAccessor).SetAttribute("style", "float: right; cursor: pointer;")
        AddHandler ctrl.DataBinding, AddressOf Me.__DataBinding__control7
        Return ctrl
    End Function

    ''' <summary>
    ''' Sets the favourite icon's attributes for one row. Raw column values go into attributes,
    ''' which are attribute-encoded when the control renders, so no HtmlEncode is applied here.
    ''' </summary>
    Public Sub __DataBinding__control7(ByVal sender As Object, ByVal e As EventArgs)
        Dim target As HtmlImage = CType(sender, HtmlImage)
        Dim container As RepeaterItem = CType(target.BindingContainer, RepeaterItem)
        ' ICC_VERSION goes into data-ver, while the hidden txtIcdVersion reads ICD_VERSION. These
        ' are two separate columns, and both must be present in the row.
        CType(target, IAttributeAccessor).SetAttribute("data-icdcode", Convert.ToString(container.DataItem("ICD_CODE"), CultureInfo.CurrentCulture))
        CType(target, IAttributeAccessor).SetAttribute("data-ver", Convert.ToString(container.DataItem("ICC_VERSION"), CultureInfo.CurrentCulture))
        ' The flag, icon and tooltip all test the same Favourite value, so they always agree. Only
        ' a value equal to "Y" counts as a favourite. "N", an empty value or any other text gives
        ' flag 0, the not-in-favourites image and the add tooltip.
        CType(target, IAttributeAccessor).SetAttribute("data-fav", Convert.ToString(IIf(container.DataItem("Favourite") = "Y", "1", "0"), CultureInfo.CurrentCulture))
        ' IIf evaluates both of its branches on every call. That costs nothing here, because each
        ' branch is a constant string.
        target.Src = Convert.ToString(IIf(container.DataItem("Favourite") = "Y", "../Img/AddFavorite.png", "../Img/NotInFavorite.png"), CultureInfo.CurrentCulture)
        CType(target, IAttributeAccessor).SetAttribute("title", Convert.ToString(IIf(container.DataItem("Favourite") = "Y", "Click to Remove from favourites", "Click to Add to favourites"), CultureInfo.CurrentCulture))
    End Sub

    ''' <summary>
    ''' Builds the second literal of an entry row. It holds the excluded marker and the ICD code in
    ''' the cell the favourite icon has just opened.
    ''' </summary>
    <DebuggerNonUserCode()> _
    Private Function __BuildControl__control8() As DataBoundLiteralControl
        Dim ctrl As New DataBoundLiteralControl(3, 2)
        ctrl.TemplateControl = Me
        ctrl.SetStaticString(0, vbCrLf & "                                            ")
        ctrl.SetStaticString(1, vbCrLf & "                                            ")
        ' Static string 2 closes the code cell and opens the level cell. __BuildControl__control5
        ' adds cmbLevel into that cell next.
        ctrl.SetStaticString(2, vbCrLf & "                                        </td>" & vbCrLf & "                                        <td >" & vbCrLf & "                                            " & vbCrLf & "                                            ")
        AddHandler ctrl.DataBinding, AddressOf Me.__DataBind__control8
        Return ctrl
    End Function

    ''' <summary>
    ''' Fills the marker and code slots for one entry row. The marker slot gets either the fixed
    ''' image tag or an empty string, so a row that is not excluded shows only its code.
    ''' </summary>
    Public Sub __DataBind__control8(ByVal sender As Object, ByVal e As EventArgs)
        Dim target As DataBoundLiteralControl = CType(sender, DataBoundLiteralControl)
        Dim container As RepeaterItem = CType(target.BindingContainer, RepeaterItem)
        ' The excluded marker is fixed markup, so it is written without encoding; the ICD code
        ' after it is encoded. The marker appears only when IcdExcluded equals "Y".
        target.SetDataBoundString(0, Convert.ToString(IIf(container.DataItem("IcdExcluded") = "Y", "<img src='../Img/minus.png' style='float:right' title='Excluded ICD'>", ""), CultureInfo.CurrentCulture))
        target.SetDataBoundString(1, HttpUtility.HtmlEncode(Convert.ToString(container.DataItem("ICD_CODE"), CultureInfo.CurrentCulture)))
    End Sub

    <DebuggerNonUserCode()> _
    Private Function __BuildControl__control10() As ListItem
        Dim ctrl As New ListItem()
        ' Item rows use the numeric codes 1 and 2, matching rptPrevDiagnosis, where ICD_LEVEL 1
        ' shows Principal. The footer select with the same ID uses the words Principal and
        ' Secondary as its values. Code reading cmbLevel must know whether the value came from an
        ' item row or the footer.
        ctrl.Value = "1"
        ctrl.Text = "Principal"
        Return ctrl
    End Function

    <DebuggerNonUserCode()> _
    Private Function __BuildControl__control11() As ListItem
        Dim ctrl As New ListItem()
        ctrl.Value = "2"
        ctrl.Text = "Secondary"
        Return ctrl
    End Function

    ''' <summary>
    ''' Builds the level select for one entry row. No option is selected from the row's data here,
    ''' and the raw ICD_LEVEL goes to the hidden txtLevel instead. The select therefore shows its
    ''' first option, Principal, unless its selection is set elsewhere.
    ''' </summary>
    <DebuggerNonUserCode()> _
    Private Function __BuildControl__control9() As HtmlSelect
        Dim ctrl As New HtmlSelect()
        ctrl.TemplateControl = Me
        ctrl.Name = "cmbLevel"
        ctrl.ID = "cmbLevel"
        CType(ctrl, IAttributeAccessor).SetAttribute("style", "width: 98%")
        Dim parser As IParserAccessor = ctrl
        parser.AddParsedSubObject(Me.__BuildControl__control10())
        parser.AddParsedSubObject(Me.__BuildControl__control11())
        Return ctrl
    End Function

    <DebuggerNonUserCode()> _
    Private Function __BuildControl__control13() As ListItem
        Dim ctrl As New ListItem()
        ' The type select follows the same split. Item rows use 1 for Provisional and 2 for Final,
        ' while the footer uses the words as values.
        ctrl.Value = "1"
        ctrl.Text = "Provisional"
        Return ctrl
    End Function

    <DebuggerNonUserCode()> _
    Private Function __BuildControl__control14() As ListItem
        Dim ctrl As New ListItem()
        ctrl.Value = "2"
        ctrl.Text = "Final"
        Return ctrl
    End Function

    ''' <summary>
    ''' The type select is built the same way: options 1 Provisional and 2 Final, no bound
    ''' selection, and the raw ICD_TYPE kept in the hidden txtType.
    ''' </summary>
    <DebuggerNonUserCode()> _
    Private Function __BuildControl__control12() As HtmlSelect
        Dim ctrl As New HtmlSelect()
        ctrl.TemplateControl = Me
        ctrl.Name = "cmbType"
        ctrl.ID = "cmbType"
        CType(ctrl, IAttributeAccessor).SetAttribute("style", "width: 98%")
        Dim parser As IParserAccessor = ctrl
        parser.AddParsedSubObject(Me.__BuildControl__control13())
        parser.AddParsedSubObject(Me.__BuildControl__control14())
        Return ctrl
    End Function

    ''' <summary>
    ''' Builds the edit button for one entry row. ApplyStyleSheetSkin runs before the explicit
    ''' properties, so any skin values for CssClass, ImageUrl or ToolTip are replaced by the ones
    ''' set below.
    ''' </summary>
    <DebuggerNonUserCode()> _
    Private Function __BuildControl__control15() As ImageButton
        Dim ctrl As New ImageButton()
        ctrl.TemplateControl = Me
        ctrl.ApplyStyleSheetSkin(Me)
        ctrl.ID = "imgEdit"
        CType(ctrl, IAttributeAccessor).SetAttribute("Style", "padding: 0px")
        ctrl.CssClass = "NewButton RowDelete"
        ctrl.ImageUrl = "../Img/Edit.png"
        ctrl.ToolTip = "Edit Row"
        ' EditRow and DeleteRow bubble to the repeater's ItemCommand with the ICD code as the
        ' argument. If two rows share a code, the argument alone does not tell them apart; the
        ' row's SlNo is held in hdnItemSlno.
        ctrl.CommandName = "EditRow"
        AddHandler ctrl.DataBinding, AddressOf Me.__DataBinding__control15
        Return ctrl
    End Function

    ''' <summary>
    ''' Sets the edit command argument when the row binds. CommandArgument is kept in the button's
    ''' view state, so with view state on, a postback carries the value bound here without binding
    ''' the repeater again.
    ''' </summary>
    Public Sub __DataBinding__control15(ByVal sender As Object, ByVal e As EventArgs)
        Dim target As ImageButton = CType(sender, ImageButton)
        Dim container As RepeaterItem = CType(target.BindingContainer, RepeaterItem)
        target.CommandArgument = Convert.ToString(container.DataItem("ICD_CODE"), CultureInfo.CurrentCulture)
    End Sub

    ''' <summary>
    ''' Hidden copy of the row's description. Its ID matches the footer's visible txtDiagnosis text
    ''' box. The item and the footer are separate naming containers, so FindControl on a given
    ''' RepeaterItem returns that item's own control.
    ''' </summary>
    <DebuggerNonUserCode()> _
    Private Function __BuildControl__control16() As HtmlInputHidden
        Dim ctrl As New HtmlInputHidden()
        ctrl.TemplateControl = Me
        CType(ctrl, IAttributeAccessor).SetAttribute("type", "hidden")
        ctrl.ID = "txtDiagnosis"
        AddHandler ctrl.DataBinding, AddressOf Me.__DataBinding__control16
        Return ctrl
    End Function

    Public Sub __DataBinding__control16(ByVal sender As Object, ByVal e As EventArgs)
        Dim target As HtmlInputHidden = CType(sender, HtmlInputHidden)
        Dim container As RepeaterItem = CType(target.BindingContainer, RepeaterItem)
        ' The raw ICD_DESC is stored without HtmlEncode. The value attribute is encoded when the
        ' input renders, so quotes and angle brackets in a description come back unchanged on
        ' postback.
        target.Value = Convert.ToString(container.DataItem("ICD_DESC"), CultureInfo.CurrentCulture)
    End Sub

    ''' <summary>
    ''' Hidden copy of the row's ICD_CODE. It is the same value that the edit and delete buttons
    ''' carry as their command argument.
    ''' </summary>
    <DebuggerNonUserCode()> _
    Private Function __BuildControl__control17() As HtmlInputHidden
        Dim ctrl As New HtmlInputHidden()
        ctrl.TemplateControl = Me
        CType(ctrl, IAttributeAccessor).SetAttribute("type", "hidden")
        ctrl.ID = "txtICD"
        AddHandler ctrl.DataBinding, AddressOf Me.__DataBinding__control17
        Return ctrl
    End Function

    Public Sub __DataBinding__control17(ByVal sender As Object, ByVal e As EventArgs)
        Dim target As HtmlInputHidden = CType(sender, HtmlInputHidden)
        Dim container As RepeaterItem = CType(target.BindingContainer, RepeaterItem)
        target.Value = Convert.ToString(container.DataItem("ICD_CODE"), CultureInfo.CurrentCulture)
    End Sub

    <DebuggerNonUserCode()> _
    Private Function __BuildControl__control18() As HtmlInputHidden
        Dim ctrl As New HtmlInputHidden()
        ctrl.TemplateControl = Me
        CType(ctrl, IAttributeAccessor).SetAttribute("type", "hidden")
        ctrl.ID = "txtLevel"
        AddHandler ctrl.DataBinding, AddressOf Me.__DataBinding__control18
        Return ctrl
    End Function

    ''' <summary>
    ''' txtLevel holds ICD_LEVEL as text, for example "1" for a principal row. The row's level
    ''' select does not read it.
    ''' </summary>
    Public Sub __DataBinding__control18(ByVal sender As Object, ByVal e As EventArgs)
        Dim target As HtmlInputHidden = CType(sender, HtmlInputHidden)
        Dim container As RepeaterItem = CType(target.BindingContainer, RepeaterItem)
        target.Value = Convert.ToString(container.DataItem("ICD_LEVEL"), CultureInfo.CurrentCulture)
    End Sub

    <DebuggerNonUserCode()> _
    Private Function __BuildControl__control19() As HtmlInputHidden
        Dim ctrl As New HtmlInputHidden()
        ctrl.TemplateControl = Me
        CType(ctrl, IAttributeAccessor).SetAttribute("type", "hidden")
        ctrl.ID = "txtType"
        AddHandler ctrl.DataBinding, AddressOf Me.__DataBinding__control19
        Return ctrl
    End Function

    ''' <summary>
    ''' txtType likewise holds ICD_TYPE as text, such as "2" for a final row.
    ''' </summary>
    Public Sub __DataBinding__control19(ByVal sender As Object, ByVal e As EventArgs)
        Dim target As HtmlInputHidden = CType(sender, HtmlInputHidden)
        Dim container As RepeaterItem = CType(target.BindingContainer, RepeaterItem)
        target.Value = Convert.ToString(container.DataItem("ICD_TYPE"), CultureInfo.CurrentCulture)
    End Sub

    <DebuggerNonUserCode()> _
    Private Function __BuildControl__control20() As HtmlInputHidden
        Dim ctrl As New HtmlInputHidden()
        ctrl.TemplateControl = Me
        CType(ctrl, IAttributeAccessor).SetAttribute("type", "hidden")
        ctrl.ID = "txtIcdVersion"
        AddHandler ctrl.DataBinding, AddressOf Me.__DataBinding__control20
        Return ctrl
    End Function

    ''' <summary>
    ''' Convert.ToString turns a DBNull column into an empty string. A row with no ICD_VERSION
    ''' therefore posts back an empty value here instead of failing to bind.
    ''' </summary>
    Public Sub __DataBinding__control20(ByVal sender As Object, ByVal e As EventArgs)
        Dim target As HtmlInputHidden = CType(sender, HtmlInputHidden)
        Dim container As RepeaterItem = CType(target.BindingContainer, RepeaterItem)
        target.Value = Convert.ToString(container.DataItem("ICD_VERSION"), CultureInfo.CurrentCulture)
    End Sub

    <DebuggerNonUserCode()> _
    Private Function __BuildControl__control21() As HtmlInputHidden
        Dim ctrl As New HtmlInputHidden()
        ctrl.TemplateControl = Me
        CType(ctrl, IAttributeAccessor).SetAttribute("type", "hidden")
        ctrl.ID = "TxtCatCode"
        AddHandler ctrl.DataBinding, AddressOf Me.__DataBinding__control21
        Return ctrl
    End Function

    ''' <summary>
    ''' DGCAT_CODE goes only into this hidden field; no visible cell of the row shows it.
    ''' </summary>
    Public Sub __DataBinding__control21(ByVal sender As Object, ByVal e As EventArgs)
        Dim target As HtmlInputHidden = CType(sender, HtmlInputHidden)
        Dim container As RepeaterItem = CType(target.BindingContainer, RepeaterItem)
        target.Value = Convert.ToString(container.DataItem("DGCAT_CODE"), CultureInfo.CurrentCulture)
    End Sub

    <DebuggerNonUserCode()> _
    Private Function __BuildControl__control22() As HtmlInputHidden
        Dim ctrl As New HtmlInputHidden()
        ctrl.TemplateControl = Me
        CType(ctrl, IAttributeAccessor).SetAttribute("type", "hidden")
        ctrl.ID = "hdnItemSlno"
        AddHandler ctrl.DataBinding, AddressOf Me.__DataBinding__control22
        Return ctrl
    End Function

    Public Sub __DataBinding__control22(ByVal sender As Object, ByVal e As EventArgs)
        Dim target As HtmlInputHidden = CType(sender, HtmlInputHidden)
        Dim container As RepeaterItem = CType(target.BindingContainer, RepeaterItem)
        target.Value = Convert.ToString(container.DataItem("SlNo"), CultureInfo.CurrentCulture)
    End Sub

    <DebuggerNonUserCode()> _
    Private Function __BuildControl__control23() As HtmlInputHidden
        Dim ctrl As New HtmlInputHidden()
        ctrl.TemplateControl = Me
        CType(ctrl, IAttributeAccessor).SetAttribute("type", "hidden")
        ctrl.ID = "hdnRemoved"
        AddHandler ctrl.DataBinding, AddressOf Me.__DataBinding__control23
        Return ctrl
    End Function

    ''' <summary>
    ''' hdnRemoved takes the row's Removed value as text. Nothing in the item template hides a row
    ''' for any Removed value, so every bound row renders.
    ''' </summary>
    Public Sub __DataBinding__control23(ByVal sender As Object, ByVal e As EventArgs)
        Dim target As HtmlInputHidden = CType(sender, HtmlInputHidden)
        Dim container As RepeaterItem = CType(target.BindingContainer, RepeaterItem)
        target.Value = Convert.ToString(container.DataItem("Removed"), CultureInfo.CurrentCulture)
    End Sub

    <DebuggerNonUserCode()> _
    Private Function __BuildControl__control24() As HtmlInputHidden
        Dim ctrl As New HtmlInputHidden()
        ctrl.TemplateControl = Me
        CType(ctrl, IAttributeAccessor).SetAttribute("type", "hidden")
        ctrl.ID = "hdnUserCode"
        AddHandler ctrl.DataBinding, AddressOf Me.__DataBinding__control24
        Return ctrl
    End Function

    ''' <summary>
    ''' UserCode reaches the page only through this hidden field; no visible cell shows it.
    ''' </summary>
    Public Sub __DataBinding__control24(ByVal sender As Object, ByVal e As EventArgs)
        Dim target As HtmlInputHidden = CType(sender, HtmlInputHidden)
        Dim container As RepeaterItem = CType(target.BindingContainer, RepeaterItem)
        target.Value = Convert.ToString(container.DataItem("UserCode"), CultureInfo.CurrentCulture)
    End Sub

    <DebuggerNonUserCode()> _
    Private Function __BuildControl__control25() As HtmlInputHidden
        Dim ctrl As New HtmlInputHidden()
        ctrl.TemplateControl = Me
        CType(ctrl, IAttributeAccessor).SetAttribute("type", "hidden")
        ctrl.ID = "hdnICDExcluded"
        AddHandler ctrl.DataBinding, AddressOf Me.__DataBinding__control25
        Return ctrl
    End Function

    ''' <summary>
    ''' hdnICDExcluded keeps the raw IcdExcluded value, while the visible marker appears only for
    ''' "Y". Any other value, including an empty one, leaves the cell without a marker but is still
    ''' posted here.
    ''' </summary>
    Public Sub __DataBinding__control25(ByVal sender As Object, ByVal e As EventArgs)
        Dim target As HtmlInputHidden = CType(sender, HtmlInputHidden)
        Dim container As RepeaterItem = CType(target.BindingContainer, RepeaterItem)
        target.Value = Convert.ToString(container.DataItem("IcdExcluded"), CultureInfo.CurrentCulture)
    End Sub

    ''' <summary>
    ''' Builds the delete button for one entry row. It matches the edit button except for its ID,
    ''' image, tooltip and the DeleteRow command name.
    ''' </summary>
    <DebuggerNonUserCode()> _
    Private Function __BuildControl__control26() As ImageButton
        Dim ctrl As New ImageButton()
        ctrl.TemplateControl = Me
        ctrl.ApplyStyleSheetSkin(Me)
        ctrl.ID = "imgDelete"
        CType(ctrl, IAttributeAccessor).SetAttribute("Style", "padding: 0px")
        ctrl.CssClass = "NewButton RowDelete"
        ctrl.ImageUrl = "../Img/boxclose.png"
        ctrl.ToolTip = "Delete Row"
        ctrl.CommandName = "DeleteRow"
        AddHandler ctrl.DataBinding, AddressOf Me.__DataBinding__control26
        Return ctrl
    End Function

    ''' <summary>
    ''' The argument is the same ICD_CODE the edit button gets, so an ItemCommand handler tells edit
    ''' from delete by CommandName alone.
    ''' </summary>
    Public Sub __DataBinding__control26(ByVal sender As Object, ByVal e As EventArgs)
        Dim target As ImageButton = CType(sender, ImageButton)
        Dim container As RepeaterItem = CType(target.BindingContainer, RepeaterItem)
        target.CommandArgument = Convert.ToString(container.DataItem("ICD_CODE"), CultureInfo.CurrentCulture)
    End Sub

    ''' <summary>
    ''' One item row has seven cells: serial; description with favourite icon; excluded icon with
    ''' code; level select; type select; edit button with the hidden row values; delete button. The
    ''' order of AddParsedSubObject calls is the order in the page, so moving a call moves that
    ''' control into another cell.
    ''' </summary>
    <DebuggerNonUserCode()> _
    Private Sub __BuildControl__control5(ByVal __ctrl As Control)
        Dim parser As IParserAccessor = __ctrl
        parser.AddParsedSubObject(Me.__BuildControl__control6())
        parser.AddParsedSubObject(Me.__BuildControl__control7())
        parser.AddParsedSubObject(Me.__BuildControl__control8())
        parser.AddParsedSubObject(Me.__BuildControl__control9())
        ' Closes the level cell, which now holds cmbLevel, and opens the type cell for cmbType.
        parser.AddParsedSubObject(New LiteralControl(vbCrLf & "                                        </td>" & vbCrLf & "                                        <td >" & vbCrLf & "                                            " & vbCrLf & "                                            "))
        parser.AddParsedSubObject(Me.__BuildControl__control12())
        ' Closes the type cell and opens a centred cell. That cell holds the edit button and then
        ' all the hidden row fields.
        parser.AddParsedSubObject(New LiteralControl(vbCrLf & "                                        </td>" & vbCrLf & "                                        <td align=""center"">" & vbCrLf & "                                            "))
        parser.AddParsedSubObject(Me.__BuildControl__control15())
        parser.AddParsedSubObject(New LiteralControl(vbCrLf & "                                            "))
        ' The hidden IDs repeat in every item. Each RepeaterItem is a naming container, so
        ' rendered client IDs and posted names still differ per row, and from the footer inputs
        ' that share these IDs.
        parser.AddParsedSubObject(Me.__BuildControl__control16())
        parser.AddParsedSubObject(New LiteralControl(vbCrLf & "                                            "))
        parser.AddParsedSubObject(Me.__BuildControl__control17())
        parser.AddParsedSubObject(New LiteralControl(vbCrLf & "                                            "))
        parser.AddParsedSubObject(Me.__BuildControl__control18())
        parser.AddParsedSubObject(New LiteralControl(vbCrLf & "                                            "))
        parser.AddParsedSubObject(Me.__BuildControl__control19())
        parser.AddParsedSubObject(New LiteralControl(vbCrLf & "                                            "))
        parser.AddParsedSubObject(Me.__BuildControl__control20())
        parser.AddParsedSubObject(New LiteralControl(vbCrLf & "                                            "))
        parser.AddParsedSubObject(Me.__BuildControl__control21())
        parser.AddParsedSubObject(New LiteralControl(vbCrLf & "                                            "))
        parser.AddParsedSubObject(Me.__BuildControl__control22())
        parser.AddParsedSubObject(New LiteralControl(vbCrLf & "                                            "))
        parser.AddParsedSubObject(Me.__BuildControl__control23())
        parser.AddParsedSubObject(New LiteralControl(vbCrLf & "                                            "))
        parser.AddParsedSubObject(Me.__BuildControl__control24())
        parser.AddParsedSubObject(New LiteralControl(vbCrLf & "                                            "))
        parser.AddParsedSubObject(Me.__BuildControl__control25())
        ' Closes the edit cell after the last hidden field and opens the final centred cell for
        ' the delete button.
        parser.AddParsedSubObject(New LiteralControl(vbCrLf & "                                        </td>" & vbCrLf & "                                        <td align=""center"">" & vbCrLf & "                                            "))
        parser.AddParsedSubObject(Me.__BuildControl__control26())
        ' Closes the row. The seven-cell layout ends here: serial, description, favourite icon
        ' with marker and code, level, type, edit with hidden fields, and delete.
        parser.AddParsedSubObject(New LiteralControl(vbCrLf & "                                        </td>" & vbCrLf & "                                    </tr>" & vbCrLf & "                                "))
    End Sub

    ''' <summary>
    ''' Builds the footer's description search box, a visible text input that shares its ID with
    ''' each row's hidden txtDiagnosis. The footer's own naming container keeps the two apart.
    ''' </summary>
    <DebuggerNonUserCode()> _
    Private Function __BuildControl__control28() As HtmlInputText
        Dim ctrl As New HtmlInputText()
        ctrl.TemplateControl = Me
        CType(ctrl, IAttributeAccessor).SetAttribute("type", "text")
        ctrl.Name = "txtDiagnosis"
        ' With autocomplete off, the browser does not offer its own saved entries over the search
        ' box.
        CType(ctrl, IAttributeAccessor).SetAttribute("autocomplete", "off")
        CType(ctrl, IAttributeAccessor).SetAttribute("placeholder", "Search ICD Description...")
        ctrl.ID = "txtDiagnosis"
        CType(ctrl, IAttributeAccessor).SetAttribute("style", "width: 98%")
        CType(ctrl, IAttributeAccessor).SetAttribute("class", "Mandatory")
        CType(ctrl, IAttributeAccessor).SetAttribute("pasteable", "")
        Return ctrl
    End Function

    ''' <summary>
    ''' Footer copy of txtIcdVersion. It has no DataBinding handler, since the footer has no data
    ''' row to read, so it renders with no value.
    ''' </summary>
    <DebuggerNonUserCode()> _
    Private Function __BuildControl__control29() As HtmlInputHidden
        Dim ctrl As New HtmlInputHidden()
        ctrl.TemplateControl = Me
        CType(ctrl, IAttributeAccessor).SetAttribute("type", "hidden")
        ctrl.ID = "txtIcdVersion"
        Return ctrl
    End Function

    ''' <summary>
    ''' Footer ICD code text box, built like the search box except that it has no placeholder.
    ''' </summary>
    <DebuggerNonUserCode()> _
    Private Function __BuildControl__control30() As HtmlInputText
        Dim ctrl As New HtmlInputText()
        ctrl.TemplateControl = Me
        CType(ctrl, IAttributeAccessor).SetAttribute("type", "text")
        ctrl.Name = "txtICD"
        ctrl.ID = "txtICD"
        CType(ctrl, IAttributeAccessor).SetAttribute("autocomplete", "off")
        CType(ctrl, IAttributeAccessor).SetAttribute("style", "width: 98%")
        CType(ctrl, IAttributeAccessor).SetAttribute("class", "Mandatory")
        CType(ctrl, IAttributeAccessor).SetAttribute("pasteable", "")
        Return ctrl
    End Function

    <DebuggerNonUserCode()> _
    Private Function __BuildControl__control32() As ListItem
        Dim ctrl As New ListItem()
        ctrl.Value = "Principal"
        ctrl.Text = "Principal"
        Return ctrl
    End Function

    <DebuggerNonUserCode()> _
    Private Function __BuildControl__control33() As ListItem
        Dim ctrl As New ListItem()
        ctrl.Value = "Secondary"
        ctrl.Text = "Secondary"
        Return ctrl
    End Function

    ''' <summary>
    ''' Footer level select, with the words Principal and Secondary as its option values.
    ''' </summary>
    <DebuggerNonUserCode()> _
    Private Function __BuildControl__control31() As HtmlSelect
        Dim ctrl As New HtmlSelect()
        ctrl.TemplateControl = Me
        ctrl.Name = "cmbLevel"
        ctrl.ID = "cmbLevel"
        CType(ctrl, IAttributeAccessor).SetAttribute("style", "width: 98%")
        Dim parser As IParserAccessor = ctrl
        parser.AddParsedSubObject(Me.__BuildControl__control32())
        parser.AddParsedSubObject(Me.__BuildControl__control33())
        Return ctrl
    End Function

    <DebuggerNonUserCode()> _
    Private Function __BuildControl__control35() As ListItem
        Dim ctrl As New ListItem()
        ctrl.Value = "Provisional"
        ctrl.Text = "Provisional"
        Return ctrl
    End Function

    <DebuggerNonUserCode()> _
    Private Function __BuildControl__control36() As ListItem
        Dim ctrl As New ListItem()
        ctrl.Value = "Final"
        ctrl.Text = "Final"
        Return ctrl
    End Function

    ''' <summary>
    ''' Footer type select, with the words Provisional and Final as its option values.
    ''' </summary>
    <DebuggerNonUserCode()> _
    Private Function __BuildControl__control34() As HtmlSelect
        Dim ctrl As New HtmlSelect()
        ctrl.TemplateControl = Me
        ctrl.Name = "cmbType"
        ctrl.ID = "cmbType"
        CType(ctrl, IAttributeAccessor).SetAttribute("style", "width: 98%")
        Dim parser As IParserAccessor = ctrl
        parser.AddParsedSubObject(Me.__BuildControl__control35())
        parser.AddParsedSubObject(Me.__BuildControl__control36())
        Return ctrl
    End Function

    ''' <summary>
    ''' The footer's hidden fields hidDiagnosis, hidICD, hidcatCode and hidFooterItemslno all get an
    ''' empty value when built. Nothing in this class writes them afterwards.
    ''' </summary>
    <DebuggerNonUserCode()> _
    Private Function __BuildControl__control37() As HtmlInputHidden
        Dim ctrl As New HtmlInputHidden()
        ctrl.TemplateControl = Me
        CType(ctrl, IAttributeAccessor).SetAttribute("type", "hidden")
        ctrl.ID = "hidDiagnosis"
        ctrl.Value = ""
        Return ctrl
    End Function

    <DebuggerNonUserCode()> _
    Private Function __BuildControl__control38() As HtmlInputHidden
        Dim ctrl As New HtmlInputHidden()
        ctrl.TemplateControl = Me
        CType(ctrl, IAttributeAccessor).SetAttribute("type", "hidden")
        ctrl.ID = "hidICD"
        ctrl.Value = ""
        Return ctrl
    End Function

    <DebuggerNonUserCode()> _
    Private Function __BuildControl__control39() As HtmlInputHidden
        Dim ctrl As New HtmlInputHidden()
        ctrl.TemplateControl = Me
        CType(ctrl, IAttributeAccessor).SetAttribute("type", "hidden")
        ctrl.ID = "hidcatCode"
        ctrl.Value = ""
        Return ctrl
    End Function

    <DebuggerNonUserCode()> _
    Private Function __BuildControl__control40() As HtmlInputHidden
        Dim ctrl As New HtmlInputHidden()
        ctrl.TemplateControl = Me
        CType(ctrl, IAttributeAccessor).SetAttribute("type", "hidden")
        ctrl.ID = "hidFooterItemslno"
        ctrl.Value = ""
        Return ctrl
    End Function

    ''' <summary>
    ''' Builds the footer add button. The footer RepeaterItem has ItemType Footer, so an ItemCommand
    ''' handler can tell this AddRow apart from row commands by e.Item.ItemType as well as by the
    ''' command name.
    ''' </summary>
    <DebuggerNonUserCode()> _
    Private Function __BuildControl__control41() As ImageButton
        Dim ctrl As New ImageButton()
        ctrl.TemplateControl = Me
        ctrl.ApplyStyleSheetSkin(Me)
        ctrl.ImageUrl = "../Img/OK.png"
        CType(ctrl, IAttributeAccessor).SetAttribute("Style", "padding: 2px")
        ' imgAdd posts the footer inputs to the repeater's ItemCommand with the command name
        ' AddRow.
        ctrl.CommandName = "AddRow"
        ctrl.CssClass = "NewButton"
        ctrl.ID = "imgAdd"
        ctrl.ToolTip = "Add Item"
        Return ctrl
    End Function

    ''' <summary>
    ''' Footer clear button: the same skin step, no command name, and the boxclose image that the
    ''' entry rows' delete buttons also use.
    ''' </summary>
    <DebuggerNonUserCode()> _
    Private Function __BuildControl__control42() As ImageButton
        Dim ctrl As New ImageButton()
        ctrl.TemplateControl = Me
        ctrl.ApplyStyleSheetSkin(Me)
        ' imgClear has no CommandName. A click still raises Click and bubbles an ItemCommand whose
        ' command name is empty.
        ctrl.ID = "imgClear"
        CType(ctrl, IAttributeAccessor).SetAttribute("Style", "padding: 0px")
        ctrl.CssClass = "NewButton"
        ctrl.ImageUrl = "../Img/boxclose.png"
        ctrl.ToolTip = "Clear Row"
        Return ctrl
    End Function

    ''' <summary>
    ''' This slice starts at 1747, where the header slice (0, 1747) ends. It runs 258 characters to
    ''' 2005, where the closing slice of updPanel1's content begins.
    ''' </summary>
    <DebuggerNonUserCode()> _
    Private Sub __BuildControl__control27(ByVal __ctrl As Control)
        Dim parser As IParserAccessor = __ctrl
        ' The literal after the hidden version field closes a cell. This slice must therefore open
        ' the footer row and the first cell, which holds the search box and the hidden version
        ' field.
        parser.AddParsedSubObject(Me.CreateResourceBasedLiteralControl(1747, 258, True))
        ' The footer row is the entry row: description search, ICD code, level and type, plus
        ' hidden fields that start empty. It closes the table opened in the header.
        parser.AddParsedSubObject(Me.__BuildControl__control28())
        parser.AddParsedSubObject(New LiteralControl(vbCrLf & "                                            "))
        parser.AddParsedSubObject(Me.__BuildControl__control29())
        parser.AddParsedSubObject(New LiteralControl(vbCrLf & "                                        </td>" & vbCrLf & "                                        <td >" & vbCrLf & "                                            "))
        parser.AddParsedSubObject(Me.__BuildControl__control30())
        parser.AddParsedSubObject(New LiteralControl(vbCrLf & "                                        </td>" & vbCrLf & "                                        <td >" & vbCrLf & "                                            "))
        parser.AddParsedSubObject(Me.__BuildControl__control31())
        parser.AddParsedSubObject(New LiteralControl(vbCrLf & "                                        </td>" & vbCrLf & "                                        <td >" & vbCrLf & "                                            "))
        parser.AddParsedSubObject(Me.__BuildControl__control34())
        parser.AddParsedSubObject(New LiteralControl(vbCrLf & "                                            "))
        parser.AddParsedSubObject(Me.__BuildControl__control37())
        parser.AddParsedSubObject(New LiteralControl(vbCrLf & "                                            "))
        parser.AddParsedSubObject(Me.__BuildControl__control38())
        parser.AddParsedSubObject(New LiteralControl(vbCrLf & "                                            "))
        parser.AddParsedSubObject(Me.__BuildControl__control39())
        parser.AddParsedSubObject(New LiteralControl(vbCrLf & "                                            "))
        parser.AddParsedSubObject(Me.__BuildControl__control40())
        parser.AddParsedSubObject(New LiteralControl(vbCrLf & "                                        </td>" & vbCrLf & "                                        <td align=""center"" >" & vbCrLf & "                                            "))
        parser.AddParsedSubObject(Me.__BuildControl__control41())
        parser.AddParsedSubObject(New LiteralControl(vbCrLf & "                                        </td>" & vbCrLf & "                                        <td align=""center"">" & vbCrLf & "                                            "))
        parser.AddParsedSubObject(Me.__BuildControl__control42())
        ' Closes the footer row and the table. The footer is created after every item row, so the
        ' table always closes after the last entry row.
        parser.AddParsedSubObject(New LiteralControl(vbCrLf & "                                        </td>" & vbCrLf & "                                    </tr>" & vbCrLf & "                                    </table>" & vbCrLf & "                                "))
    End Sub

    ''' <summary>
    ''' Builds the entry repeater. The header, item and footer templates are only stored here; the
    ''' repeater runs them when it creates its items, calling the item template once per data row.
    ''' </summary>
    <DebuggerNonUserCode()> _
    Private Function __BuildControlrptItemSelection() As Repeater
        Dim ctrl As New Repeater()
        Me.rptItemSelection = ctrl
        ctrl.TemplateControl = Me
        ctrl.HeaderTemplate = New CompiledTemplateBuilder(New BuildTemplateMethod(AddressOf Me.__BuildControl__control4))
        ' Every row bound to rptItemSelection must supply ICD_DESC, ICD_CODE, ICC_VERSION,
        ' Favourite, IcdExcluded, ICD_LEVEL, ICD_TYPE, ICD_VERSION, DGCAT_CODE, SlNo, Removed and
        ' UserCode. The binding handlers read each of these by name.
        ctrl.ItemTemplate = New CompiledTemplateBuilder(New BuildTemplateMethod(AddressOf Me.__BuildControl__control5))
        ' When a bound source has no rows, the header and footer are still created, so the entry
        ' row still shows inside a closed table.
        ctrl.FooterTemplate = New CompiledTemplateBuilder(New BuildTemplateMethod(AddressOf Me.__BuildControl__control27))
        ctrl.ID = "rptItemSelection"
        Return ctrl
    End Function

    <DebuggerNonUserCode()> _
    Private Function __BuildControlhidDiagCount() As HtmlInputHidden
        Dim ctrl As New HtmlInputHidden()
        Me.hidDiagCount = ctrl
        ctrl.TemplateControl = Me
        CType(ctrl, IAttributeAccessor).SetAttribute("type", "hidden")
        ctrl.ID = "hidDiagCount"
        ' hidDiagCount starts at "0" on every fresh render of updPanel1.
        ctrl.Value = "0"
        Return ctrl
    End Function

    ''' <summary>
    ''' Builds a hidden button inside updPanel1. Its display:none style keeps it off screen, and its
    ''' type attribute of button means a click does not submit the form.
    ''' </summary>
    <DebuggerNonUserCode()> _
    Private Function __BuildControlbtnAddExcludedMeds() As HtmlInputButton
        Dim ctrl As New HtmlInputButton()
        Me.btnAddExcludedMeds = ctrl
        ctrl.TemplateControl = Me
        CType(ctrl, IAttributeAccessor).SetAttribute("type", "button")
        ctrl.ID = "btnAddExcludedMeds"
        CType(ctrl, IAttributeAccessor).SetAttribute("style", "display: none")
        Return ctrl
    End Function

    ''' <summary>
    ''' A hidden field with no starting value. It is the last control in updPanel1's content, just
    ''' before the closing resource slice.
    ''' </summary>
    <DebuggerNonUserCode()> _
    Private Function __BuildControlhdnExclueICDVerified() As HtmlInputHidden
        Dim ctrl As New HtmlInputHidden()
        Me.hdnExclueICDVerified = ctrl
        ctrl.TemplateControl = Me
        CType(ctrl, IAttributeAccessor).SetAttribute("type", "hidden")
        ctrl.ID = "hdnExclueICDVerified"
        Return ctrl
    End Function

    <DebuggerNonUserCode()> _
    Private Sub __BuildControl__control3(ByVal __ctrl As Control)
        ' The hidden fields in this template sit inside updPanel1. They are re-rendered each time
        ' that panel refreshes, unlike the rights fields on the form.
        Dim parser As IParserAccessor = __ctrl
        parser.AddParsedSubObject(New LiteralControl(vbCrLf & "                            "))
        parser.AddParsedSubObject(Me.__BuildControlhdnChanged())
        parser.AddParsedSubObject(New LiteralControl(vbCrLf & "                            "))
        parser.AddParsedSubObject(Me.__BuildControlhdnMode())
        parser.AddParsedSubObject(New LiteralControl(vbCrLf & "                            "))
        parser.AddParsedSubObject(Me.__BuildControlhdnPrevIcdDelRights())
        parser.AddParsedSubObject(New LiteralControl(vbCrLf & "                            "))
        parser.AddParsedSubObject(Me.__BuildControlhdnDispPrevOtherDiag())
        parser.AddParsedSubObject(New LiteralControl(vbCrLf & "                            "))
        ' The entry repeater sits inside updPanel1, so each redraw of updPanel1 redraws every
        ' entry row and the footer entry row.
        parser.AddParsedSubObject(Me.__BuildControlrptItemSelection())
        parser.AddParsedSubObject(New LiteralControl(vbCrLf & "                            "))
        parser.AddParsedSubObject(Me.__BuildControlhidDiagCount())
        parser.AddParsedSubObject(New LiteralControl(vbCrLf & "                              "))
        parser.AddParsedSubObject(Me.__BuildControlbtnAddExcludedMeds())
        parser.AddParsedSubObject(New LiteralControl(vbCrLf & "                            "))
        parser.AddParsedSubObject(Me.__BuildControlhdnExclueICDVerified())
        ' 2005 + 1750 = 3755, which is where the rptPrevDiagnosis header slice starts.
        parser.AddParsedSubObject(Me.CreateResourceBasedLiteralControl(2005, 1750, True))
    End Sub

    ''' <summary>
    ''' Builds the async trigger for btnRepeatSelected. That button sits outside updPanel1, so a
    ''' ServerClick on it refreshes updPanel1 asynchronously only through this trigger.
    ''' </summary>
    <DebuggerNonUserCode()> _
    Private Function __BuildControl__control44() As AsyncPostBackTrigger
        Dim trigger As New AsyncPostBackTrigger()
        ' Trigger ControlIDs are plain strings that are resolved at run time. If
        ' btnRepeatSelected, btnRepeatAll or btSave is renamed without updating these strings, the
        ' page fails when the panel registers its triggers.
        trigger.ControlID = "btnRepeatSelected"
        ' HtmlButton raises ServerClick, so the event name here is ServerClick. A Button such as
        ' btSave raises Click instead.
        trigger.EventName = "ServerClick"
        Return trigger
    End Function

    <DebuggerNonUserCode()> _
    Private Function __BuildControl__control45() As AsyncPostBackTrigger
        Dim trigger As New AsyncPostBackTrigger()
        trigger.ControlID = "btnRepeatAll"
        trigger.EventName = "ServerClick"
        Return trigger
    End Function

    <DebuggerNonUserCode()> _
    Private Function __BuildControl__control46() As AsyncPostBackTrigger
        Dim trigger As New AsyncPostBackTrigger()
        trigger.ControlID = "btSave"
        trigger.EventName = "Click"
        Return trigger
    End Function

    ''' <summary>
    ''' Adds all three triggers to updPanel1's collection. Any one of them firing is enough to
    ''' refresh the panel.
    ''' </summary>
    <DebuggerNonUserCode()> _
    Private Sub __BuildControl__control43(ByVal __ctrl As UpdatePanelTriggerCollection)
        __ctrl.Add(Me.__BuildControl__control44())
        __ctrl.Add(Me.__BuildControl__control45())
        __ctrl.Add(Me.__BuildControl__control46())
    End Sub

    ''' <summary>
    ''' Builds updPanel1. Its content template is __BuildControl__control3, which holds the entry
    ''' repeater and the hidden fields around it.
    ''' </summary>
    <DebuggerNonUserCode()> _
    Private Function __BuildControlupdPanel1() As UpdatePanel
        Dim ctrl As New UpdatePanel()
        Me.updPanel1 = ctrl
        ctrl.ContentTemplate = New CompiledTemplateBuilder(New BuildTemplateMethod(AddressOf Me.__BuildControl__control3))
        ctrl.ID = "updPanel1"
        ' In Conditional mode, updPanel1 is redrawn only for its triggers, postbacks from its own
        ' children, or an explicit Update call.
        ctrl.UpdateMode = UpdatePanelUpdateMode.Conditional
        ' The trigger builder receives the panel's Triggers collection and fills it directly. It
        ' returns nothing.
        Me.__BuildControl__control43(ctrl.Triggers)
        Return ctrl
    End Function

    ''' <summary>
    ''' Builds the Repeat Selected button. The type attribute of button stops the browser from
    ''' submitting the form on a plain click.
    ''' </summary>
    <DebuggerNonUserCode()> _
    Private Function __BuildControlbtnRepeatSelected() As HtmlButton
        Dim ctrl As New HtmlButton()
        Me.btnRepeatSelected = ctrl
        CType(ctrl, IAttributeAccessor).SetAttribute("type", "button")
        CType(ctrl, IAttributeAccessor).SetAttribute("class", "NewButton")
        ctrl.ID = "btnRepeatSelected"
        CType(ctrl, IAttributeAccessor).SetAttribute("style", "font-weight: 100;" & vbCrLf & "                                        margin-top: 2px; line-height: 11px;")
        Dim parser As IParserAccessor = ctrl
        parser.AddParsedSubObject(New LiteralControl(vbCrLf & "                                        Repeat Selected"))
        Return ctrl
    End Function

    ''' <summary>
    ''' Repeat All is built the same way. Only its ID and its text differ.
    ''' </summary>
    <DebuggerNonUserCode()> _
    Private Function __BuildControlbtnRepeatAll() As HtmlButton
        Dim ctrl As New HtmlButton()
        Me.btnRepeatAll = ctrl
        CType(ctrl, IAttributeAccessor).SetAttribute("type", "button")
        CType(ctrl, IAttributeAccessor).SetAttribute("class", "NewButton")
        ctrl.ID = "btnRepeatAll"
        CType(ctrl, IAttributeAccessor).SetAttribute("style", "font-weight: 100;" & vbCrLf & "                                        margin-top: 2px; line-height: 11px;")
        Dim parser As IParserAccessor = ctrl
        parser.AddParsedSubObject(New LiteralControl(vbCrLf & "                                        Repeat All"))
        Return ctrl
    End Function

    ''' <summary>
    ''' The previous-diagnosis header is the 2330-character slice that starts at 3755.
    ''' </summary>
    <DebuggerNonUserCode()> _
    Private Sub __BuildControl__control48(ByVal __ctrl As Control)
        Dim parser As IParserAccessor = __ctrl
        ' 3755 + 2330 = 6085, which is where the rptPrevOtherDiag header slice starts.
        parser.AddParsedSubObject(Me.CreateResourceBasedLiteralControl(3755, 2330, True))
    End Sub

    ''' <summary>
    ''' Builds the leading literal of a previous-diagnosis row. Five static strings surround four
    ''' bound ones: serial, visit date, doctor and description. The literal ends by opening the
    ''' fifth cell, where the favourite icon goes.
    ''' </summary>
    <DebuggerNonUserCode()> _
    Private Function __BuildControl__control50() As DataBoundLiteralControl
        Dim ctrl As New DataBoundLiteralControl(5, 4)
        ctrl.TemplateControl = Me
        ctrl.SetStaticString(0, vbCrLf & "                                    <tr class=""TableData"">" & vbCrLf & "                                        <td nowrap align=""center"">" & vbCrLf & "                                            " & vbCrLf & "                                            ")
        ctrl.SetStaticString(1, vbCrLf & "                                        </td>" & vbCrLf & "                                        <td nowrap>" & vbCrLf & "                                            ")
        ctrl.SetStaticString(2, vbCrLf & "                                        </td>" & vbCrLf & "                                        <td nowrap>" & vbCrLf & "                                            ")
        ctrl.SetStaticString(3, vbCrLf & "                                        </td>" & vbCrLf & "                                        <td>" & vbCrLf & "                                            ")
        ctrl.SetStaticString(4, vbCrLf & "                                        </td>" & vbCrLf & "                                        <td nowrap>" & vbCrLf & "                                            ")
        AddHandler ctrl.DataBinding, AddressOf Me.__DataBind__control50
        Return ctrl
    End Function

    Public Sub __DataBind__control50(ByVal sender As Object, ByVal e As EventArgs)
        Dim target As DataBoundLiteralControl = CType(sender, DataBoundLiteralControl)
        Dim container As RepeaterItem = CType(target.BindingContainer, RepeaterItem)
        target.SetDataBoundString(0, Convert.ToString(container.ItemIndex + 1, CultureInfo.CurrentCulture))
        ' CDate accepts a Date or a date string, and a string is parsed in the current culture. It
        ' throws on a DBNull VSD_DATE. The invariant dd/MM/yyyy format gives a two-digit day and
        ' month and a four-digit year whatever the server culture.
        target.SetDataBoundString(1, Convert.ToString(CDate(container.DataItem("VSD_DATE")).ToString("dd/MM/yyyy", CultureInfo.InvariantCulture), CultureInfo.CurrentCulture))
        ' Doctor name and description are both HtmlEncoded, because they land as text between
        ' tags.
        target.SetDataBoundString(2, HttpUtility.HtmlEncode(Convert.ToString(container.DataItem("DoctorName"), CultureInfo.CurrentCulture)))
        target.SetDataBoundString(3, HttpUtility.HtmlEncode(Convert.ToString(container.DataItem("ICD_DESC"), CultureInfo.CurrentCulture)))
    End Sub

    <DebuggerNonUserCode()> _
    Private Function __BuildControl__control51() As HtmlImage
        Dim ctrl As New HtmlImage()
        ctrl.TemplateControl = Me
        CType(ctrl, IAttributeAccessor).SetAttribute("class", "Favourites")
        ctrl.ID = "imgFav"
        CType(ctrl, IAttributeAccessor).SetAttribute("style", "float: right; cursor: pointer;")
        AddHandler ctrl.DataBinding, AddressOf Me.__DataBinding__control51
        Return ctrl
    End Function

    ''' <summary>
    ''' Applies the same favourite rule as the entry rows to this list's rows. Keep it in step with
    ''' __DataBinding__control7 so that icons in both lists behave alike.
    ''' </summary>
    Public Sub __DataBinding__control51(ByVal sender As Object, ByVal e As EventArgs)
        Dim target As HtmlImage = CType(sender, HtmlImage)
        Dim container As RepeaterItem = CType(target.BindingContainer, RepeaterItem)
        CType(target, IAttributeAccessor).SetAttribute("data-icdcode", Convert.ToString(container.DataItem("ICD_CODE"), CultureInfo.CurrentCulture))
        CType(target, IAttributeAccessor).SetAttribute("data-ver", Convert.ToString(container.DataItem("ICC_VERSION"), CultureInfo.CurrentCulture))
        CType(target, IAttributeAccessor).SetAttribute("data-fav", Convert.ToString(IIf(container.DataItem("Favourite") = "Y", "1", "0"), CultureInfo.CurrentCulture))
        target.Src = Convert.ToString(IIf(container.DataItem("Favourite") = "Y", "../Img/AddFavorite.png", "../Img/NotInFavorite.png"), CultureInfo.CurrentCulture)
        CType(target, IAttributeAccessor).SetAttribute("title", Convert.ToString(IIf(container.DataItem("Favourite") = "Y", "Click to Remove from favourites", "Click to Add to favourites"), CultureInfo.CurrentCulture))
    End Sub

    ''' <summary>
    ''' Builds the second literal of a previous-diagnosis row. After the marker and code it closes
    ''' that cell and writes the level and type cells. It then opens a right-aligned cell that holds
    ''' only hidden inputs.
    ''' </summary>
    <DebuggerNonUserCode()> _
    Private Function __BuildControl__control52() As DataBoundLiteralControl
        Dim ctrl As New DataBoundLiteralControl(5, 4)
        ctrl.TemplateControl = Me
        ctrl.SetStaticString(0, vbCrLf & "                                            ")
        ctrl.SetStaticString(1, vbCrLf & "                                            ")
        ctrl.SetStaticString(2, vbCrLf & "                                        </td>" & vbCrLf & "                                        <td nowrap>" & vbCrLf & "                                            ")
        ctrl.SetStaticString(3, vbCrLf & "                                        </td>" & vbCrLf & "                                        <td nowrap>" & vbCrLf & "                                            ")
        ctrl.SetStaticString(4, vbCrLf & "                                        </td>" & vbCrLf & "                                        <td align=""right"" nowrap>" & vbCrLf & "                                            ")
        AddHandler ctrl.DataBinding, AddressOf Me.__DataBind__control52
        Return ctrl
    End Function

    ''' <summary>
    ''' Fills the marker, code, level text and type text. Level and type are compared with the
    ''' number 1 through late binding, so "1" and 1 both give Principal, while a non-numeric string
    ''' such as "P" throws InvalidCastException.
    ''' </summary>
    Public Sub __DataBind__control52(ByVal sender As Object, ByVal e As EventArgs)
        Dim target As DataBoundLiteralControl = CType(sender, DataBoundLiteralControl)
        Dim container As RepeaterItem = CType(target.BindingContainer, RepeaterItem)
        target.SetDataBoundString(0, Convert.ToString(IIf(container.DataItem("IcdExcluded") = "Y", "<img src='../Img/minus.png' style='float:right' title='Excluded ICD'>", ""), CultureInfo.CurrentCulture))
        target.SetDataBoundString(1, HttpUtility.HtmlEncode(Convert.ToString(container.DataItem("ICD_CODE"), CultureInfo.CurrentCulture)))
        ' Only ICD_LEVEL equal to 1 reads as Principal; 2, 0 or any other number shows Secondary.
        ' In the same way, ICD_TYPE 1 shows Provisional and any other value shows Final.
        target.SetDataBoundString(2, Convert.ToString(IIf(container.DataItem("ICD_LEVEL") = 1, "Principal", "Secondary"), CultureInfo.CurrentCulture))
        target.SetDataBoundString(3, Convert.ToString(IIf(container.DataItem("ICD_TYPE") = 1, "Provisional", "Final"), CultureInfo.CurrentCulture))
    End Sub

    ''' <summary>
    ''' The hidden description, code, level, type, version and category fields reuse the entry rows'
    ''' IDs. They sit in rptPrevDiagnosis items, which are separate naming containers.
    ''' </summary>
    <DebuggerNonUserCode()> _
    Private Function __BuildControl__control53() As HtmlInputHidden
        Dim ctrl As New HtmlInputHidden()
        ctrl.TemplateControl = Me
        CType(ctrl, IAttributeAccessor).SetAttribute("type", "hidden")
        ctrl.ID = "txtDiagnosis"
        AddHandler ctrl.DataBinding, AddressOf Me.__DataBinding__control53
        Return ctrl
    End Function

    Public Sub __DataBinding__control53(ByVal sender As Object, ByVal e As EventArgs)
        Dim target As HtmlInputHidden = CType(sender, HtmlInputHidden)
        Dim container As RepeaterItem = CType(target.BindingContainer, RepeaterItem)
        target.Value = Convert.ToString(container.DataItem("ICD_DESC"), CultureInfo.CurrentCulture)
    End Sub

    <DebuggerNonUserCode()> _
    Private Function __BuildControl__control54() As HtmlInputHidden
        Dim ctrl As New HtmlInputHidden()
        ctrl.TemplateControl = Me
        CType(ctrl, IAttributeAccessor).SetAttribute("type", "hidden")
        ctrl.ID = "txtICD"
        AddHandler ctrl.DataBinding, AddressOf Me.__DataBinding__control54
        Return ctrl
    End Function

    Public Sub __DataBinding__control54(ByVal sender As Object, ByVal e As EventArgs)
        Dim target As HtmlInputHidden = CType(sender, HtmlInputHidden)
        Dim container As RepeaterItem = CType(target.BindingContainer, RepeaterItem)
        target.Value = Convert.ToString(container.DataItem("ICD_CODE"), CultureInfo.CurrentCulture)
    End Sub

    <DebuggerNonUserCode()> _
    Private Function __BuildControl__control55() As HtmlInputHidden
        Dim ctrl As New HtmlInputHidden()
        ctrl.TemplateControl = Me
        CType(ctrl, IAttributeAccessor).SetAttribute("type", "hidden")
        ctrl.ID = "txtLevel"
        AddHandler ctrl.DataBinding, AddressOf Me.__DataBinding__control55
        Return ctrl
    End Function

    Public Sub __DataBinding__control55(ByVal sender As Object, ByVal e As EventArgs)
        Dim target As HtmlInputHidden = CType(sender, HtmlInputHidden)
        Dim container As RepeaterItem = CType(target.BindingContainer, RepeaterItem)
        target.Value = Convert.ToString(container.DataItem("ICD_LEVEL"), CultureInfo.CurrentCulture)
    End Sub

    <DebuggerNonUserCode()> _
    Private Function __BuildControl__control56() As HtmlInputHidden
        Dim ctrl As New HtmlInputHidden()
        ctrl.TemplateControl = Me
        CType(ctrl, IAttributeAccessor).SetAttribute("type", "hidden")
        ctrl.ID = "txtType"
        AddHandler ctrl.DataBinding, AddressOf Me.__DataBinding__control56
        Return ctrl
    End Function

    Public Sub __DataBinding__control56(ByVal sender As Object, ByVal e As EventArgs)
        Dim target As HtmlInputHidden = CType(sender, HtmlInputHidden)
        Dim container As RepeaterItem = CType(target.BindingContainer, RepeaterItem)
        target.Value = Convert.ToString(container.DataItem("ICD_TYPE"), CultureInfo.CurrentCulture)
    End Sub

    <DebuggerNonUserCode()> _
    Private Function __BuildControl__control57() As HtmlInputHidden
        Dim ctrl As New HtmlInputHidden()
        ctrl.TemplateControl = Me
        CType(ctrl, IAttributeAccessor).SetAttribute("type", "hidden")
        ctrl.ID = "txtIcdVersion"
        AddHandler ctrl.DataBinding, AddressOf Me.__DataBinding__control57
        Return ctrl
    End Function

    Public Sub __DataBinding__control57(ByVal sender As Object, ByVal e As EventArgs)
        Dim target As HtmlInputHidden = CType(sender, HtmlInputHidden)
        Dim container As RepeaterItem = CType(target.BindingContainer, RepeaterItem)
        target.Value = Convert.ToString(container.DataItem("ICD_VERSION"), CultureInfo.CurrentCulture)
    End Sub

    <DebuggerNonUserCode()> _
    Private Function __BuildControl__control58() As HtmlInputHidden
        Dim ctrl As New HtmlInputHidden()
        ctrl.TemplateControl = Me
        CType(ctrl, IAttributeAccessor).SetAttribute("type", "hidden")
        ctrl.ID = "TxtCatCode"
        AddHandler ctrl.DataBinding, AddressOf Me.__DataBinding__control58
        Return ctrl
    End Function

    Public Sub __DataBinding__control58(ByVal sender As Object, ByVal e As EventArgs)
        Dim target As HtmlInputHidden = CType(sender, HtmlInputHidden)
        Dim container As RepeaterItem = CType(target.BindingContainer, RepeaterItem)
        target.Value = Convert.ToString(container.DataItem("DGCAT_CODE"), CultureInfo.CurrentCulture)
    End Sub

    <DebuggerNonUserCode()> _
    Private Function __BuildControl__control59() As HtmlInputHidden
        Dim ctrl As New HtmlInputHidden()
        ctrl.TemplateControl = Me
        CType(ctrl, IAttributeAccessor).SetAttribute("type", "hidden")
        ctrl.ID = "hidOpnKey"
        AddHandler ctrl.DataBinding, AddressOf Me.__DataBinding__control59
        Return ctrl
    End Function

    ''' <summary>
    ''' hidOpnKey holds OPN_KEY, the first part of the remove button's command argument.
    ''' </summary>
    Public Sub __DataBinding__control59(ByVal sender As Object, ByVal e As EventArgs)
        Dim target As HtmlInputHidden = CType(sender, HtmlInputHidden)
        Dim container As RepeaterItem = CType(target.BindingContainer, RepeaterItem)
        target.Value = Convert.ToString(container.DataItem("OPN_KEY"), CultureInfo.CurrentCulture)
    End Sub

    <DebuggerNonUserCode()> _
    Private Function __BuildControl__control60() As HtmlInputHidden
        Dim ctrl As New HtmlInputHidden()
        ctrl.TemplateControl = Me
        CType(ctrl, IAttributeAccessor).SetAttribute("type", "hidden")
        ctrl.ID = "hidRemoved"
        AddHandler ctrl.DataBinding, AddressOf Me.__DataBinding__control60
        Return ctrl
    End Function

    ''' <summary>
    ''' The entry rows keep the Removed column in hdnRemoved, but this list uses the ID hidRemoved
    ''' for it.
    ''' </summary>
    Public Sub __DataBinding__control60(ByVal sender As Object, ByVal e As EventArgs)
        Dim target As HtmlInputHidden = CType(sender, HtmlInputHidden)
        Dim container As RepeaterItem = CType(target.BindingContainer, RepeaterItem)
        target.Value = Convert.ToString(container.DataItem("Removed"), CultureInfo.CurrentCulture)
    End Sub

    <DebuggerNonUserCode()> _
    Private Function __BuildControl__control61() As HtmlInputHidden
        Dim ctrl As New HtmlInputHidden()
        ctrl.TemplateControl = Me
        CType(ctrl, IAttributeAccessor).SetAttribute("type", "hidden")
        ctrl.ID = "hidVSDDate"
        AddHandler ctrl.DataBinding, AddressOf Me.__DataBinding__control61
        Return ctrl
    End Function

    Public Sub __DataBinding__control61(ByVal sender As Object, ByVal e As EventArgs)
        Dim target As HtmlInputHidden = CType(sender, HtmlInputHidden)
        Dim container As RepeaterItem = CType(target.BindingContainer, RepeaterItem)
        ' hidVSDDate holds the date as CurrentCulture text, not dd/MM/yyyy. Its format follows the
        ' server culture, so anything that parses it must use the same culture.
        target.Value = Convert.ToString(container.DataItem("VSD_DATE"), CultureInfo.CurrentCulture)
    End Sub

    <DebuggerNonUserCode()> _
    Private Function __BuildControl__control62() As HtmlInputHidden
        Dim ctrl As New HtmlInputHidden()
        ctrl.TemplateControl = Me
        CType(ctrl, IAttributeAccessor).SetAttribute("type", "hidden")
        ctrl.ID = "hidDoctorName"
        AddHandler ctrl.DataBinding, AddressOf Me.__DataBinding__control62
        Return ctrl
    End Function

    Public Sub __DataBinding__control62(ByVal sender As Object, ByVal e As EventArgs)
        Dim target As HtmlInputHidden = CType(sender, HtmlInputHidden)
        Dim container As RepeaterItem = CType(target.BindingContainer, RepeaterItem)
        target.Value = Convert.ToString(container.DataItem("DoctorName"), CultureInfo.CurrentCulture)
    End Sub

    <DebuggerNonUserCode()> _
    Private Function __BuildControl__control63() As HtmlInputHidden
        Dim ctrl As New HtmlInputHidden()
        ctrl.TemplateControl = Me
        CType(ctrl, IAttributeAccessor).SetAttribute("type", "hidden")
        ctrl.ID = "hidFavourite"
        AddHandler ctrl.DataBinding, AddressOf Me.__DataBinding__control63
        Return ctrl
    End Function

    ''' <summary>
    ''' hidFavourite keeps the raw Favourite value, which the icon reduces to a 0 or 1 flag.
    ''' </summary>
    Public Sub __DataBinding__control63(ByVal sender As Object, ByVal e As EventArgs)
        Dim target As HtmlInputHidden = CType(sender, HtmlInputHidden)
        Dim container As RepeaterItem = CType(target.BindingContainer, RepeaterItem)
        target.Value = Convert.ToString(container.DataItem("Favourite"), CultureInfo.CurrentCulture)
    End Sub

    <DebuggerNonUserCode()> _
    Private Function __BuildControl__control64() As HtmlInputHidden
        Dim ctrl As New HtmlInputHidden()
        ctrl.TemplateControl = Me
        CType(ctrl, IAttributeAccessor).SetAttribute("type", "hidden")
        ctrl.ID = "hidICCVersion"
        AddHandler ctrl.DataBinding, AddressOf Me.__DataBinding__control64
        Return ctrl
    End Function

    ''' <summary>
    ''' Unlike the entry rows, this list stores ICC_VERSION in its own hidden field as well as in
    ''' the icon's data-ver.
    ''' </summary>
    Public Sub __DataBinding__control64(ByVal sender As Object, ByVal e As EventArgs)
        Dim target As HtmlInputHidden = CType(sender, HtmlInputHidden)
        Dim container As RepeaterItem = CType(target.BindingContainer, RepeaterItem)
        target.Value = Convert.ToString(container.DataItem("ICC_VERSION"), CultureInfo.CurrentCulture)
    End Sub

    <DebuggerNonUserCode()> _
    Private Function __BuildControl__control65() As HtmlInputHidden
        Dim ctrl As New HtmlInputHidden()
        ctrl.TemplateControl = Me
        CType(ctrl, IAttributeAccessor).SetAttribute("type", "hidden")
        ctrl.ID = "hidMode"
        AddHandler ctrl.DataBinding, AddressOf Me.__DataBinding__control65
        Return ctrl
    End Function

    ''' <summary>
    ''' hidMode holds Mod, the same value that decides whether the remove button is shown.
    ''' </summary>
    Public Sub __DataBinding__control65(ByVal sender As Object, ByVal e As EventArgs)
        Dim target As HtmlInputHidden = CType(sender, HtmlInputHidden)
        Dim container As RepeaterItem = CType(target.BindingContainer, RepeaterItem)
        target.Value = Convert.ToString(container.DataItem("Mod"), CultureInfo.CurrentCulture)
    End Sub

    <DebuggerNonUserCode()> _
    Private Function __BuildControl__control66() As HtmlInputCheckBox
        Dim ctrl As New HtmlInputCheckBox()
        ctrl.TemplateControl = Me
        CType(ctrl, IAttributeAccessor).SetAttribute("type", "checkbox")
        ' chkSelect carries no bound value. It holds only the checked state of its own row.
        ctrl.ID = "chkSelect"
        Return ctrl
    End Function

    ''' <summary>
    ''' Builds the remove button for a previous-diagnosis row. It reuses the DeleteRow name, but its
    ''' command bubbles to rptPrevDiagnosis rather than to the entry repeater, and its argument
    ''' takes the OPN_KEY;ICD_CODE form.
    ''' </summary>
    <DebuggerNonUserCode()> _
    Private Function __BuildControl__control67() As ImageButton
        Dim ctrl As New ImageButton()
        ctrl.TemplateControl = Me
        ctrl.ApplyStyleSheetSkin(Me)
        ctrl.ID = "imgRemove"
        CType(ctrl, IAttributeAccessor).SetAttribute("Style", "padding: 0px")
        ctrl.CssClass = "NewButton"
        ctrl.CommandName = "DeleteRow"
        ctrl.ImageUrl = "../Img/boxclose.png"
        ctrl.ToolTip = "Delete Diagnosis"
        AddHandler ctrl.DataBinding, AddressOf Me.__DataBinding__control67
        Return ctrl
    End Function

    ''' <summary>
    ''' ToString on a DBNull column gives an empty string. A row with no OPN_KEY and the code A01
    ''' therefore yields ";A01".
    ''' </summary>
    Public Sub __DataBinding__control67(ByVal sender As Object, ByVal e As EventArgs)
        Dim target As ImageButton = CType(sender, ImageButton)
        Dim container As RepeaterItem = CType(target.BindingContainer, RepeaterItem)
        ' The argument joins OPN_KEY and ICD_CODE with a semicolon. For example, OPN_KEY 57 and
        ' code A01 give "57;A01". Splitting it back works only while neither value contains a
        ' semicolon.
        target.CommandArgument = Convert.ToString(container.DataItem("OPN_KEY").ToString() & ";" & container.DataItem("ICD_CODE").ToString(), CultureInfo.CurrentCulture)
        ' The delete button shows only when Mod equals "IP". CBool turns the strings "True" and
        ' "False" into the flag.
        target.Visible = CBool(IIf(container.DataItem("Mod") = "IP", "True", "False"))
    End Sub

    ''' <summary>
    ''' Builds one previous-diagnosis row in ten cells: serial, date, doctor, description, favourite
    ''' icon with marker and code, level, type, hidden fields, selection checkbox and remove button.
    ''' </summary>
    <DebuggerNonUserCode()> _
    Private Sub __BuildControl__control49(ByVal __ctrl As Control)
        Dim parser As IParserAccessor = __ctrl
        parser.AddParsedSubObject(Me.__BuildControl__control50())
        parser.AddParsedSubObject(Me.__BuildControl__control51())
        parser.AddParsedSubObject(Me.__BuildControl__control52())
        parser.AddParsedSubObject(Me.__BuildControl__control53())
        parser.AddParsedSubObject(New LiteralControl(vbCrLf & "                                            "))
        parser.AddParsedSubObject(Me.__BuildControl__control54())
        parser.AddParsedSubObject(New LiteralControl(vbCrLf & "                                            "))
        parser.AddParsedSubObject(Me.__BuildControl__control55())
        parser.AddParsedSubObject(New LiteralControl(vbCrLf & "                                            "))
        parser.AddParsedSubObject(Me.__BuildControl__control56())
        parser.AddParsedSubObject(New LiteralControl(vbCrLf & "                                            "))
        parser.AddParsedSubObject(Me.__BuildControl__control57())
        parser.AddParsedSubObject(New LiteralControl(vbCrLf & "                                            "))
        parser.AddParsedSubObject(Me.__BuildControl__control58())
        parser.AddParsedSubObject(New LiteralControl(vbCrLf & "                                            "))
        parser.AddParsedSubObject(Me.__BuildControl__control59())
        parser.AddParsedSubObject(New LiteralControl(vbCrLf & "                                            "))
        parser.AddParsedSubObject(Me.__BuildControl__control60())
        parser.AddParsedSubObject(New LiteralControl(vbCrLf & "                                            "))
        parser.AddParsedSubObject(Me.__BuildControl__control61())
        parser.AddParsedSubObject(New LiteralControl(vbCrLf & "                                            "))
        parser.AddParsedSubObject(Me.__BuildControl__control62())
        parser.AddParsedSubObject(New LiteralControl(vbCrLf & "                                            "))
        parser.AddParsedSubObject(Me.__BuildControl__control63())
        parser.AddParsedSubObject(New LiteralControl(vbCrLf & "                                            "))
        parser.AddParsedSubObject(Me.__BuildControl__control64())
        parser.AddParsedSubObject(New LiteralControl(vbCrLf & "                                            "))
        parser.AddParsedSubObject(Me.__BuildControl__control65())
        ' Closes the right-aligned cell of hidden fields and opens the cell for the selection
        ' checkbox.
        parser.AddParsedSubObject(New LiteralControl(vbCrLf & "                                        </td>" & vbCrLf & "                                        <td nowrap>" & vbCrLf & "                                            "))
        parser.AddParsedSubObject(Me.__BuildControl__control66())
        parser.AddParsedSubObject(New LiteralControl(vbCrLf & "                                        </td>" & vbCrLf & "                                        <td nowrap>" & vbCrLf & "                                            "))
        parser.AddParsedSubObject(Me.__BuildControl__control67())
        parser.AddParsedSubObject(New LiteralControl(vbCrLf & "                                        </td>" & vbCrLf & "                                    </tr>" & vbCrLf & "                                "))
    End Sub

    ''' <summary>
    ''' The footer only closes the table. With no rows, the list is the header followed directly by
    ''' the closing tag.
    ''' </summary>
    <DebuggerNonUserCode()> _
    Private Sub __BuildControl__control68(ByVal __ctrl As Control)
        Dim parser As IParserAccessor = __ctrl
        parser.AddParsedSubObject(New LiteralControl(vbCrLf & "                                    </table>" & vbCrLf & "                                "))
    End Sub

    ''' <summary>
    ''' Builds the previous-diagnosis repeater. UpdatePanel2 holds it, so only refreshes of that
    ''' panel redraw its rows.
    ''' </summary>
    <DebuggerNonUserCode()> _
    Private Function __BuildControlrptPrevDiagnosis() As Repeater
        Dim ctrl As New Repeater()
        Me.rptPrevDiagnosis = ctrl
        ctrl.TemplateControl = Me
        ctrl.HeaderTemplate = New CompiledTemplateBuilder(New BuildTemplateMethod(AddressOf Me.__BuildControl__control48))
        ' Rows bound to rptPrevDiagnosis must supply VSD_DATE, DoctorName, ICD_DESC, ICD_CODE,
        ' ICC_VERSION, Favourite, IcdExcluded, ICD_LEVEL, ICD_TYPE, ICD_VERSION, DGCAT_CODE,
        ' OPN_KEY, Removed and Mod.
        ctrl.ItemTemplate = New CompiledTemplateBuilder(New BuildTemplateMethod(AddressOf Me.__BuildControl__control49))
        ctrl.FooterTemplate = New CompiledTemplateBuilder(New BuildTemplateMethod(AddressOf Me.__BuildControl__control68))
        ctrl.ID = "rptPrevDiagnosis"
        Return ctrl
    End Function

    <DebuggerNonUserCode()> _
    Private Function __BuildControlhidConfirm() As HtmlInputHidden
        Dim ctrl As New HtmlInputHidden()
        Me.hidConfirm = ctrl
        ctrl.TemplateControl = Me
        CType(ctrl, IAttributeAccessor).SetAttribute("type", "hidden")
        ctrl.ID = "hidConfirm"
        ' hidConfirm starts at "0", and hidPrevOPNKey and hidprevIcd start empty, each time
        ' UpdatePanel2 renders.
        ctrl.Value = "0"
        Return ctrl
    End Function

    <DebuggerNonUserCode()> _
    Private Function __BuildControlhidPrevOPNKey() As HtmlInputHidden
        Dim ctrl As New HtmlInputHidden()
        Me.hidPrevOPNKey = ctrl
        ctrl.TemplateControl = Me
        CType(ctrl, IAttributeAccessor).SetAttribute("type", "hidden")
        ctrl.ID = "hidPrevOPNKey"
        ctrl.Value = ""
        Return ctrl
    End Function

    <DebuggerNonUserCode()> _
    Private Function __BuildControlhidprevIcd() As HtmlInputHidden
        Dim ctrl As New HtmlInputHidden()
        Me.hidprevIcd = ctrl
        ctrl.TemplateControl = Me
        CType(ctrl, IAttributeAccessor).SetAttribute("type", "hidden")
        ctrl.ID = "hidprevIcd"
        ctrl.Value = ""
        Return ctrl
    End Function

    ''' <summary>
    ''' A hidden button inside UpdatePanel2. It stays off screen through display:none, and its type
    ''' attribute of button keeps a click from submitting the form.
    ''' </summary>
    <DebuggerNonUserCode()> _
    Private Function __BuildControlbtnhidItemCommand() As HtmlInputButton
        Dim ctrl As New HtmlInputButton()
        Me.btnhidItemCommand = ctrl
        ctrl.TemplateControl = Me
        CType(ctrl, IAttributeAccessor).SetAttribute("type", "button")
        ctrl.ID = "btnhidItemCommand"
        CType(ctrl, IAttributeAccessor).SetAttribute("style", "display: none;")
        Return ctrl
    End Function

    ''' <summary>
    ''' UpdatePanel2's content is the previous-diagnosis list and the four controls after it, all
    ''' re-rendered whenever this panel refreshes.
    ''' </summary>
    <DebuggerNonUserCode()> _
    Private Sub __BuildControl__control47(ByVal __ctrl As Control)
        Dim parser As IParserAccessor = __ctrl
        parser.AddParsedSubObject(New LiteralControl(vbCrLf & "                            "))
        parser.AddParsedSubObject(Me.__BuildControlrptPrevDiagnosis())
        parser.AddParsedSubObject(New LiteralControl(vbCrLf & "                            "))
        parser.AddParsedSubObject(Me.__BuildControlhidConfirm())
        parser.AddParsedSubObject(New LiteralControl(vbCrLf & "                            "))
        parser.AddParsedSubObject(Me.__BuildControlhidPrevOPNKey())
        parser.AddParsedSubObject(New LiteralControl(vbCrLf & "                            "))
        parser.AddParsedSubObject(Me.__BuildControlhidprevIcd())
        parser.AddParsedSubObject(New LiteralControl(vbCrLf & "                            "))
        parser.AddParsedSubObject(Me.__BuildControlbtnhidItemCommand())
        parser.AddParsedSubObject(New LiteralControl(vbCrLf & "                        "))
    End Sub

    ''' <summary>
    ''' A separate trigger object for btSave. Each panel's collection holds its own trigger, and
    ''' with both in place a btSave click refreshes both panels.
    ''' </summary>
    <DebuggerNonUserCode()> _
    Private Function __BuildControl__control70() As AsyncPostBackTrigger
        Dim trigger As New AsyncPostBackTrigger()
        trigger.ControlID = "btSave"
        trigger.EventName = "Click"
        Return trigger
    End Function

    <DebuggerNonUserCode()> _
    Private Sub __BuildControl__control69(ByVal __ctrl As UpdatePanelTriggerCollection)
        __ctrl.Add(Me.__BuildControl__control70())
    End Sub

    <DebuggerNonUserCode()> _
    Private Function __BuildControlUpdatePanel2() As UpdatePanel
        Dim ctrl As New UpdatePanel()
        Me.UpdatePanel2 = ctrl
        ctrl.ContentTemplate = New CompiledTemplateBuilder(New BuildTemplateMethod(AddressOf Me.__BuildControl__control47))
        ctrl.ID = "UpdatePanel2"
        ' UpdatePanel2 has only btSave as a trigger. Repeat Selected and Repeat All redraw
        ' updPanel1 but leave the previous-diagnosis list unchanged, unless UpdatePanel2.Update is
        ' called.
        ctrl.UpdateMode = UpdatePanelUpdateMode.Conditional
        Me.__BuildControl__control69(ctrl.Triggers)
        Return ctrl
    End Function

    ''' <summary>
    ''' Builds a templates button with no ID and no page field, so code reaches it only through the
    ''' form's child list. Its inline style starts it hidden.
    ''' </summary>
    <DebuggerNonUserCode()> _
    Private Function __BuildControl__control71() As HtmlInputButton
        Dim ctrl As New HtmlInputButton()
        ctrl.Name = "btnTemplatesNotes"
        CType(ctrl, IAttributeAccessor).SetAttribute("type", "button")
        CType(ctrl, IAttributeAccessor).SetAttribute("style", "float: left !important;display:none;")
        ctrl.Value = "Templates"
        CType(ctrl, IAttributeAccessor).SetAttribute("title", "Templates")
        CType(ctrl, IAttributeAccessor).SetAttribute("class", "TemplateView ForDisable DisSumTmp")
        CType(ctrl, IAttributeAccessor).SetAttribute("autocomplete", "off")
        Return ctrl
    End Function

    ''' <summary>
    ''' DivTemp starts hidden and absolutely positioned, holding only a heading. Nothing in this
    ''' class adds more children to it.
    ''' </summary>
    <DebuggerNonUserCode()> _
    Private Function __BuildControlDivTemp() As HtmlGenericControl
        Dim ctrl As New HtmlGenericControl("div")
        Me.DivTemp = ctrl
        ctrl.ID = "DivTemp"
        CType(ctrl, IAttributeAccessor).SetAttribute("class", "LGShadow LGBorder")
        CType(ctrl, IAttributeAccessor).SetAttribute("style", "position: absolute;width: 40%; display: none;")
        Dim parser As IParserAccessor = ctrl
        parser.AddParsedSubObject(New LiteralControl(vbCrLf & "                               <h4 style='margin-top: 8px;'>Template Selection</h4>" & vbCrLf & "                            "))
        Return ctrl
    End Function

    ''' <summary>
    ''' Builds the other-diagnosis text area. It lies outside both update panels, so a partial
    ''' postback never replaces its text.
    ''' </summary>
    <DebuggerNonUserCode()> _
    Private Function __BuildControltxtOtherDiagnosis() As HtmlTextArea
        Dim ctrl As New HtmlTextArea()
        Me.txtOtherDiagnosis = ctrl
        ctrl.Name = "txtOtherDiagnosis"
        ' maxlength limits typing in the browser to 2000 characters. The area is three rows high,
        ' with resizing turned off.
        CType(ctrl, IAttributeAccessor).SetAttribute("maxlength", "2000")
        ctrl.Rows = 3
        ctrl.ID = "txtOtherDiagnosis"
        CType(ctrl, IAttributeAccessor).SetAttribute("style", "width: 100%; height: 52px; max-width: 1120px; max-height: 52px;resize: none;")
        Dim parser As IParserAccessor = ctrl
        ' This whitespace literal is the area's only child and forms its starting content. Setting
        ' Value replaces it.
        parser.AddParsedSubObject(New LiteralControl(vbCrLf & "                            "))
        Return ctrl
    End Function

    ''' <summary>
    ''' The other-diagnosis header is the 821-character slice that starts at 6085.
    ''' </summary>
    <DebuggerNonUserCode()> _
    Private Sub __BuildControl__control72(ByVal __ctrl As Control)
        Dim parser As IParserAccessor = __ctrl
        ' 6085 + 821 = 6906, which is where the form's slice after updateProgress1 starts.
        parser.AddParsedSubObject(Me.CreateResourceBasedLiteralControl(6085, 821, True))
    End Sub

    ''' <summary>
    ''' Builds the leading literal of an other-diagnosis row. Five static strings surround four
    ''' bound ones: serial, visit date, doctor and diagnosis text.
    ''' </summary>
    <DebuggerNonUserCode()> _
    Private Function __BuildControl__control74() As DataBoundLiteralControl
        Dim ctrl As New DataBoundLiteralControl(5, 4)
        ctrl.TemplateControl = Me
        ctrl.SetStaticString(0, vbCrLf & "                    <tr class=""TableData"">" & vbCrLf & "                        <td nowrap align=""center"">" & vbCrLf & "                            ")
        ctrl.SetStaticString(1, vbCrLf & "                        </td>" & vbCrLf & "                        <td nowrap>" & vbCrLf & "                            ")
        ctrl.SetStaticString(2, vbCrLf & "                        </td>" & vbCrLf & "                        <td nowrap>" & vbCrLf & "                            ")
        ' No whitespace separates this cell tag from the DIAGNOSIS text, and the closing tag
        ' follows it directly. Under pre-wrap, any indentation here would show inside the cell
        ' along with the text's own line breaks.
        ctrl.SetStaticString(3, vbCrLf & "                        </td>" & vbCrLf & "                        <td style=""white-space: pre-wrap;"">")
        ' Static string 4 puts the closing tag right after the diagnosis text, then opens the last
        ' cell, where the hidden raw text and the checkbox follow.
        ctrl.SetStaticString(4, "</td>                        " & vbCrLf & "                        <td nowrap>" & vbCrLf & "                            ")
        AddHandler ctrl.DataBinding, AddressOf Me.__DataBind__control74
        Return ctrl
    End Function

    Public Sub __DataBind__control74(ByVal sender As Object, ByVal e As EventArgs)
        Dim target As DataBoundLiteralControl = CType(sender, DataBoundLiteralControl)
        Dim container As RepeaterItem = CType(target.BindingContainer, RepeaterItem)
        target.SetDataBoundString(0, Convert.ToString(container.ItemIndex + 1, CultureInfo.CurrentCulture))
        ' DirectCast needs VSD_DATE to already be a boxed Date. A string or DBNull throws
        ' InvalidCastException, unlike the CDate used for rptPrevDiagnosis.
        target.SetDataBoundString(1, Convert.ToString(DirectCast(container.DataItem("VSD_DATE"), Date).ToString("dd/MM/yyyy", CultureInfo.InvariantCulture), CultureInfo.CurrentCulture))
        ' This list reads the doctor from DOC_NAME, while rptPrevDiagnosis reads DoctorName.
        target.SetDataBoundString(2, HttpUtility.HtmlEncode(Convert.ToString(container.DataItem("DOC_NAME"), CultureInfo.CurrentCulture)))
        target.SetDataBoundString(3, HttpUtility.HtmlEncode(Convert.ToString(container.DataItem("DIAGNOSIS"), CultureInfo.CurrentCulture)))
    End Sub

    <DebuggerNonUserCode()> _
    Private Function __BuildControl__control75() As HtmlInputHidden
        Dim ctrl As New HtmlInputHidden()
        ctrl.TemplateControl = Me
        CType(ctrl, IAttributeAccessor).SetAttribute("type", "hidden")
        ctrl.ID = "hdnPrevOtherDiag"
        AddHandler ctrl.DataBinding, AddressOf Me.__DataBinding__control75
        Return ctrl
    End Function

    Public Sub __DataBinding__control75(ByVal sender As Object, ByVal e As EventArgs)
        Dim target As HtmlInputHidden = CType(sender, HtmlInputHidden)
        Dim container As RepeaterItem = CType(target.BindingContainer, RepeaterItem)
        ' The raw DIAGNOSIS text is kept here alongside the encoded copy shown in the cell.
        target.Value = Convert.ToString(container.DataItem("DIAGNOSIS"), CultureInfo.CurrentCulture)
    End Sub

    ''' <summary>
    ''' The row's selection checkbox. Its checked state is the only per-row input the user changes
    ''' in this list.
    ''' </summary>
    <DebuggerNonUserCode()> _
    Private Function __BuildControl__control76() As HtmlInputCheckBox
        Dim ctrl As New HtmlInputCheckBox()
        ctrl.TemplateControl = Me
        CType(ctrl, IAttributeAccessor).SetAttribute("type", "checkbox")
        ctrl.ID = "chkSelect"
        Return ctrl
    End Function

    <DebuggerNonUserCode()> _
    Private Sub __BuildControl__control73(ByVal __ctrl As Control)
        ' Each other-diagnosis row holds serial, visit date, doctor, diagnosis text, and a
        ' selection checkbox with the hidden raw text.
        Dim parser As IParserAccessor = __ctrl
        parser.AddParsedSubObject(Me.__BuildControl__control74())
        parser.AddParsedSubObject(Me.__BuildControl__control75())
        parser.AddParsedSubObject(New LiteralControl(vbCrLf & "                            "))
        parser.AddParsedSubObject(Me.__BuildControl__control76())
        parser.AddParsedSubObject(New LiteralControl(vbCrLf & "                        </td>" & vbCrLf & "                    </tr>" & vbCrLf & "                "))
    End Sub

    ''' <summary>
    ''' The footer only closes the table opened in the header slice.
    ''' </summary>
    <DebuggerNonUserCode()> _
    Private Sub __BuildControl__control77(ByVal __ctrl As Control)
        Dim parser As IParserAccessor = __ctrl
        parser.AddParsedSubObject(New LiteralControl(vbCrLf & "                    </table>" & vbCrLf & "                "))
    End Sub

    ''' <summary>
    ''' Builds the other-diagnosis list. It sits in divPrevOtherDiag, outside both update panels, so
    ''' its rows change only on a full page render.
    ''' </summary>
    <DebuggerNonUserCode()> _
    Private Function __BuildControlrptPrevOtherDiag() As Repeater
        Dim ctrl As New Repeater()
        Me.rptPrevOtherDiag = ctrl
        ctrl.HeaderTemplate = New CompiledTemplateBuilder(New BuildTemplateMethod(AddressOf Me.__BuildControl__control72))
        ' Rows bound to rptPrevOtherDiag must supply VSD_DATE as a Date value, DOC_NAME and
        ' DIAGNOSIS.
        ctrl.ItemTemplate = New CompiledTemplateBuilder(New BuildTemplateMethod(AddressOf Me.__BuildControl__control73))
        ctrl.FooterTemplate = New CompiledTemplateBuilder(New BuildTemplateMethod(AddressOf Me.__BuildControl__control77))
        ctrl.ID = "rptPrevOtherDiag"
        Return ctrl
    End Function

    ''' <summary>
    ''' divPrevOtherDiag starts hidden. The rows of its repeater are still written into the page,
    ''' just not shown.
    ''' </summary>
    <DebuggerNonUserCode()> _
    Private Function __BuildControldivPrevOtherDiag() As HtmlGenericControl
        Dim ctrl As New HtmlGenericControl("div")
        Me.divPrevOtherDiag = ctrl
        ctrl.ID = "divPrevOtherDiag"
        CType(ctrl, IAttributeAccessor).SetAttribute("class", "LGBorder LGShadow Popup")
        CType(ctrl, IAttributeAccessor).SetAttribute("style", "display: none;")
        Dim parser As IParserAccessor = ctrl
        parser.AddParsedSubObject(New LiteralControl(vbCrLf & "            "))
        parser.AddParsedSubObject(Me.__BuildControlrptPrevOtherDiag())
        parser.AddParsedSubObject(New LiteralControl(vbCrLf & "            "))
        Return ctrl
    End Function

    ''' <summary>
    ''' Builds the save button, the one trigger that both update panels share.
    ''' </summary>
    <DebuggerNonUserCode()> _
    Private Function __BuildControlbtSave() As Button
        Dim ctrl As New Button()
        Me.btSave = ctrl
        ' ApplyStyleSheetSkin runs before CssClass and Text are set, so those explicit values take
        ' precedence over any skin values.
        ctrl.ApplyStyleSheetSkin(Me)
        ctrl.ID = "btSave"
        ctrl.CssClass = "NewButton"
        ctrl.Text = "Save [Alt+S]"
        CType(ctrl, IAttributeAccessor).SetAttribute("Style", "margin-right: 40px")
        ' With UseSubmitBehavior False, btSave renders as a plain button that posts through
        ' __doPostBack. Pressing Enter in a text box does not fire it, and the Click triggers on
        ' both panels still apply.
        ctrl.UseSubmitBehavior = False
        Return ctrl
    End Function

    ''' <summary>
    ''' Builds the page form in document order. Each resource slice supplies the static markup
    ''' between two server controls, so moving a control between slices also requires moving its
    ''' surrounding markup in the resource.
    ''' </summary>
    <DebuggerNonUserCode()> _
    Private Function __BuildControlDiagnosis() As HtmlForm
        Dim form As New HtmlForm()
        Me.Diagnosis = form
        form.ID = "Diagnosis"
        Dim parser As IParserAccessor = form
        parser.AddParsedSubObject(New LiteralControl(vbCrLf & "    &nbsp;&nbsp;&nbsp;" & vbCrLf & "    "))
        ' The rights fields are direct children of the form, outside both update panels, so a
        ' partial postback does not re-render them.
        parser.AddParsedSubObject(Me.__BuildControlhdnDeleteRights())
        parser.AddParsedSubObject(New LiteralControl(vbCrLf & "    "))
        parser.AddParsedSubObject(Me.__BuildControlhdnAddRights())
        parser.AddParsedSubObject(New LiteralControl(vbCrLf & "    "))
        parser.AddParsedSubObject(Me.__BuildControlScriptManager1())
        parser.AddParsedSubObject(New LiteralControl(vbCrLf & "    "))
        parser.AddParsedSubObject(Me.__BuildControlupdateProgress1())
        ' The form's slices continue the chain: 6906 + 1545 = 8451, 8451 + 443 = 8894, 8894 + 1084
        ' = 9978, 9978 + 548 = 10526, and 10526 + 442 = 10968. The last sum is the start of the
        ' first render slice.
        parser.AddParsedSubObject(Me.CreateResourceBasedLiteralControl(6906, 1545, True))
        ' chkDispAll sits between the 6906 slice and the 8451 slice, outside updPanel1.
        parser.AddParsedSubObject(Me.__BuildControlchkDispAll())
        parser.AddParsedSubObject(Me.CreateResourceBasedLiteralControl(8451, 443, True))
        ' updPanel1 sits between the 8451 slice and the 8894 slice. Only its own content is
        ' replaced on a partial postback.
        parser.AddParsedSubObject(Me.__BuildControlupdPanel1())
        parser.AddParsedSubObject(Me.CreateResourceBasedLiteralControl(8894, 1084, True))
        ' The two repeat buttons follow the 8894 slice, outside updPanel1. This is why they reach
        ' that panel through async triggers.
        parser.AddParsedSubObject(Me.__BuildControlbtnRepeatSelected())
        parser.AddParsedSubObject(New LiteralControl(vbCrLf & "                                    "))
        parser.AddParsedSubObject(Me.__BuildControlbtnRepeatAll())
        parser.AddParsedSubObject(New LiteralControl(vbCrLf & "                                </div>" & vbCrLf & "                            </td>" & vbCrLf & "                        </tr>" & vbCrLf & "                    </table>" & vbCrLf & "                </div>" & vbCrLf & "                <div id=""div1"" style=""height: 85%; overflow: hidden;"">" & vbCrLf & "                    "))
        ' UpdatePanel2 comes right after the literal that opens div1, so the previous-diagnosis
        ' list renders inside div1.
        parser.AddParsedSubObject(Me.__BuildControlUpdatePanel2())
        parser.AddParsedSubObject(Me.CreateResourceBasedLiteralControl(9978, 548, True))
        parser.AddParsedSubObject(Me.__BuildControl__control71())
        parser.AddParsedSubObject(New LiteralControl(vbCrLf & "                            <input type='hidden' class='HidtypeCode' id='HidtypeCode' name='hidTmpDesc' value='"" & TMC_TYPE & ""' />" & vbCrLf & "                            "))
        parser.AddParsedSubObject(Me.__BuildControlDivTemp())
        ' btnPrevDiag is written as plain markup, not as a server control, so the server gets no
        ' event from it.
        parser.AddParsedSubObject(New LiteralControl(vbCrLf & "                            <div style=""float: right;"">" & vbCrLf & "                                    <input type=""button"" id=""btnPrevDiag"" class=""NewButton"" value=""Prev. Other Diagnosis"" />" & vbCrLf & "                                </div>" & vbCrLf & "                            "))
        parser.AddParsedSubObject(Me.__BuildControltxtOtherDiagnosis())
        parser.AddParsedSubObject(New LiteralControl(vbCrLf & "                        </td>" & vbCrLf & "                    </tr>" & vbCrLf & "                </table>" & vbCrLf & "    </div>" & vbCrLf & "    "))
        ' divPrevOtherDiag comes after the outer div closes, so the popup list is a direct child
        ' of the form.
        parser.AddParsedSubObject(Me.__BuildControldivPrevOtherDiag())
        parser.AddParsedSubObject(Me.CreateResourceBasedLiteralControl(10526, 442, True))
        ' btSave follows the last form slice and sits outside both panels, which reach it through
        ' their Click triggers.
        parser.AddParsedSubObject(Me.__BuildControlbtSave())
        parser.AddParsedSubObject(New LiteralControl(vbCrLf & "    </div>" & vbCrLf & "    "))
        Return form
    End Function

    ''' <summary>
    ''' Builds the whole tree into this page in three steps: set the culture, build and add the
    ''' form, then install the render delegate.
    ''' </summary>
    <DebuggerNonUserCode()> _
    Private Sub __BuildControlTree(ByVal __ctrl As emr_ipdiagnosis_aspx)
        ' Culture is set before any control exists. The CurrentCulture conversions in the binding
        ' handlers therefore use the page culture.
        Me.InitializeCulture()
        Dim form As HtmlForm = Me.__BuildControlDiagnosis()
        Dim parser As IParserAccessor = __ctrl
        ' The form is the page's only parsed child. It is the Controls(0) that the render method
        ' renders.
        parser.AddParsedSubObject(form)
        ' Rendering goes through __Render__control1 instead of the default child-by-child
        ' rendering. That method writes the resource script with the request values, then the
        ' form.
        __ctrl.SetRenderMethodDelegate(New RenderMethod(AddressOf Me.__Render__control1))
    End Sub

    ''' <summary>
    ''' Writes the full page output. Static resource text and encoded request values alternate, then
    ''' the form renders, then the closing tags follow.
    ''' </summary>
    Private Sub __Render__control1(ByVal __w As HtmlTextWriter, ByVal parameterContainer As Control)
        ' The resource slices run back to back with no gaps: 10968 + 1852 = 12820, 12820 + 8349 =
        ' 21169, and 21169 + 2512 = 23681. Request values are written between slices, so each
        ' slice boundary sits inside script text. Changing the markup moves every later offset.
        Me.WriteUTF8ResourceString(__w, 10968, 1852, True)
        ' DoCode lands inside a single-quoted script string, so it passes through
        ' JavaScriptStringEncode. A quote or backslash in the value is escaped instead of closing
        ' the literal. Pt_No and IpNo below are treated the same way.
        __w.Write(HttpUtility.JavaScriptStringEncode(Request("DoCode")))
        ' This slice starts at 12820 and runs 8349 characters, from the first DoCode value to the
        ' first Pt_No value.
        Me.WriteUTF8ResourceString(__w, 12820, 8349, True)
        ' Each encoded value sits between a quote opened by the text before it and a quote closed
        ' by the text after it. The request names differ from the URL names: Pt_No is sent as
        ' PtNo, and IpNo is sent as VisitNo.
        __w.Write(HttpUtility.JavaScriptStringEncode(Request("Pt_No")))
        ' Example: Pt_No P1 and IpNo V2 produce P1' + "&VisitNo=" + 'V2' + "&DoCode=" + ' in the
        ' script. Each literal closes the open single quote, appends a double-quoted piece, and
        ' opens a new single quote for the next value.
        __w.Write("' + ""&VisitNo="" + '")
        __w.Write(HttpUtility.JavaScriptStringEncode(Request("IpNo")))
        __w.Write("' + ""&DoCode="" + '")
        ' A missing DoCode reads as Nothing. JavaScriptStringEncode returns an empty string for
        ' it, so the script gets an empty literal '' instead of failing.
        __w.Write(HttpUtility.JavaScriptStringEncode(Request("DoCode")))
        ' Favourite carries the checked state of chkDispAll read through jQuery prop, so it
        ' arrives as the text "true" or "false". The box starts checked, so a search sends "true"
        ' until it is unticked. Filter passes through the browser's escape function before it is
        ' appended.
        __w.Write("' + ""&OPIP=IP&Filter="" + escape(sCurWord) + ""&Mode=ICDDESC&Favourite="" + $(""#chkDispAll"").prop('checked');" & vbCrLf & "                }" & vbCrLf & "                else {" & vbCrLf & "                    RequestUrl = ""../AjaxRequest.aspx?ReqType=EMR-GetDiagnosisList&PtNo="" + '")
        ' The else branch repeats the same three encoded values, PtNo, VisitNo and DoCode, in the
        ' same order as the branch before it.
        __w.Write(HttpUtility.JavaScriptStringEncode(Request("Pt_No")))
        __w.Write("' + ""&VisitNo="" + '")
        __w.Write(HttpUtility.JavaScriptStringEncode(Request("IpNo")))
        __w.Write("' + ""&DoCode="" + '")
        __w.Write(HttpUtility.JavaScriptStringEncode(Request("DoCode")))
        ' The next slice starts at 21169 and runs 2512 characters, up to the last DoCode value.
        Me.WriteUTF8ResourceString(__w, 21169, 2512, True)
        __w.Write(HttpUtility.JavaScriptStringEncode(Request("DoCode")))
        ' The last slice runs 16212 characters, from 23681 to 39893. The form renders right after
        ' it.
        Me.WriteUTF8ResourceString(__w, 23681, 16212, True)
        ' Controls(0) is the Diagnosis form, the only child added in __BuildControlTree. It
        ' renders after the resource script and before the closing body and html tags, so it must
        ' stay the first child.
        parameterContainer.Controls(0).RenderControl(__w)
        ' The closing body and html tags are written directly, since the resource text stops
        ' before the form.
        __w.Write(vbCrLf & "</body>" & vbCrLf & "</html>" & vbCrLf)
    End Sub

    ''' <summary>
    ''' Runs the page's setup in a fixed order: base setup, resource pointer, control tree, file
    ''' dependencies, then request validation.
    ''' </summary>
    <DebuggerNonUserCode()> _
    Protected Overrides Sub FrameworkInitialize()
        MyBase.FrameworkInitialize()
        ' The string resource pointer has to be set before the control tree is built. Every
        ' CreateResourceBasedLiteralControl call in the tree reads its markup out of this shared
        ' resource by offset and length, and the render method does the same.
        Me.SetStringResourcePointer(__stringResource, 0)
        ' The tree is built here, so every control and page field exists before any Init event
        ' runs.
        Me.__BuildControlTree(Me)
        ' Attaches the shared dependency list, built once in the constructor, to this instance.
        Me.AddWrappedFileDependencies(__fileDependencies)
        ' ValidateInput only marks the request collections for checking. The check runs when
        ' Request("DoCode"), Request("Pt_No") and Request("IpNo") are read during rendering. Input
        ' that looks like markup throws HttpRequestValidationException at that point, not here.
        Me.Request.ValidateInput()
    End Sub

    <DebuggerNonUserCode()> _
    Public Overrides Function GetTypeHashCode() As Integer
        ' Returns the same constant for every instance of this page type.
        Return 1898177567
    End Function

    <DebuggerNonUserCode()> _
    Public Overrides Sub ProcessRequest(ByVal context As HttpContext)
        ' Passes the request to the base page pipeline unchanged. That pipeline raises the events
        ' which run FrameworkInitialize and, later, the render delegate.
        MyBase.ProcessRequest(context)
    End Sub
End Class
End Namespace
