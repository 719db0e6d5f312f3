' Stand-in for the DevExpress WinForms suite (DevExpress.Utils: appearance objects and shared enums).
' Only the members the RenmeVo and BrinoVex programs use are here.
Namespace DevExpress.Utils

    Public Enum DefaultBoolean
        [True] = 0
        [False] = 1
        [Default] = 2
    End Enum

    Public Enum HorzAlignment
        [Default] = 0
        Near = 1
        Center = 2
        Far = 3
    End Enum

    ''' <summary>Tooltip object; only its type is used (as an EditorButton constructor argument).</summary>
    Public Class SuperToolTip
    End Class

    Public Class AppearanceOptions
        Private m_owner As AppearanceObject
        Private m_useBackColor As Boolean
        Private m_useForeColor As Boolean
        Private m_useFont As Boolean
        Private m_useTextOptions As Boolean

        Friend Sub New(ByVal owner As AppearanceObject)
            m_owner = owner
        End Sub

        Public Property UseBackColor As Boolean
            Get
                Return m_useBackColor
            End Get
            Set(ByVal value As Boolean)
                m_useBackColor = value
                m_owner.RaiseChanged()
            End Set
        End Property

        Public Property UseForeColor As Boolean
            Get
                Return m_useForeColor
            End Get
            Set(ByVal value As Boolean)
                m_useForeColor = value
                m_owner.RaiseChanged()
            End Set
        End Property

        Public Property UseFont As Boolean
            Get
                Return m_useFont
            End Get
            Set(ByVal value As Boolean)
                m_useFont = value
                m_owner.RaiseChanged()
            End Set
        End Property

        Public Property UseTextOptions As Boolean
            Get
                Return m_useTextOptions
            End Get
            Set(ByVal value As Boolean)
                m_useTextOptions = value
                m_owner.RaiseChanged()
            End Set
        End Property
    End Class

    Public Class TextOptions
        Private m_owner As AppearanceObject
        Private m_hAlignment As HorzAlignment = HorzAlignment.Default

        Friend Sub New(ByVal owner As AppearanceObject)
            m_owner = owner
        End Sub

        Public Property HAlignment As HorzAlignment
            Get
                Return m_hAlignment
            End Get
            Set(ByVal value As HorzAlignment)
                m_hAlignment = value
                m_owner.RaiseChanged()
            End Set
        End Property
    End Class

    ''' <summary>
    ''' Colours and font of a control part. Setting a colour or font also turns on its Use flag;
    ''' the owning control applies the values it can show when Changed is raised.
    ''' </summary>
    Public Class AppearanceObject
        Private m_backColor As Color = Color.Empty
        Private m_foreColor As Color = Color.Empty
        Private m_font As Font
        Private m_options As AppearanceOptions
        Private m_textOptions As TextOptions

        Friend Event Changed As EventHandler

        Public Sub New()
            m_options = New AppearanceOptions(Me)
            m_textOptions = New TextOptions(Me)
        End Sub

        Public Property BackColor As Color
            Get
                Return m_backColor
            End Get
            Set(ByVal value As Color)
                m_backColor = value
                m_options.UseBackColor = Not value.IsEmpty
            End Set
        End Property

        Public Property ForeColor As Color
            Get
                Return m_foreColor
            End Get
            Set(ByVal value As Color)
                m_foreColor = value
                m_options.UseForeColor = Not value.IsEmpty
            End Set
        End Property

        Public Property Font As Font
            Get
                Return m_font
            End Get
            Set(ByVal value As Font)
                m_font = value
                m_options.UseFont = value IsNot Nothing
            End Set
        End Property

        Public ReadOnly Property Options As AppearanceOptions
            Get
                Return m_options
            End Get
        End Property

        Public ReadOnly Property TextOptions As TextOptions
            Get
                Return m_textOptions
            End Get
        End Property

        Friend Sub RaiseChanged()
            RaiseEvent Changed(Me, EventArgs.Empty)
        End Sub

        ''' <summary>Copies the colours and font that are in use onto a control.</summary>
        Friend Sub ApplyTo(ByVal target As Control)
            If target Is Nothing Then Return
            If m_options.UseBackColor AndAlso Not m_backColor.IsEmpty Then
                Try
                    target.BackColor = m_backColor
                Catch ex As ArgumentException
                    ' The control cannot take a transparent colour; keep its own.
                End Try
            End If
            If m_options.UseForeColor AndAlso Not m_foreColor.IsEmpty Then target.ForeColor = m_foreColor
            If m_options.UseFont AndAlso m_font IsNot Nothing Then target.Font = m_font
        End Sub

        Friend Function ToContentAlignment() As DataGridViewContentAlignment
            Select Case m_textOptions.HAlignment
                Case HorzAlignment.Center
                    Return DataGridViewContentAlignment.MiddleCenter
                Case HorzAlignment.Far
                    Return DataGridViewContentAlignment.MiddleRight
                Case HorzAlignment.Near
                    Return DataGridViewContentAlignment.MiddleLeft
                Case Else
                    Return DataGridViewContentAlignment.NotSet
            End Select
        End Function
    End Class

End Namespace
