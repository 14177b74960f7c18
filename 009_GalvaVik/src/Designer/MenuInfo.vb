' Holds one menu's settings as an XML-serializable record and fills it from one of two sources.
' Initialise copies an existing MenuInfo, and Initialize reads a Cdf.ComponentAttributeGroup. Both
' derive Layout from the DefaultMenuLocation option. Both decide the horizontal or vertical
' orientation from the current predefined menu template's IsHorizontalMenu. Initialise reaches
' that template through GetMenuStyle and only when the MenuStyle option asks for it. Initialize
' always consults the template and renames nothing. Initialise also renames the menu to "Menu" or
' "MenuV" from the resolved orientation.
#Region " Imports "
Imports System.Xml.Serialization
Imports BaseClasses.Utils
Imports Designer = GalvaVik.Designer
#End Region

Namespace Designer
<System.Serializable(), System.ComponentModel.DesignerCategory("code"), System.CodeDom.Compiler.GeneratedCode("xsd", "2.0.50727.42")> _
Public Class MenuInfo
	''' <summary>
	''' Every string starts as "" rather than Nothing and IsPresentInMenu starts True, so a fresh
	''' instance serializes without missing elements. Parents is left Nothing until assigned.
	''' </summary>
	Public Sub New()
		m_name = ""
		m_layout = ""
		m_hilitesettings = ""
		m_orientation = ""
		m_imageurl = ""
		m_isprestinmenu = True
		m_displayname = ""
		m_type = ""
		m_tooltip = ""
		m_level = 0
		m_order = 0
	End Sub

	Private m_name As String
	Public Property Name() As String
		Get
			Return m_name
		End Get
		Set(ByVal Value As String)
			m_name = Value
		End Set
	End Property

	Private m_layout As String
	Public Property Layout() As String
		Get
			Return m_layout
		End Get
		Set(ByVal Value As String)
			m_layout = Value
		End Set
	End Property

	Private m_hilitesettings As String
	Public Property HiliteSettings() As String
		Get
			Return m_hilitesettings
		End Get
		Set(ByVal Value As String)
			m_hilitesettings = Value
		End Set
	End Property

	Private m_orientation As String
	Public Property Orientation() As String
		Get
			Return m_orientation
		End Get
		Set(ByVal Value As String)
			m_orientation = Value
		End Set
	End Property

	Private m_imageurl As String
	Public Property ImageURL() As String
		Get
			Return m_imageurl
		End Get
		Set(ByVal Value As String)
			m_imageurl = Value
		End Set
	End Property

	Private m_isprestinmenu As Boolean
	Public Property IsPresentInMenu() As Boolean
		Get
			Return m_isprestinmenu
		End Get
		Set(ByVal Value As Boolean)
			m_isprestinmenu = Value
		End Set
	End Property

	Private m_displayname As String
	Public Property DisplayName() As String
		Get
			Return m_displayname
		End Get
		Set(ByVal Value As String)
			m_displayname = Value
		End Set
	End Property

	Private m_type As String
	Public Property Type() As String
		Get
			Return m_type
		End Get
		Set(ByVal Value As String)
			m_type = Value
		End Set
	End Property

	Private m_tooltip As String
	Public Property Tooltip() As String
		Get
			Return m_tooltip
		End Get
		Set(ByVal Value As String)
			m_tooltip = Value
		End Set
	End Property

	Private m_level As Integer
	Public Property Level() As Integer
		Get
			Return m_level
		End Get
		Set(ByVal Value As Integer)
			m_level = Value
		End Set
	End Property

	Private m_order As Integer
	''' <summary>
	''' XmlSerializer skips a member whose value equals its DefaultValue, so an Order of 0 (the
	''' constructor's value) is not written out.
	''' </summary>
	<System.ComponentModel.DefaultValue(0)> _
	Public Property Order() As Integer
		Get
			Return m_order
		End Get
		Set(ByVal Value As Integer)
			m_order = Value
		End Set
	End Property

    Private m_parents() As MenuNode
    ''' <summary>
    ''' With IsNullable False, Nothing entries in the Parents array are left out of the serialized
    ''' list instead of appearing as nil items.
    ''' </summary>
    <System.Xml.Serialization.XmlArrayItemAttribute(IsNullable:=False)> _
    Public Property Parents() As MenuNode()
        Get
            Return m_parents
        End Get
        Set(ByVal Value As MenuNode())
            m_parents = Value
        End Set
    End Property

	#Region " Initialise "
	''' <summary>
	''' If the source is Nothing, the method returns and no property changes. Otherwise it copies
	''' IsPresentInMenu, Level, Name, Order and Type from the source. It resets DisplayName,
	''' HiliteSettings and Tooltip to "" and recomputes Orientation and Layout. ImageURL and Parents
	''' are not touched.
	''' </summary>
	Friend Sub Initialise(ByVal tctrl As MenuInfo)
		Dim _TCtrl As MenuInfo = tctrl
        If IsNothing(_TCtrl) Then
            Exit Sub
        End If

        '___________ Section Element  _________
        Orientation = Me.GetMenuStyle()
        '___________ Section Element  _________
        DisplayName = ""
        '___________ Section Element  _________
        HiliteSettings = ""
        '___________ Section Element  _________
        IsPresentInMenu = _TCtrl.IsPresentInMenu
        '___________ Section Element  _________
        Layout = "..\" & AppInfoSettings.Current.GetOptionString("DefaultMenuLocation", Nothing, "", Cdf.Constants.DeviceSizeEnum.Large)
        '___________ Section Element  _________
        Level = _TCtrl.Level
        '___________ Section Element  _________
        Name = _TCtrl.Name
        '___________ Section Element  _________
        Order = _TCtrl.Order
        ' Orientation must already hold GetMenuStyle's result here. Name was copied from the
        ' source just above, so these names replace it. Any other orientation value keeps the
        ' copied name. For example, "HORIZONTAL" gives "Menu" and "VERTICAL" gives "MenuV".
        If StringUtils.InvariantUCase(Orientation).Equals("HORIZONTAL") Then
            Name = "Menu"
        ElseIf StringUtils.InvariantUCase(Orientation).Equals("VERTICAL") Then
            Name = "MenuV"
        End If
        '___________ Section Element  _________
        Tooltip = ""
        '___________ Section Element  _________
        Type = _TCtrl.Type

    End Sub
#End Region

    ''' <summary>
    ''' The initial "Horizontal" value is always replaced by the MenuStyle option from
    ''' NewAppOptions/WebPageControls, normalized with StringUtils.InvariantUCase. Only when that
    ''' option equals "DefaultToTheme" is the current menu layout's template consulted. In that case
    ''' the result is "Horizontal", or "Vertical" when the template is not horizontal. Any other
    ''' option value, including an unrecognized one, is returned as read.
    ''' </summary>
    Public Function GetMenuStyle() As String
        Dim menuStyle As String = StringUtils.InvariantUCase("Horizontal")
            menuStyle = StringUtils.InvariantUCase(AppInfoSettings.Current.GetOptionString("MenuStyle", "NewAppOptions/WebPageControls", "", Cdf.Constants.DeviceSizeEnum.Large))

            If menuStyle.Equals(StringUtils.InvariantUCase("DefaultToTheme")) Then
                Dim menuBuilder As PredefinedMenuBuilder = New PredefinedMenuBuilder(AppWizardUtils.GetCurrentMenuLayoutFullPath(Cdf.Constants.DeviceSizeEnum.Large, Nothing), "", "", Cdf.Constants.DeviceSizeEnum.Large)
                If Not menuBuilder Is Nothing Then
                    menuStyle = StringUtils.InvariantUCase("Horizontal")
                    If Not menuBuilder.MenuTemplate.IsHorizontalMenu Then
                        menuStyle = StringUtils.InvariantUCase("Vertical")
                    End If
                End If
            End If

        Return menuStyle
    End Function

    ''' <summary>
    ''' Unlike Initialise, this ignores the MenuStyle option and takes orientation straight from the
    ''' current menu template. It also fixes Level at 2 and Order at 10 and sets DisplayName equal
    ''' to Name. HiliteSettings is replaced only when the component defines that property; otherwise
    ''' the earlier value stays.
    ''' </summary>
    Public Sub Initialize(ByVal component As Cdf.ComponentAttributeGroup)
        ' Any exception is swallowed. Properties assigned before the failing step keep their new
        ' values, and later ones keep whatever they held before the call.
        Try
            Name = component.GetAttribute("Name", Nothing)
            DisplayName = Name
            If component.IsPropertyExists("HiliteSettings", True) Then
                HiliteSettings = component.GetPropertyString("HiliteSettings", True, Nothing)
            End If
            If Not SharedUtils.IsModernFamily() Then
                ImageURL = "../Images/MLMBullet2.gif"
            Else
                ImageURL = ""
            End If
            IsPresentInMenu = True

            Layout = "..\" & AppInfoSettings.Current.GetOptionString("DefaultMenuLocation", Nothing, "", Cdf.Constants.DeviceSizeEnum.Large)
            Level = 2
            Order = 10
            Orientation = StringUtils.InvariantUCase("Horizontal")
            Dim menuBuilder As PredefinedMenuBuilder = New PredefinedMenuBuilder(AppWizardUtils.GetCurrentMenuLayoutFullPath(Cdf.Constants.DeviceSizeEnum.Large, Nothing), "", "", Cdf.Constants.DeviceSizeEnum.Large)
            If Not menuBuilder Is Nothing Then
                If Not menuBuilder.MenuTemplate.IsHorizontalMenu Then
                    Orientation = StringUtils.InvariantUCase("Vertical")
                End If
            End If

        Catch exc As Exception
        End Try
    End Sub
End Class
End Namespace
