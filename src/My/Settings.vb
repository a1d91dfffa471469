''' <summary>
''' The program's settings, returned by My.Settings; it holds none.
''' </summary>
Friend NotInheritable Class Settings
    Inherits Global.System.Configuration.ApplicationSettingsBase

    Public Shared ReadOnly Property [Default] As Settings = Synchronized(New Settings)
End Class
