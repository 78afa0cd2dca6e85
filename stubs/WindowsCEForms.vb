' Stand-in for Microsoft.WindowsCE.Forms.InputPanel, the Pocket PC's soft keyboard (SIP).
' Written for this project: a desktop has no soft keyboard, so the panel only keeps its
' Enabled state, raises EnabledChanged and reports the desktop area a 240x320 Pocket PC
' leaves visible above it.
Namespace Microsoft.WindowsCE.Forms

    Public Class InputPanel
        Inherits System.ComponentModel.Component

        Private m_Enabled As Boolean
        Public Event EnabledChanged As EventHandler

        Public Property Enabled() As Boolean
            Get
                Return m_Enabled
            End Get
            Set(ByVal Value As Boolean)
                If Value <> m_Enabled Then
                    m_Enabled = Value
                    RaiseEvent EnabledChanged(Me, EventArgs.Empty)
                End If
            End Set
        End Property

        ' Below the 26-pixel title bar: 268 pixels high without the panel, 188 with it
        Public ReadOnly Property VisibleDesktop() As System.Drawing.Rectangle
            Get
                Return New System.Drawing.Rectangle(0, 26, 240, If(m_Enabled, 188, 268))
            End Get
        End Property
    End Class

End Namespace
