Namespace My

    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
    Friend NotInheritable Class MySettings
        Inherits Global.System.Configuration.ApplicationSettingsBase

        Private Shared defaultInstance As MySettings = CType(Global.System.Configuration.ApplicationSettingsBase.Synchronized(New MySettings()), MySettings)

        '''<summary>
        '''  Returns the one synchronized instance of the settings.
        '''</summary>
        Public Shared ReadOnly Property [Default]() As MySettings
            Get
                Return defaultInstance
            End Get
        End Property
    End Class
End Namespace
