Imports System.Configuration

Namespace My

    ''' <summary>
    ''' The user's settings: language, units and the meter user. They are kept per user and
    ''' written by Save.
    ''' </summary>
    Partial Friend NotInheritable Class MySettings
        Inherits ApplicationSettingsBase

        Private Shared ReadOnly defaultInstance As MySettings = CType(Synchronized(New MySettings()), MySettings)

        Public Shared ReadOnly Property [Default]() As MySettings
            Get
                Return defaultInstance
            End Get
        End Property

        <UserScopedSetting(), DefaultSettingValue("0")>
        Public Property SLang() As Integer
            Get
                Return CType(Me("SLang"), Integer)
            End Get
            Set(ByVal value As Integer)
                Me("SLang") = value
            End Set
        End Property

        <UserScopedSetting(), DefaultSettingValue("0")>
        Public Property GlucoseUnit() As Integer
            Get
                Return CType(Me("GlucoseUnit"), Integer)
            End Get
            Set(ByVal value As Integer)
                Me("GlucoseUnit") = value
            End Set
        End Property

        <UserScopedSetting(), DefaultSettingValue("0")>
        Public Property CHOLUnit() As Integer
            Get
                Return CType(Me("CHOLUnit"), Integer)
            End Get
            Set(ByVal value As Integer)
                Me("CHOLUnit") = value
            End Set
        End Property

        <UserScopedSetting(), DefaultSettingValue("0")>
        Public Property UAUnit() As Integer
            Get
                Return CType(Me("UAUnit"), Integer)
            End Get
            Set(ByVal value As Integer)
                Me("UAUnit") = value
            End Set
        End Property

        <UserScopedSetting(), DefaultSettingValue("0")>
        Public Property SUserNo() As Integer
            Get
                Return CType(Me("SUserNo"), Integer)
            End Get
            Set(ByVal value As Integer)
                Me("SUserNo") = value
            End Set
        End Property

        <UserScopedSetting(), DefaultSettingValue("0")>
        Public Property SHeightUnit() As Integer
            Get
                Return CType(Me("SHeightUnit"), Integer)
            End Get
            Set(ByVal value As Integer)
                Me("SHeightUnit") = value
            End Set
        End Property

        <UserScopedSetting(), DefaultSettingValue("0")>
        Public Property SWeightUnit() As Integer
            Get
                Return CType(Me("SWeightUnit"), Integer)
            End Get
            Set(ByVal value As Integer)
                Me("SWeightUnit") = value
            End Set
        End Property

    End Class

    <HideModuleName()>
    Friend Module MySettingsProperty

        Friend ReadOnly Property Settings() As Global.Teldalor.My.MySettings
            Get
                Return Global.Teldalor.My.MySettings.Default
            End Get
        End Property

    End Module

End Namespace
