Namespace Base.Controls.ToolTip
    ''' <summary>A button that shows ToolTipText when the mouse rests on it.</summary>
    Public Class Button
        Inherits System.Windows.Forms.Button
        ''' <summary>
        ''' The tooltip component belongs to this button and is disposed with it in Dispose.
        ''' </summary>
        Private ReadOnly m_Tip As New System.Windows.Forms.ToolTip
        ''' <summary>
        ''' The text is kept here so the getter returns what was last set; it starts as String.Empty
        ''' rather than Nothing.
        ''' </summary>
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
            ' The managed tooltip is released only on an explicit Dispose; the finalizer path
            ' (disposing False) leaves it alone.
            If disposing Then m_Tip.Dispose()
            MyBase.Dispose(disposing)
        End Sub
    End Class
End Namespace

Namespace Base.Controls.C1Command
    ''' <summary>A form whose commands (toolbar, menus) live in a command holder.</summary>
    Public Interface ICommandable
        ReadOnly Property CommandHolder As Global.C1.Win.C1Command.C1CommandHolder
    End Interface
End Namespace

Namespace Base
    Public Enum BROWSE_STYLE
        OPEN_DIALOG = 0
        SAVE_DIALOG = 1
    End Enum

    ''' <summary>Asks for a file to open or to save (Title, Filter, FileName).</summary>
    Public Class BrowseDialog
        Public Title As String = String.Empty
        Public Filter As String = String.Empty
        Public FileName As String = String.Empty

        Public Function ShowDialog(ByVal style As BROWSE_STYLE, ByVal owner As IWin32Window) As DialogResult
            ' CType gives both branches of If the common type FileDialog; any style other than
            ' SAVE_DIALOG opens an open dialog, and Using disposes the dialog whatever the result.
            Using dlg As FileDialog = If(style = BROWSE_STYLE.SAVE_DIALOG, CType(New SaveFileDialog, FileDialog), New OpenFileDialog)
                dlg.Title = Title
                dlg.Filter = Filter
                dlg.FileName = FileName
                Dim r As DialogResult = dlg.ShowDialog(owner)
                ' FileName changes only on OK, so a cancelled dialog keeps the previous name, and
                ' the next call starts from the last chosen file.
                If r = DialogResult.OK Then FileName = dlg.FileName
                Return r
            End Using
        End Function
    End Class
End Namespace
