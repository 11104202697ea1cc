' Stand-in for the host application's base plug-in contracts (namespace J2BasePI), which can't be
' had here: only the members that TelleLio's PI implements or sets.
Namespace Global.J2BasePI

    Public Interface iLogMessages
        Event LogMessage(sender As Object, e As J2.J2EventArg.LogMessageEventArgs)
    End Interface

    Public Interface iJ2BasePI
        Sub PluginInitialized()
        ReadOnly Property SortOrder As Byte
        ReadOnly Property Enabled As Boolean
        ReadOnly Property AboutAuthor As String
        ReadOnly Property AboutCopyright As String
        ReadOnly Property AboutDescription As String
        ReadOnly Property AboutFullName As String
        ReadOnly Property AboutDate As Date
        ReadOnly Property AboutVersion As Version
        ReadOnly Property DLLFile As String
        ReadOnly Property ContextMenuStrip As ContextMenuStrip
        ReadOnly Property ToolTipText As String
        ReadOnly Property UID As Guid
        ReadOnly Property Logo As Image
        ReadOnly Property Name As String
    End Interface

    Public Interface iJ2BaseSettingsPI
        Event PropertyGridSettings(sender As Object, e As CancelEventArgs)
        Event SettingsAction(sender As iJ2BasePI, e As PluginSettingsEventArgs)
        Property enuSettingsType As App_Library.enumPluginSettingsType
        Property GetSuffixName As String
    End Interface

    ''' <summary>A plug-in's request to the host to read (GetValue) or store (SetValue) one named setting.</summary>
    Public Class PluginSettingsEventArgs
        Inherits EventArgs

        Public Enum enumSettingAction
            GetValue
            SetValue
        End Enum

        Public Property SettingAction As enumSettingAction
        Public Property Plugin As iJ2BasePI
        Public Property SettingName As String
        Public Property SettingValue As String
    End Class

    Namespace App_Library
        Public Enum enumPluginSettingsType
            None
        End Enum
    End Namespace

End Namespace
