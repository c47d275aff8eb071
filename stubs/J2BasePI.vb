' Stand-in for the host program's plug-in contracts (J2BasePI), which no registry serves: only the
' members the plug-in implements or calls.
Namespace J2BasePI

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
    End Interface

    Public Interface iJ2BaseSettingsPI
        ''' <summary>Raised with the settings object as sender, for the host to edit it.</summary>
        Event PropertyGridSettings As CancelEventHandler
        ''' <summary>Raised for the host to get or set a setting's XML.</summary>
        Event SettingsAction As PluginSettingsEventHandler
        Property enuSettingsType As enumPluginSettingsType
        Property GetSuffixName As String
        Sub EditSettings()
    End Interface

    Public Enum enumPluginSettingsType
        [Single]
    End Enum

    Public Delegate Sub PluginSettingsEventHandler(sender As Object, e As PluginSettingsEventArgs)

    Public Class PluginSettingsEventArgs
        Inherits EventArgs

        Public Enum enumSettingAction
            [Get]
            [Set]
        End Enum

        Public Property SettingAction As enumSettingAction
        Public Property Plugin As iJ2BasePI
        Public Property SettingName As String
        Public Property SettingValue As String
    End Class

End Namespace

Namespace J2BasePI.App_Library
    Public Class SettingNames
        Public Const General As String = "General"
    End Class
End Namespace
