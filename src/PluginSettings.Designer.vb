<Global.Microsoft.VisualBasic.HideModuleName()>
Module PluginSettings
End Module
