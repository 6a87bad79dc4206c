' Result of inspecting an image: accepted, or skipped with a reason.
Namespace Services
    Public Enum ImageInspectStatus
        Accepted = 0
        SkippedSmall = 1
        SkippedDuplicate = 2
        SkippedUnsupported = 3
    End Enum
End Namespace
