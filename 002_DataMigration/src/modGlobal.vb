''' <summary>
''' Connection settings shared by the form and the two connection classes. ServerName comes from
''' the ServerName setting in App.config; the form sets DatabaseName when a company is chosen.
''' </summary>
Public Module modGlobal
    Public ServerName As String = System.Configuration.ConfigurationManager.AppSettings("ServerName")
    Public DatabaseName As String = ""
End Module
