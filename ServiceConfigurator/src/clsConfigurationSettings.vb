''' <summary>
''' Reads the suite's master config, "FENROTOR FlexReport Config.exe.config" in the program's own
''' (install) folder. The configurator writes it; DSLS, RLM and the Ranorex import read it. The
''' file is linked into each of those parts.
''' </summary>
Public Class clsConfigurationSettings
    Public Const MasterConfigName As String = "FENROTOR FlexReport Config.exe.config"

    ''' <summary>The master config's full path, beside the running program.</summary>
    Public Shared Function MasterConfigPath() As String
        Return System.IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, MasterConfigName)
    End Function

    ''' <summary>Loads the master config into the caller's document.</summary>
    Public Sub loadConfigDoc(ByVal doc As System.Xml.XmlDocument)
        doc.Load(MasterConfigPath())
    End Sub

    ''' <summary>
    ''' The name of the default connection: dataConfiguration/@defaultDatabase, or "" when it is not set.
    ''' </summary>
    Public Function ReadDefaultConnectionString() As String
        Dim doc As New System.Xml.XmlDocument
        loadConfigDoc(doc)
        Dim node As System.Xml.XmlNode = doc.SelectSingleNode("configuration/dataConfiguration/@defaultDatabase")
        If node Is Nothing Then Return ""
        Return node.Value
    End Function
End Class
