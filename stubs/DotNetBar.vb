' Stand-in for DevComponents DotNetBar, a commercial WinForms control library that no package
' registry serves. Each control is the plain WinForms control it stands for, with only the members
' that frmCallCenter.Designer.vb sets; those members hold their values and change no drawing.
Namespace Global.DevComponents.DotNetBar

    Public Enum eCornerType
        Square
    End Enum

    Public Enum eButtonColor
        BlueWithBackground
    End Enum

    Public Enum eDotNetBarStyle
        Windows7
    End Enum

    Public Class ElementStyle
        Public Property [Class] As String
        Public Property CornerType As eCornerType
    End Class

    Public Class ButtonX
        Inherits Button
        Public Property ColorTable As eButtonColor
        Public Property Style As eDotNetBarStyle
    End Class

    Public Class LabelX
        Inherits Label
        Public ReadOnly Property BackgroundStyle As New ElementStyle
    End Class

    Namespace Controls

        Public Class TextBoxX
            Inherits TextBox
            Public ReadOnly Property Border As New ElementStyle
            Public Property DisabledBackColor As Color
            Public Property PreventEnterBeep As Boolean
        End Class

        Public Class ProgressBarX
            Inherits ProgressBar
            Public ReadOnly Property BackgroundStyle As New ElementStyle
        End Class

        Public Class ComboBoxEx
            Inherits ComboBox
            Public Property Style As eDotNetBarStyle
        End Class
    End Namespace
End Namespace
