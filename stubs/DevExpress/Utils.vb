' Stand-in for the DevExpress WinForms libraries: DevExpress.Utils (appearance settings, DefaultBoolean),
' DevExpress.Skins, DevExpress.UserSkins and DevExpress.XtraTab settings.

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

    ''' <summary>Rich tool tip given to a button; held only.</summary>
    Public Class SuperToolTip
    End Class

    ''' <summary>Colours, font and text layout of a part of a control. The owner reads them when it paints.</summary>
    Public Class AppearanceObject
        Public Property BackColor As Color = Color.Empty
        Public Property ForeColor As Color = Color.Empty
        Public Property Font As Font
        Public ReadOnly Property TextOptions As New TextOptions
        Public ReadOnly Property Options As New AppearanceOptions
    End Class

    Public Class TextOptions
        Public Property HAlignment As HorzAlignment
        Public Property VAlignment As VertAlignment
        Public Property WordWrap As WordWrap
    End Class

    Public Class AppearanceOptions
        Public Property UseBackColor As Boolean
        Public Property UseForeColor As Boolean
        Public Property UseFont As Boolean
        Public Property UseTextOptions As Boolean
    End Class

End Namespace

Namespace DevExpress.Skins

    ''' <summary>Keeps the assemblies whose skins the program registers.</summary>
    Public Class SkinManager
        Public Shared ReadOnly Property [Default] As New SkinManager
        Friend ReadOnly Assemblies As New List(Of System.Reflection.Assembly)

        Public Sub RegisterAssembly(asm As System.Reflection.Assembly)
            If Not Assemblies.Contains(asm) Then Assemblies.Add(asm)
        End Sub
    End Class

End Namespace

Namespace DevExpress.UserSkins

    ''' <summary>Marks the assembly that carries the program's own skin ("AFT").</summary>
    Public Class RENVEVIA
    End Class

End Namespace

Namespace DevExpress.XtraTab

    Public Enum TabButtons
        None = 0
    End Enum

    Public Enum TabButtonShowMode
        [Default] = 0
        Always = 1
    End Enum

End Namespace
