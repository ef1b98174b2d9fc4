' Stand-in for the host program's plug-in base library J2BasePI, which is not to be had:
' the members that the plug-in implements, no more.
Imports System.ComponentModel

Namespace J2BasePI
    Public Interface iJ2BasePI
        ReadOnly Property Name As String
        Sub PluginInitialized()
        ReadOnly Property SortOrder As Byte
        ReadOnly Property Enabled As Boolean
        ReadOnly Property AboutAuthor As String
        ReadOnly Property AboutCopyright As String
        ReadOnly Property AboutDescription As String
        ReadOnly Property AboutFullName As String
        ReadOnly Property AboutDate As DateTime
        ReadOnly Property AboutVersion As Version
        ReadOnly Property DLLFile As String
        ReadOnly Property ContextMenuStrip As ContextMenuStrip
        ReadOnly Property ToolTipText As String
        ReadOnly Property UID As Guid
        ReadOnly Property Logo As Image
    End Interface

    Public Interface iUserControl
    End Interface

    Public Interface iJ2BaseSettingsPI
        Event PropertyGridSettings(sender As Object, e As CancelEventArgs)
        Event SettingsAction(sender As iJ2BasePI, e As PluginSettingsEventArgs)
        Property enuSettingsType As App_Library.enumPluginSettingsType
        Property GetSuffixName As String
        Sub EditSettings()
    End Interface

    Public Class PluginSettingsEventArgs
        Inherits EventArgs
        Public Enum enumSettingAction
            GetSetting
            PutSetting
        End Enum
        Public Property SettingAction As enumSettingAction
        Public Property Plugin As iJ2BasePI
        Public Property SettingName As String
        Public Property SettingValue As String
    End Class

    Public Class App_Library
        Public Enum enumPluginSettingsType
            [Default]
        End Enum
    End Class
End Namespace
