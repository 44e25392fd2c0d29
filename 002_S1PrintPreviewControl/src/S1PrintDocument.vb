' Wraps a print document with default page settings plus shortcuts to its margins, orientation,
' color mode, paper kind, line spacing and text color, along with helpers that list printers and
' paper sizes and turn color strings into colors. Page-setting shortcuts read and write the
' PageSettings of the current PageLayout, while line spacing and text color go through the
' document Style. The printer name is held in a separate private PrinterSettings object that
' nothing else in the class reads. The constructor fills in the default layout, tag delimiters and
' units, and also sets two shared C1PrintDocument settings that apply beyond this instance.
Imports C1.C1Preview

Public Class S1PrintDocument
    Inherits C1PrintDocument

    Private m_Graphics As Drawing.Graphics
    Private m_Restricted As Boolean
    Private m_roLineNumber As RenderObject
    ''' <summary>
    ''' Used only by the Printer property, so changing the printer name here does not touch the page
    ''' layout settings.
    ''' </summary>
    Private m_PrinterSettings As New Drawing.Printing.PrinterSettings


    ''' <summary>
    ''' The order of tests matters: a numeric string such as "255" goes to FromWin32, which reads it
    ''' as a Win32 color value (255 gives red), before any name or "#" check. A string starting with
    ''' a letter, such as "Navy", is looked up by name. "#FF0000" is parsed as HTML. Anything else,
    ''' such as "(red)", falls back to WhiteSmoke.
    ''' </summary>
    Public Function TranslateColor(ByVal Value As String) As Drawing.Color

        If IsNumeric(Value) Then
            Return Drawing.ColorTranslator.FromWin32(CInt(Value))
        ElseIf Value Like "[a-zA-Z]*" Then
            Return Drawing.Color.FromName(Value)
        ElseIf Value.StartsWith("#") Then
            Return Drawing.ColorTranslator.FromHtml(Value)
        Else
            Return Drawing.Color.WhiteSmoke
        End If

    End Function

    <System.ComponentModel.Description("Get the list of installed printers.")> _
    Public Function InstalledPrinters() As Microsoft.VisualBasic.Collection
        Dim icnt As Integer
        Dim Name As String
        ' Assigning to the function name makes the new Collection the return value. Each printer
        ' name is also its key, so callers can look a printer up by name.
        InstalledPrinters = New Collection

        For icnt = 0 To System.Drawing.Printing.PrinterSettings.InstalledPrinters.Count - 1
            Name = System.Drawing.Printing.PrinterSettings.InstalledPrinters.Item(icnt)
            InstalledPrinters.Add(Name, Name, Nothing, Nothing)
        Next

    End Function

    <System.ComponentModel.Description("Get the list of papersizes supported by the installed current printer.")> _
    Public Function PaperSizes(ByVal PrinterName As String) As Microsoft.VisualBasic.Collection
        ' Returns an empty collection when the named printer is not valid, because the loop runs
        ' only when IsValid is true.
        Dim coll As New Collection
        Dim prtset As New Drawing.Printing.PrinterSettings
        Dim psize As Drawing.Printing.PaperSize

        prtset.PrinterName = PrinterName
        If prtset.IsValid Then
            For Each psize In prtset.PaperSizes
                ' Skips sizes whose Kind is not a member of the PaperKind enum, so only sizes the
                ' enum names are returned.
                If System.Enum.IsDefined(psize.Kind.GetType(), psize.Kind) Then
                    Try
                        ' Keyed by RawKind as text. A second size with the same RawKind makes Add
                        ' throw, and the empty Catch drops it, so the first entry for each RawKind
                        ' is kept.
                        coll.Add(psize, CStr(psize.RawKind), Nothing, Nothing)
                    Catch
                    End Try
                End If
            Next
        End If
        Return coll

    End Function

    ''' <summary>
    ''' Plain storage for a render object. Nothing in this class reads it.
    ''' </summary>
    Public Property roLineNumber() As RenderObject
        Get
            Return m_roLineNumber
        End Get
        Set(ByVal Value As RenderObject)
            m_roLineNumber = Value
        End Set
    End Property

    ''' <summary>
    ''' Plain flag storage. Nothing in this class reads it.
    ''' </summary>
    Public Property Restricted() As Boolean
        Get
            Return m_Restricted
        End Get
        Set(ByVal Value As Boolean)
            m_Restricted = Value
        End Set
    End Property

    <System.ComponentModel.Description("Returns or sets the color mode on color printers.")> _
    Public Overloads Property ColorMode() As Boolean
        Get
            Return PageLayout.PageSettings.Color
        End Get
        Set(ByVal Value As Boolean)
            PageLayout.PageSettings.Color = Value
        End Set
    End Property

    <System.ComponentModel.Browsable(False), _
    System.ComponentModel.Description("Returns or sets the paper orientation."), _
    System.ComponentModel.DefaultValue(False)> _
     Public Overloads Property Landscape() As Boolean
        Get
            Return PageLayout.PageSettings.Landscape
        End Get
        Set(ByVal Value As Boolean)
            PageLayout.PageSettings.Landscape = Value
        End Set
    End Property

    <System.ComponentModel.DefaultValue(100), _
    System.ComponentModel.Browsable(True), _
    System.ComponentModel.Description("Returns or sets the line spacing, as a percentage (e.g. 100 is single spacing, 200 is double spacing).")> _
    Public Overloads Property LineSpacing() As Single
        Get
            Return Style.LineSpacing
        End Get
        Set(ByVal Value As Single)
            Style.LineSpacing = Value
        End Set
    End Property

    <System.ComponentModel.Description("Returns or sets the Bottom margin, in twips.")> _
    Public Overloads Property MarginBottom() As Unit
        Get
            Return PageLayout.PageSettings.BottomMargin
        End Get
        Set(ByVal Value As Unit)
            PageLayout.PageSettings.BottomMargin = Value
        End Set
    End Property

    <System.ComponentModel.Description("Returns or sets the left margin, in twips.")> _
    Public Overloads Property MarginLeft() As Unit
        Get
            Return PageLayout.PageSettings.LeftMargin
        End Get
        Set(ByVal Value As Unit)
            PageLayout.PageSettings.LeftMargin = Value
        End Set
    End Property

    <System.ComponentModel.Description("Returns or sets the right margin, in twips.")> _
    Public Overloads Property MarginRight() As Unit
        Get
            Return PageLayout.PageSettings.RightMargin
        End Get
        Set(ByVal Value As Unit)
            PageLayout.PageSettings.RightMargin = Value
        End Set
    End Property

    <System.ComponentModel.Description("Returns or sets the Top margin, in twips.")> _
    Public Overloads Property MarginTop() As Unit
        Get
            Return PageLayout.PageSettings.TopMargin
        End Get
        Set(ByVal Value As Unit)
            PageLayout.PageSettings.TopMargin = Value
        End Set
    End Property

    <System.ComponentModel.Description("Returns whether a given page size is available on the current printer.")> _
    Public Overloads Property PaperKind() As System.Drawing.Printing.PaperKind
        Get
            Return PageLayout.PageSettings.PaperKind
        End Get
        Set(ByVal Value As System.Drawing.Printing.PaperKind)
            PageLayout.PageSettings.PaperKind = Value
        End Set
    End Property

    <System.ComponentModel.Description("Get/set the name of the current printer.")> _
        Public Overloads Property Printer() As String
        Get
            Return m_PrinterSettings.PrinterName
        End Get
        Set(ByVal Value As String)
            m_PrinterSettings.PrinterName = Value
        End Set
    End Property

    <System.ComponentModel.Description("Returns a list of installed printers.")> _
    Public ReadOnly Property Printers() As Microsoft.VisualBasic.Collection
        Get
            Dim icnt As Integer
            Dim Name As String
            Dim oprinters As Collection
            oprinters = New Collection
            For icnt = 0 To System.Drawing.Printing.PrinterSettings.InstalledPrinters.Count - 1
                Name = System.Drawing.Printing.PrinterSettings.InstalledPrinters.Item(icnt)
                oprinters.Add(Name, Name, Nothing, Nothing)
            Next
            Return oprinters
        End Get
    End Property

    <System.ComponentModel.Description("Returns true if c1Printer is ready for use.")> _
    Public ReadOnly Property Ready() As Boolean
        Get
            ' True only while BusyState is Ready, so it reads false during any other busy state.
            Return Me.BusyState = BusyStateEnum.Ready
        End Get
    End Property

    <System.ComponentModel.Description("Returns or sets the color used to print text.")> _
    Public Overloads Property TextColor() As Drawing.Color
        Get
            Return Style.TextColor
        End Get
        Set(ByVal Value As Drawing.Color)
            Style.TextColor = Value
        End Set
    End Property

    ''' <summary>
    ''' Sets the defaults on the Default page layout: color on, portrait, A4 and 2-inch margins. The
    ''' shortcut properties above instead act on the current PageLayout.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        With Me.PageLayouts.Default.PageSettings
            .Color = True
            .Landscape = False
            .PaperKind = Drawing.Printing.PaperKind.A4
            .BottomMargin = New Unit(2, UnitTypeEnum.Inch)
            .LeftMargin = New Unit(2, UnitTypeEnum.Inch)
            .RightMargin = New Unit(2, UnitTypeEnum.Inch)
            .TopMargin = New Unit(2, UnitTypeEnum.Inch)
        End With
        Me.AllowNonReflowableDocs = True
        Me.PageLayouts.PrintFooterOnFirstPage = True
        Me.PageLayouts.PrintHeaderOnFirstPage = True
        ' Tags in document text are delimited by these multi-character markers, so ordinary square
        ' brackets in text are not taken as tags.
        MyBase.TagOpenParen = "~~~["
        MyBase.TagCloseParen = "~~~]"
        ' Both resolved and default units are pixels, so plain numeric sizes given without a unit
        ' are read as pixels.
        MyBase.ResolvedUnit = UnitTypeEnum.Pixel
        MyBase.DefaultUnit = UnitTypeEnum.Pixel
        ' These are shared members set through the class name, so each construction resets them
        ' for all C1PrintDocument instances, not just this one.
        C1PrintDocument.UsePrinterForDefaultPageSettings = True
        C1PrintDocument.MeasurementDevice = MeasurementDeviceEnum.Printer
    End Sub

End Class
