''' <summary>
''' Plays Excel's and the VSTO runtime's part, as no Excel runs here:
''' mono bradaZo.Example.exe SHEET.csv [BUTTON ...]
''' reads SHEET.csv into Sheet1, opens the workbook, clicks each button named (by Label or Name;
''' none named: 計算開始), writes Sheet1 back to SHEET.csv and lists the shapes left on Sheet1.
''' </summary>
Module Program

    Function Main(ByVal args As String()) As Integer
        If args.Length = 0 Then
            Console.Error.WriteLine("usage: mono bradaZo.Example.exe SHEET.csv [BUTTON ...]")
            Return 2
        End If
        Dim application As New Excel.Application()
        Dim sheet As Excel.Worksheet = application.Worksheets(1)
        sheet.ReadCsv(args(0))
        Dim workbook As New ThisWorkbook(application)
        Dim ribbon As New Ribbon1()

        Dim buttons As String() = If(args.Length > 1, args.Skip(1).ToArray(), {"計算開始"})
        For Each button As String In buttons
            Dim found As RibbonButton = (From tab In ribbon.Tabs From grp In tab.Groups From item In grp.Items
                                         Where item.Label = button OrElse item.Name = button Select item).OfType(Of RibbonButton)().FirstOrDefault()
            If found Is Nothing Then
                Console.Error.WriteLine("no button " & button)
                Return 2
            End If
            found.PerformClick()
        Next button

        sheet.WriteCsv(args(0))
        For i As Integer = 1 To sheet.Shapes.Count
            Dim shape As Excel.Shape = sheet.Shapes.Item(i)
            Dim line As String = shape.Kind & " " & String.Join(" ", shape.Numbers.Select(Function(n) n.ToString("0.##", CultureInfo.InvariantCulture))) &
                " rotation " & shape.Rotation.ToString(CultureInfo.InvariantCulture)
            If shape.TextFrame.Characters.Text IsNot Nothing Then line &= " text """ & shape.TextFrame.Characters.Text & """"
            Console.WriteLine(line)
        Next i
        Console.WriteLine(sheet.Shapes.Count & " shapes")
        Return 0
    End Function

End Module
