''' <summary>
''' The plug-in's settings values, as stored in its custom storage XML.
''' </summary>
Module modEnums
    ''' <summary>
    ''' The values of the database lookup library's connection types.
    ''' </summary>
    Public Enum DorvolinDbType
        DorvolinDbTypeUnknown = 0
        DorvolinDbTypeAccess = 1
        DorvolinDbTypeODBC = 2
        DorvolinDbTypeSharePoint = 3
    End Enum

    Public Enum DorvolinDbValTrigger
        DorvolinDbValTriggerNone = 0
        DorvolinDbValDocumentPreProcess = 1
        DorvolinDbValFieldPreProcess = 2
        DorvolinDbValFieldPostProcess = 3
        DorvolinDbValDocumentPostProcess = 4
    End Enum

    Public Enum DorvolinDbValNoMatch
        DorvolinDbValNoMatchRemainOnField = 0
        DorvolinDbValNoMatchContinue = 1
    End Enum

    Public Enum DorvolinDbValMultipleMatch
        DorvolinDbValMultipleMatchRemainOnField = 0
        DorvolinDbValMultipleMatchContinue = 1
        DorvolinDbValMultipleMatchChoose = 2
    End Enum

    ''' <summary>
    ''' Setup is the default, the mode of a new DbValidation.
    ''' </summary>
    Public Enum DorvolinDbValMode
        DorvolinDbValModeSetup = 0
        DorvolinDbValModeRuntime = 1
        DorvolinDbValModePublish = 2
    End Enum
End Module
