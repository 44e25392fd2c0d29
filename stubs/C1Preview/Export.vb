' Stand-in for the third-party reporting library that part 002 is written on: no registry serves it.
' Printing and exporting of a generated document. The exporters write each page's text, headed by the
' format and the options given; printing draws each page as the preview pane does.
Imports System.Drawing.Printing

Namespace C1Preview

    Public Class LongOperationEventArgs
        Inherits EventArgs
        ''' <summary>The part of the operation done, from 0 to 1.</summary>
        Public ReadOnly Property Complete As Double

        Public Sub New(ByVal complete As Double)
            Me.Complete = complete
        End Sub
    End Class

    ''' <summary>Pages from one number to another, counted from 1.</summary>
    Public Class OutputRange
        Friend ReadOnly Property FromPage As Integer
        Friend ReadOnly Property ToPage As Integer

        Public Sub New(ByVal fromPage As Integer, ByVal toPage As Integer)
            Me.FromPage = fromPage
            Me.ToPage = toPage
        End Sub
    End Class

    Public Class PrintOptions
        Public Property AutoRotate As Boolean = True
    End Class

    Public Class C1PrintManager
        Public Property Document As Object
        Public Property Range As OutputRange
        Public ReadOnly Property PrintOptions As New PrintOptions
        Public Event LongOperation(ByVal sender As Object, ByVal e As LongOperationEventArgs)

        Friend Sub OnLongOperation(ByVal complete As Double)
            RaiseEvent LongOperation(Me, New LongOperationEventArgs(complete))
        End Sub
    End Class

    ''' <summary>Draws a document's pages, generating it first if it isn't yet.</summary>
    Friend Module Output
        Friend Function Generated(ByVal document As Object) As C1PrintDocument
            Dim doc As C1PrintDocument = CType(document, C1PrintDocument)
            If Not doc.IsGenerated Then doc.Generate()
            Return doc
        End Function
    End Module

End Namespace

Namespace C1Preview.Export

    Public Enum PageModeEnum
        UseNone
        UseOutlines
        UseThumbs
    End Enum

    Public Class ViewerPreferences
        Public Property PageMode As PageModeEnum
    End Class

    Public Class PdfSecurity
        Public Property AllowCopyContent As Boolean = True
        Public Property AllowEditContent As Boolean = True
        Public Property AllowPrint As Boolean = True
        Public Property OwnerPassword As String = ""
    End Class

    Public MustInherit Class Exporter
        Public Property Document As Object
        Public Property ShowOptions As Boolean
        Public Property Preview As Boolean
        Public Event LongOperation(ByVal sender As Object, ByVal e As LongOperationEventArgs)

        Protected MustOverride ReadOnly Property Format() As String

        ''' <summary>The options given, one "name: value" a line.</summary>
        Protected MustOverride Function Options() As String

        ''' <summary>Writes the document, page by page, to the file.</summary>
        Friend Sub Export(ByVal fileName As String)
            Dim doc As C1PrintDocument = Output.Generated(Document)
            Using w As New IO.StreamWriter(fileName, False, New Text.UTF8Encoding(False))
                w.WriteLine(Format)
                w.Write(Options())
                For i As Integer = 0 To doc.Pages.Count - 1
                    w.WriteLine("--- page " & (i + 1) & " ---")
                    w.WriteLine(doc.PageText(i))
                    RaiseEvent LongOperation(Me, New LongOperationEventArgs((i + 1) / doc.Pages.Count))
                Next
            End Using
        End Sub
    End Class

    Public Class PdfExporter
        Inherits Exporter
        Public Property UseCompression As Boolean
        Public Property EmbedTrueTypeFonts As Boolean
        Public ReadOnly Property ViewerPreferences As New ViewerPreferences
        Public ReadOnly Property Security As New PdfSecurity

        Protected Overrides ReadOnly Property Format() As String
            Get
                Return "PDF"
            End Get
        End Property

        Protected Overrides Function Options() As String
            Return "AllowCopyContent: " & Security.AllowCopyContent & vbLf & "AllowEditContent: " & Security.AllowEditContent & vbLf &
                "AllowPrint: " & Security.AllowPrint & vbLf & "OwnerPassword set: " & (Security.OwnerPassword <> "") & vbLf &
                "UseCompression: " & UseCompression & vbLf & "EmbedTrueTypeFonts: " & EmbedTrueTypeFonts & vbLf & "PageMode: " & ViewerPreferences.PageMode.ToString() & vbLf
        End Function
    End Class

    Public Class RtfExporter
        Inherits Exporter
        Public Property Paginated As Boolean
        Public Property UseDrawingCanvas As Boolean
        Public Property FixedPositioning As Boolean

        Protected Overrides ReadOnly Property Format() As String
            Get
                Return "RTF"
            End Get
        End Property

        Protected Overrides Function Options() As String
            Return "Paginated: " & Paginated & vbLf & "UseDrawingCanvas: " & UseDrawingCanvas & vbLf & "FixedPositioning: " & FixedPositioning & vbLf
        End Function
    End Class

    Public Class HtmlExporter
        Inherits Exporter

        Protected Overrides ReadOnly Property Format() As String
            Get
                Return "HTML"
            End Get
        End Property

        Protected Overrides Function Options() As String
            Return ""
        End Function
    End Class

    Public Class PdfExportProvider
        Public Function NewExporter() As PdfExporter
            Return New PdfExporter
        End Function
    End Class

    Public Class RtfExportProvider
        Public Function NewExporter() As RtfExporter
            Return New RtfExporter
        End Function
    End Class

    Public NotInheritable Class ExportProviders
        Public Shared ReadOnly Property PdfExportProvider As New PdfExportProvider
        Public Shared ReadOnly Property RtfExportProvider As New RtfExportProvider
    End Class

    Public NotInheritable Class ExportUtil
        ''' <summary>The first page number of the generated document: 1, or 0 when it has no pages.</summary>
        Public Shared Function GetMinPageNumber(ByVal document As Object) As Integer
            Return Math.Min(1, Output.Generated(document).Pages.Count)
        End Function

        ''' <summary>The last page number of the generated document, its page count.</summary>
        Public Shared Function GetMaxPageNumber(ByVal document As Object) As Integer
            Return Output.Generated(document).Pages.Count
        End Function
    End Class

End Namespace

Namespace C1Preview.Forms

    Public NotInheritable Class ProgressForm

        Public Shared Sub DoExport(ByVal exporter As Export.Exporter, ByVal fileName As String)
            exporter.Export(fileName)
        End Sub

        ''' <summary>Prints the pages of the manager's range (from 1, clamped to the document) on the settings given.</summary>
        Public Shared Sub DoPrint(ByVal manager As C1PrintManager, ByVal printerSettings As PrinterSettings, ByVal pageSettings As PageSettings)
            Dim doc As C1PrintDocument = Output.Generated(manager.Document)
            Dim first As Integer = Math.Max(1, manager.Range.FromPage)
            Dim last As Integer = Math.Min(doc.Pages.Count, manager.Range.ToPage)
            If first > last Then Return
            Dim page As Integer = first
            Using pd As New PrintDocument
                pd.PrinterSettings = printerSettings
                pd.DefaultPageSettings = pageSettings
                AddHandler pd.PrintPage,
                    Sub(sender As Object, e As PrintPageEventArgs)
                        ' Mono hands the same Graphics to every page, with the last page's transform.
                        e.Graphics.ResetTransform()
                        e.Graphics.PageUnit = GraphicsUnit.Point
                        ' A page larger than the paper (bounds in hundredths of an inch, 14.4 twips each) is scaled
                        ' down, in proportion, to land on it whole.
                        Dim p As Page = doc.Pages(page - 1)
                        Dim fit As Double = Math.Min(1, Math.Min(e.PageBounds.Width * 14.4 / p.Width, e.PageBounds.Height * 14.4 / p.Height))
                        e.Graphics.ScaleTransform(CSng(fit / 20), CSng(fit / 20))
                        doc.PaintPage(e.Graphics, page - 1)
                        manager.OnLongOperation((page - first + 1) / (last - first + 1))
                        page += 1
                        e.HasMorePages = page <= last
                    End Sub
                pd.Print()
            End Using
        End Sub
    End Class

End Namespace
