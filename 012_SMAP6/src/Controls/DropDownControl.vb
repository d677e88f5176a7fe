Namespace Controls
    ''' <summary>
    ''' A button beside a drop-down toggle (DropDown): while the toggle is down its menu (Menu) is
    ''' shown below it.
    ''' </summary>
    Public Class DropDownControl
        Inherits Panel
        Implements System.ComponentModel.ISupportInitialize

        ''' <summary>A check box that shows ToolTipText when the mouse rests on it.</summary>
        Public Class ToggleButton
            Inherits CheckBox
            Private ReadOnly m_Tip As New ToolTip
            Private m_Text As String = String.Empty

            Public Property ToolTipText As String
                Get
                    Return m_Text
                End Get
                Set(value As String)
                    m_Text = value
                    m_Tip.SetToolTip(Me, value)
                End Set
            End Property

            Protected Overrides Sub Dispose(disposing As Boolean)
                If disposing Then m_Tip.Dispose()
                MyBase.Dispose(disposing)
            End Sub
        End Class

        Public ReadOnly Property Button As New Base.Controls.ToolTip.Button
        Public ReadOnly Property DropDown As New ToggleButton With {.Appearance = Appearance.Button, .Dock = DockStyle.Fill}
        ''' <summary>The menu the toggle shows.</summary>
        Public Property Menu As ContextMenu

        Public Sub New()
            Controls.Add(DropDown)
            Controls.Add(Button)
            AddHandler DropDown.Click, AddressOf OnDropDownClick
        End Sub

        Private Sub OnDropDownClick(ByVal sender As Object, ByVal e As EventArgs)
            If Menu IsNot Nothing Then Menu.Show(Me, New Point(0, Height))
            DropDown.Checked = False
        End Sub

        Public Sub BeginInit() Implements System.ComponentModel.ISupportInitialize.BeginInit
            SuspendLayout()
        End Sub

        Public Sub EndInit() Implements System.ComponentModel.ISupportInitialize.EndInit
            ResumeLayout()
        End Sub
    End Class
End Namespace
