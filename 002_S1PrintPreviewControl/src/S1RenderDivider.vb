''' <summary>
''' Holds the settings for a separator: which kind of divider it is (none, line or new page), plus
''' the color and thickness a line would use. The class only stores these values behind properties
''' and draws nothing itself. MIN and MAX bracket the real kinds in the enum.
''' </summary>
Public Class S1RenderDivider
    Public Enum DIVIDER_Kind
        MIN
        DIVIDER_NONE
        DIVIDER_LINE
        DIVIDER_NEW_PAGE
        MAX
    End Enum
    Private m_Kind As DIVIDER_Kind
    Private m_LineColor As System.Drawing.Color
    Private m_lineThickness As Single
    Public Property Kind() As DIVIDER_Kind

        Get
            Return m_Kind
        End Get
        Set(ByVal Value As DIVIDER_Kind)
            m_Kind = Value
        End Set
    End Property
    Public Property LineColor() As System.Drawing.Color

        Get
            Return m_LineColor
        End Get
        Set(ByVal Value As System.Drawing.Color)
            m_LineColor = Value
        End Set
    End Property
    Public Property LineThickness() As Single
        Get
            Return m_lineThickness
        End Get
        Set(ByVal Value As Single)
            m_lineThickness = Value
        End Set
    End Property

End Class
