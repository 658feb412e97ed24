' Stand-in for the Windows Media Player ActiveX control (AxMediaPlayer): a plain control that keeps the
' file it is given and shows its name; it plays nothing.
Namespace AxMediaPlayer

    Public Class AxMediaPlayer
        Inherits Control
        Implements System.ComponentModel.ISupportInitialize

        Private _fileName As String = ""
        Private _stopped As Boolean

        Public Property ContainingControl As ContainerControl
        Public Property OcxState As AxHost.State

        Public Property FileName As String
            Get
                Return _fileName
            End Get
            Set(ByVal value As String)
                _fileName = value
                _stopped = False
                Invalidate()
            End Set
        End Property

        Public Sub [Stop]()
            _stopped = True
            Invalidate()
        End Sub

        Public Sub BeginInit() Implements System.ComponentModel.ISupportInitialize.BeginInit
            SuspendLayout()
        End Sub

        Public Sub EndInit() Implements System.ComponentModel.ISupportInitialize.EndInit
            ResumeLayout()
        End Sub

        Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
            MyBase.OnPaint(e)
            TextRenderer.DrawText(e.Graphics, If(_stopped, "Stopped", IO.Path.GetFileName(_fileName)), Font, ClientRectangle, ForeColor)
        End Sub
    End Class

End Namespace
