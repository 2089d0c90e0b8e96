' A plain stand-in for DevExpress XtraReports, which no registry here serves. It holds only the
' members that this project calls, and CreateDocument is a plain text renderer and no more: it
' writes each band's control texts into one page, with no layout, fonts or borders.

Namespace DevExpress.XtraPrinting

    <Flags>
    Public Enum BorderSide
        Left = 1
        Right = 4
        Bottom = 8
    End Enum

    Public Enum TextAlignment
        MiddleLeft
        MiddleRight
    End Enum

    ''' <summary>
    ''' One rendered page, as plain text.
    ''' </summary>
    Public Class Page
        Public Property Text As String
    End Class

End Namespace

Namespace DevExpress.XtraReports.UI

    Public Class XtraReport
        Public Property DataSource As Object
        Public Property DataMember As String
        Public ReadOnly Property Bands As New List(Of Band)
        Public ReadOnly Property Pages As New List(Of Page)

        ''' <summary>
        ''' Renders the bands in their order into a new page: the detail band once for each row of
        ''' the DataSource's DataMember table, every other band once.
        ''' </summary>
        Public Sub CreateDocument()
            Dim sPage As New System.Text.StringBuilder
            For Each oBand As Band In Bands
                If TypeOf oBand Is DetailBand Then
                    For i As Integer = 0 To CType(DataSource, DataSet).Tables(DataMember).Rows.Count - 1
                        oBand.Render(sPage, i)
                    Next
                Else
                    oBand.Render(sPage, -1)
                End If
            Next
            Pages.Add(New Page With {.Text = sPage.ToString()})
        End Sub
    End Class

    Public Class Band
        Public ReadOnly Property Controls As New List(Of XRControl)

        Friend Sub Render(ByVal sPage As System.Text.StringBuilder, ByVal iRow As Integer)
            For Each oControl As XRControl In Controls
                sPage.AppendLine(oControl.Render(iRow))
            Next
        End Sub
    End Class

    Public Class ReportHeaderBand
        Inherits Band
    End Class

    Public Class DetailBand
        Inherits Band
    End Class

    Public Class ReportFooterBand
        Inherits Band
    End Class

    Public Class XRControl
        Public Property Text As String = ""
        Public Property Width As Integer
        Public Property Height As Integer
        Public Property Font As Font
        Public Property BorderColor As Color
        Public Property Borders As BorderSide
        Public Property TextAlignment As TextAlignment
        Public ReadOnly Property DataBindings As New XRBindingCollection

        ''' <summary>
        ''' The control's text. In the detail band (iRow 0 and up) a bound Text is read from that row
        ''' of the bound table.
        ''' </summary>
        Friend Overridable Function Render(ByVal iRow As Integer) As String
            Dim oBinding As XRBinding = DataBindings.Find(Function(b) b.PropertyName = "Text")
            If oBinding Is Nothing OrElse iRow < 0 Then Return Text
            Dim sMember() As String = oBinding.DataMember.Split("."c)
            Return CType(oBinding.DataSource, DataSet).Tables(sMember(0)).Rows(iRow)(sMember(1)).ToString()
        End Function
    End Class

    Public Class XRLabel
        Inherits XRControl
    End Class

    Public Class XRTableCell
        Inherits XRControl
    End Class

    ''' <summary>
    ''' A table row prints as its cells' texts on one line.
    ''' </summary>
    Public Class XRTableRow
        Inherits XRControl
        Public ReadOnly Property Cells As New List(Of XRTableCell)

        Friend Overrides Function Render(ByVal iRow As Integer) As String
            Return String.Join(" | ", Cells.Select(Function(c) c.Render(iRow)))
        End Function
    End Class

    Public Class XRTable
        Inherits XRControl
        Public ReadOnly Property Rows As New List(Of XRTableRow)

        Friend Overrides Function Render(ByVal iRow As Integer) As String
            Return String.Join(vbNewLine, Rows.Select(Function(r) r.Render(iRow)))
        End Function
    End Class

    Public Class XRBinding
        Public Property PropertyName As String
        Public Property DataSource As Object
        Public Property DataMember As String
    End Class

    Public Class XRBindingCollection
        Inherits List(Of XRBinding)

        ''' <summary>
        ''' Binds a property to a column, given as "Table.Column" of the DataSet dataSource.
        ''' </summary>
        Public Overloads Sub Add(ByVal propertyName As String, ByVal dataSource As Object, ByVal dataMember As String)
            Add(New XRBinding With {.PropertyName = propertyName, .DataSource = dataSource, .DataMember = dataMember})
        End Sub
    End Class

End Namespace
