' Stand-in for Microsoft.Office.Interop.Excel: Excel is the host program and can't be had here.
' Cells and shapes live in memory and hold exactly what the code wrote; nothing is drawn.
' Worksheets(index), ReadCsv, WriteCsv, Shape.Kind and Shape.Numbers are host-side members for
' the example and the tests, as Excel itself opens and saves CSV files.
Imports Microsoft.Office.Core
Imports Microsoft.VisualBasic.FileIO

Namespace Microsoft.Office.Interop.Excel

    Public Class Application
        Private ReadOnly Sheets As New Dictionary(Of Integer, Worksheet)

        ''' <summary>The worksheet that was selected last.</summary>
        Public Property ActiveSheet As Object

        ''' <summary>The workbook's worksheets, numbered from 1; each is made on first use.</summary>
        Public ReadOnly Property Worksheets(ByVal index As Integer) As Worksheet
            Get
                If Not Sheets.ContainsKey(index) Then Sheets(index) = New Worksheet()
                Return Sheets(index)
            End Get
        End Property
    End Class

    Public Class Worksheet
        Private ReadOnly CellMap As New Dictionary(Of (Integer, Integer), Range)

        Public ReadOnly Property Shapes As New Shapes()

        Public ReadOnly Property Cells(ByVal row As Integer, ByVal column As Integer) As Range
            Get
                If Not CellMap.ContainsKey((row, column)) Then CellMap((row, column)) = New Range()
                Return CellMap((row, column))
            End Get
        End Property

        ''' <summary>
        ''' Reads a UTF-8 CSV file: line n is row n, field m is column m. Each field is kept as the
        ''' text it holds; empty fields stay empty cells.
        ''' </summary>
        Public Sub ReadCsv(ByVal path As String)
            Dim row As Integer = 0
            For Each line As String In File.ReadAllLines(path, Encoding.UTF8)
                row += 1
                Using parser As New TextFieldParser(New StringReader(line))
                    parser.SetDelimiters(",")
                    parser.TrimWhiteSpace = False
                    If parser.EndOfData Then Continue For
                    Dim fields As String() = parser.ReadFields()
                    For column As Integer = 1 To fields.Length
                        If fields(column - 1) <> "" Then Cells(row, column).Value = fields(column - 1)
                    Next column
                End Using
            Next line
        End Sub

        ''' <summary>
        ''' Writes every row up to the last cell that holds a value, numbers in invariant form, as
        ''' UTF-8 CSV; fields with a comma, a quote or a line break are quoted.
        ''' </summary>
        Public Sub WriteCsv(ByVal path As String)
            Dim lastRow As Integer = 0
            Dim lastColumn As Integer = 0
            For Each cell In CellMap
                If Text(cell.Value.Value) <> "" Then
                    lastRow = Math.Max(lastRow, cell.Key.Item1)
                    lastColumn = Math.Max(lastColumn, cell.Key.Item2)
                End If
            Next cell
            Dim csv As New StringBuilder()
            For row As Integer = 1 To lastRow
                Dim fields As New List(Of String)
                For column As Integer = 1 To lastColumn
                    Dim field As String = If(CellMap.ContainsKey((row, column)), Text(CellMap((row, column)).Value), "")
                    If field.IndexOfAny({","c, """"c, ControlChars.Cr, ControlChars.Lf}) >= 0 Then
                        field = """" & field.Replace("""", """""") & """"
                    End If
                    fields.Add(field)
                Next column
                csv.AppendLine(String.Join(",", fields))
            Next row
            File.WriteAllText(path, csv.ToString(), New UTF8Encoding(False))
        End Sub

        Private Shared Function Text(ByVal value As Object) As String
            Return Convert.ToString(value, CultureInfo.InvariantCulture)
        End Function
    End Class

    Public Class Range
        Public Property Value As Object
        Public ReadOnly Property Font As New Font()
    End Class

    Public Class Font
        Public Property Color As Integer
    End Class

    Public Class Shapes
        Private ReadOnly List As New List(Of Shape)

        Public ReadOnly Property Count As Integer
            Get
                Return List.Count
            End Get
        End Property

        ''' <summary>The shape at index, counted from 1 in the order the shapes were added.</summary>
        Public Function Item(ByVal index As Object) As Shape
            Return List(CInt(index) - 1)
        End Function

        Public Function AddLine(ByVal BeginX As Single, ByVal BeginY As Single, ByVal EndX As Single, ByVal EndY As Single) As Shape
            Return Add("Line", BeginX, BeginY, EndX, EndY)
        End Function

        Public Function AddShape(ByVal Type As MsoAutoShapeType, ByVal Left As Single, ByVal Top As Single, ByVal Width As Single, ByVal Height As Single) As Shape
            Return Add(Type.ToString(), Left, Top, Width, Height)
        End Function

        Public Function AddTextbox(ByVal Orientation As MsoTextOrientation, ByVal Left As Single, ByVal Top As Single, ByVal Width As Single, ByVal Height As Single) As Shape
            Return Add("Textbox", Left, Top, Width, Height)
        End Function

        Private Function Add(ByVal kind As String, ParamArray numbers As Single()) As Shape
            Dim shape As New Shape(Me, kind, numbers)
            List.Add(shape)
            Return shape
        End Function

        Friend Sub Remove(ByVal shape As Shape)
            List.Remove(shape)
        End Sub
    End Class

    Public Class Shape
        Private ReadOnly Owner As Shapes

        Friend Sub New(ByVal owner As Shapes, ByVal kind As String, ByVal numbers As Single())
            Me.Owner = owner
            Me.Kind = kind
            Me.Numbers = numbers
        End Sub

        ''' <summary>Line, Textbox, or the AutoShape type it was added as.</summary>
        Public ReadOnly Property Kind As String
        ''' <summary>The four numbers it was added with.</summary>
        Public ReadOnly Property Numbers As Single()
        Public ReadOnly Property Line As New LineFormat()
        Public ReadOnly Property Fill As New FillFormat()
        Public Property Rotation As Single
        Public ReadOnly Property TextFrame As New TextFrame()
        Public ReadOnly Property TextEffect As New TextEffectFormat()

        Public Sub Delete()
            Owner.Remove(Me)
        End Sub
    End Class

    Public Class LineFormat
        Public Property Weight As Single
        Public Property Visible As MsoTriState = MsoTriState.msoTrue
        Public ReadOnly Property ForeColor As New ColorFormat()
    End Class

    Public Class FillFormat
        Public Property Visible As MsoTriState = MsoTriState.msoTrue
        Public ReadOnly Property ForeColor As New ColorFormat()
    End Class

    Public Class ColorFormat
        Public Property RGB As Integer
    End Class

    Public Class TextFrame
        Public ReadOnly Property Characters As New Characters()
    End Class

    Public Class Characters
        Public Property Text As String
    End Class

    Public Class TextEffectFormat
        Public Property FontSize As Single
    End Class

End Namespace
