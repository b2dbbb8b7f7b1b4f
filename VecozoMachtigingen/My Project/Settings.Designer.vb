Imports System.Configuration

Namespace My

    ''' <summary>
    ''' The program's settings. Reference.vb's client starts at this SOAP address; GetInstroomID
    ''' then sets the address that the registry holds.
    ''' </summary>
    Partial Friend NotInheritable Class MySettings
        Inherits ApplicationSettingsBase

        Private Shared ReadOnly defaultInstance As MySettings = CType(Synchronized(New MySettings()), MySettings)

        Public Shared ReadOnly Property [Default] As MySettings
            Get
                Return defaultInstance
            End Get
        End Property

        <ApplicationScopedSetting(),
         SpecialSetting(SpecialSetting.WebServiceUrl),
         DefaultSettingValue("https://tst-api.vecozo.nl/tst/machtigingen/zorgverlenerinstroomservice/v1/soap12")>
        Public ReadOnly Property VecozoMachtigingen_MachtigingInstroomServiceWebReference_MachtigingenZorgverlenerInstroomController As String
            Get
                Return CType(Me("VecozoMachtigingen_MachtigingInstroomServiceWebReference_MachtigingenZorgverlenerInstroomController"), String)
            End Get
        End Property

    End Class

End Namespace
