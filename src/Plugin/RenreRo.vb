' Describes the plug-in to the host platform: its id, name, version and the five settings a user
' can enter. It also produces the access control system object that does the actual work. The
' constructor builds the setting definitions once, and ValidateProperties checks submitted
' settings against that list. GenerateAccessControlSystem hands the plug-in id to each new system
' instance, which then applies the settings in SetProperties. Icons and categories are empty
' lists, and Init and Close do nothing.
Imports VideoOS.Platform.AccessControl.Plugin
Imports RenreRo.Managers
Imports VideoOS.Platform
Imports System.Drawing

Namespace Plugin
	Class RenreRo
        Inherits ACPlugin
        'A plug-in needs a unique ID
        Private _id As Guid
        Private _name As String
        Private _icons As New List(Of ACIconInfo)
        Private _categories As New List(Of ACCategoryInfo)
        ''' <summary>
        ''' Filled once in the constructor, then used both for GetPropertyDefinitions and as the
        ''' lookup table in ValidateProperties.
        ''' </summary>
        Private _propertyDefinitions As IEnumerable(Of ACPropertyDefinition)

        ''' <summary>
        ''' Gets the ID of the plug-in
        ''' </summary>
        ''' <value>The ID</value>
        Public Overrides ReadOnly Property Id As Guid
            Get
                Return _id
            End Get
        End Property

        ''' <summary>
        ''' Gets the name of the plug-in
        ''' </summary>
        ''' <value>The name</value>
        Public Overrides ReadOnly Property Name As String
            Get
                Return _name
            End Get
        End Property

        ''' <summary>
        ''' Gets the icon for the plug-in
        ''' </summary>
        ''' <remarks>The icon (Image) should be a 16x16 16 bit bmp.</remarks>
        ''' <value>The icon</value>
        Public Overrides ReadOnly Property Icon As Image
            Get
                Return Nothing
            End Get
        End Property

        ''' <summary>
        ''' Gets the version of the plug-in
        ''' </summary>
        ''' <value>The version</value>
        Public Overrides ReadOnly Property Version As Version
            Get
                ' Read from the assembly metadata on each call, so it follows whatever version the
                ' built assembly carries.
                Return Me.GetType().Assembly.GetName().Version
            End Get
        End Property

        ''' <summary>
        ''' Gets the version of the plug-in as string
        ''' </summary>
        ''' <value>A textual representation of the version</value>
        Public Overrides ReadOnly Property VersionText As String
            Get
                Return Me.GetType().Assembly.GetName().Version.ToString()
            End Get
        End Property

        Public Sub New(id As Guid, name As String)
            _id = id
            _name = name

            ' Each definition pairs a key used by SetProperties and ValidateProperties with
            ' display text, a default value and a type name. The port and password entries add
            ' extra limits: port 1 to 65535 and password length 4 to 10. The polling period
            ' defaults to 10, the lowest value ValidateProperties accepts.
            _propertyDefinitions = New List(Of ACPropertyDefinition) From {
                New ACPropertyDefinition("ACAddress", Resources.Address, "localhost", 0, False, Resources.AddressToolTip, "StringType", Nothing),
                New ACPropertyDefinition("ACPort", Resources.Port, "54321", 0, False, Resources.PortToolTip, "IntType", New ACProperty() {New ACProperty("IntTypeMinValue", "1"), New ACProperty("IntTypeMaxValue", "65535")}),
                New ACPropertyDefinition("ACUser", Resources.OperatorMELNEZO, "", 0, False, Resources.UserNameToolTip, "StringType", Nothing),
                New ACPropertyDefinition("ACPassword", Resources.Password, "", 0, False, Resources.PasswordToolTip, "PasswordStringType", New ACProperty() {New ACProperty("PasswordStringTypeMinLength", "4"), New ACProperty("PasswordStringTypeMaxLength", "10")}),
                New ACPropertyDefinition("ACEventPollingPeriod", "Event polling period (ms)", "10", 1, False, "Event polling period", "IntType", Nothing)}
        End Sub

        Public Overrides Sub Init()
        End Sub

        Public Overrides Sub Close()
        End Sub

        Public Overrides Function GetIcons() as IEnumerable(Of ACIconInfo)
            Return _icons
        End Function

        Public Overrides Function GetCategories() as IEnumerable(Of ACCategoryInfo)
            Return _categories
        End Function

        ''' <summary>
        ''' Every generated system shares this plug-in's id.
        ''' </summary>
        Public Overrides Function GenerateAccessControlSystem() as ACSystem
            Return New MELNEZO_AccessControlSystem(_id)
        End Function

        Public Overrides Function GetPropertyDefinitions() As IEnumerable(Of ACPropertyDefinition)
            Return _propertyDefinitions
        End Function

        ''' <summary>
        ''' Returns on the first failing setting, so at most one problem is reported per call.
        ''' </summary>
        Public Overrides Function ValidateProperties(properties As IEnumerable(Of ACProperty)) As ACPropertyValidationResult
            'check for mandatory fields
            For Each setting In properties
                Dim definitionToValidate As ACPropertyDefinition = Nothing

                ' Searches linearly for the definition with the same key; settings whose key is
                ' not defined are skipped without error.
                For Each definition In _propertyDefinitions
                    If definition.Key.Equals(setting.Key) Then
                        definitionToValidate = definition
                        Exit For
                    End If
                Next

                If definitionToValidate IsNot Nothing Then
                    Select Case setting.Key
                        ' Blank or whitespace-only text fails for these three keys, and the
                        ' message appends the same empty-field resource text to each display name.
                        Case "ACAddress", "ACUser", "ACPassword"
                            If String.IsNullOrWhiteSpace(setting.Value) Then
                                Return New ACPropertyValidationResult(setting.Key, definitionToValidate.DisplayName & Resources.EmptyUserNameMessage)
                            End If
                        Case "ACEventPollingPeriod"
                            Dim evPeriod As Integer = 0
                            ' Accepts integers from 10 to 1000 inclusive: 10 and 1000 pass, while
                            ' 5, 1001 and text that does not parse fail. The port has no case
                            ' here, so its limits come only from its definition.
                            if Not Integer.TryParse(setting.Value, evPeriod) OrElse evPeriod < 10 OrElse evPeriod > 1000 Then
                                Return New ACPropertyValidationResult(setting.Key, definitionToValidate.DisplayName & Resources.WrongPullingPeriodMessage)
                            End If
                    End Select
                End If
            Next

            ' The parameterless result is returned when no setting failed.
            Return New ACPropertyValidationResult()
        End Function
    End Class
End Namespace
