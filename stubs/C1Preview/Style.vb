' Stand-in for the third-party reporting library that part 002 is written on: no registry serves it.
' Styles: a value set on a style wins; an unset one comes from its parents, then a plain default.

Namespace C1Preview

    Public Class Style
        Private Shared ReadOnly DefaultFont As New Font("Arial", 10)
        Private ReadOnly m_Values As New Dictionary(Of String, Object)
        Private m_Children As StyleCollection
        ''' <summary>The styles of the containers, which ambient values (font, colour, alignment) come from last.</summary>
        Friend Up As Func(Of IEnumerable(Of Style))
        Public Property Parent As Style
        Public Property AmbientParent As Style

        Friend Function Find(ByVal key As String, ByVal ambient As Boolean) As Object
            Dim found As Object = Nothing
            If m_Values.TryGetValue(key, found) Then Return found
            If ambient AndAlso AmbientParent IsNot Nothing Then found = AmbientParent.Find(key, True)
            If found Is Nothing AndAlso Parent IsNot Nothing Then found = Parent.Find(key, ambient)
            If found Is Nothing AndAlso ambient AndAlso Up IsNot Nothing Then
                For Each container As Style In Up()
                    If container IsNot Nothing Then found = container.Find(key, True)
                    If found IsNot Nothing Then Exit For
                Next
            End If
            Return found
        End Function

        Friend Function GetValue(Of T)(ByVal key As String, ByVal ambient As Boolean, ByVal fallback As T) As T
            Dim found As Object = Find(key, ambient)
            Return If(found Is Nothing, fallback, CType(found, T))
        End Function

        Friend Sub SetValue(ByVal key As String, ByVal value As Object)
            m_Values(key) = value
        End Sub

        Friend Function Copy() As Style
            Dim s As Style = CType(MemberwiseClone(), Style)
            s.m_Values.Clear()
            For Each pair As KeyValuePair(Of String, Object) In m_Values
                s.m_Values.Add(pair.Key, pair.Value)
            Next
            Return s
        End Function

        Public ReadOnly Property Children() As StyleCollection
            Get
                If m_Children Is Nothing Then m_Children = New StyleCollection(Me)
                Return m_Children
            End Get
        End Property

        Friend Property Font() As Font
            Get
                Return GetValue(Of Font)("Font", True, DefaultFont)
            End Get
            Set(ByVal value As Font)
                SetValue("Font", value)
            End Set
        End Property

        Public Property FontSize() As Single
            Get
                Return Font.SizeInPoints
            End Get
            Set(ByVal value As Single)
                Font = New Font(Font.FontFamily, value, Font.Style)
            End Set
        End Property

        Public Property TextColor() As Color
            Get
                Return GetValue("TextColor", True, Color.Black)
            End Get
            Set(ByVal value As Color)
                SetValue("TextColor", value)
            End Set
        End Property

        Public Property BackColor() As Color
            Get
                Return GetValue("BackColor", False, Color.Transparent)
            End Get
            Set(ByVal value As Color)
                SetValue("BackColor", value)
            End Set
        End Property

        Public Property TextAlignHorz() As AlignHorzEnum
            Get
                Return GetValue("TextAlignHorz", True, AlignHorzEnum.Left)
            End Get
            Set(ByVal value As AlignHorzEnum)
                SetValue("TextAlignHorz", value)
            End Set
        End Property

        Public Property TextAlignVert() As AlignVertEnum
            Get
                Return GetValue("TextAlignVert", True, AlignVertEnum.Top)
            End Get
            Set(ByVal value As AlignVertEnum)
                SetValue("TextAlignVert", value)
            End Set
        End Property

        Public Property TextAngle() As Single
            Get
                Return GetValue("TextAngle", True, 0.0F)
            End Get
            Set(ByVal value As Single)
                SetValue("TextAngle", value)
            End Set
        End Property

        Public Property WordWrap() As Boolean
            Get
                Return GetValue("WordWrap", True, True)
            End Get
            Set(ByVal value As Boolean)
                SetValue("WordWrap", value)
            End Set
        End Property

        ''' <summary>Line spacing in percent of the font's line height.</summary>
        Public Property LineSpacing() As Single
            Get
                Return GetValue("LineSpacing", True, 100.0F)
            End Get
            Set(ByVal value As Single)
                SetValue("LineSpacing", value)
            End Set
        End Property

        Public Property ShapeLine() As LineDef
            Get
                Return GetValue("ShapeLine", False, New LineDef(New Unit(1, UnitTypeEnum.Point), Color.Black))
            End Get
            Set(ByVal value As LineDef)
                SetValue("ShapeLine", value)
            End Set
        End Property

        Public Property FlowAlignChildren() As FlowAlignEnum
            Get
                Return GetValue("FlowAlignChildren", False, FlowAlignEnum.Near)
            End Get
            Set(ByVal value As FlowAlignEnum)
                SetValue("FlowAlignChildren", value)
            End Set
        End Property

        Public ReadOnly Property Borders() As Borders
            Get
                Return New Borders(Me)
            End Get
        End Property

        Public ReadOnly Property Padding() As Offsets
            Get
                Return New Offsets(Me, "Padding.")
            End Get
        End Property

        Public ReadOnly Property Spacing() As Offsets
            Get
                Return New Offsets(Me, "Spacing.")
            End Get
        End Property

        Public ReadOnly Property ImageAlign() As ImageAlign
            Get
                Return New ImageAlign(Me)
            End Get
        End Property
    End Class

    Public Class StyleCollection
        Private ReadOnly m_Owner As Style
        Private ReadOnly m_Items As New List(Of Style)

        Friend Sub New(ByVal owner As Style)
            m_Owner = owner
        End Sub

        ''' <summary>Makes a child style, which inherits what it doesn't set from this one.</summary>
        Public Function Add() As Style
            Dim child As New Style With {.Parent = m_Owner}
            m_Items.Add(child)
            Return child
        End Function
    End Class

    ''' <summary>The four sides of a style's padding or spacing.</summary>
    Public Class Offsets
        Private ReadOnly m_Style As Style
        Private ReadOnly m_Prefix As String

        Friend Sub New(ByVal style As Style, ByVal prefix As String)
            m_Style = style
            m_Prefix = prefix
        End Sub

        Private Property Side(ByVal name As String) As Unit
            Get
                Return m_Style.GetValue(m_Prefix & name, False, New Unit(0, UnitTypeEnum.Twips))
            End Get
            Set(ByVal value As Unit)
                m_Style.SetValue(m_Prefix & name, value)
            End Set
        End Property

        Public Property Left() As Unit
            Get
                Return Side("Left")
            End Get
            Set(ByVal value As Unit)
                Side("Left") = value
            End Set
        End Property

        Public Property Top() As Unit
            Get
                Return Side("Top")
            End Get
            Set(ByVal value As Unit)
                Side("Top") = value
            End Set
        End Property

        Public Property Right() As Unit
            Get
                Return Side("Right")
            End Get
            Set(ByVal value As Unit)
                Side("Right") = value
            End Set
        End Property

        Public Property Bottom() As Unit
            Get
                Return Side("Bottom")
            End Get
            Set(ByVal value As Unit)
                Side("Bottom") = value
            End Set
        End Property
    End Class

    ''' <summary>The four border lines of a style; an unset side has no line.</summary>
    Public Class Borders
        Private ReadOnly m_Style As Style

        Friend Sub New(ByVal style As Style)
            m_Style = style
        End Sub

        Public Property Left() As LineDef
            Get
                Return m_Style.GetValue(Of LineDef)("Borders.Left", False, Nothing)
            End Get
            Set(ByVal value As LineDef)
                m_Style.SetValue("Borders.Left", value)
            End Set
        End Property

        Public Property Top() As LineDef
            Get
                Return m_Style.GetValue(Of LineDef)("Borders.Top", False, Nothing)
            End Get
            Set(ByVal value As LineDef)
                m_Style.SetValue("Borders.Top", value)
            End Set
        End Property

        Public Property Right() As LineDef
            Get
                Return m_Style.GetValue(Of LineDef)("Borders.Right", False, Nothing)
            End Get
            Set(ByVal value As LineDef)
                m_Style.SetValue("Borders.Right", value)
            End Set
        End Property

        Public Property Bottom() As LineDef
            Get
                Return m_Style.GetValue(Of LineDef)("Borders.Bottom", False, Nothing)
            End Get
            Set(ByVal value As LineDef)
                m_Style.SetValue("Borders.Bottom", value)
            End Set
        End Property

        Public WriteOnly Property All() As LineDef
            Set(ByVal value As LineDef)
                Left = value
                Top = value
                Right = value
                Bottom = value
            End Set
        End Property
    End Class

    ''' <summary>How an image sits in its box.</summary>
    Public Class ImageAlign
        Private ReadOnly m_Style As Style

        Friend Sub New(ByVal style As Style)
            m_Style = style
        End Sub

        Public Property AlignHorz() As ImageAlignHorzEnum
            Get
                Return m_Style.GetValue("ImageAlign.AlignHorz", False, ImageAlignHorzEnum.Left)
            End Get
            Set(ByVal value As ImageAlignHorzEnum)
                m_Style.SetValue("ImageAlign.AlignHorz", value)
            End Set
        End Property

        Public Property AlignVert() As ImageAlignVertEnum
            Get
                Return m_Style.GetValue("ImageAlign.AlignVert", False, ImageAlignVertEnum.Top)
            End Get
            Set(ByVal value As ImageAlignVertEnum)
                m_Style.SetValue("ImageAlign.AlignVert", value)
            End Set
        End Property

        Public Property BestFit() As Boolean
            Get
                Return m_Style.GetValue("ImageAlign.BestFit", False, False)
            End Get
            Set(ByVal value As Boolean)
                m_Style.SetValue("ImageAlign.BestFit", value)
            End Set
        End Property

        Public Property KeepAspectRatio() As Boolean
            Get
                Return m_Style.GetValue("ImageAlign.KeepAspectRatio", False, True)
            End Get
            Set(ByVal value As Boolean)
                m_Style.SetValue("ImageAlign.KeepAspectRatio", value)
            End Set
        End Property

        Public Property StretchHorz() As Boolean
            Get
                Return m_Style.GetValue("ImageAlign.StretchHorz", False, False)
            End Get
            Set(ByVal value As Boolean)
                m_Style.SetValue("ImageAlign.StretchHorz", value)
            End Set
        End Property
    End Class

End Namespace
