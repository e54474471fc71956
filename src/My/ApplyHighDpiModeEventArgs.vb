' Carries one Windows Forms high-DPI mode as event data, given at construction and readable or
' replaceable later.
Namespace My

    Public Class ApplyHighDpiModeEventArgs
        Inherits System.EventArgs

        Private _HighDpiMode As System.Windows.Forms.HighDpiMode

        Public Sub New(highDpiMode As System.Windows.Forms.HighDpiMode)
            Me.HighDpiMode = highDpiMode
        End Sub

        ''' <summary>
        ''' The public setter lets any code holding this instance replace the mode passed to the
        ''' constructor.
        ''' </summary>
        Public Property HighDpiMode As System.Windows.Forms.HighDpiMode
            Get
                Return _HighDpiMode
            End Get
            Set(value As System.Windows.Forms.HighDpiMode)
                _HighDpiMode = value
            End Set
        End Property
    End Class
End Namespace
