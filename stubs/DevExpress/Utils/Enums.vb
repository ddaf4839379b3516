' Stand-in for DevExpress's WinForms controls, built on Windows Forms: the enums of DevExpress.Utils.
Namespace DevExpress.Utils
    Public Enum HorzAlignment
        [Default]
        Near
        Center
        Far
    End Enum

    Public Enum VertAlignment
        [Default]
        Top
        Center
        Bottom
    End Enum

    Public Enum WordWrap
        [Default]
        Wrap
        NoWrap
    End Enum

    Public Enum Trimming
        [Default]
        None
        Character
        Word
        EllipsisCharacter
        EllipsisWord
        EllipsisPath
    End Enum

    Public Enum FormatType
        None
        Numeric
        DateTime
        Custom
    End Enum

    Public Enum DefaultBoolean
        [True]
        [False]
        [Default]
    End Enum

    Public Enum SvgImageColorizationMode
        [Default]
        None
        Full
    End Enum

    Public Enum ToolTipType
        [Default]
        Standard
        SuperTip
    End Enum
End Namespace
