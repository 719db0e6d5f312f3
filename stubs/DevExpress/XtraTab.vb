' Stand-in for the DevExpress WinForms suite (DevExpress.XtraTab: tab control and tab pages).
Namespace DevExpress.XtraTab

    Public Class XtraTabPage
        Inherits TabPage
    End Class

    Public Class XtraTabControl
        Inherits TabControl
        Implements System.ComponentModel.ISupportInitialize

        Private m_pendingPage As XtraTabPage

        ''' <summary>The shown page; a page set before it is added is selected once it is added.</summary>
        Public Property SelectedTabPage As XtraTabPage
            Get
                Return TryCast(SelectedTab, XtraTabPage)
            End Get
            Set(ByVal value As XtraTabPage)
                If value IsNot Nothing AndAlso TabPages.Contains(value) Then
                    m_pendingPage = Nothing
                    SelectedTab = value
                Else
                    m_pendingPage = value
                End If
            End Set
        End Property

        Protected Overrides Sub OnControlAdded(ByVal e As ControlEventArgs)
            MyBase.OnControlAdded(e)
            If m_pendingPage IsNot Nothing AndAlso e.Control Is m_pendingPage Then
                m_pendingPage = Nothing
                SelectedTab = CType(e.Control, XtraTabPage)
            End If
        End Sub

        ''' <summary>The designer brackets the settings with BeginInit and EndInit; a pending page is selected when it is added.</summary>
        Private Sub Initialize() Implements System.ComponentModel.ISupportInitialize.BeginInit, System.ComponentModel.ISupportInitialize.EndInit
        End Sub
    End Class

End Namespace
