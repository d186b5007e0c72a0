''' <summary>
''' Connection settings shared by the form and the two connection classes. ServerName, UserID and
''' Password come from the settings of those names in App.config; the form sets DatabaseName when a
''' company is chosen.
''' </summary>
Public Module modGlobal
    Public ServerName As String = System.Configuration.ConfigurationManager.AppSettings("ServerName")
    Public UserID As String = System.Configuration.ConfigurationManager.AppSettings("UserID")
    Public Password As String = System.Configuration.ConfigurationManager.AppSettings("Password")
    Public DatabaseName As String = ""
End Module
