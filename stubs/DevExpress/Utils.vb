' Stand-in for the DevExpress WinForms suite (DevExpress.Utils: appearance objects, shared enums and
' the item collection behind the collections the designer fills with AddRange).
' Only the members the RenmeVo and BrinoVex programs use are here.
Namespace DevExpress.Utils

    Public Enum DefaultBoolean
        [False] = 1
        [Default] = 2
    End Enum

    Public Enum HorzAlignment
        [Default] = 0
        Center = 2
    End Enum

    ''' <summary>Tooltip object; only its type is used (as an EditorButton constructor argument).</summary>
    Public Class SuperToolTip
    End Class

    ''' <summary>The Use flags of an appearance; kept only, as a colour that is set is always used.</summary>
    Public Class AppearanceOptions
        Public Property UseBackColor As Boolean
        Public Property UseForeColor As Boolean
        Public Property UseTextOptions As Boolean
    End Class

    Public Class TextOptions
        Public Property HAlignment As HorzAlignment
    End Class

    ''' <summary>
    ''' Colours of a control part. The owner shows the colours that are set when it is created (forms
    ''' and labels) or when its settings are applied (editors); a tree list column header uses
    ''' TextOptions.HAlignment.
    ''' </summary>
    Public Class AppearanceObject
        Friend Sub New()
        End Sub

        Public Property BackColor As Color
        Public Property ForeColor As Color
        Public ReadOnly Property Options As New AppearanceOptions()
        Public ReadOnly Property TextOptions As New TextOptions()

        ''' <summary>Copies the colours that are set onto a control.</summary>
        Friend Sub ApplyTo(ByVal target As Control)
            If Not BackColor.IsEmpty Then
                Try
                    target.BackColor = BackColor
                Catch ex As ArgumentException
                    ' The control cannot take a transparent colour; keep its own.
                End Try
            End If
            If Not ForeColor.IsEmpty Then target.ForeColor = ForeColor
        End Sub
    End Class

    ''' <summary>
    ''' A list the designer fills with AddRange. Changed is raised when items are added or the list
    ''' is cleared (the changes the programs make), and when an item reports a change (OnChanged).
    ''' </summary>
    Public Class ItemCollection(Of T)
        Inherits System.Collections.ObjectModel.Collection(Of T)

        Friend Event Changed As EventHandler

        Public Sub AddRange(ByVal items As T())
            For Each item As T In items
                Add(item)
            Next
        End Sub

        Protected Overrides Sub InsertItem(ByVal index As Integer, ByVal item As T)
            MyBase.InsertItem(index, item)
            OnChanged()
        End Sub

        Protected Overrides Sub ClearItems()
            MyBase.ClearItems()
            OnChanged()
        End Sub

        Friend Sub OnChanged()
            RaiseEvent Changed(Me, EventArgs.Empty)
        End Sub
    End Class

End Namespace
