Imports System.Configuration
Imports System.Reflection
Imports System.Xml
Imports System.Windows.Forms

Public Class ClassConfiguration

    ''' <summary>
    ''' The file name is relative, so it is resolved against the process's current directory, not
    ''' the folder holding this library. A missing section or key ends in an exception rather than
    ''' an empty result.
    ''' </summary>
    Public Shared Function ReadUserSetting(ByVal mKeyName As String) As String
        'Opens the specified phisical XML file as a System.Configuration.Configuration object
        Dim configuration As System.Configuration.Configuration

        'Assign the "Executable" file map to the config object (not the "web.config")
        Dim configFile As New ExeConfigurationFileMap
        configFile.ExeConfigFilename = "JalvitroAddin.exe.config"
        'Open the specified phisical XML file as a System.Configuration.Configuration
        configuration = ConfigurationManager.OpenMappedExeConfiguration(configFile, ConfigurationUserLevel.None)

        '//
        '//HOW TO READ SECTIONS
        '//

        Dim appsettings As System.Configuration.ClientSettingsSection
        'directly read an a section from the config object whose name is known
        appsettings = configuration.GetSection("userSettings/JALVITROAddin.My.MySettings")

        '//
        '//READ VALUES FROM SPECIFIED SECTIONS (IF LOADED)
        '//
        'read a specif property from the appsettings (system.Configuration.clientSettingsSection) object by its "name" 
        Return appsettings.Settings.Get(mKeyName).Value.ValueXml.InnerText
    End Function

    ''' <summary>
    ''' Same lookup as ReadUserSetting but under applicationSettings, and with the same
    ''' current-directory dependence and exception on a missing key.
    ''' </summary>
    Public Shared Function ReadApplicationSetting(ByVal mKeyName As String) As String
        'Opens the specified phisical XML file as a System.Configuration.Configuration object
        Dim configuration As System.Configuration.Configuration

        'Assign the "Executable" file map to the config object (not the "web.config")
        Dim configFile As New ExeConfigurationFileMap
        configFile.ExeConfigFilename = "JalvitroAddin.exe.config"
        'Open the specified phisical XML file as a System.Configuration.Configuration
        configuration = ConfigurationManager.OpenMappedExeConfiguration(configFile, ConfigurationUserLevel.None)

        '//
        '//HOW TO READ SECTIONS
        '//

        Dim appsettings As System.Configuration.ClientSettingsSection
        'directly read an a section from the config object whose name is known
        appsettings = configuration.GetSection("applicationSettings/JALVITROAddin.My.MySettings")

        '//
        '//READ VALUES FROM SPECIFIED SECTIONS (IF LOADED)
        '//
        'read a specif property from the appsettings (system.Configuration.clientSettingsSection) object by its "name" 
        Return appsettings.Settings.Get(mKeyName).Value.ValueXml.InnerText
    End Function

    ''' <summary>
    ''' Edits the config file as raw XML instead of through the Configuration API. It returns False
    ''' and saves nothing when no setting has that name.
    ''' </summary>
    Public Shared Function WriteApplicationSetting(ByVal mKeyName As String, mValue As String) As Boolean
        Dim mXmlDoc As XmlDocument = XmlHelper.CreateXmlDocument
        ' Loaded from the current directory, so reads and writes hit the same file only while that
        ' directory is unchanged.
        mXmlDoc.Load(Environment.CurrentDirectory & "\JALVITROAddin.exe.config")
        Dim mNode As XmlNode = mXmlDoc.SelectSingleNode("configuration/applicationSettings/JALVITROAddin.My.MySettings/setting[@name='" & mKeyName & "']/value")
        Dim mRet As Boolean
        If mNode Is Nothing Then
            mRet = False
        Else
            XmlHelper.SetNodeValue(mNode, mValue)
            Call mXmlDoc.Save(Environment.CurrentDirectory & "\JALVITROAddin.exe.config")
            mRet = True
        End If
        Return mRet
    End Function
End Class

''' <summary>
''' Instance form whose file and section names default from the entry assembly. Either public field
''' can be changed after construction and before any read or write.
''' </summary>
Public Class ClassConfiguration2

    ''' <summary>
    ''' Section name placed after userSettings/ or applicationSettings/ in every lookup and XPath.
    ''' </summary>
    Public mSetting As String
    Public mExeFileName As String


    Public Function ReadUserSetting(ByVal mKeyName As String) As String

        Dim mCurDir As String = Environment.CurrentDirectory
        ' The mapped file name is relative, so the current directory is pointed at the
        ' executable's folder while the file is opened.
        Environment.CurrentDirectory = Application.StartupPath
        'Opens the specified phisical XML file as a System.Configuration.Configuration object
        Dim configuration As System.Configuration.Configuration

        'Assign the "Executable" file map to the config object (not the "web.config")
        Dim configFile As New ExeConfigurationFileMap
        configFile.ExeConfigFilename = mExeFileName & ".exe.config"
        Dim appsettings As System.Configuration.ClientSettingsSection
        ' The current directory is set back even when opening the file or GetSection throws.
        Try
            'Open the specified phisical XML file as a System.Configuration.Configuration
            configuration = ConfigurationManager.OpenMappedExeConfiguration(configFile, ConfigurationUserLevel.None)

            '//
            '//HOW TO READ SECTIONS
            '//

            'directly read an a section from the config object whose name is known
            appsettings = configuration.GetSection("userSettings/" & mSetting)
        Finally
            Environment.CurrentDirectory = mCurDir
        End Try

        '//
        '//READ VALUES FROM SPECIFIED SECTIONS (IF LOADED)
        '//
        'read a specif property from the appsettings (system.Configuration.clientSettingsSection) object by its "name" 
        Return appsettings.Settings.Get(mKeyName).Value.ValueXml.InnerText
    End Function

    Public Function ReadApplicationSetting(ByVal mKeyName As String) As String

        Dim mCurDir As String = Environment.CurrentDirectory
        Environment.CurrentDirectory = Application.StartupPath
        'Opens the specified phisical XML file as a System.Configuration.Configuration object
        Dim configuration As System.Configuration.Configuration

        'Assign the "Executable" file map to the config object (not the "web.config")
        Dim configFile As New ExeConfigurationFileMap
        configFile.ExeConfigFilename = mExeFileName & ".exe.config"
        Dim SectionName As String = "applicationSettings/" & mSetting
        Dim appsettings As System.Configuration.ClientSettingsSection
        Try
            'Open the specified phisical XML file as a System.Configuration.Configuration
            configuration = ConfigurationManager.OpenMappedExeConfiguration(configFile, ConfigurationUserLevel.None)

            '//
            '//HOW TO READ SECTIONS
            '//

            'directly read an a section from the config object whose name is known
            appsettings = configuration.GetSection(SectionName)
        Finally
            Environment.CurrentDirectory = mCurDir
        End Try

        '//
        '//READ VALUES FROM SPECIFIED SECTIONS (IF LOADED)
        '//
        'read a specif property from the appsettings (system.Configuration.clientSettingsSection) object by its "name" 
        Return appsettings.Settings.Get(mKeyName).Value.ValueXml.InnerText
    End Function

    ''' <summary>
    ''' Builds an absolute path from StartupPath, so unlike the reads it does not depend on the
    ''' current directory.
    ''' </summary>
    Public Function WriteApplicationSetting(ByVal mKeyName As String, mValue As String) As Boolean
        Dim mXmlDoc As XmlDocument = XmlHelper.CreateXmlDocument
        mXmlDoc.Load(Application.StartupPath & "\" & mExeFileName & ".exe.config")
        Dim mNode As XmlNode = mXmlDoc.SelectSingleNode("configuration/applicationSettings/" & mSetting & "/setting[@name='" & mKeyName & "']/value")
        Dim mRet As Boolean
        If mNode Is Nothing Then
            mRet = False
        Else
            XmlHelper.SetNodeValue(mNode, mValue)
            Call mXmlDoc.Save(Application.StartupPath & "\" & mExeFileName & ".exe.config")
            mRet = True
        End If
        Return mRet
    End Function

    ''' <summary>
    ''' Changes the value stored in the executable's config file, not any per-user settings file.
    ''' </summary>
    Public Function WriteUserSetting(ByVal mKeyName As String, mValue As String) As Boolean
        Dim mXmlDoc As XmlDocument = XmlHelper.CreateXmlDocument
        mXmlDoc.Load(Application.StartupPath & "\" & mExeFileName & ".exe.config")
        Dim mNode As XmlNode = mXmlDoc.SelectSingleNode("configuration/userSettings/" & mSetting & "/setting[@name='" & mKeyName & "']/value")
        Dim mRet As Boolean
        If mNode Is Nothing Then
            mRet = False
        Else
            XmlHelper.SetNodeValue(mNode, mValue)
            Call mXmlDoc.Save(Application.StartupPath & "\" & mExeFileName & ".exe.config")
            mRet = True
        End If
        Return mRet
    End Function
    Public Sub New()
        ' For example, an entry assembly at C:\App\Tool.exe gives "Tool". If the process was
        ' started from unmanaged code, GetEntryAssembly returns Nothing and this line throws.
        mExeFileName = IO.Path.GetFileNameWithoutExtension(Reflection.Assembly.GetEntryAssembly.Location)
        ' For example, "Tool" gives "Tool.My.MySettings", the section name the Visual Basic
        ' My.Settings designer writes.
        mSetting = mExeFileName & ".My.MySettings"
    End Sub
End Class
