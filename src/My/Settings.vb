Imports System.Configuration
Imports System.Xml

Namespace My

    ' The settings live in the program's config file (OutboundVerify.exe.config). Mono's own
    ' LocalFileSettingsProvider neither reads the user-scoped values written there nor saves them.
    <SettingsProvider(GetType(ConfigFileSettingsProvider))>
    Partial Friend NotInheritable Class MySettings
    End Class

    ''' <summary>
    ''' Reads each setting from the userSettings or applicationSettings section of the program's
    ''' config file, its default when the file has none, and saves changed user settings there.
    ''' </summary>
    Friend NotInheritable Class ConfigFileSettingsProvider
        Inherits SettingsProvider

        ''' <summary>
        ''' Used in place of a null provider name in Initialize.
        ''' </summary>
        Public Overrides Property ApplicationName As String = "OutboundVerify"

        Public Overrides Sub Initialize(ByVal name As String, ByVal config As Specialized.NameValueCollection)
            ' A null name falls back to ApplicationName, because ProviderBase.Initialize rejects a
            ' null name.
            MyBase.Initialize(If(name, ApplicationName), config)
        End Sub

        Private Shared Function SectionOf(ByVal config As Configuration, ByVal context As SettingsContext, ByVal userScoped As Boolean) As ClientSettingsSection
            ' The section path is the scope's group followed by the settings class's GroupName,
            ' for example userSettings/ plus that name; TryCast gives Nothing when the section is
            ' missing or has another type.
            Return TryCast(config.GetSection(If(userScoped, "userSettings/", "applicationSettings/") & CStr(context("GroupName"))), ClientSettingsSection)
        End Function

        Private Shared Function IsUserScoped(ByVal setting As SettingsProperty) As Boolean
            ' Any setting without UserScopedSettingAttribute counts as application-scoped and is
            ' read from applicationSettings.
            Return setting.Attributes.ContainsKey(GetType(UserScopedSettingAttribute))
        End Function

        Public Overrides Function GetPropertyValues(ByVal context As SettingsContext, ByVal properties As SettingsPropertyCollection) As SettingsPropertyValueCollection
            ' ConfigurationUserLevel.None opens the executable's own config file rather than a
            ' per-user file, so every user of the program reads the same values.
            Dim config = ConfigurationManager.OpenExeConfiguration(ConfigurationUserLevel.None)
            Dim values As New SettingsPropertyValueCollection
            For Each setting As SettingsProperty In properties
                Dim value As New SettingsPropertyValue(setting)
                Dim section = SectionOf(config, context, IsUserScoped(setting))
                Dim element = If(section Is Nothing, Nothing, section.Settings.Get(setting.Name))
                ' A setting missing from the file leaves SerializedValue unset, so
                ' SettingsPropertyValue falls back to the property's default value.
                If element IsNot Nothing Then value.SerializedValue = element.Value.ValueXml.InnerText
                ' Marked clean so that a value which was only read is not written back by
                ' SetPropertyValues.
                value.IsDirty = False
                values.Add(value)
            Next
            Return values
        End Function

        Public Overrides Sub SetPropertyValues(ByVal context As SettingsContext, ByVal values As SettingsPropertyValueCollection)
            Dim config = ConfigurationManager.OpenExeConfiguration(ConfigurationUserLevel.None)
            Dim section = SectionOf(config, context, True)
            For Each value As SettingsPropertyValue In values
                ' Application-scoped settings are never written, and unchanged user settings are
                ' skipped.
                If Not IsUserScoped(value.Property) OrElse Not value.IsDirty Then Continue For
                Dim element = section.Settings.Get(value.Name)
                If element Is Nothing Then
                    element = New SettingElement(value.Name, SettingsSerializeAs.String)
                    section.Settings.Add(element)
                End If
                ' Each value is wrapped in a value element, the form that GetPropertyValues reads
                ' back through ValueXml.InnerText; setting InnerText escapes XML characters such
                ' as angle brackets.
                Dim xml = New XmlDocument().CreateElement("value")
                xml.InnerText = CStr(value.SerializedValue)
                element.Value.ValueXml = xml
            Next
            ' ConfigurationSaveMode.Modified writes back only the parts of the file that changed.
            config.Save(ConfigurationSaveMode.Modified)
        End Sub

    End Class

End Namespace
