#Region "Imports"

Imports System.Management
Imports System.IO
Imports System.ComponentModel
Imports System.Xml

Imports GalvaVik.Designer.Cdf.Constants
Imports System.Xml.Serialization
Imports System.Runtime.Serialization.Formatters.Binary
Imports CommonSupport.ZaphodsLib
Imports ExpandableGrid
Imports System.Runtime.InteropServices

#End Region

Namespace Global.GalvaVik.Designer
Partial Public Class AppInfoSettings

    ' include extra code here to add functionality beyond that which is in the Designer auto-generated class

    ' Note that OptionValueAttribute is defined in this section of the partial class
    ' while the various OptionValue properties are defined in AppInfoSettings.Designer.vb

    <System.AttributeUsage(AttributeTargets.Property), _
  ComVisibleAttribute(True)> _
    Public NotInheritable Class OptionValueAttribute
        Inherits Attribute


#Region "ReadOnly Properties"

        ''' <summary>
        ''' The three values are fixed by the constructor and exposed read-only, so what reflection
        ''' reads from an OptionValue property is exactly what its declaration passed in.
        ''' </summary>
        Private _option As String
        Public ReadOnly Property [Option]() As String
            Get
                Return _option
            End Get
        End Property


        Private _default As String
        Public ReadOnly Property [Default]() As String
            Get
                Return _default
            End Get
        End Property


        Private _appliesToDeviceSize As DeviceSizeEnum
        Public ReadOnly Property AppliesToDeviceSize() As DeviceSizeEnum
            Get
                Return _appliesToDeviceSize
            End Get
        End Property

#End Region

        ''' <summary>
        ''' Leaving default as Nothing marks an option with no default, which GetOptionDefault turns
        ''' into an exception. appliesToDeviceSize defaults to All, meaning the option is valid for
        ''' every device size.
        ''' </summary>
        Public Sub New(ByVal [option] As String, _
                    Optional ByVal [default] As String = Nothing, _
                    Optional ByVal appliesToDeviceSize As DeviceSizeEnum = DeviceSizeEnum.All)

            _default = [default]
            _option = [option]
            _appliesToDeviceSize = appliesToDeviceSize

        End Sub

    End Class

#Region "Methods whose purpose is to find the access to the OptionValueAttribute"


    ''' <summary>
    ''' Use reflection to get the Default Value from the OptionValue.  Requires that the OptionValue
    ''' have a default value, otherwise and exception will be thrown.
    ''' </summary>
    ''' <param name="optionName">name of the OptionValue property, without the "OptionValue_" part</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Shared Function GetOptionDefault(ByVal optionName As String, Optional ByVal deviceSize As DeviceSizeEnum = DeviceSizeEnum.All) As String

        ' GetProperty with only a name matches case-sensitively, so optionName must match the
        ' property spelling after the "OptionValue_" prefix exactly, e.g. "IsCorsSupportEnabled"
        ' for OptionValue_IsCorsSupportEnabled. An unknown name throws.
        Dim propertyInfo As Reflection.PropertyInfo = GetType(AppInfoSettings).GetProperty("OptionValue_" & optionName)
        If propertyInfo Is Nothing Then
            Throw New ApplicationException("unknown optionName=" & optionName)
        End If

        Dim optionAttribute As OptionValueAttribute = GetOptionAttribute(propertyInfo)
        ' An option tied to one device size is refused for any other size. An option marked All
        ' passes whatever size is asked for, including the default All.
        If Not optionAttribute.AppliesToDeviceSize = DeviceSizeEnum.All AndAlso optionAttribute.AppliesToDeviceSize <> deviceSize Then
            Throw New ApplicationException(String.Format("optionName='{0}' does not apply to DeviceSize='{1}'", optionName, deviceSize))
        End If

        ' Only Nothing counts as having no default; an empty string default is returned as is.
        If optionAttribute.Default Is Nothing Then
            Throw New ApplicationException(String.Format("optionName='{0}' does not have a default value", optionName))
        End If

        Return optionAttribute.Default

    End Function

    ''' <summary>
    ''' Use reflection to get the DefaultAttribute for the given propertyInfo property for an optionValue from this AppInfoSettings class 
    ''' </summary>
    ''' <param name="propertyInfo">property to query.  must both be from an OptionValue of this class and have a DefaultAttribute</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Shared Function GetOptionAttribute(ByVal propertyInfo As Reflection.PropertyInfo) As OptionValueAttribute

        ' With inherit True, inherited declarations are searched as well. The array is empty when
        ' the property carries no OptionValueAttribute, and indexing element 0 then throws instead
        ' of returning Nothing.
        Dim valueListAttributes() As System.Attribute = _
            DirectCast(propertyInfo.GetCustomAttributes(GetType(OptionValueAttribute), True), System.Attribute())
        Return CType(valueListAttributes(0), OptionValueAttribute)

    End Function
#End Region


    ''' <summary>
    ''' for find-usages use only
    ''' these should match the strings used for generating OptionValue properties.
    ''' </summary>
    ''' <remarks></remarks>
    Private Enum OptionValueNames
        ''' <summary>
        ''' UnspecifiedName must stay first. Every loop here skips it by value, and the shared
        ''' constructor drops index 0 when building Names. The other members become property names
        ''' through ToString, so each must spell an OptionValue_ property exactly.
        ''' </summary>
        UnspecifiedName
        OptionValue_MaximumNumberUserLinksElements
        OptionValue_IsCorsSupportEnabled
        OptionValue_WebsiteTimeZoneCorrectionFactor
    End Enum

    ''' <summary>
    ''' can't use this at the present time because my find-usage produces zero when using this technique
    ''' </summary>
    ''' <remarks></remarks>
    Private Shared ReadOnly Names() As OptionValueNames

    Shared Sub New()

        Dim values As Array = [Enum].GetValues(GetType(OptionValueNames))
        If values.Length < 2 Then
            ReDim Names(0)
        Else
            ' ReDim takes an upper bound, so length minus two gives one slot fewer than the enum
            ' has, which leaves room for every name except UnspecifiedName. Four enum values give
            ' three names.
            ReDim Names(values.Length - 2)
        End If
        
        ' Copying starts at source index 1, which is why UnspecifiedName has to be the first
        ' member.
        Array.Copy(values, 1, Names, 0, Names.Length)


    End Sub


    ''' <summary>
    ''' Use reflection to create a hashtable for the name of options in this class that have cdf Default values, 
    ''' adding all values found that have a cdf Default value.  Do so either for all the MobileFormFactors
    ''' or only the given mobileFormFactor.
    ''' </summary>
    ''' <param name="overrideFormFactor"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Shared Function GetCdfOptions(ByVal overrideFormFactor As String) As Hashtable

        ' Nothing means "use the current app type". A mobile current type is refused with a
        ' message box and an exception, so callers that want mobile values must pass the form
        ' factor explicitly.
        If overrideFormFactor Is Nothing Then
            overrideFormFactor = AppInfo.GetCurrentAppType()
            If overrideFormFactor = AppInfo.APPTYPE_MOBILE Then
                MsgBox("Should not be getting CDF Options for the Current MobileFormFactor.  Make us specify explicit MobileFormFactor")
                Throw New ApplicationException("Should not be getting CDF Options for the Current MobileFormFactor.  Make us specify explicit MobileFormFactor")
            End If
        End If

        ' Named app types are mapped to their standard mobile size first, so the device size
        ' comparison below works on the same kind of value.
        If MobileFormFactorCatalog.IsLegalNamedAppType(overrideFormFactor) Then
            overrideFormFactor = MobileFormFactorCatalog.GetStandardMobileSize(overrideFormFactor)
        End If

        ' verify that no two option names differ only by case
        For Each option1 As OptionValueNames In System.Enum.GetValues(GetType(OptionValueNames))
            ' Two members that differ only in case abort the whole call with an assert and an
            ' exception. Adding such a name therefore breaks every caller of GetCdfOptions, not
            ' just lookups of that option.
            If option1 = OptionValueNames.UnspecifiedName Then
                Continue For
            End If
            Dim option2 = OptionValueNames.UnspecifiedName
            For Each option2 In System.Enum.GetValues(GetType(OptionValueNames))
                If option2 = OptionValueNames.UnspecifiedName OrElse option2 = option1 _
                    OrElse Not String.Equals(option1.ToString, option2.ToString, StringComparison.OrdinalIgnoreCase) Then
                    Continue For
                End If
                Debug.Assert(False, "rename " & option1.ToString & " to " & option2.ToString)
                Throw New ApplicationException("rename " & option1.ToString & " to " & option2.ToString & " - error-code 1452063251")
            Next
        Next

        Dim cdfOptionNames As New Hashtable

        For Each optionvalueName As OptionValueNames In System.Enum.GetValues(GetType(OptionValueNames))
            If optionvalueName = OptionValueNames.UnspecifiedName Then
                Continue For
            End If

            ' The prefix is stripped to get the short option name, e.g.
            ' OptionValue_WebsiteTimeZoneCorrectionFactor becomes WebsiteTimeZoneCorrectionFactor.
            ' That name is then combined with the device size into the public cdf name.
            Dim [option] = optionvalueName.ToString.Substring("OptionValue_".Length)
            Dim propertyInfo As Reflection.PropertyInfo = GetType(AppInfoSettings).GetProperty(optionvalueName.ToString)

            If Not propertyInfo.IsSpecialName Then
                Continue For
            End If

            Dim optionAttribute As OptionValueAttribute = GetOptionAttribute(propertyInfo)

            If optionAttribute Is Nothing Then
                Throw New ApplicationException("Could not find custom attribute for option: " & [option] & " - error-code 1452181340")
            End If

            Dim mobileFormFactor As String = optionAttribute.AppliesToDeviceSize

            ' skip if it doesn't apply to the given MobileFormFactor
            If mobileFormFactor <> DeviceSizeEnum.All AndAlso mobileFormFactor <> overrideFormFactor Then
                Continue For
            End If

            If mobileFormFactor = DeviceSizeEnum.All Then
                Throw New ApplicationException("error-code 1452180415")
            End If
            Dim cdfName = Cdf.Constants.MakePublicCdfName(mobileFormFactor, [option])

            ' ok, this is a cdfOption, now find out if it has a default value
            cdfOptionNames(cdfName) = optionAttribute.Default

        Next optionvalueName

        Return cdfOptionNames
    End Function

    ''' <summary>
    ''' compare the values of the AppInfoSettings in this object with the legacy default values as represented by the MobileFormFactors
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub RepairLegacyCdfOptions()

        ' IsLegacyCdfOptions always returns False, so as written this never reaches
        ' SetCdfOptionDefaults.
        If IsLegacyCdfOptions() Then
            SetCdfOptionDefaults()
        End If

    End Sub

    ''' <summary>
    ''' necessary for BinaryFormatter implement ISerializable
    ''' </summary>
    ''' <param name="si"></param>
    ''' <param name="context"></param>
    ''' <remarks></remarks>
    Protected Sub New(ByVal si As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext)
        'Property Constructor
        MyBase.New(si, context)
    End Sub

    ''' <summary>
    ''' Returning False unconditionally keeps RepairLegacyCdfOptions from resetting any option
    ''' values.
    ''' </summary>
    Public Function IsLegacyCdfOptions() As Boolean

        ' Ticket # 8963 requires that we remove the capabilities represented by the mobile 
        ' form factors, so the CDF options are never treated as legacy options.
        Return False

    End Function

    ''' <summary>
    ''' Set ALL the mobilePhone (public) cdfOptions whose(private) optionValue
    ''' HasDefaultValue to that default value
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub SetCdfOptionDefaults()

        ' Only phone-size options are gathered and written; other device sizes are left untouched.
        Dim cdfOptionNames As Hashtable = GetCdfOptions(DeviceSizeEnum.phone)

        For Each cdfOptionName As String In cdfOptionNames.Keys

            Dim value As String = cdfOptionNames(cdfOptionName)

            ' setting the cdfOption is allowed, as of AppInfoSettings version=11

            ' first determine the minimum value of AppInfoSettings version that contains the default required by our CDF
            Dim cdfMinimumAppInfoSettingsVersion As System.Version = AppInfo.GetMinimumAppInfoSettingsVersion(cdfOptionName)
            Debug.Assert(cdfMinimumAppInfoSettingsVersion IsNot Nothing)

            ' Options whose minimum version is below 9.0 have no cdf default to apply and are
            ' skipped.
            If cdfMinimumAppInfoSettingsVersion < FIRST_VERSION_SUPPORTING_CDFOPTIONS Then
                ' no default defined before this version
                Continue For
            End If

            ' next determine the actual AppInfoSettings version used by this AppInfoSettings object

            ' if the object is too old to have a version, ignore it
            If Me.Version Is Nothing Then
                ' An object with no Version cannot be compared with the option's minimum version,
                ' so it is skipped. The assert expects that no previous version exists either.
                Debug.Assert(String.IsNullOrEmpty((DirectCast(Me, Configuration.ApplicationSettingsBase)).GetPreviousVersion(Cdf.Constants.AppInfoVersion).ToString))
                Continue For
            End If

            ' An option that first appears in a later version than this object's is not written.
            ' Older settings therefore never receive defaults introduced after their version.
            If cdfMinimumAppInfoSettingsVersion > Me.Version Then
                ' default defined too late for the version of this AppInfoSettings object
                Continue For
            End If

            ' only set it if no value is set
            If Not String.IsNullOrEmpty(Me.Item(DeviceSizeEnum.phone, cdfOptionName, cdfMinimumAppInfoSettingsVersion)) Then
                ' A non-empty existing value is kept; only missing values are filled with the
                ' default.
                Continue For
            End If

            ' set the value in this object
            If Not SetOption(cdfOptionName, cdfMinimumAppInfoSettingsVersion, Nothing, value, DeviceSizeEnum.phone) Then
                MsgBox("Severe internal error.  Could not set option " & cdfOptionName)
                Throw New ApplicationException("Severe internal error.  Could not set option " & cdfOptionName & " - error-code 1452181119")
            End If

        Next cdfOptionName

    End Sub

    Private Sub RemoveCompatibilityOptions()

        ' we assume here that no one is interested in this file from before AppInfoSettings version 8 (including mAdvisor work)
        If Version.CompareTo(Cdf.Constants.FIRST_CDF_CONVERSION_VERSION) < 0 Then
            ChangeVersion(Cdf.Constants.FIRST_CDF_CONVERSION_VERSION, False)
        End If

        '9.0 is the first version that recorded the migration of CdfOptions to the AppInfoSettings file.
        '9.1 is the last version that recorded the design decision that dealing with MobileFormFactors 
        ' in addition to CdfOptions might result in confusing the two different 
        ' concepts.  As of 9.1, all configurable designer mobileFormFactor options are kept in CdfOptions
        ' in the next set are the settings from 9.2 and after, where the OptionValue names are changed for clarity 
        ' both in name and in value (no longer have a mobilePrefix).  

    End Sub

    ''' <summary>
    ''' First version that supports CdfOptions
    ''' </summary>
    ''' <remarks></remarks>
    Private Shared ReadOnly FIRST_VERSION_SUPPORTING_CDFOPTIONS As New System.Version(9, 0)

    ''' <summary>
    ''' Version at which design decision was repudiated, in favor of separating
    ''' MobileFormFactors from CdfOptions
    ''' </summary>
    ''' <remarks></remarks>
    Private Shared ReadOnly LAST_PRECDFOPTIONS_VERSION As New System.Version(9, 1)


    ''' <summary>
    ''' Assigning Version goes through ChangeVersion with copy False instead of storing the value
    ''' here, so setting it runs the option migration.
    ''' </summary>
    Public Overrides Property Version() As System.Version
        Get
            Return MyBase.Version
        End Get
        Set(ByVal value As System.Version)
            ChangeVersion(value, False)
        End Set
    End Property

    ''' <summary>
    ''' This is evaluated once when the type is first used; later changes to the value AppInfo
    ''' reports are not seen.
    ''' </summary>
    Private Shared ReadOnly currentAppInfoSettingsVersion As System.Version = AppInfo.GetCurrentAppInfoSettingsVersion()

    ''' <summary>
    ''' 
    ''' Change the option keys (optionValues) to be compatible with the AppInfoSettings version of the parameter
    '''   changes to the option keys (optionValues) changes from the precedor that were accompanied by the change in version number, that is
    ''' <p></p>
    ''' Handles only setting the options where the version supports the option
    ''' </summary>
    ''' <param name="newVersion">the version number we want to be compatible with</param>
    ''' <param name="copy">whether to remove all the "precedor" optionValues</param>
    ''' <remarks></remarks>
    Public Sub ChangeVersion(ByVal newVersion As System.Version, ByVal copy As Boolean)

        ' To add a new Option Value, do the following:
        ' Define a property OptionValue_* of the right type in this partial class
        ' If there is no change to the version number, then you have finished defining the option.
        '  If the file does not have a value for this option, then the default value is used (and
        '  the file will have a value after the file is next saved)
        '  
        '
        ' On the other hand, if you determine that you wish to change the file to
        ' have a value (in other words to get the property value to change), do the following:
        ' To be on the safe side, establish a unit test to test the option after your change 
        '   -- your goal is to have the App.config property change.
        ' To get the property value to change programatically when the option was not previously
        ' set in the config file, you must call option.Value = "mynewValueForMyOption" and then
        ' call me.Save()
        ' If you have such a set of statements in your ChangeVersion function then you should Debug.Assert(False)
        ' at the end of your unit test after calling me.ChangeVersion(currentAppInfoSettingsVersion, copy:=False)
        ' Either 
        '    (a) don't define the option at all (it will default in code anyway), 
        ' or (b) just test the default value after a read of the config file 
        ' or (c) add a way to cause you do change the value (the wrong answer!!!!)

        ' User LinksElements Option Values

        ' #UserLinksElements is special option.  There should be NO PageFlow files if V9.1 or older
        If newVersion = AppInfo.GetOrderedOptionValue(OptionValueNames.OptionValue_MaximumNumberUserLinksElements).Version Then

            ' When the target version is the one at which MaximumNumberUserLinksElements changed,
            ' only that option is handled. The method then exits without the general loop or
            ' RemoveCompatibilityOptions.
            Dim mlevelUserOption = GetOption(OptionValueNames.OptionValue_MaximumNumberUserLinksElements)
            Dim requiredDefault = mlevelUserOption.GetCdfValue
            Debug.Assert(requiredDefault = DetectMaximumNumberUserLinksElements_Default())

            ' Passing False skips the early return for 9.0 and 9.1, so the page flow file on disk
            ' is always read here.
            Dim level = DetectMaximumNumberUserLinksElements(False)
            ' A missing page flow file makes the detection return Nothing, which compares unequal
            ' to the default name. That case therefore also enters this branch unless this is the
            ' first version.
            If level <> requiredDefault AndAlso Not IsFirstVersion(Version) Then

                ' if the  value is anything but UserLinksElementsDefault, and we are downgrading to 9.1,
                ' then we need to create new pageflow file for each file saved.  The following  
                ' creates a trigger to do exactly that when the page is saved

                        Static triggerChanged As Boolean
                        ' A Static local keeps its value between calls on this instance, so once
                        ' set the flag stays True.
                        triggerChanged = True

                ' if this pageflow strategy is not converted to Product Strategy code, then we should always change the trigger, if the value changed for the OptionValue
                '  now set the value to requiredDefault.  Set the value only if the resulting value is the desired value and it has changed
                ' (if the value is already the desired value, then there was no change)
                If Not copy AndAlso level <> requiredDefault AndAlso SetOption(OptionValueNames.OptionValue_MaximumNumberUserLinksElements, newVersion, Nothing, requiredDefault) Then

                End If

                Debug.Assert(triggerChanged)

            End If
            MyBase.Version = newVersion
            Exit Sub

        End If

        ' New Boolean is False. The first loop iteration that needs cdfOptionNames fetches them,
        ' and later iterations reuse the same table.
        Dim GetCdfOptionsHasBeenCalledByMyself = New Boolean

        Dim cdfOptionNames As Hashtable

        ' the change of version 9.2 picked up this change to IsCorsSupportEnabled that was actually made in version 5.2
        If newVersion = AppInfo.GetOrderedOptionValue(OptionValueNames.OptionValue_IsCorsSupportEnabled).Version Then
            ' the table should have a foreign key column and the flow option should be enabled during page browsing.
            Dim corsOption = GetOption(OptionValueNames.OptionValue_IsCorsSupportEnabled)
            ' The CORS option is rewritten when this object is at its first version, when the
            ' stored option is older than the target, or when copying. The inner check then writes
            ' only when not copying, so a copy leaves the option unchanged.
            If IsFirstVersion(Me.Version) OrElse corsOption.Version.CompareTo(newVersion) < 0 OrElse copy Then
                If Not corsOption.IsConditionalUnchanged(copy:=copy) Then

                    If Not copy Then
                        Dim signifigantChange = SetOption(OptionValueNames.OptionValue_IsCorsSupportEnabled, newVersion, Nothing, corsOption.Value)
                    End If


                End If
            End If
        End If

        ' determine if we need to change each cdfOption and change the ones below the given version 
        ' ( NOTE: changes of the cdfOptions in this section MUST have accompanying CdfOptionsCompatibility tests, in succession
        For Each optionValueName As OptionValueNames In System.Enum.GetValues(GetType(OptionValueNames))

            ' Don't include the different mobile form factor values in the conversions covered by AppInfoSettings version numbers.
            If optionValueName.ToString.Contains("Mobile") Then
                ' 9004 added a different, better way of producing the different mobile form factor values
                Continue For
            End If

            Dim [option] As String
            Dim mobileFormFactor As String
            Dim cdfName As String
            Dim cdfOptionVersion As System.Version

            ' EnableQueryStringPassing and other options should appear in the switch statements in the 
            ' *(copy)() called from ChangeVersion(copy) when appropriate 

            Select Case optionValueName
                Case OptionValueNames.UnspecifiedName
                    ' UnspecifiedName is no option and has no property behind it.
                    Continue For

                Case Else

                    ' only get the cdfOptionNames at most once  (The first time we need to determine the 
                    ' appropriate cdfOptionName)
                    If Not GetCdfOptionsHasBeenCalledByMyself Then
                        GetCdfOptionsHasBeenCalledByMyself = True
                        ' GetCdfOptions(Nothing) uses the current app type and throws when that
                        ' type is mobile. ChangeVersion therefore cannot get past this point for a
                        ' mobile current app type.
                        cdfOptionNames = GetCdfOptions(Nothing)
                    End If

                    ' Same prefix stripping as in GetCdfOptions, so the public cdf name built
                    ' below matches the keys of cdfOptionNames.
                    [option] = optionValueName.ToString.Substring("OptionValue_".Length)
                    Dim propertyInfo As Reflection.PropertyInfo = GetType(AppInfoSettings).GetProperty(optionValueName.ToString)
                    If Not propertyInfo.IsSpecialName Then
                        Continue For
                    End If
                    Dim optionAttribute As OptionValueAttribute = GetOptionAttribute(propertyInfo)

                    If optionAttribute Is Nothing Then

                        If Not cdfOptionNames.ContainsKey([option]) Then
                            ' nothing to worry about, cdfOptions didn't change
                            Continue For
                        End If

                        Throw New ApplicationException("Could not find custom attribute for option: " & [option] & " - error-code 1452181341")
                    End If

                    mobileFormFactor = optionAttribute.AppliesToDeviceSize

                    ' some options may not apply to all FormFactors
                    If Not MobileFormFactorCatalog.IsLegalFormFactorNumber(mobileFormFactor) Then
                        Throw New ApplicationException("invalid MobileFormFactor='" & mobileFormFactor & "' in optionValue='" & optionValueName.ToString & "'")
                    End If

                    ' Options whose public cdf name is not among cdfOptionNames are skipped by the
                    ' check that follows.
                    cdfName = Cdf.Constants.MakePublicCdfName(mobileFormFactor, [option])

                    ' identify whether AppInfoSettings version "option" name change affects this cdfOption
                    If Not cdfOptionNames.ContainsKey(cdfName) Then
                        ' nothing to worry about, cdfOptions didn't change
                        Continue For
                    End If

                    ' now determine what version of AppInfoSettings made changes affecting this option
                    Dim appInfoVersionOfCdfOption As System.Version = Cdf.Constants.GetMinimumOptionValueVersion(cdfName, allowMissingVersion:=False)
                    cdfOptionVersion = AppInfo.GetMinimumAppInfoSettingsVersion(cdfName)
                    ' Equal versions from both sources mean there is nothing to migrate for this
                    ' option.
                    If appInfoVersionOfCdfOption IsNot Nothing AndAlso appInfoVersionOfCdfOption.Equals(cdfOptionVersion) Then
                        ' there is no compatiblity problem with this cdfOption
                        Continue For
                    End If

                    Dim optionPropertyInfo = Cdf.Constants.GetCdfPropertyInfo(cdfName)

                    ' An unset option-value version together with a cdf version of 9.1 or earlier
                    ' falls through to the migration steps below. Otherwise, cdf versions below
                    ' the first conversion version are skipped and any other mismatch throws.
                    If appInfoVersionOfCdfOption Is Nothing AndAlso cdfOptionVersion <= LAST_PRECDFOPTIONS_VERSION Then
                        ' if appInfoVersionOfCdfOption is not set, then the design decision that created 
                        ' the mismatch had already been made.  Continue onl if the design decision was to leave the cdfOptions behind
                        ' when AppInfo.version is 9.2 (or higher)
                    Else
                        If cdfOptionVersion < Cdf.Constants.FIRST_CDF_CONVERSION_VERSION Then
                            ' CdfOptions that relate cdfOptions correctly were not created until 
                            ' version=Cdf.Constants.FIRST_CDF_CONVERSION_VERSION
                            Continue For
                        End If


                        Throw New ApplicationException("Mismatch found between AppInfoSettings version and CdfOptions version. " _
                        & "  option='" & [option] & "' AppInfoSettings version= " & cdfOptionVersion.ToString _
                         & "  CdfOption version= " _
                         & If(appInfoVersionOfCdfOption Is Nothing, " unset", appInfoVersionOfCdfOption.ToString))

                    End If

            End Select


            ' if you get here then you found an "option" that MIGHT have changed between the two versions and we will 
            ' either not set it (if it is the same as the precedor) 
            ' or convert it to the designer default (the value it would have had if setting had not been made for the old version) 
            ' Let's define:
            ' "old"Cdf.Default = the default value for the CdfOption in the current cdfFile
            ' "old"option = the Value of the CDFOption in the current cdfFile (may be Nothing)
            ' "old"DesignerDefault = the value for the option that the designer would have before the first time that a value defined in the cdfFile for the given option
            ' "newDesignerDefault" = the value for the option that the designer would have as the default value for the option at the end of this procedure
            ' "newDesignerOption" = the value for the option that you want as a result of this procedure
            ' NOTE: it is conceivable that , in the future, we may want to Deprecate designer Default options, but this should be done very carefully
            ' e.g.WebsiteTimeZoneCorrectionFactor (select entry within the Option value), by the time designer default variable is fully deprecated.
            Dim optionValue = GetOption(OptionValueNames.OptionValue_WebsiteTimeZoneCorrectionFactor)
            Debug.Assert(optionValue.GetCdfValue.ToString = "Nothing")

            ' be sure default is set (for newDesignerDefault), no matter what happens with the other option
            ' Does not work for non-string options
            Dim result = SetOption(cdfName, cdfOptionVersion, Nothing, cdfOptionNames(cdfName), mobileFormFactor)
            Debug.Assert(result = False)

            ' "Be sure to migrate the precedor old option"
            ' we need to copy the option from an MobileFormFactor file only for those development preview machines that have files from an early development branch that contained a different value when they converted their application to the trunk for deployment.
            ' the remaining clients who were using MobileFormFactors did not have their values changed.
            Dim cdfOption = Cdf.Constants.GetCdfOption(cdfName)
            Debug.Assert(cdfOption IsNot Nothing AndAlso cdfOption.HasDefaultValue)

            ' "to be sure"  is that the value needed with (cdfOption.version) can be obtained from here and is similar in style to
            ' what will be needed in the future
            If cdfOptionVersion Is Nothing OrElse cdfOptionVersion < Cdf.Constants.FIRST_CDF_CONVERSION_VERSION Then
                ' don't bother with this cdfOption since the euvaluation above said it didn't change.
            Else
                Debug.Assert(String.IsNullOrEmpty(Me.Item(DeviceSizeEnum.phone, [option])))
            End If

            ' if "value" is set in the current cdfFile, and it does NOT match the newDesignerDefault then 
            '   keep the current option in the file (change nothing)
            ' otherwise, SET the value of the old option to the newDesignerDefault
            ' 
            '   The idea here is to:
            '      set the old option value to the old designer default (make no change in behavior for app, 
            '          except when the new designer default is not a legal value (bad file))
            '      allow the designer to change values later without affecting the app as long as the user 
            '         saves the file only from the designer.
            Dim newDesignerDefault As String = cdfOptionNames(cdfName)
            Dim newDesignerOption As String = Nothing

            ' there is nothing in the AppInfoSettings to worry about, since the option has never been defined.  
            ' Just get the default from the cdfOption
            Dim ovalue As String = optionValue.GetCdfValue
            newDesignerOption = cdfOption.Value.ToString

            ' Now if optionValueVersion is not the same as appInfoSettingsVersuon, then
            ' we need to verify consistency between the optionValue xml and the code (cdfOptions),
            '   it is actually not important for this purpose (migration), but it is a good idea
            '   that we be sure that we are migrating to the exactly correct default, as defined 
            '   in the code
            ' we should avoid this for first time conversions 
            ' since the design decision was forgotten by this time

            'check to be sure the default has  not been modified out from under us by subversion
            ' they should be the same
            If Not String.Equals(optionValue.GetCdfValue.ToString, cdfOptionNames(cdfName)) Then
                ' The default from the settings and the default from code must agree. A difference
                ' stops the migration with an assert, a message box and an exception.
                Debug.Assert(False)
                MsgBox("default=" & cdfOptionNames(cdfName) & vbCrLf & "code=" & optionValue.GetCdfValue.ToString)
                Throw New ApplicationException("Severe internal error.  Designer default value for option " & cdfName & " is different between the app.config and the AppInfo.vb files")
            End If

        Next optionValueName

        MyBase.Version = newVersion

        ' now that we are done with setting the OptionValue that has changed because of changes in AppInfoSettings version, remove default settings that we use the version number to group copmpatibility of the present set of values with particular versions.  
        RemoveCompatibilityOptions()

    End Sub

    Public Sub Copy(ByVal targetVersion As System.Version)

        ' The assert flags same-version calls in debug builds; release builds return below without
        ' any change.
        Debug.Assert(targetVersion <> Me.Version)
        ' Don't bother doing anything if we are converting to the same version
        If targetVersion = Me.Version Then
            Exit Sub
        End If


        ' copy True makes ChangeVersion skip the SetOption writes guarded by Not copy.
        ChangeVersion(targetVersion, copy:=True)

    End Sub

    ' short-term (first)
    ''' <summary>
    ''' user LinksElements is a legacy compiler option.  The Last 9.1 version supports four different
    ''' responses for this option, while all subsequent versions support only one (Default) value
    ''' </summary>
    Private Enum UserLinksElementsOptions
        ''' <summary>
        ''' The member names double as stored text, so renaming a member changes the value that is
        ''' written and compared. UserLinksElementsDefault.ToString is the default returned further
        ''' down.
        ''' </summary>
        Value_BACK
        Value_INDEX_TO_BACK
        Value_INDEX_TO_INDEX
        Value_INDEX_TO_BACK_INCLUDE_LINK_TO_SELF
        UserLinksElementsDefault

    End Enum

    ' short-term (first)
    ''' <summary>
    '''  check to see if the current file has pageFlow files (actually only one)
    ''' </summary>
    ''' <param name="productStrategy">return the productStrategy as suggested by the pageFlowFiles</param>
    ''' <returns>whether a non-default Value for the pageFlowFiles is set (causes all pageFlowFiles to be duplicated for the specific property)</returns>
    ''' <remarks>
    ''' this procedure is run every time the value "9.1" is set for VERSION, with the property
    ''' lastVERSION9x = "9.1".  (Procedure only runs once).
    ''' </remarks>
    Private Function DetectMaximumNumberUserLinksElements(ByVal productStrategy As Boolean) As String

        ' With productStrategy True at 9.0 or 9.1, the default is returned without reading any
        ' file.
        If productStrategy AndAlso (Version = FIRST_VERSION_SUPPORTING_CDFOPTIONS OrElse _
             Version = LAST_PRECDFOPTIONS_VERSION) Then
            Return DetectMaximumNumberUserLinksElements_Default()
        End If

        ' Page flow files are looked for beside the config file in the application base directory.
        Dim appFile = System.AppDomain.CurrentDomain.BaseDirectory & File.AppConfigFile
        Dim directoryName = Path.GetDirectoryName(appFile)

        ' there should be (one or) zero of these, but if there is more than one, worry only about the least default valued one and only comments on that file (in case the user has renamed it somehow).  In other words, don't create a pageflow file since all values are default.  If you wanted to determine the default value of another folder, use logic that returned the least default valued response to this call.  

        ' otherwise we can assume that we only have one file here
        Dim files = Directory.GetFiles(directoryName, "*" & DesignHTMLPageSingleton.PAGEFLOWFILEEXTENSION)

        ' No page flow file gives Nothing, not the default name.
        If files.Length = 0 Then
            Return Nothing
        End If
        ' Only the first returned file is read when several exist, and Directory.GetFiles does not
        ' guarantee an order.
        Debug.Assert(files.Length = 1)

        Dim targetPageFlowValue = DesignHTMLPageSingleton.GetPageFlowValueFromFile_NoSideEffect(files(0))

        ' The empty Case bodies keep the four recognised values unchanged. Any other value,
        ' including Nothing, ends up as Nothing.
        Select Case targetPageFlowValue
            Case LINKSELEMENTPAGEFLOWVALUE_INDEX_TO_BACK
            Case LINKSELEMENTPAGEFLOWVALUE_INDEX_TO_BACK_INCLUDE_LINK_TO_SELF
            Case LINKSELEMENTPAGEFLOWVALUE_BACK
            Case LINKSELEMENTPAGEFLOWVALUE_INDEX_TO_INDEX
            Case Else
                ' request deletion of all files, since value was invalid (didn't exist, 
                ' to be precise)
                targetPageFlowValue = Nothing
        End Select

        ' It is important to note that attempt to create the default level, 
        ' when setting the error level, will NOT result in a successful creation of the level default (UserLinksElements) even if it doesn't already exist.
        Return targetPageFlowValue

    End Function


    Private Shared Function DetectMaximumNumberUserLinksElements_Default() As String
        ' Returns the enum member name, i.e. the text "UserLinksElementsDefault".
        Return UserLinksElementsOptions.UserLinksElementsDefault.ToString()
    End Function

#Region "user overrideable customized access to AppInfoSettings --> getting"

    ''' <summary>
    ''' This returns the Default value for the aforementioned setting, irrespective of MobileFormFactor
    ''' (Public version only)
    ''' </summary>
    ''' <param name="option"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Overloads Function [Default](ByVal [option] As String) As String
        ' Passes DeviceSizeEnum.All, so an option restricted to one device size throws here.
        Return GetOptionDefault([option])
    End Function

    ''' <summary>
    ''' Returns the default value of the given cdf singleton.
    ''' </summary>
    ''' <param name="cdfSingleton"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Overloads Function [Default](Of DeviceSize As {New, Cdf.Constants.ICdfConst(Of DeviceSize), _
                               Cdf.DeviceSize(Of DeviceSize)})(ByVal cdfSingleton As DeviceSize) As String
        Return cdfSingleton.DefaultValue
    End Function

    ''' <summary>
    ''' an accessor for a given HasDefaultValue option in the AppInfoSettings, possibly assisted z our "store"
    ''' </summary>
    ''' <param name="deviceSize"></param>
    ''' <param name="option"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Overloads Function Item(ByVal deviceSize As DeviceSizeEnum, ByVal [option] As String, _
             Optional ByVal deviceSizeInfo As DeviceSizeInfo = Nothing) As String
        Return Item(deviceSize, [option], Nothing, deviceSizeInfo)
    End Function

    ''' <summary>
    ''' an accessor for a given HasDefaultValue option in the AppInfoSettings, possibly assisted z our "store"
    ''' </summary>
    ''' <param name="deviceSize"></param>
    ''' <param name="option"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Overloads Function Item(ByVal deviceSize As DeviceSizeEnum, ByVal [option] As String, ByVal version As System.Version, _
           Optional ByVal deviceSizeInfo As DeviceSizeInfo = Nothing) As String

        Return ItemStrictDefault_(deviceSize, [option], version, deviceSizeInfo)

    End Function


    ''' <summary>
    ''' an accessor for a given OptionValue in the AppInfoSettings, possibly assisted z our "store"
    ''' </summary>
    ''' <param name="deviceSize"></param>
    ''' <param name="option"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Overloads Function ItemStrictDefault_(ByVal deviceSize As DeviceSizeEnum, ByVal [option] As String, _
        ByVal version As System.Version, Optional ByVal deviceSizeInfo As DeviceSizeInfo = Nothing) As String

        ' The versioned lookup yields an enum value whose name is used as the property name. Every
        ' member reached here must have a matching property, or GetProperty returns Nothing and
        ' the next call throws.
        Dim ovn As OptionValueNames = CType(GetOptionVersionedName(False, deviceSize, [option], version), OptionValueNames)

        Dim getter = Me.GetType().GetProperty(ovn.ToString).GetGetMethod()
        Dim value As String = CType(getter.Invoke(Me, Nothing), String)

        Dim orderedOptionValue = AppInfo.GetOrderedOptionValue(ovn)

        If orderedOptionValue.CdfAppStandardCollection IsNot Nothing Then
            Dim catalog = orderedOptionValue.CdfAppStandardCollection.GetCatalog
            Debug.Assert(Not String.IsNullOrEmpty(catalog.Current.Item.Name))
        End If

        ' if the parameter is not a legal value, then make it a legal value.
        Select Case orderedOptionValue.GetCodeType
            ' Flag values must be exactly one character; Nothing or any other length becomes "0".
            Case Cdf.Constants.CdfOptionType.Flag
                If value Is Nothing OrElse value.Length <> 1 Then
                    value = "0"
                End If
            Case Cdf.Constants.CdfOptionType.Boolean
                If value Is Nothing OrElse (value.Length <> 1 AndAlso Not String.Equals(value, Boolean.FalseString, StringComparison.OrdinalIgnoreCase) AndAlso Not String.Equals(value, Boolean.TrueString, StringComparison.OrdinalIgnoreCase)) Then
                    value = Boolean.FalseString
                End If
        End Select

        Return value

    End Function

#End Region


End Class

End Namespace
