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

    ''' <summary>
    ''' This stub lacks NoWrap, which DevExpress's WordWrap also has.
    ''' </summary>
    Public Enum WordWrap
        [Default]
        Wrap
    End Enum

    Public Enum Trimming
        [Default]
        None
        EllipsisCharacter
    End Enum

    Public Enum FormatType
        None
        Numeric
    End Enum

    Public Enum SvgImageColorizationMode
        [Default]
    End Enum

    Public Enum ToolTipType
        [Default]
        Standard
    End Enum
End Namespace
