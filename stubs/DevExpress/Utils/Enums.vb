' Stand-in for DevExpress WinForms (DevExpress.Utils enumerations) built on Windows Forms.
Namespace DevExpress.Utils

    Public Enum DefaultBoolean
        [True]
        [False]
        [Default]
    End Enum

    Public Enum HorzAlignment
        [Default]
        Near
        Center
        Far
    End Enum

    ''' <summary>
    ''' DevExpress's Trimming has more members; this stub keeps two.
    ''' </summary>
    Public Enum Trimming
        [Default]
        EllipsisCharacter
    End Enum

    Public Enum WordWrap
        [Default]
        Wrap
    End Enum

    Public Enum SvgImageColorizationMode
        [Default]
    End Enum

    Public Enum ImageAlignToText
        None
        LeftCenter
    End Enum

End Namespace
