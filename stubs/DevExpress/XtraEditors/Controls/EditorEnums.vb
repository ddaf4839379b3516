' Stand-in for DevExpress's WinForms controls, built on Windows Forms: editor option enums and the editor
' buttons collection.
Namespace DevExpress.XtraEditors.Controls
    Public Enum BorderStyles
        [Default]
        NoBorder
    End Enum

    Public Enum TextEditStyles
        Standard
        DisableTextEditor
        HideTextEditor
    End Enum

    Public Enum PictureSizeMode
        Clip
        Zoom
    End Enum

    Public Enum ButtonPredefines
        Combo
    End Enum

    ''' <summary>A button drawn at the edge of an editor (the drop-down arrow of a combo box, the arrows of a spin editor).</summary>
    Public Class EditorButton
        Public Sub New(kind As ButtonPredefines)
        End Sub
    End Class

    Public Class EditorButtonCollection
        Inherits Utils.NotifyingCollection(Of EditorButton)
    End Class

    ''' <summary>The items of a combo box; Changed makes open editors refill their lists.</summary>
    Public Class ComboBoxItemCollection
        Inherits Utils.NotifyingCollection(Of Object)
    End Class
End Namespace
