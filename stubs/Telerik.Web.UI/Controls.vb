' Stand-in for Telerik.Web.UI, a commercial control library that no registry serves: only the controls
' and members that the page uses, rendered as plain HTML with full postbacks (no partial updates).
Namespace Telerik.Web.UI

    Public Class RadScriptManager
        Inherits ScriptManager
    End Class

    ''' <summary>Renders its children, code blocks among them.</summary>
    Public Class RadCodeBlock
        Inherits Control
    End Class

    Public Class RadAjaxPanel
        Inherits Panel
    End Class

    Public Class RadPageView
        Inherits Panel
    End Class

    Public Class RadMultiPage
        Inherits Panel
        ''' <summary>
        ''' Kept but unused: every page view renders, unlike Telerik, where only the selected one
        ''' shows.
        ''' </summary>
        Public Property SelectedIndex As Integer
    End Class

    ''' <summary>Shown only during partial updates, which never happen here: its children stay hidden.</summary>
    Public Class RadAjaxLoadingPanel
        Inherits Panel
        Public Property IsSticky As Boolean

        Protected Overrides Sub AddAttributesToRender(ByVal writer As HtmlTextWriter)
            writer.AddStyleAttribute(HtmlTextWriterStyle.Display, "none")
            MyBase.AddAttributesToRender(writer)
        End Sub
    End Class

    ''' <summary>The partial-update settings are parsed and left unused: every postback is a full one.</summary>
    <ParseChildren(True)>
    Public Class RadAjaxManager
        Inherits Control
        Public Property AsyncPostBackTimeout As Integer
        <PersistenceMode(PersistenceMode.InnerProperty)>
        Public ReadOnly Property AjaxSettings As New List(Of AjaxSetting)
    End Class

    <ParseChildren(True)>
    Public Class AjaxSetting
        Public Property AjaxControlID As String
        <PersistenceMode(PersistenceMode.InnerProperty)>
        Public ReadOnly Property UpdatedControls As New List(Of AjaxUpdatedControl)
    End Class

    Public Class AjaxUpdatedControl
        Public Property ControlID As String
        Public Property LoadingPanelID As String
        Public Property UpdatePanelRenderMode As UpdatePanelRenderMode
    End Class

    <ParseChildren(True)>
    Public Class RadTabStrip
        Inherits WebControl
        Public Property Orientation As String
        ''' <summary>
        ''' SelectedIndex and MultiPageID are kept but unused. Tabs render as plain spans that
        ''' neither mark a selection nor switch the multipage, as a Telerik tab strip does.
        ''' </summary>
        Public Property SelectedIndex As Integer
        Public Property MultiPageID As String
        Public Property Skin As String
        Public Property CausesValidation As Boolean
        <PersistenceMode(PersistenceMode.InnerProperty)>
        Public ReadOnly Property Tabs As New List(Of RadTab)

        Public Sub New()
            MyBase.New(HtmlTextWriterTag.Div)
        End Sub

        Protected Overrides Sub RenderContents(ByVal writer As HtmlTextWriter)
            For Each tab As RadTab In Tabs
                writer.RenderBeginTag(HtmlTextWriterTag.Span)
                writer.WriteEncodedText(tab.Text)
                writer.RenderEndTag()
            Next
        End Sub
    End Class

    Public Class RadTab
        Public Property Text As String
    End Class

    ''' <summary>An item of a combo box or list box; its attributes are rendered on its option.</summary>
    Public Class ControlItem
        Public Property Text As String
        Public Property Value As String
        Public Property Selected As Boolean
        Public ReadOnly Property Attributes As New Dictionary(Of String, String)
    End Class

    Public Class RadComboBoxItem
        Inherits ControlItem
    End Class

    Public Class RadListBoxItem
        Inherits ControlItem
        ''' <summary>
        ''' Never rendered, unlike Telerik, which shows the image beside the item.
        ''' </summary>
        Public Property ImageUrl As String

        Public Sub New()
        End Sub

        Public Sub New(ByVal text As String, ByVal value As String)
            Me.Text = text
            Me.Value = value
        End Sub
    End Class

    Public Class RadItemCollection(Of T As ControlItem)
        Inherits List(Of T)

        Public Function FindItemByValue(ByVal value As String) As T
            Return Find(Function(item) item.Value = value)
        End Function
    End Class

    ''' <summary>
    ''' A select element whose items, with their attributes and selection, are kept in view state; the
    ''' selection is then taken from the posted form. For the page's pageLoad, $find(ClientID) returns a
    ''' client object with get_selectedItem().
    ''' </summary>
    Public MustInherit Class RadListControl(Of T As {ControlItem, New})
        Inherits WebControl
        Implements IPostBackDataHandler

        Public Property Skin As String
        Public Property AutoPostBack As Boolean
        ''' <summary>
        ''' Ignored: the onchange postback runs no validation, unlike Telerik with CausesValidation
        ''' True.
        ''' </summary>
        Public Property CausesValidation As Boolean
        Public ReadOnly Property Items As New RadItemCollection(Of T)

        Protected Overrides ReadOnly Property TagKey As HtmlTextWriterTag
            Get
                Return HtmlTextWriterTag.Select
            End Get
        End Property

        Protected Overrides Function SaveViewState() As Object
            Dim saved As New ArrayList
            For Each item As T In Items
                saved.Add(New Triplet(item.Text, item.Value, New Pair(item.Selected, New Hashtable(item.Attributes))))
            Next
            Return New Pair(MyBase.SaveViewState(), saved)
        End Function

        Protected Overrides Sub LoadViewState(ByVal savedState As Object)
            Dim state As Pair = CType(savedState, Pair)
            MyBase.LoadViewState(state.First)
            Items.Clear()
            For Each saved As Triplet In CType(state.Second, ArrayList)
                Dim item As New T With {.Text = CStr(saved.First), .Value = CStr(saved.Second), .Selected = CBool(CType(saved.Third, Pair).First)}
                For Each attribute As DictionaryEntry In CType(CType(saved.Third, Pair).Second, Hashtable)
                    item.Attributes.Add(CStr(attribute.Key), CStr(attribute.Value))
                Next
                Items.Add(item)
            Next
        End Sub

        Public Function LoadPostData(ByVal postDataKey As String, ByVal postCollection As Specialized.NameValueCollection) As Boolean Implements IPostBackDataHandler.LoadPostData
            Dim posted As String() = If(postCollection.GetValues(postDataKey), New String() {})
            Dim changed As Boolean = False
            For Each item As T In Items
                changed = changed Or (item.Selected <> posted.Contains(item.Value))
                item.Selected = posted.Contains(item.Value)
            Next
            Return changed
        End Function

        Public Sub RaisePostDataChangedEvent() Implements IPostBackDataHandler.RaisePostDataChangedEvent
            OnSelectionChanged()
        End Sub

        Protected Overridable Sub OnSelectionChanged()
        End Sub

        Protected Overrides Sub OnPreRender(ByVal e As EventArgs)
            MyBase.OnPreRender(e)
            ' Without a choice the browser posts nothing, and the selection must still be cleared.
            Page.RegisterRequiresPostBack(Me)
            ScriptManager.RegisterStartupScript(Me, GetType(RadListControl(Of T)), ClientID, "(function (s) { var c = new Sys.Component(); c.set_id(s.id); Sys.Application.addComponent(c); c.get_selectedItem = function () { var o = s.options[s.selectedIndex]; return o ? { get_text: function () { return o.text; }, get_value: function () { return o.value; } } : null; }; })($get('" & ClientID & "'));", True)
        End Sub

        Protected Overrides Sub AddAttributesToRender(ByVal writer As HtmlTextWriter)
            writer.AddAttribute(HtmlTextWriterAttribute.Name, UniqueID)
            If AutoPostBack Then
                writer.AddAttribute(HtmlTextWriterAttribute.Onchange, Page.ClientScript.GetPostBackEventReference(Me, ""))
            End If
            MyBase.AddAttributesToRender(writer)
        End Sub

        Protected Overrides Sub RenderContents(ByVal writer As HtmlTextWriter)
            For Each item As T In Items
                writer.WriteBeginTag("option")
                writer.WriteAttribute("value", item.Value, True)
                If item.Selected Then
                    writer.WriteAttribute("selected", "selected")
                End If
                For Each attribute In item.Attributes
                    writer.WriteAttribute(attribute.Key, attribute.Value, True)
                Next
                writer.Write(HtmlTextWriter.TagRightChar)
                writer.WriteEncodedText(item.Text)
                writer.WriteEndTag("option")
            Next
        End Sub
    End Class

    Public Class RadComboBox
        Inherits RadListControl(Of RadComboBoxItem)

        ''' <summary>
        ''' The event arguments are empty, unlike Telerik's, which carry the new and old text and
        ''' value.
        ''' </summary>
        Public Event SelectedIndexChanged(ByVal sender As Object, ByVal e As RadComboBoxSelectedIndexChangedEventArgs)

        Public Property SelectedIndex As Integer
            Get
                Return Items.FindIndex(Function(item) item.Selected)
            End Get
            Set(ByVal value As Integer)
                For i As Integer = 0 To Items.Count - 1
                    Items(i).Selected = (i = value)
                Next
            End Set
        End Property

        Public ReadOnly Property SelectedItem As RadComboBoxItem
            Get
                Return Items.Find(Function(item) item.Selected)
            End Get
        End Property

        Public ReadOnly Property SelectedValue As String
            Get
                Return If(SelectedItem Is Nothing, "", SelectedItem.Value)
            End Get
        End Property

        Protected Overrides Sub OnSelectionChanged()
            RaiseEvent SelectedIndexChanged(Me, New RadComboBoxSelectedIndexChangedEventArgs())
        End Sub
    End Class

    Public Class RadComboBoxSelectedIndexChangedEventArgs
        Inherits EventArgs
    End Class

    Public Class RadListBox
        Inherits RadListControl(Of RadListBoxItem)
        Public Property SelectionMode As String
        ''' <summary>
        ''' Only "Ascending" sorts; "Descending" leaves the order unchanged, unlike Telerik.
        ''' </summary>
        Public Property Sort As String

        Public ReadOnly Property SelectedItems As List(Of RadListBoxItem)
            Get
                Return Items.FindAll(Function(item) item.Selected)
            End Get
        End Property

        Protected Overrides Sub AddAttributesToRender(ByVal writer As HtmlTextWriter)
            If SelectionMode = "Multiple" Then
                writer.AddAttribute("multiple", "multiple")
            End If
            MyBase.AddAttributesToRender(writer)
        End Sub

        Protected Overrides Sub OnPreRender(ByVal e As EventArgs)
            If Sort = "Ascending" Then
                Items.Sort(Function(a, b) String.Compare(a.Text, b.Text))
            End If
            MyBase.OnPreRender(e)
        End Sub
    End Class

End Namespace
