' Gives named String properties over an ASP.NET AttributeCollection, so callers can read and write
' HTML attributes such as class, style or onclick without typing attribute names as string
' literals. Each public property passes a member of the private HtmlAttribute enum to GetValue or
' SetValue. Those turn the member into its name with ToString and pass that name to the wrapped
' collection's indexer through AC. The only state is the collection reference taken by the
' constructor, so every write lands directly in that collection and is seen by whatever owns it.
' The shared GenerateAttributeWrapperProperties method emits VB source text in the same shape as
' the property blocks below, one block per enum member.
#Region "Imports statements"

Option Strict On
Option Explicit On
Imports System.Text

#End Region

Namespace Web.UI

''' <summary>
''' Represents a collection of references to Control.Attributes collection. This allows access to Html attributes 
''' throught the generated strongly typed properties.
''' </summary>
''' <remarks>Control.Attributes.Item(attributename) setters and getters are wrapped by named properties in this class.</remarks>
''' <example><code>
''' Dim b As Button = new Button()
''' Dim w as new AttributeCollectionWrapper(b.Attributes)
''' MyBase.AddAttributeToLabel(w.style, "font-weight", "bold")
''' </code></example>
''' <seealso cref="System.Web.UI.Control.Attributes"/>
Public Class AttributeCollectionWrapper

    ' Private variable for referencing AttributeCollection property
    Private _Attributes As System.Web.UI.AttributeCollection

#Region "Html Attribute Wrapper property"

    ''' <summary>
    ''' Placeholders: {0} is a newline, {1} a tab, {2} the enum member name. For "Alt" this yields a
    ''' "Public Property [Alt]() As String" block whose Get returns Me.GetValue(HtmlAttribute.Alt) and
    ''' whose Set calls Me.SetValue(HtmlAttribute.Alt, Value), with one tab per nesting level.
    ''' </summary>
    Private Shared ReadOnly HtmlAttributeWrapperPropertyFormat As String = "Public Property [{2}]() As String{0}{1}Get{0}{1}{1}Return Me.GetValue(HtmlAttribute.{2}){0}{1}End Get{0}{1}Set(ByVal Value As String){0}{1}{1}Me.SetValue(HtmlAttribute.{2}, Value){0}{1}End Set{0}End Property{0}"

    ''' <summary>
    ''' Single read path to the wrapped collection; both string-keyed GetValue and SetValue index
    ''' through it rather than touching _Attributes directly.
    ''' </summary>
    Private ReadOnly Property AC() As System.Web.UI.AttributeCollection
        Get
            ' Returns the reference stored by the constructor, not a copy, so reads and writes act
            ' on the caller's live collection.
            Return _Attributes
        End Get
    End Property

#Region "Generated Properties"

    ''' <summary>
    ''' Keeps the passed collection as the wrapper's only state; nothing is checked here, so a
    ''' Nothing argument is only noticed when a property is first read or written.
    ''' </summary>
    Public Sub New(ByVal attributes As System.Web.UI.AttributeCollection)
        ' Stores the reference itself, so several wrappers built over the same collection all see
        ' each other's changes.
        _Attributes = attributes
    End Sub

    ''' <summary>
    ''' Each member's name, exactly as spelled here, becomes the attribute key sent to the
    ''' collection. Renaming or changing the case of a member changes the key that the matching
    ''' property reads and writes. Members also drive GenerateAttributeWrapperProperties, which
    ''' emits one property per member in declaration order.
    ''' </summary>
    Private Enum HtmlAttribute
        Accesskey
        Align
        Alt
        Background
        Bgcolor
        Border
        Bordercolor
        Cellpadding
        Cellspacing
        ''' <summary>
        ''' The square brackets only escape the identifier in VB; the enum name seen by ToString and
        ''' GetNames is plain "Checked".
        ''' </summary>
        [Checked]
        [Class] ' is a keyword in VB.NET 
        Cols
        Colspan
        Disabled
        ''' <summary>
        ''' Bracketed because For is a VB keyword; the key written to the collection is "For"
        ''' without brackets.
        ''' </summary>
        [For]
        Height
        Href
        Id
        Maxlength
        Multiple
        Name
        Nowrap
        ''' <summary>
        ''' Same escaping as above; the attribute key produced by ToString is "ReadOnly".
        ''' </summary>
        [ReadOnly]
        Rows
        Rowspan
        Rules
        Selected
        Size
        Src
        Style
        Tabindex
        Target
        Title
        Type
        Valign
        Value
        Width
        Wrap
        ''' <summary>
        ''' Event handler members keep the mixed-case spelling, so for example onClick is stored
        ''' under the key "onClick" and its value is the script text given to the setter.
        ''' </summary>
        onAbort
        onBlur
        onChange
        onClick
        onDblClick
        onDragDrop
        onError
        onFocus
        onKeyDown
        onKeyPress
        onKeyUp
        onLoad
        onMouseDown
        onMouseMove
        onMouseOut
        onMouseOver
        onMouseUp
        onMove
        onReset
        onResize
        onSelect
        onSubmit
        onUnload
    End Enum


    ''' <summary>
    ''' Typed entry point used by every getter; it converts the enum member to its name and defers
    ''' to the string overload, so all key spelling comes from the enum.
    ''' </summary>
    Private Function GetValue(ByVal attribute As HtmlAttribute) As String
        ' Example: HtmlAttribute.Style.ToString() yields "Style", which is then looked up in the
        ' collection.
        Return GetValue(attribute.ToString())
    End Function

    ''' <summary>
    ''' Typed entry point used by every setter, mirroring GetValue so both directions use the same
    ''' key for a given member.
    ''' </summary>
    Private Sub SetValue(ByVal attribute As HtmlAttribute, ByVal attributeValue As String)
        SetValue(attribute.ToString(), attributeValue)
    End Sub

    ''' <summary>
    ''' Reads straight from the collection; for an absent attribute the result is whatever the
    ''' collection's indexer returns for an unknown name.
    ''' </summary>
    Private Function GetValue(ByVal attributeName As String) As String
        ' Indexing the AC property applies its default Item indexer, so this is
        ' AC.Item(attributeName).
        Return AC(attributeName)
    End Function

    ''' <summary>
    ''' Writes through the collection's Item indexer, which adds the attribute or replaces an
    ''' existing value under that name.
    ''' </summary>
    Private Sub SetValue(ByVal attributeName As String, ByVal attributeValue As String)
        ' The assignment goes to the collection held by AC, so the control owning that collection
        ' renders the new value.
        AC(attributeName) = attributeValue
    End Sub

    ''' <summary>
    ''' Builds VB source text for one wrapper property per HtmlAttribute member, ready to paste into
    ''' this class; it is shared and needs no instance or collection.
    ''' </summary>
    Public Shared Function GenerateAttributeWrapperProperties() As String

        Dim enumItem As String
        Dim enumItems() As String
        Dim sb As StringBuilder = New StringBuilder
        ' GetNames returns the members sorted by value; since none has an explicit value they are
        ' numbered 0 upward in declaration order, so output order matches the enum.
        enumItems = System.Enum.GetNames(GetType(HtmlAttribute))

        ' With an empty enum the loop does nothing and the method returns an empty string.
        For Each enumItem In enumItems

            ' Each block already ends with a newline from the format string.
            sb.Append(GenerateAttributeWrapperProperty(enumItem))
            ' This second newline leaves a blank line between consecutive property blocks.
            sb.Append(ControlChars.NewLine)
        Next

        ' Returns the text only; nothing is compiled or added to the class at run time.
        Return sb.ToString()

    End Function

    ''' <summary>
    ''' Fills the format with a newline, a tab and the member name; for "Width" the result is a
    ''' Width property whose Get and Set call GetValue and SetValue with HtmlAttribute.Width.
    ''' </summary>
    Private Shared Function GenerateAttributeWrapperProperty(ByVal attributeName As String) As String

        ' Argument order matters: the format uses {0} for line breaks, {1} for indentation and {2}
        ' for the name, so swapping them would corrupt the layout.
        Return String.Format(HtmlAttributeWrapperPropertyFormat, ControlChars.NewLine, ControlChars.Tab, attributeName)

    End Function

    ''' <summary>
    ''' Every property from here down follows one pattern: Get reads and Set writes the collection
    ''' entry keyed by the enum member of the same name, so adding an attribute means adding an enum
    ''' member and a matching block.
    ''' </summary>
    Public Property Accesskey() As String
        Get
            Return GetValue(HtmlAttribute.Accesskey)
        End Get
        Set(ByVal Value As String)
            SetValue(HtmlAttribute.Accesskey, Value)
        End Set
    End Property

    Public Property Align() As String
        Get
            Return GetValue(HtmlAttribute.Align)
        End Get
        Set(ByVal Value As String)
            SetValue(HtmlAttribute.Align, Value)
        End Set
    End Property

    Public Property Alt() As String
        Get
            Return GetValue(HtmlAttribute.Alt)
        End Get
        Set(ByVal Value As String)
            SetValue(HtmlAttribute.Alt, Value)
        End Set
    End Property

    Public Property Background() As String
        Get
            Return GetValue(HtmlAttribute.Background)
        End Get
        Set(ByVal Value As String)
            SetValue(HtmlAttribute.Background, Value)
        End Set
    End Property

    Public Property Bgcolor() As String
        Get
            Return GetValue(HtmlAttribute.Bgcolor)
        End Get
        Set(ByVal Value As String)
            SetValue(HtmlAttribute.Bgcolor, Value)
        End Set
    End Property

    Public Property Border() As String
        Get
            Return GetValue(HtmlAttribute.Border)
        End Get
        Set(ByVal Value As String)
            SetValue(HtmlAttribute.Border, Value)
        End Set
    End Property

    Public Property Bordercolor() As String
        Get
            Return GetValue(HtmlAttribute.Bordercolor)
        End Get
        Set(ByVal Value As String)
            SetValue(HtmlAttribute.Bordercolor, Value)
        End Set
    End Property

    Public Property Cellpadding() As String
        Get
            Return GetValue(HtmlAttribute.Cellpadding)
        End Get
        Set(ByVal Value As String)
            SetValue(HtmlAttribute.Cellpadding, Value)
        End Set
    End Property

    Public Property Cellspacing() As String
        Get
            Return GetValue(HtmlAttribute.Cellspacing)
        End Get
        Set(ByVal Value As String)
            SetValue(HtmlAttribute.Cellspacing, Value)
        End Set
    End Property

    ''' <summary>
    ''' Bracketed like its enum member; callers use w.Checked, and the value is passed through as
    ''' given, so no true/false conversion happens.
    ''' </summary>
    Public Property [Checked]() As String
        Get
            Return GetValue(HtmlAttribute.Checked)
        End Get
        Set(ByVal Value As String)
            SetValue(HtmlAttribute.Checked, Value)
        End Set
    End Property

    ''' <summary>
    ''' Class is a VB keyword, hence the brackets; callers write w.Class, and the value is stored
    ''' under the key "Class".
    ''' </summary>
    Public Property [Class]() As String
        Get
            Return GetValue(HtmlAttribute.Class)
        End Get
        Set(ByVal Value As String)
            SetValue(HtmlAttribute.Class, Value)
        End Set
    End Property

    Public Property Cols() As String
        Get
            Return GetValue(HtmlAttribute.Cols)
        End Get
        Set(ByVal Value As String)
            SetValue(HtmlAttribute.Cols, Value)
        End Set
    End Property

    Public Property Colspan() As String
        Get
            Return GetValue(HtmlAttribute.Colspan)
        End Get
        Set(ByVal Value As String)
            SetValue(HtmlAttribute.Colspan, Value)
        End Set
    End Property

    Public Property Disabled() As String
        Get
            Return GetValue(HtmlAttribute.Disabled)
        End Get
        Set(ByVal Value As String)
            SetValue(HtmlAttribute.Disabled, Value)
        End Set
    End Property

    ''' <summary>
    ''' Read and written under the key "For"; the brackets are needed because For is a VB keyword.
    ''' </summary>
    Public Property [For]() As String
        Get
            Return GetValue(HtmlAttribute.For)
        End Get
        Set(ByVal Value As String)
            SetValue(HtmlAttribute.For, Value)
        End Set
    End Property

    Public Property Height() As String
        Get
            Return GetValue(HtmlAttribute.Height)
        End Get
        Set(ByVal Value As String)
            SetValue(HtmlAttribute.Height, Value)
        End Set
    End Property

    Public Property Href() As String
        Get
            Return GetValue(HtmlAttribute.Href)
        End Get
        Set(ByVal Value As String)
            SetValue(HtmlAttribute.Href, Value)
        End Set
    End Property

    Public Property Id() As String
        Get
            Return GetValue(HtmlAttribute.Id)
        End Get
        Set(ByVal Value As String)
            SetValue(HtmlAttribute.Id, Value)
        End Set
    End Property

    Public Property Maxlength() As String
        Get
            Return GetValue(HtmlAttribute.Maxlength)
        End Get
        Set(ByVal Value As String)
            SetValue(HtmlAttribute.Maxlength, Value)
        End Set
    End Property

    Public Property Multiple() As String
        Get
            Return GetValue(HtmlAttribute.Multiple)
        End Get
        Set(ByVal Value As String)
            SetValue(HtmlAttribute.Multiple, Value)
        End Set
    End Property

    Public Property Name() As String
        Get
            Return GetValue(HtmlAttribute.Name)
        End Get
        Set(ByVal Value As String)
            SetValue(HtmlAttribute.Name, Value)
        End Set
    End Property

    Public Property Nowrap() As String
        Get
            Return GetValue(HtmlAttribute.Nowrap)
        End Get
        Set(ByVal Value As String)
            SetValue(HtmlAttribute.Nowrap, Value)
        End Set
    End Property

    ''' <summary>
    ''' Stored under "ReadOnly"; the value is a plain string, so the caller decides what text marks
    ''' the attribute as set.
    ''' </summary>
    Public Property [ReadOnly]() As String
        Get
            Return GetValue(HtmlAttribute.ReadOnly)
        End Get
        Set(ByVal Value As String)
            SetValue(HtmlAttribute.ReadOnly, Value)
        End Set
    End Property

    Public Property Rows() As String
        Get
            Return GetValue(HtmlAttribute.Rows)
        End Get
        Set(ByVal Value As String)
            SetValue(HtmlAttribute.Rows, Value)
        End Set
    End Property

    Public Property Rowspan() As String
        Get
            Return GetValue(HtmlAttribute.Rowspan)
        End Get
        Set(ByVal Value As String)
            SetValue(HtmlAttribute.Rowspan, Value)
        End Set
    End Property

    Public Property Rules() As String
        Get
            Return GetValue(HtmlAttribute.Rules)
        End Get
        Set(ByVal Value As String)
            SetValue(HtmlAttribute.Rules, Value)
        End Set
    End Property

    Public Property Selected() As String
        Get
            Return GetValue(HtmlAttribute.Selected)
        End Get
        Set(ByVal Value As String)
            SetValue(HtmlAttribute.Selected, Value)
        End Set
    End Property

    Public Property Size() As String
        Get
            Return GetValue(HtmlAttribute.Size)
        End Get
        Set(ByVal Value As String)
            SetValue(HtmlAttribute.Size, Value)
        End Set
    End Property

    Public Property Src() As String
        Get
            Return GetValue(HtmlAttribute.Src)
        End Get
        Set(ByVal Value As String)
            SetValue(HtmlAttribute.Src, Value)
        End Set
    End Property

    ''' <summary>
    ''' Example: setting Style to "font-weight:bold" replaces the whole Style entry rather than
    ''' adding to it, since SetValue assigns through the indexer.
    ''' </summary>
    Public Property Style() As String
        Get
            Return GetValue(HtmlAttribute.Style)
        End Get
        Set(ByVal Value As String)
            SetValue(HtmlAttribute.Style, Value)
        End Set
    End Property

    Public Property Tabindex() As String
        Get
            Return GetValue(HtmlAttribute.Tabindex)
        End Get
        Set(ByVal Value As String)
            SetValue(HtmlAttribute.Tabindex, Value)
        End Set
    End Property

    Public Property Target() As String
        Get
            Return GetValue(HtmlAttribute.Target)
        End Get
        Set(ByVal Value As String)
            SetValue(HtmlAttribute.Target, Value)
        End Set
    End Property

    Public Property Title() As String
        Get
            Return GetValue(HtmlAttribute.Title)
        End Get
        Set(ByVal Value As String)
            SetValue(HtmlAttribute.Title, Value)
        End Set
    End Property

    ''' <summary>
    ''' Named Type like the HTML attribute; inside this class it hides System.Type, so fully qualify
    ''' that type if it is ever needed here.
    ''' </summary>
    Public Property Type() As String
        Get
            Return GetValue(HtmlAttribute.Type)
        End Get
        Set(ByVal Value As String)
            SetValue(HtmlAttribute.Type, Value)
        End Set
    End Property

    Public Property Valign() As String
        Get
            Return GetValue(HtmlAttribute.Valign)
        End Get
        Set(ByVal Value As String)
            SetValue(HtmlAttribute.Valign, Value)
        End Set
    End Property

    ''' <summary>
    ''' Within this property's Set block the name Value refers to the setter's parameter, not to
    ''' this property.
    ''' </summary>
    Public Property Value() As String
        Get
            Return GetValue(HtmlAttribute.Value)
        End Get
        Set(ByVal Value As String)
            ' HtmlAttribute.Value is qualified through the enum, and the unqualified Value is the
            ' incoming parameter, so the setter stores the new text and does not call itself.
            SetValue(HtmlAttribute.Value, Value)
        End Set
    End Property

    Public Property Width() As String
        Get
            Return GetValue(HtmlAttribute.Width)
        End Get
        Set(ByVal Value As String)
            SetValue(HtmlAttribute.Width, Value)
        End Set
    End Property

    Public Property Wrap() As String
        Get
            Return GetValue(HtmlAttribute.Wrap)
        End Get
        Set(ByVal Value As String)
            SetValue(HtmlAttribute.Wrap, Value)
        End Set
    End Property

    ''' <summary>
    ''' The event properties hold script text only; this class does no checking, escaping or event
    ''' wiring of its own.
    ''' </summary>
    Public Property onAbort() As String
        Get
            Return GetValue(HtmlAttribute.onAbort)
        End Get
        Set(ByVal Value As String)
            SetValue(HtmlAttribute.onAbort, Value)
        End Set
    End Property

    Public Property onBlur() As String
        Get
            Return GetValue(HtmlAttribute.onBlur)
        End Get
        Set(ByVal Value As String)
            SetValue(HtmlAttribute.onBlur, Value)
        End Set
    End Property

    Public Property onChange() As String
        Get
            Return GetValue(HtmlAttribute.onChange)
        End Get
        Set(ByVal Value As String)
            SetValue(HtmlAttribute.onChange, Value)
        End Set
    End Property

    Public Property onClick() As String
        Get
            Return GetValue(HtmlAttribute.onClick)
        End Get
        Set(ByVal Value As String)
            SetValue(HtmlAttribute.onClick, Value)
        End Set
    End Property

    Public Property onDblClick() As String
        Get
            Return GetValue(HtmlAttribute.onDblClick)
        End Get
        Set(ByVal Value As String)
            SetValue(HtmlAttribute.onDblClick, Value)
        End Set
    End Property

    Public Property onDragDrop() As String
        Get
            Return GetValue(HtmlAttribute.onDragDrop)
        End Get
        Set(ByVal Value As String)
            SetValue(HtmlAttribute.onDragDrop, Value)
        End Set
    End Property

    Public Property onError() As String
        Get
            Return GetValue(HtmlAttribute.onError)
        End Get
        Set(ByVal Value As String)
            SetValue(HtmlAttribute.onError, Value)
        End Set
    End Property

    Public Property onFocus() As String
        Get
            Return GetValue(HtmlAttribute.onFocus)
        End Get
        Set(ByVal Value As String)
            SetValue(HtmlAttribute.onFocus, Value)
        End Set
    End Property

    Public Property onKeyDown() As String
        Get
            Return GetValue(HtmlAttribute.onKeyDown)
        End Get
        Set(ByVal Value As String)
            SetValue(HtmlAttribute.onKeyDown, Value)
        End Set
    End Property

    Public Property onKeyPress() As String
        Get
            Return GetValue(HtmlAttribute.onKeyPress)
        End Get
        Set(ByVal Value As String)
            SetValue(HtmlAttribute.onKeyPress, Value)
        End Set
    End Property

    Public Property onKeyUp() As String
        Get
            Return GetValue(HtmlAttribute.onKeyUp)
        End Get
        Set(ByVal Value As String)
            SetValue(HtmlAttribute.onKeyUp, Value)
        End Set
    End Property

    Public Property onLoad() As String
        Get
            Return GetValue(HtmlAttribute.onLoad)
        End Get
        Set(ByVal Value As String)
            SetValue(HtmlAttribute.onLoad, Value)
        End Set
    End Property

    Public Property onMouseDown() As String
        Get
            Return GetValue(HtmlAttribute.onMouseDown)
        End Get
        Set(ByVal Value As String)
            SetValue(HtmlAttribute.onMouseDown, Value)
        End Set
    End Property

    Public Property onMouseMove() As String
        Get
            Return GetValue(HtmlAttribute.onMouseMove)
        End Get
        Set(ByVal Value As String)
            SetValue(HtmlAttribute.onMouseMove, Value)
        End Set
    End Property

    Public Property onMouseOut() As String
        Get
            Return GetValue(HtmlAttribute.onMouseOut)
        End Get
        Set(ByVal Value As String)
            SetValue(HtmlAttribute.onMouseOut, Value)
        End Set
    End Property

    Public Property onMouseOver() As String
        Get
            Return GetValue(HtmlAttribute.onMouseOver)
        End Get
        Set(ByVal Value As String)
            SetValue(HtmlAttribute.onMouseOver, Value)
        End Set
    End Property

    Public Property onMouseUp() As String
        Get
            Return GetValue(HtmlAttribute.onMouseUp)
        End Get
        Set(ByVal Value As String)
            SetValue(HtmlAttribute.onMouseUp, Value)
        End Set
    End Property

    Public Property onMove() As String
        Get
            Return GetValue(HtmlAttribute.onMove)
        End Get
        Set(ByVal Value As String)
            SetValue(HtmlAttribute.onMove, Value)
        End Set
    End Property

    Public Property onReset() As String
        Get
            Return GetValue(HtmlAttribute.onReset)
        End Get
        Set(ByVal Value As String)
            SetValue(HtmlAttribute.onReset, Value)
        End Set
    End Property

    Public Property onResize() As String
        Get
            Return GetValue(HtmlAttribute.onResize)
        End Get
        Set(ByVal Value As String)
            SetValue(HtmlAttribute.onResize, Value)
        End Set
    End Property

    Public Property onSelect() As String
        Get
            Return GetValue(HtmlAttribute.onSelect)
        End Get
        Set(ByVal Value As String)
            SetValue(HtmlAttribute.onSelect, Value)
        End Set
    End Property

    Public Property onSubmit() As String
        Get
            Return GetValue(HtmlAttribute.onSubmit)
        End Get
        Set(ByVal Value As String)
            SetValue(HtmlAttribute.onSubmit, Value)
        End Set
    End Property

    ''' <summary>
    ''' Last generated block; its member is the final one in HtmlAttribute, so
    ''' GenerateAttributeWrapperProperties output ends with this same property.
    ''' </summary>
    Public Property onUnload() As String
        Get
            Return GetValue(HtmlAttribute.onUnload)
        End Get
        Set(ByVal Value As String)
            SetValue(HtmlAttribute.onUnload, Value)
        End Set
    End Property

#End Region

#End Region

End Class

End Namespace
