''' <summary>
''' Selects one of six version fields: controller or communication major, minor, revision.
''' </summary>
Public Enum VersionPart
    ControllerMajor
    ControllerMinor
    ControllerRevision
    CommunicationMajor
    CommunicationMinor
    CommunicationRevision
End Enum
