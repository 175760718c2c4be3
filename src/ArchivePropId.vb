''' <summary>
''' Archive property IDs stored as UInteger, numbered upward from kName at 0.
''' </summary>
Friend Enum ArchivePropId As UInteger
  kName = 0
  kClassID
  kExtension
  kAddExtension
  kUpdate
  kKeepName
  kStartSignature
  kFinishSignature
  kAssociate
End Enum
