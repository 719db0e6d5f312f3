' Stand-in for the DevExpress WinForms suite (DevExpress.LookAndFeel, DevExpress.Skins, DevExpress.UserSkins).
' Skins and look-and-feel settings are accepted and kept, but have no visible effect.
Namespace DevExpress.LookAndFeel

    Public Enum LookAndFeelStyle
        Flat = 0
    End Enum

    Public Class UserLookAndFeel
        Friend Sub New()
        End Sub

        Public Shared ReadOnly Property [Default] As New UserLookAndFeel()

        Public Property SkinName As String = "DevExpress Style"
        Public Property Style As LookAndFeelStyle
        Public Property UseDefaultLookAndFeel As Boolean = True
        Public Property UseWindowsXPTheme As Boolean
    End Class

    ''' <summary>Component that sets the application-wide look and feel (UserLookAndFeel.Default).</summary>
    Public Class DefaultLookAndFeel
        Inherits System.ComponentModel.Component

        Public Sub New(Optional ByVal container As System.ComponentModel.IContainer = Nothing)
            If container IsNot Nothing Then container.Add(Me)
        End Sub

        Public ReadOnly Property LookAndFeel As UserLookAndFeel
            Get
                Return UserLookAndFeel.Default
            End Get
        End Property
    End Class

End Namespace

Namespace DevExpress.Skins

    Public NotInheritable Class SkinManager
        Private Sub New()
        End Sub

        Public Shared Sub EnableFormSkins()
        End Sub
    End Class

End Namespace

Namespace DevExpress.UserSkins

    Public NotInheritable Class OfficeSkins
        Private Sub New()
        End Sub

        Public Shared Sub Register()
        End Sub
    End Class

End Namespace
