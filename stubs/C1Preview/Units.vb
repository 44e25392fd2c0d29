' Stand-in for the third-party reporting library that part 002 is written on: no registry serves it.
' Units, points, rectangles and line definitions, written from part 002's calls.
Imports System.Globalization
Imports System.Text.RegularExpressions

Namespace C1Preview

    Public Enum UnitTypeEnum
        Auto
        [Default]
        Twips
        Point
        Pixel
        Millimeter
        Inch
        Document
        Percent
    End Enum

    ''' <summary>A length: a number and its unit. Percent lengths may be of the parent's width or height.</summary>
    Public Structure Unit
        Private Shared ReadOnly Suffixes As String() = {"auto", "", "tw", "pt", "pix", "mm", "in", "doc", "%"}
        Private Shared ReadOnly TwipsPer As Double() = {0, 0, 1, 20, 15, 1440 / 25.4, 1440, 4.8, 0}
        Private m_Value As Double
        Private m_Type As UnitTypeEnum
        Private m_Of As String

        Public Sub New(ByVal value As Double, ByVal type As UnitTypeEnum)
            m_Value = value
            m_Type = type
            m_Of = ""
        End Sub

        Public Sub New(ByVal text As String)
            Dim m As Match = Regex.Match(text.Trim().ToLowerInvariant(), "^(auto)$|^([-+]?[0-9]*\.?[0-9]+)\s*(tw|pt|pix|px|mm|in|doc|%width|%height|%)?$")
            If Not m.Success Then Throw New FormatException("Not a length: " & text)
            m_Of = ""
            If m.Groups(1).Success Then
                m_Type = UnitTypeEnum.Auto
                Return
            End If
            m_Value = Double.Parse(m.Groups(2).Value, CultureInfo.InvariantCulture)
            Dim suffix As String = m.Groups(3).Value
            If suffix.StartsWith("%") Then
                m_Type = UnitTypeEnum.Percent
                m_Of = suffix.Substring(1)
            ElseIf suffix = "px" Then
                m_Type = UnitTypeEnum.Pixel
            Else
                m_Type = CType(Array.IndexOf(Suffixes, suffix), UnitTypeEnum)
            End If
        End Sub

        ''' <summary>Converts an absolute length to another absolute unit.</summary>
        Public Function ConvertUnit(ByVal target As UnitTypeEnum) As Double
            If TwipsPer(m_Type) = 0 OrElse TwipsPer(target) = 0 Then
                Throw New InvalidOperationException("Only absolute lengths convert: " & ToString() & " to " & target.ToString())
            End If
            Return m_Value * TwipsPer(m_Type) / TwipsPer(target)
        End Function

        ''' <summary>Twips for this length inside a parent of the given size; a plain number is in the given default unit.</summary>
        Friend Function ToTwips(ByVal parentWidth As Double, ByVal parentHeight As Double, ByVal defaultUnit As UnitTypeEnum) As Double
            Select Case m_Type
                Case UnitTypeEnum.Auto
                    Return 0
                Case UnitTypeEnum.Default
                    Return New Unit(m_Value, defaultUnit).ConvertUnit(UnitTypeEnum.Twips)
                Case UnitTypeEnum.Percent
                    Return m_Value / 100 * If(m_Of = "height", parentHeight, parentWidth)
            End Select
            Return ConvertUnit(UnitTypeEnum.Twips)
        End Function

        Friend ReadOnly Property IsAuto() As Boolean
            Get
                Return m_Type = UnitTypeEnum.Auto
            End Get
        End Property

        Public Overrides Function ToString() As String
            If m_Type = UnitTypeEnum.Auto Then Return "auto"
            Return m_Value.ToString(CultureInfo.InvariantCulture) & Suffixes(m_Type) & m_Of
        End Function

        Public Shared Widening Operator CType(ByVal text As String) As Unit
            Return New Unit(text)
        End Operator

        Public Shared Narrowing Operator CType(ByVal value As Unit) As String
            Return value.ToString()
        End Operator

        Public Shared Widening Operator CType(ByVal value As Double) As Unit
            Return New Unit(value, UnitTypeEnum.Default)
        End Operator
    End Structure

    Public Structure UnitPoint
        Public X As Unit
        Public Y As Unit

        Public Sub New(ByVal x As Unit, ByVal y As Unit)
            Me.X = x
            Me.Y = y
        End Sub
    End Structure

    Public Structure SizeD
        Public Width As Double
        Public Height As Double

        Public Sub New(ByVal width As Double, ByVal height As Double)
            Me.Width = width
            Me.Height = height
        End Sub
    End Structure

    Public Structure RectangleD
        Public X As Double
        Public Y As Double
        Public Width As Double
        Public Height As Double

        Public Sub New(ByVal x As Double, ByVal y As Double, ByVal width As Double, ByVal height As Double)
            Me.X = x
            Me.Y = y
            Me.Width = width
            Me.Height = height
        End Sub

        Public Function ToRectangleF() As RectangleF
            Return New RectangleF(CSng(X), CSng(Y), CSng(Width), CSng(Height))
        End Function
    End Structure

    ''' <summary>A line: its thickness and colour.</summary>
    Public Class LineDef
        Public ReadOnly Width As Unit
        Public ReadOnly Color As Color

        Public Sub New(ByVal width As Unit, ByVal color As Color)
            Me.Width = width
            Me.Color = color
        End Sub
    End Class

    Public Enum AlignHorzEnum
        Left
        Center
        Right
        Justify
    End Enum

    Public Enum AlignVertEnum
        Top
        Center
        Bottom
    End Enum

    Public Enum ImageAlignHorzEnum
        Left
        Center
        Right
    End Enum

    Public Enum ImageAlignVertEnum
        Top
        Center
        Bottom
    End Enum

    Public Enum FlowAlignEnum
        Near
        Center
        Far
    End Enum

    Public Enum BreakEnum
        None
        Page
    End Enum

    Public Enum TableSizingModeEnum
        Auto
        Fixed
    End Enum

    Public Enum SplitBehaviorEnum
        Never
        SplitIfNeeded
    End Enum

    Public Enum BusyStateEnum
        Ready
        Busy
    End Enum

    Public Enum MeasurementDeviceEnum
        Screen
        Printer
    End Enum

End Namespace
