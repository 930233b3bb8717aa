' Reads a beam definition from Sheet1, computes shear force, bending moment and, if requested,
' deflection for a simply supported or cantilever beam of up to four sections, then writes the
' results back to the sheet and draws the diagrams as shapes. Button1 runs ResetSt, IniSet, InMain
' and Beam in that order, and Button2 runs only ResetSt. The input routines fill class-level
' arrays: section lengths and Iz, per-load codes in nCFld and per-load values in FFld.
' DesisionPoint turns these into a sorted list of stations PtX, and CalQy, CalMz and CalDy add
' their values onto those stations. Every input or range error adds to iErr, and any error stops
' the run before output.
Imports Excel = Microsoft.Office.Interop.Excel
Imports Microsoft.Office.Core
Imports Microsoft.Office.Tools.Excel
Imports Microsoft.Office.Tools.Excel.Extensions
Imports Microsoft.Office.Tools.Ribbon
Imports System.Windows.Forms

''' <summary>
''' All state sits in fields that the methods share, so each method depends on the ones before it
''' having filled those fields; see Button1_Click and Beam for the order.
''' </summary>
Public Class Ribbon1

    '　基本事項
    '　・シートに記された部材の設計では、部材は両端支持とすること

    Dim iErr, iBug, iDwgDisp As Integer
    ''' <summary>
    ''' InBuff is one buffer that all the input routines reuse for the trimmed text of the cell just
    ''' read.
    ''' </summary>
    Dim InBuff, BeamName As String
    Const Pi As Double = 3.14159265358979
    Const SIrate As Double = 9.80665
    ''' <summary>
    ''' Dtpp is millimetres per typographic point (25.4 / 72). The drawing code positions everything
    ''' in paper millimetres and divides by Dtpp to get the points that Excel shape calls take.
    ''' </summary>
    Const Dtpp As Single = 0.3527777
    ''' <summary>
    ''' Eps serves as the lower bound for inputs that must be positive, as the offset placed either
    ''' side of a load position, and as the shortest segment CalDy integrates.
    ''' </summary>
    Const Eps As Double = 1.0E-09

    Dim MaxPt As Integer = 140 + MaxSec - 1
    ''' <summary>
    ''' MaxSec is the largest section count InCntl accepts from D7, and MaxNod is one node more. The
    ''' field arrays below take their bounds from these when the class initialises.
    ''' </summary>
    Dim MaxSec As Integer = 4
    Dim MaxNod As Integer = MaxSec + 1
    ''' <summary>
    ''' MaxFl is the column bound of the per-load tables; InLoad stores at most three loads, one of
    ''' each kind.
    ''' </summary>
    Dim MaxFl As Integer = 15
    Dim SorC As String
    Dim nNod, nPt, nSec, nLc As Integer
    Dim EMat, SpanL As Double
    ''' <summary>
    ''' X holds node coordinates built cumulatively by InSec, with X(1) = 0 and X(nSec + 1) = SpanL.
    ''' These arrays are used from index 1, and index 0 is left unused.
    ''' </summary>
    Dim X(MaxNod), SecIz(MaxSec), SecL(MaxSec) As Double
    Const nDivide As Integer = 100
    ''' <summary>
    ''' nCFld holds per-load codes. Row 3 is the kind (1 point load, 2 concentrated moment, 3
    ''' distributed load). Row 6 is the measure (0 actual length, 1 ratio of span). InLoad sets rows
    ''' 1 and 2 to 1 and row 7 to 0. nFld is the number of loads stored.
    ''' </summary>
    Dim nFld, nCFld(7, MaxFl) As Integer
    ''' <summary>
    ''' FFld holds the sheet values per load: row 1 is the magnitude or start intensity, row 2 the
    ''' start position, row 3 the end intensity and row 4 the end position. LdModify derives the
    ''' lengths in xFld and the loads in PyFld and MzFld from it.
    ''' </summary>
    Dim FFld(4, MaxFl), PxFld(2, MaxFl), PyFld(2, MaxFl), MzFld(MaxFl), xFld(2, MaxFl) As Double
    Dim Stress(6), PtX(MaxPt) As Double
    ''' <summary>
    ''' These arrays are indexed like PtX: Iz, shear, moment and deflection at each station.
    ''' PtMzB(i, j) is the moment at station j caused by a unit load at station i.
    ''' </summary>
    Dim PtIz(MaxPt), PtQy(MaxPt), PtMz(MaxPt), PtDisp(MaxPt), PtMzB(MaxPt, MaxPt) As Double
    ''' <summary>
    ''' PtJoint(k) is the index of the first station at or beyond interior node k + 1.
    ''' </summary>
    Dim PtJoint(MaxSec - 1) As Integer
    ''' <summary>
    ''' Element 1 of each array is the index of the station with the largest value, and element 2
    ''' the index of the station with the smallest value.
    ''' </summary>
    Dim MptQy(2), MptMz(2), MptDisp(2) As Integer
    ''' <summary>
    ''' SumFy is the sum of the point loads, SumIfy the sum of the distributed-load resultants and
    ''' SumLdy their total. CalQy adds them up.
    ''' </summary>
    Dim SumFy, SumIfy, SumLdy As Double
    Dim iRowCal, iRowDebug As Integer
    Dim SNoCnt As Integer
    ''' <summary>
    ''' Scale(1..6) are the length, load, shear, moment, deflection and font-size scales in paper
    ''' millimetres, read from row 58. A zero entry is filled in by AutoScale.
    ''' </summary>
    Dim Scale(6) As Double
    Dim PictS(3) As Excel.Shape

    Private Sub Ribbon1_Load(ByVal sender As System.Object, ByVal e As Microsoft.Office.Tools.Ribbon.RibbonUIEventArgs) Handles MyBase.Load

    End Sub

    Private Sub Button1_Click(sender As Object, e As RibbonControlEventArgs) Handles Button1.Click
        Try
            ' The previous run's shapes, results and marks go first.
            ResetSt()
            ' IniSet must run before InMain. InLoad counts up from the current nFld, and the Cal
            ' routines add into PtQy, PtMz, PtDisp and the Sum fields, so values left from the
            ' previous click would otherwise be added again.
            IniSet()
            InMain()
            ' The calculation runs only when input produced no error; the flagged cells stay
            ' marked red for the user.
            If iErr = 0 Then
                Beam()
            End If
        Catch ex As Exception
            ' This catches exceptions from the reset and the initialisation; shapes or cells
            ' already written before the exception stay on the sheet.
            MessageBox.Show("予期しないエラーが発生しました。[" & ex.Message & "]")
        End Try
    End Sub

    Private Sub Button2_Click(sender As Object, e As RibbonControlEventArgs) Handles Button2.Click
        Try
            ' Clears the previous results and marks without recalculating.
            ResetSt()
        Catch ex As Exception
            MessageBox.Show("予期しないエラーが発生しました。[" & ex.Message & "]")
        End Try
    End Sub

    ''' <summary>
    ''' Returns Sheet1 to its state before a calculation and keeps the input: the shapes, the result
    ''' cells (rows 60–119, columns D–J) and the OutCellErr marks go, and the font turns black again.
    ''' </summary>
    Private Sub ResetSt()
        Dim ActiveSheet As Excel.Worksheet
        Dim i, j As Integer

        Globals.Sheet1.Select()
        ActiveSheet = Globals.ThisWorkbook.Application.ActiveSheet
        ' Deleting a shape renumbers the shapes after it, so the loop runs from the last index
        ' down; counting up would run past the shrinking count.
        For i = ActiveSheet.Shapes.Count To 1 Step -1
            ActiveSheet.Shapes.Item(i).Delete()
        Next i
        For i = 60 To 119
            For j = 4 To 10
                ActiveSheet.Cells(i, j).Value = ""
            Next j
        Next i
        ' Rows 1–58 hold the input cells. Columns J and K are where OutCellErr writes its "NG" and
        ' message for those rows, and D–K is the span whose font it turns red.
        For i = 1 To 58
            ActiveSheet.Cells(i, 10).Value = ""
            ActiveSheet.Cells(i, 11).Value = ""
            For j = 4 To 11
                ActiveSheet.Cells(i, j).Font.Color = RGB(0, 0, 0)
            Next j
        Next i
    End Sub

    ''' <summary>
    ''' Zeroes or empties every field that input and calculation fill. The Cla helpers fill indices
    ''' 1 to n, so index 0 of each array is left as it was.
    ''' </summary>
    Private Sub IniSet()
        iErr = 0
        iRowCal = 122
        ' Restarting iRowDebug makes the debug dumps begin again near the top of Sheet2 on each
        ' run.
        iRowDebug = 0
        iDwgDisp = 0 '部材のたわみ量を表示するかどうか(0：表示しない、1：表示する)
        BeamName = ""
        SorC = ""
        nNod = 0
        nPt = 0
        nSec = 0
        nLc = 1
        EMat = 0
        SpanL = 0
        ClaD1(X, MaxNod, 0)
        ClaD1(SecIz, MaxSec, 0)
        ClaD1(SecL, MaxSec, 0)
        ClaI2(nCFld, 7, MaxFl, 0)
        ClaD2(FFld, 4, MaxFl, 0)
        nFld = 0
        ClaD2(PxFld, 2, MaxFl, 0)
        ClaD2(PyFld, 2, MaxFl, 0)
        ClaD1(MzFld, MaxFl, 0)
        ClaD2(xFld, 2, MaxFl, 0)
        ClaD1(Stress, 6, 0)
        ClaD1(PtX, MaxPt, 0)
        ClaD1(PtQy, MaxPt, 0)
        ClaD1(PtMz, MaxPt, 0)
        ClaD1(PtDisp, MaxPt, 0)
        ClaD2(PtMzB, MaxPt, MaxPt, 0)
        CLaI1(MptQy, 2, 0)
        CLaI1(MptMz, 2, 0)
        CLaI1(MptDisp, 2, 0)

        SumFy = 0
        SumIfy = 0
        SumLdy = 0
        ClaD1(Scale, 6, 0)
    End Sub

    ''' <summary>
    ''' Reads the input stage by stage and leaves after the first stage that flagged anything, so no
    ''' stage runs on values a failed stage left at zero. For example, a bad count in D7 leaves nSec
    ''' at 0 and stops before InSec. Inside one stage, every bad cell is marked, not just the first.
    ''' </summary>
    Private Sub InMain()
        Try
            InCntl() '計算内容
            If iErr <> 0 Then Exit Sub

            InMate() '物性値
            If iErr <> 0 Then Exit Sub
            InSec() '断面特性
            If iErr <> 0 Then Exit Sub
            InLoad() '荷重
            If iErr <> 0 Then Exit Sub
            InScale()  'スケールの入手
            If iErr <> 0 Then Exit Sub

        Catch ex As Exception
            MessageBox.Show("入力処理で予期しないエラーが発生しました。[" & ex.Message & "]")
            ' An exception counts as an error, so Button1_Click then skips Beam.
            iErr = iErr + 1
            Exit Sub
        End Try
    End Sub

    ''' <summary>
    ''' Reads the control block: the member name from D5, the support type from D6, the section
    ''' count from D7 and the deflection switch from D8.
    ''' </summary>
    Private Sub InCntl()
        Dim ActiveSheet As Excel.Worksheet
        Dim n As Double

        Globals.Sheet1.Select()
        ActiveSheet = Globals.ThisWorkbook.Application.ActiveSheet
        BeamName = Trim(ActiveSheet.Cells(5, 4).Value)   '部材名

        InBuff = Trim(ActiveSheet.Cells(6, 4).Value)   '支持条件
        ' Only these two exact strings select a case. Any other text leaves SorC empty and marks
        ' D6.
        If InBuff = "単純" Or InBuff = "片持" Then
            SorC = InBuff
        Else
            OutCellErr(6, 4, "単純、片持のいずれかを指定して下さい。 ")
        End If

        InBuff = Trim(ActiveSheet.Cells(7, 4).Value)   '断面数
        ' D7 must parse as a number, be whole and lie from 1 to MaxSec. "2.0" is accepted as 2,
        ' "2.5" is rejected, and on rejection nSec stays 0.
        If Double.TryParse(InBuff, n) AndAlso n = Int(n) AndAlso n >= 1 AndAlso n <= MaxSec Then
            nSec = n
        Else
            OutCellErr(7, 4, "1～" & MaxSec & "の整数を入力して下さい。 ")
        End If

        ' たわみ: 1 computes, writes and draws the deflection; 0 or empty does not.
        InBuff = Trim(ActiveSheet.Cells(8, 4).Value)
        If InBuff = "" Or InBuff = "0" Then
            iDwgDisp = 0
        ElseIf InBuff = "1" Then
            iDwgDisp = 1
        Else
            OutCellErr(8, 4, "0 または 1 を入力して下さい。 ")
        End If
    End Sub
    ''' <summary>
    ''' Reads Young's modulus from D11. It must parse as a number and be above Eps, because CalDy
    ''' divides by EMat times Iz.
    ''' </summary>
    Private Sub InMate()
        Dim ActiveSheet As Excel.Worksheet

        Globals.Sheet1.Select()
        ActiveSheet = Globals.ThisWorkbook.Application.ActiveSheet
        InBuff = Trim(ActiveSheet.Cells(11, 4).Value)   'Young率
        If InBuff <> "" Then
            Dim n As Double
            If Double.TryParse(InBuff, n) Then
                EMat = Val(InBuff)
                If EMat < Eps Then
                    OutCellErr(11, 4, "E > 0 で指定して下さい。 ")
                End If
            Else
                OutCellErr(11, 4, "実数値を入力して下さい。 ")
            End If
        Else '材料物性値の未入力
            OutCellErr(11, 4, "実数値を入力して下さい。 ")
        End If
    End Sub
    ''' <summary>
    ''' Reads one column per section starting at column D, with the length from row 17 and Iz from
    ''' row 18, then builds the node coordinates from the lengths.
    ''' </summary>
    Private Sub InSec()
        Dim ActiveSheet As Excel.Worksheet
        Dim i, j As Integer

        Globals.Sheet1.Select()
        ActiveSheet = Globals.ThisWorkbook.Application.ActiveSheet

        For i = 4 To 4 + nSec - 1
            j = i - 3
            InBuff = Trim(ActiveSheet.Cells(17, i).Value)
            If InBuff <> "" Then
                ' A section length must be numeric and above Eps. A blank cell is an error here,
                ' unlike the load cells, where blank means zero.
                If IsNumeric(InBuff) Then
                    SecL(j) = Val(InBuff)
                    If SecL(j) < Eps Then
                        OutCellErr(17, i, "断面長 > 0として下さい。")
                    End If
                Else
                    OutCellErr(17, i, "断面長は数値を入力して下さい。")
                End If
            Else
                OutCellErr(17, i, "断面長は数値を入力して下さい。")
            End If
        Next i

        For i = 4 To 4 + nSec - 1
            j = i - 3
            InBuff = Trim(ActiveSheet.Cells(18, i).Value)
            If InBuff <> "" Then
                If IsNumeric(InBuff) Then
                    SecIz(j) = Val(InBuff)
                    If SecIz(j) < Eps Then
                        OutCellErr(18, i, "Iz > 0として下さい。")
                    End If
                Else
                    OutCellErr(18, i, "数値を入力して下さい。")
                End If
            Else '断面二次モーメントの未入力
                OutCellErr(18, i, "断面2次モーメントは数値を入力して下さい。")
            End If
        Next i

        ' Node coordinates are running sums of the lengths. For lengths 2000 and 3000, X becomes
        ' 0, 2000 and 5000, giving SpanL = 5000 and nNod = 3.
        X(1) = 0
        For j = 1 To nSec
            X(j + 1) = X(j) + SecL(j)
        Next j
        SpanL = X(nSec + 1)
        nNod = nSec + 1
    End Sub
    ''' <summary>
    ''' Reads rows 34–37 for three load kinds: a point load in column D, a concentrated moment in F
    ''' and a distributed load in H. Each load with a non-zero value becomes the next column of FFld
    ''' and nCFld. D22 chooses whether positions are lengths or ratios of the span.
    ''' </summary>
    Private Sub InLoad()
        Dim ActiveSheet As Excel.Worksheet
        Dim JBuff(3) As Integer
        Dim MeasLc, NF, NC, i, j As Integer

        ' JBuff maps the distributed-load rows 34, 35, 36 and 37 to FFld rows 2, 1, 4 and 3: start
        ' position, start intensity, end position and end intensity.
        JBuff(0) = 2
        JBuff(1) = 1
        JBuff(2) = 4
        JBuff(3) = 3
        '...Set Active Sheet Inbuff(4,22)
        Globals.Sheet1.Select()
        ActiveSheet = Globals.ThisWorkbook.Application.ActiveSheet
        InBuff = Trim(ActiveSheet.Cells(22, 4).Value)
        ' "実長" gives measure 0 (positions as lengths) and "比率" gives measure 1 (positions
        ' multiplied by SpanL in LdModify). Other text is flagged and leaves MeasLc at 0.
        If InBuff = "実長" Then
            MeasLc = 0
        ElseIf InBuff = "比率" Then
            MeasLc = 1
        Else
            OutCellErr(22, 4, "実長、比率のいずれかを指定して下さい。 ")
        End If

        '-----------集中荷重の場合
        NC = 4
        NF = 34
        ' A slot is reserved first, filled, and released again if every value in it is zero, so
        ' that the next kind reuses it. nFld ends as the number of non-zero loads, 0 to 3.
        nFld = nFld + 1
        For i = 0 To 1
            InBuff = Trim(ActiveSheet.Cells(NF + i, NC).Value)
            If InBuff <> "" Then
                If IsNumeric(InBuff) Then
                    ' With 2 - i, row 34 (i = 0) goes to FFld(2), the position, and row 35 goes to
                    ' FFld(1), the magnitude. A blank cell counts as 0.
                    FFld(2 - i, nFld) = Val(InBuff)
                Else
                    OutCellErr(NF + i, NC, "数値を入力して下さい。")
                End If
            Else
                FFld(2 - i, nFld) = 0
            End If
        Next i
        '----- 集中荷重が無い場合
        If Math.Abs(FFld(1, nFld)) + Math.Abs(FFld(2, nFld)) > 1.0E-18 Then
            nCFld(2, nFld) = 1
            nCFld(3, nFld) = 1
            nCFld(6, nFld) = MeasLc
            nCFld(7, nFld) = 0
        Else
            nFld = nFld - 1
        End If
        '-------------集中モーメントの場合
        NC = 6
        NF = 34
        nFld = nFld + 1
        For i = 0 To 1
            InBuff = Trim(ActiveSheet.Cells(NF + i, NC).Value)
            If InBuff <> "" Then
                If IsNumeric(InBuff) Then
                    FFld(2 - i, nFld) = Val(InBuff)
                Else
                    OutCellErr(NF + i, NC, "数値を入力して下さい。")
                End If
            Else
                FFld(2 - i, nFld) = 0
            End If
        Next i
        '集中モーメントが無い場合
        If Math.Abs(FFld(1, nFld)) + Math.Abs(FFld(2, nFld)) > 1.0E-18 Then
            nCFld(2, nFld) = 1
            nCFld(3, nFld) = 2
            nCFld(6, nFld) = MeasLc
            nCFld(7, nFld) = 0
        Else
            nFld = nFld - 1
        End If
        '-------------分布荷重の場合
        NC = 8
        NF = 34
        nFld = nFld + 1
        For i = 0 To 3
            InBuff = Trim(ActiveSheet.Cells(NF + i, NC).Value)
            If InBuff <> "" Then
                If IsNumeric(InBuff) Then
                    FFld(JBuff(i), nFld) = Val(InBuff)
                Else
                    OutCellErr(NF + i, NC, "数値を入力して下さい。")
                End If
            Else
                FFld(JBuff(i), nFld) = 0
            End If
        Next i
        '分布荷重がない場合
        If Math.Abs(FFld(1, nFld)) + Math.Abs(FFld(2, nFld)) + Math.Abs(FFld(3, nFld)) + Math.Abs(FFld(4, nFld)) > 1.0E-18 Then
            nCFld(2, nFld) = 1
            nCFld(3, nFld) = 3
            nCFld(6, nFld) = MeasLc
            nCFld(7, nFld) = 0
        Else
            nFld = nFld - 1
        End If

        ' Row 1 of the code table is set to 1 for every stored load.
        For j = 1 To nFld
            nCFld(1, j) = 1
        Next

        ' Point loads are multiplied by 1000 and moments by 1000², the inverse of the /1000 and
        ' /1000000 the output applies to show kN and kN.m; for example, 12 in D35 is stored as
        ' 12000. Distributed intensities and all positions keep their sheet values.
        For j = 1 To nFld
            If nCFld(3, j) = 1 Then
                FFld(1, j) = FFld(1, j) * 1000.0R
            ElseIf nCFld(3, j) = 2 Then
                FFld(1, j) = FFld(1, j) * 1000.0R ^ 2
            End If
        Next

    End Sub
    ''' <summary>
    ''' Reads row 58, columns D–I, into Scale(1..6). A blank cell becomes 0, which AutoScale later
    ''' replaces, and a non-numeric cell is flagged.
    ''' </summary>
    Private Sub InScale()
        Dim ActiveSheet As Excel.Worksheet
        Dim i As Integer
        Globals.Sheet1.Select()
        ActiveSheet = Globals.ThisWorkbook.Application.ActiveSheet
        For i = 4 To 9
            InBuff = Trim(ActiveSheet.Cells(58, i).Value)
            If InBuff <> "" Then
                If IsNumeric(InBuff) Then
                    Scale(i - 3) = Val(InBuff)
                Else
                    OutCellErr(58, i, "数値を入力して下さい。")
                End If
            Else
                Scale(i - 3) = 0
            End If
        Next i
    End Sub

    ''' <summary>
    ''' Runs the calculation in dependency order, then writes the numbers and draws the diagrams.
    ''' Exceptions are reported here and counted in iErr.
    ''' </summary>
    Private Sub Beam()
        Try
            ' LdModify needs SpanL from InSec and produces the xFld positions that DesisionPoint
            ' reads.
            LdModify()
            '....取り扱う座標の決定
            DesisionPoint() '材軸座標は定義点で、断面2次モーメントは部材で定義している。そこで、材軸方向座標でそれぞれの断面定数を定義する必要がある。
            CalQy(SorC)
            CalMz(SorC)
            If iDwgDisp <> 0 Then '部材のたわみ量を表示する場合
                ' CalDy integrates PtMz, so it must follow CalMz.
                CalDy(SorC)
            End If
            ' iErr is tested after the calculation, so an out-of-range load reported by LdModify
            ' still lets the sums run but blocks all writing and drawing.
            If iErr <> 0 Then
                Exit Sub
            End If
            ' AutoScale reads the extreme-value indices that the Cal routines set, so it must come
            ' after them.
            AutoScale() '...Rank(2) Moment  autoScale 2015/03/29
            OutSimpleBeam()
            OutSimpleBeam_Dwg(SorC)

        Catch ex As Exception
            MessageBox.Show("単純梁と片持梁の計算で予期しないエラーが発生しました。[" & ex.Message & "]")
            iErr = iErr + 1
            Exit Sub
        End Try
    End Sub

    ''' <summary>
    ''' For each load, turns its positions into lengths along the span, checks that they lie on the
    ''' beam, and moves its magnitude into PyFld or MzFld according to its kind.
    ''' </summary>
    Private Sub LdModify()
        Dim Pyi, Pyj, xBi, xEi As Double
        Dim Msg As String

        For j As Integer = 1 To nFld
            Pyi = FFld(1, j)
            ' For a distributed load, Pyj holds FFld(3), the end intensity, and it is stored in
            ' PyFld(2). For a moment load, the moment value is FFld(1).
            Pyj = FFld(3, j)
            xBi = FFld(2, j)
            xEi = FFld(4, j)
            ' Measure 1 scales by the span: a ratio of 0.4 with SpanL 5000 gives 2000. For point
            ' and moment loads, FFld(4) is 0, so xFld(2) is 0 and passes the checks below.
            If nCFld(6, j) = 0 Then     'Measure of Length
                xFld(1, j) = xBi
                xFld(2, j) = xEi
            ElseIf nCFld(6, j) = 1 Then
                xFld(1, j) = SpanL * xBi
                xFld(2, j) = SpanL * xEi
            End If
            Msg = "荷重載荷位置が部材範囲外です。荷重番号："
            ' Each bound is tested on its own; every failing test shows a message and adds to
            ' iErr. Positions exactly at 0 or at SpanL are accepted.
            If xFld(1, j) < 0 Then
                ErrMsg(Msg & Str(j) & " のデータです。")
            End If
            If xFld(1, j) > SpanL Then
                ErrMsg(Msg & Str(j) & " のデータです。")
            End If
            If xFld(2, j) < 0 Then
                ErrMsg(Msg & Str(j) & "のデータです。")
            End If
            If xFld(2, j) > SpanL Then
                ErrMsg(Msg & Str(j) & " のデータです。")
            End If

            If nCFld(3, j) = 1 Then
                PyFld(1, j) = Pyi
            ElseIf nCFld(3, j) = 2 Then
                MzFld(j) = Pyi
            ElseIf nCFld(3, j) = 3 Then
                PyFld(1, j) = Pyi
                PyFld(2, j) = Pyj
            End If
        Next j
    End Sub

    ''' <summary>
    ''' Builds the stations where results are evaluated: 101 evenly spaced points, pairs straddling
    ''' each load position, and each interior node. It then sorts them, gives each station an Iz,
    ''' and records which station stands for each joint.
    ''' </summary>
    Private Sub DesisionPoint()
        Dim i, j, k, l, m, nSwap, jm, iQ, jQ As Integer
        Dim PBuff(2) As Integer
        Dim Hh As Double
        PBuff(1) = -1
        PBuff(2) = 1
        ' Hh is the grid spacing; SpanL 5000 gives 50, so stations fall at 0, 50, … 5000.
        Hh = SpanL / nDivide
        For i = 1 To nDivide + 1
            PtX(i) = (i - 1) * Hh
        Next i
        nPt = nDivide + 1
        For j = 1 To nFld
            ' Two stations sit Eps either side of a load position, so the jump in shear or moment
            ' there shows as two separate values. A distributed load gets such a pair at each end,
            ' and the total stays within PtX: at most 101 + 2 + 2 + 4 + 3 = 112.
            If nCFld(3, j) = 1 Or nCFld(3, j) = 2 Then
                For k = 1 To 2
                    nPt = nPt + 1
                    PtX(nPt) = xFld(1, j) + PBuff(k) * Eps
                Next k
            ElseIf nCFld(3, j) = 3 Then
                For l = 1 To 2
                    For k = 1 To 2
                        nPt = nPt + 1
                        PtX(nPt) = xFld(l, j) + PBuff(k) * Eps
                    Next k
                Next l
            End If
        Next j
        ' Each interior node gets its own station so that joint values can be read from PtJoint.
        For j = 1 To nSec - 1
            nPt = nPt + 1
            PtX(nPt) = X(j + 1)
        Next j

        ' A load at 0 or at SpanL would put a station Eps off the beam, so stations are clamped
        ' back to the ends.
        For i = 1 To nPt
            If PtX(i) < 0 Then PtX(i) = 0
            If PtX(i) > SpanL Then PtX(i) = SpanL
        Next i
        ' This is a sort with a gap that halves each round. Because m is Integer, m / 2 is rounded
        ' on assignment: 112 gives 56, 28, 14, 7, 4 (3.5 rounds to even), 2 and 1. The gap-1 round
        ' repeats until nothing swaps, which leaves PtX ascending; equal coordinates remain as
        ' neighbours.
        m = nPt
        Do While m > 1
            m = m / 2
            k = nPt - m
            Do
                nSwap = 0
                For j = 1 To k
                    jm = j + m
                    If PtX(j) > PtX(jm) Then
                        DSwap(PtX(j), PtX(jm))
                        nSwap = nSwap + 1
                    End If
                Next j
            Loop While nSwap > 0
        Loop

        ' A station exactly on a node matches both neighbouring sections, and the later pass wins,
        ' so it takes the Iz of the section to its right. Every station gets a value, because all
        ' PtX lie between X(1) and SpanL.
        For i = 1 To nPt
            For j = 1 To nSec
                If X(j) <= PtX(i) And PtX(i) <= X(j + 1) Then
                    PtIz(i) = SecIz(j)
                End If
            Next j
        Next i
        ' PtJoint takes the first of any equal stations at the node, because the search stops at
        ' the first coordinate at or beyond it.
        For iQ = 1 To nSec - 1 '(Joint)
            For jQ = 1 To nPt
                If X(iQ + 1) <= PtX(jQ) Then
                    PtJoint(iQ) = jQ '(Joint)
                    Exit For
                End If
            Next jQ
        Next iQ
    End Sub

    ''' <summary>
    ''' Adds the shear of each load to every station by superposition. For the simple beam,
    ''' reactions come from statics and are added left of the load; for the cantilever, x = 0 is the
    ''' free end. The result is positive where the left-side resultant acts upward. The extreme
    ''' stations are recorded in MptQy at the end.
    ''' </summary>
    Private Sub CalQy(ByVal SorC As String)
        Dim i, j As Integer
        Dim Pyi, Pyj, a, ao, bo, Area, c, Io, Xii, Xjj, xo As Double
        Dim MaxVal, MinVal As Double
        If SorC = "単純" Then
            '   (1) for single force
            For j = 1 To nFld
                If nCFld(3, j) = 1 Then
                    Pyi = PyFld(1, j)
                    Xii = xFld(1, j)
                    ' ao and bo are the left and right reactions. For P = 10000 at 2000 on a span
                    ' of 5000, ao = 6000 and bo = 4000, so shear is +6000 before the load and
                    ' −4000 after it.
                    ao = Pyi * (SpanL - Xii) / SpanL
                    bo = Pyi * Xii / SpanL
                    For i = 1 To nPt
                        Xjj = PtX(i)
                        If Xjj < Xii Then
                            PtQy(i) += ao
                        Else
                            PtQy(i) += -bo
                        End If
                    Next i
                    SumFy = SumFy + Pyi
                ElseIf nCFld(3, j) = 2 Then
                    Pyi = MzFld(j)
                    Xii = xFld(1, j)
                    ' A concentrated moment M gives reactions −M/L and +M/L, so the shear is the
                    ' same −M/L along the whole span, wherever the moment acts.
                    ao = -Pyi / SpanL
                    bo = -ao
                    For i = 1 To nPt
                        PtQy(i) = PtQy(i) + ao
                    Next i
                    DumpOut1D("PtQy= ", PtQy, nPt)
                ElseIf nCFld(3, j) = 3 Then ''三角形
                    Pyi = PyFld(1, j)
                    Pyj = PyFld(2, j)
                    Xii = xFld(1, j)
                    Xjj = xFld(2, j)
                    ' For a linearly varying load, a is its slope, Area its resultant, Io its
                    ' first moment about x = 0 and xo its centroid. Uniform 2 over 0–1000 on a
                    ' span of 5000 gives Area 2000, Io 1e6, xo 500, ao 1800 and bo 200.
                    a = (Pyj - Pyi) / (Xjj - Xii)
                    Area = Pyi * (Xjj - Xii) + 0.5 * (Pyj - Pyi) * (Xjj - Xii)
                    Io = Pyi * Xii * (Xjj - Xii) + 0.5 * (Pyi + a * Xii) *
                        (Xjj - Xii) ^ 2 + (1 / 3) * a * (Xjj - Xii) ^ 3
                    xo = Io / Area
                    bo = Area / SpanL * xo
                    ao = Area * (1 - xo / SpanL)
                    For i = 1 To nPt
                        c = PtX(i)
                        If c < Xii Then
                            PtQy(i) += ao
                        ElseIf c < Xjj Then
                            ' Inside the loaded stretch, the shear is the left reaction minus the
                            ' load taken up so far, Pyi·t + a·t²/2 with t = c − Xii.
                            PtQy(i) += ao - (Pyi * (c - Xii) + 0.5 * a * (c - Xii) ^ 2)
                        Else
                            PtQy(i) += -bo
                        End If
                    Next i
                    SumIfy = SumIfy + Area
                End If
            Next j
        ElseIf SorC = "片持" Then
            ' The cantilever has no reaction terms because stations are measured from the free
            ' end; DwgFrame draws the fixed support at x = SpanL. Shear is zero before a load and
            ' −P from the load on.
            For j = 1 To nFld
                If nCFld(3, j) = 1 Then
                    Pyi = PyFld(1, j)
                    Xii = xFld(1, j)
                    For i = 1 To nPt
                        Xjj = PtX(i)
                        If Xjj < Xii Then
                            PtQy(i) += 0
                        Else
                            PtQy(i) += -Pyi
                        End If
                    Next
                    SumFy += Pyi
                ElseIf nCFld(3, j) = 2 Then
                    ''集中モーメント
                ElseIf nCFld(3, j) = 3 Then  ''三角荷重
                    Pyi = PyFld(1, j)
                    Pyj = PyFld(2, j)
                    Xii = xFld(1, j)
                    Xjj = xFld(2, j)
                    a = (Pyj - Pyi) / (Xjj - Xii)
                    Area = Pyi * (Xjj - Xii) + 0.5 * (Pyj - Pyi) * (Xjj - Xii)
                    Io = Pyi * Xii * (Xjj - Xii) + 0.5 * (Pyi + a * Xii) *
                        (Xjj - Xii) ^ 2 + (1 / 3) * a * (Xjj - Xii) ^ 3
                    xo = Io / Area
                    ' Past the loaded stretch, the whole resultant has been passed.
                    bo = Area
                    For i = 1 To nPt
                        c = PtX(i)
                        If c < Xii Then
                            PtQy(i) += 0.0
                        ElseIf c < Xjj Then
                            PtQy(i) += -(Pyi * (c - Xii) + 0.5 * a * (c - Xii) ^ 2)
                        Else
                            PtQy(i) += -bo
                        End If
                    Next i
                    SumIfy += Area
                End If
            Next j
        End If
        ' SumLdy is the total vertical load, point loads plus distributed resultants, written in
        ' kN by OutSimpleBeam.
        SumLdy = SumFy + SumIfy
        ' The comparisons are strict, so on ties the first station with the extreme value is kept.
        MaxVal = -999999999.9999999
        MinVal = 999999999.9999999
        For j = 1 To nPt
            If MaxVal < PtQy(j) Then
                MaxVal = PtQy(j)
                MptQy(1) = j
            End If
            If MinVal > PtQy(j) Then
                MinVal = PtQy(j)
                MptQy(2) = j
            End If
        Next j
    End Sub

    ''' <summary>
    ''' Adds the bending moment of each load to every station by the same superposition and with the
    ''' same supports as CalQy. Positive values mean the simple beam sags, and they are drawn below
    ''' the axis. The extremes are recorded in MptMz.
    ''' </summary>
    Private Sub CalMz(ByVal SorC As String)
        Dim i, j As Integer
        Dim Pyi, Pyj, a, ao, bo, Area, c, Io, Xii, Xjj, Mzi, xo As Double
        Dim MaxVal, MinVal As Double

        If SorC = "単純" Then
            '   (1) for single force
            For j = 1 To nFld
                If nCFld(3, j) = 1 Then
                    Pyi = PyFld(1, j)
                    Xii = xFld(1, j)
                    ao = Pyi * (SpanL - Xii) / SpanL
                    bo = Pyi * Xii / SpanL
                    For i = 1 To nPt
                        c = PtX(i)
                        If c < Xii Then
                            ' For P = 10000 at 2000 on a span of 5000, the station at 2000 gets
                            ' 6000 × 2000 = 12e6, shown as 12 kN.m.
                            PtMz(i) += ao * c
                        Else
                            PtMz(i) += ao * c - Pyi * (c - Xii)
                        End If
                    Next i
                ElseIf nCFld(3, j) = 2 Then
                    Pyi = MzFld(j)
                    Xii = xFld(1, j)
                    ao = -Pyi / SpanL
                    bo = -ao
                    For i = 1 To nPt
                        c = PtX(i)
                        ' For a moment applied at the left end, the stations at 0 (clamped from
                        ' −Eps) and at +Eps both pass this test. The end value therefore carries
                        ' the applied moment instead of the zero the c ≤ Xii branch would give.
                        If c <= 1.1 * Eps And Xii <= Eps Then
                            PtMz(i) += Pyi
                        ElseIf c <= Xii Then
                            PtMz(i) += ao * c
                        Else
                            PtMz(i) += ao * c + Pyi
                        End If
                    Next i
                ElseIf nCFld(3, j) = 3 Then  ''三角荷重
                    Pyi = PyFld(1, j)
                    Pyj = PyFld(2, j)
                    Xii = xFld(1, j)
                    Xjj = xFld(2, j)
                    a = (Pyj - Pyi) / (Xjj - Xii)
                    Area = Pyi * (Xjj - Xii) + 0.5 * (Pyj - Pyi) * (Xjj - Xii)
                    Io = Pyi * Xii * (Xjj - Xii) + 0.5 * (Pyi + a * Xii) *
                        (Xjj - Xii) ^ 2 + (1 / 3) * a * (Xjj - Xii) ^ 3
                    xo = Io / Area
                    bo = Area / SpanL * xo
                    ao = Area * (1 - xo / SpanL)
                    For i = 1 To nPt
                        c = PtX(i)
                        If c < Xii Then
                            PtMz(i) += ao * c
                        ElseIf c < Xjj Then
                            ' The bracket reduces to Pyi·t²/2 + a·t³/6 with t = c − Xii, the
                            ' moment of the load taken up so far about the section. Beyond Xjj the
                            ' whole resultant acts at its centroid xo.
                            PtMz(i) += ao * c - (Pyi * (c - Xii) ^ 2 + 0.5 * (a * (c - Xii) - Pyi) * (c - Xii) ^ 2 - (1 / 3) * a * (c - Xii) ^ 3)
                        Else
                            PtMz(i) += ao * c - Area * (c - xo)
                        End If
                    Next i
                End If
            Next j
        ElseIf SorC = "片持" Then
            For j = 1 To nFld
                If nCFld(3, j) = 1 Then
                    Pyi = PyFld(1, j)
                    Xii = xFld(1, j)
                    For i = 1 To nPt
                        c = PtX(i)
                        If c < Xii Then
                            PtMz(i) += 0.0
                        Else
                            PtMz(i) += -Pyi * (c - Xii)
                        End If
                    Next i
                ElseIf nCFld(3, j) = 2 Then
                    Mzi = MzFld(j)
                    Xii = xFld(1, j)
                    For i = 1 To nPt
                        c = PtX(i)
                        ' This is the same left-end case as in the simple beam. Elsewhere the
                        ' moment steps from 0 to Mzi when it passes the load.
                        If c <= 1.1 * Eps And Xii <= Eps Then
                            PtMz(i) += Mzi
                        ElseIf c <= Xii Then
                            PtMz(i) += 0
                        Else
                            PtMz(i) += Mzi
                        End If
                    Next i
                ElseIf nCFld(3, j) = 3 Then  ''三角荷重
                    Pyi = PyFld(1, j)
                    Pyj = PyFld(2, j)
                    Xii = xFld(1, j)
                    Xjj = xFld(2, j)
                    a = (Pyj - Pyi) / (Xjj - Xii)
                    Area = Pyi * (Xjj - Xii) + 0.5 * (Pyj - Pyi) * (Xjj - Xii)
                    Io = Pyi * Xii * (Xjj - Xii) + 0.5 * (Pyi + a * Xii) *
                        (Xjj - Xii) ^ 2 + (1 / 3) * a * (Xjj - Xii) ^ 3
                    xo = Io / Area
                    For i = 1 To nPt
                        c = PtX(i)
                        If c < Xii Then
                            PtMz(i) += 0
                        ElseIf c < Xjj Then
                            ' This is the same partial-load moment as the simple beam but without
                            ' the reaction term; past Xjj it is the resultant times its lever arm
                            ' from the centroid.
                            PtMz(i) += -(Pyi * (c - Xii) ^ 2 + 0.5 * (a * (c - Xii) - Pyi) * (c - Xii) ^ 2 - (1 / 3) * a * (c - Xii) ^ 3)
                        Else
                            PtMz(i) += -Area * (c - xo)
                        End If
                    Next i
                End If
            Next
        End If

        MaxVal = -999999999.9999999
        MinVal = 999999999.9999999
        For j = 1 To nPt
            If MaxVal < PtMz(j) Then
                MaxVal = PtMz(j)
                MptMz(1) = j
            End If
            If MinVal > PtMz(j) Then
                MinVal = PtMz(j)
                MptMz(2) = j
            End If
        Next j

        DumpOut1D("PtMz= ", PtMz, nPt)
    End Sub

    ''' <summary>
    ''' Computes deflection by the unit-load method. For each station i, it builds the moment
    ''' diagram of a unit load placed at i, then integrates PtMz times that diagram over EI along
    ''' the span. The result is positive in the sense of the loads, and it is drawn below the axis.
    ''' </summary>
    Private Sub CalDy(ByVal SorC As String)
        Dim i, j As Integer
        Dim ao, bo As Double
        Dim L1, Mi, Mizi, Mj, Mjzi, Xi, Xj As Double
        Dim MaxVal, MinVal As Double

        DumpOut1D("in CalDy PtX =", PtX, nPt)
        DumpOut1D("in CalDy PtIz =", PtIz, nPt)

        If SorC = "単純" Then
            ' PtMzB(i, j) is the moment at station j from a unit load at station i, with bo the
            ' left reaction for that load. It is the same formula CalMz uses for a point load with
            ' P = 1.
            For i = 1 To nPt
                Xi = PtX(i)
                ao = Xi / SpanL
                bo = (SpanL - Xi) / SpanL
                For j = 1 To nPt
                    Xj = PtX(j)
                    If Xj < Xi Then
                        PtMzB(i, j) = bo * Xj
                    Else
                        PtMzB(i, j) = bo * Xj - (Xj - Xi)
                    End If
                Next j
            Next i

            ' PtMz and PtMzB are linear across each segment, so the integral of their product is
            ' exactly L1·[Mi·mi + ½(Mi·Δm + mi·ΔM) + ⅓·ΔM·Δm]. EI uses the Iz of the segment's
            ' left station. Segments no longer than Eps, such as the ±Eps pairs and duplicate
            ' stations, are skipped.
            For i = 1 To nPt
                For j = 1 To nPt - 1
                    L1 = PtX(j + 1) - PtX(j)
                    If L1 > Eps Then
                        Mi = PtMz(j)
                        Mizi = PtMzB(i, j)
                        Mj = PtMz(j + 1)
                        Mjzi = PtMzB(i, j + 1)
                        PtDisp(i) += L1 * (Mi * Mizi + 0.5 * (Mi * (Mjzi - Mizi) + Mizi * (Mj - Mi)) + (1 / 3) * (Mj - Mi) * (Mjzi - Mizi)) / (EMat * PtIz(j))
                    End If
                Next j
            Next i
        ElseIf SorC = "片持" Then
            ' For the cantilever, the unit-load moment is zero before station i and −(Xj − Xi)
            ' after it, matching the point-load case in CalMz.
            For i = 1 To nPt
                Xi = PtX(i)
                For j = 1 To nPt
                    Xj = PtX(j)
                    If Xj < Xi Then
                        PtMzB(i, j) = 0.0
                    Else
                        PtMzB(i, j) = -(Xj - Xi)
                    End If
                Next j
            Next i
            For i = 1 To nPt
                For j = 1 To nPt - 1
                    L1 = PtX(j + 1) - PtX(j)
                    If L1 > Eps Then
                        Mi = PtMz(j)
                        Mizi = PtMzB(i, j)
                        Mj = PtMz(j + 1)
                        Mjzi = PtMzB(i, j + 1)
                        PtDisp(i) += L1 * (Mi * Mizi + 0.5 * (Mi * (Mjzi - Mizi) + Mizi * (Mj - Mi)) + (1 / 3) * (Mj - Mi) * (Mjzi - Mizi)) / (EMat * PtIz(j))
                    End If
                Next j
            Next i
        End If

        MaxVal = -999999999.9999999
        MinVal = 999999999.9999999

        For j = 1 To nPt
            If MaxVal < PtDisp(j) Then
                MaxVal = PtDisp(j)
                MptDisp(1) = j
            End If
            If MinVal > PtDisp(j) Then
                MinVal = PtDisp(j)
                MptDisp(2) = j
            End If
        Next j
    End Sub

    ''' <summary>
    ''' Replaces every scale at or below 1e-18, that is blank, zero or negative, with a value that
    ''' makes the largest quantity 10 mm tall. The span becomes 80 mm and the font size 2 mm. Scales
    ''' entered in row 58 are kept. Buff(0) restarts at 0 for each entry.
    ''' </summary>
    Private Sub AutoScale()
        Dim i, j As Integer
        Dim Buff(2) As Double

        'スケール設定
        For i = 1 To 6
            Buff(0) = 0
            If Scale(i) < 1.0E-18 Then
                If i = 1 Then
                    Buff(0) = SpanL
                    ' SpanL 5000 gives a length scale of 62.5, so the beam is drawn 80 mm long.
                    Scale(i) = Buff(0) / 80
                ElseIf i = 2 Then
                    ' Loads are compared in the units of their labels: point loads in kN, moments
                    ' in kN.m, and distributed intensities as entered. The largest is divided by
                    ' 10. A point load's PyFld(2) is 0, so only its first value counts.
                    For j = 1 To nFld
                        If nCFld(3, j) = 1 Then                             '■1Jun2006
                            Buff(1) = Math.Abs(PyFld(1, j)) / 1000
                            Buff(2) = Math.Abs(PyFld(2, j)) / 1000
                        ElseIf nCFld(3, j) = 2 Then                         '■1Jun2006
                            Buff(1) = Math.Abs(MzFld(j)) / 1000000
                            Buff(2) = Math.Abs(PyFld(2, j)) / 1000000
                        Else
                            Buff(1) = Math.Abs(PyFld(1, j))
                            Buff(2) = Math.Abs(PyFld(2, j))
                        End If
                        If Buff(0) < Buff(1) Then Buff(0) = Buff(1)
                        If Buff(0) < Buff(2) Then Buff(0) = Buff(2)
                    Next j
                    If Buff(0) < Eps Then
                        Scale(i) = 10
                    Else
                        Scale(i) = Buff(0) / 10
                    End If
                ElseIf i = 3 Then
                    If Buff(0) < Math.Abs(PtQy(MptQy(1))) Then Buff(0) = Math.Abs(PtQy(MptQy(1)))
                    If Buff(0) < Math.Abs(PtQy(MptQy(2))) Then Buff(0) = Math.Abs(PtQy(MptQy(2)))
                    If Buff(0) < Eps Then
                        Scale(i) = 10
                    Else
                        ' With a largest absolute shear of 6000, the scale is 6000 / 10 / 1000 =
                        ' 0.6 kN per mm, so 6 kN is drawn 10 mm tall. If every value is below Eps,
                        ' the scale falls back to 10.
                        Scale(i) = Buff(0) / 10.0 / 1000.0
                    End If
                ElseIf i = 4 Then
                    If Buff(0) < Math.Abs(PtMz(MptMz(1))) Then Buff(0) = Math.Abs(PtMz(MptMz(1)))
                    If Buff(0) < Math.Abs(PtMz(MptMz(2))) Then Buff(0) = Math.Abs(PtMz(MptMz(2)))
                    If Buff(0) < Eps Then
                        Scale(i) = 10
                    Else
                        ' Moments are compared in kN.m, hence the division by 1000².
                        Scale(i) = Buff(0) / 10.0 / (1000.0 ^ 2)
                    End If
                ElseIf i = 5 Then
                    If Buff(0) < Math.Abs(PtDisp(MptDisp(1))) Then Buff(0) = Math.Abs(PtDisp(MptDisp(1)))
                    If Buff(0) < Math.Abs(PtDisp(MptDisp(2))) Then Buff(0) = Math.Abs(PtDisp(MptDisp(2)))
                    If Buff(0) < Eps Then
                        Scale(i) = 10
                    Else
                        ' Deflections are used as computed, with no unit conversion.
                        Scale(i) = Buff(0) / 10
                    End If
                ElseIf i = 6 Then
                    Scale(i) = 2
                End If
            End If
        Next i
    End Sub

    ''' <summary>
    ''' Writes the results into rows 60–119, the block ResetSt clears. Forces are divided by 1000
    ''' and moments by 1000000 to show kN and kN.m, and deflections are written as computed.
    ''' </summary>
    Private Sub OutSimpleBeam()
        Dim ActiveSheet As Excel.Worksheet
        Dim dt As DateTime
        Dim i As Integer
        Dim NumQy, NumMz, NumDx As Integer

        Globals.Sheet1.Select()
        ActiveSheet = Globals.ThisWorkbook.Application.ActiveSheet
        With ActiveSheet
            .Cells(63, 4).Value = BeamName

            dt = DateTime.Now
            .Cells(60, 9).Value = dt.ToLongDateString()
            .Cells(60, 10).Value = dt.ToLongTimeString()

            ' These counts by load kind go to J64–J67, the last row being the total.
            NumQy = 0
            NumMz = 0
            NumDx = 0
            For i = 1 To nFld
                If nCFld(3, i) = 1 Then    '...Point Load
                    NumQy = NumQy + 1
                End If
                If nCFld(3, i) = 2 Then    '...Moment Load
                    NumMz = NumMz + 1
                End If
                If nCFld(3, i) = 3 Then    '...Distributed Load
                    NumDx = NumDx + 1
                End If
            Next i

            .Cells(64, 10).Value = NumQy
            .Cells(65, 10).Value = NumMz
            .Cells(66, 10).Value = NumDx
            .Cells(67, 10).Value = NumQy + NumMz + NumDx

            '...Poisition of Support
            .Cells(74, 5).Value = Math.Round(Scale(1), 1)
            ' Rows 74, 89, 104 and 119 repeat, in columns E–G, the length scale, the scale of that
            ' panel and the font size, rounded.
            .Cells(74, 6).Value = Math.Round(Scale(2), 1)
            .Cells(74, 7).Value = Math.Round(Scale(6), 1)
            ' The load sums are shown in kN.
            .Cells(70, 10).Value = SumFy / 1000
            .Cells(71, 10).Value = SumIfy / 1000
            .Cells(72, 10).Value = SumLdy / 1000
            ' The positions and values of the largest and smallest shear go into rows 81 and 82.
            .Cells(81, 9).Value = PtX(MptQy(1))
            .Cells(81, 10).Value = PtQy(MptQy(1)) / 1000
            .Cells(82, 9).Value = PtX(MptQy(2))
            .Cells(82, 10).Value = PtQy(MptQy(2)) / 1000

            '…(2) Shear Forse Diagram
            .Cells(89, 5).Value = Math.Round(Scale(1), 1)
            .Cells(89, 6).Value = Math.Round(Scale(3), 1)
            .Cells(89, 7).Value = Math.Round(Scale(6), 1)
            ' Each interior node gets one row from 86 on, numbered from 1; with a single section
            ' no rows are written.
            For i = 1 To nSec - 1
                .Cells(85 + i, 9).Value = i
                .Cells(85 + i, 10).Value = PtQy(PtJoint(i)) / 1000
            Next i

            '…(3) Bending Moment Diagram
            .Cells(96, 9).Value = PtX(MptMz(1))
            ' The positions and values of the largest and smallest moment go into rows 96 and 97,
            ' in kN.m.
            .Cells(96, 10).Value = PtMz(MptMz(1)) / 1000000
            .Cells(97, 9).Value = PtX(MptMz(2))
            .Cells(97, 10).Value = PtMz(MptMz(2)) / 1000000

            .Cells(104, 5).Value = Math.Round(Scale(1), 1)
            .Cells(104, 6).Value = Math.Round(Scale(4), 1)
            .Cells(104, 7).Value = Math.Round(Scale(6), 10)

            For i = 1 To nSec - 1 '(Joint)
                .Cells(100 + i, 9).Value = i
                .Cells(100 + i, 10).Value = PtMz(PtJoint(i)) / 1000000
            Next i

            '…(4) Deflection
            If iDwgDisp = 0 Then Exit Sub
            ' Rows 111–119 are written only when D8 asked for deflection, since PtDisp is not
            ' computed otherwise.
            .Cells(111, 9).Value = PtX(MptDisp(1))
            .Cells(111, 10).Value = PtDisp(MptDisp(1))
            .Cells(112, 9).Value = PtX(MptDisp(2))
            .Cells(112, 10).Value = PtDisp(MptDisp(2))

            .Cells(119, 5).Value = Math.Round(Scale(1), 1)
            .Cells(119, 6).Value = Math.Round(Scale(5), 1)
            .Cells(119, 7).Value = Math.Round(Scale(6), 1)
            For i = 1 To nSec - 1
                .Cells(115 + i, 9).Value = i
                .Cells(115 + i, 10).Value = PtDisp(PtJoint(i))
            Next i
        End With
    End Sub
    ''' <summary>
    ''' Stacks the panels downward: loads, shear, moment and, if requested, deflection. Each panel
    ''' gets its own frame and supports. The origin is 42 mm from the left and 318 mm down, and each
    ''' further panel is 68.4 mm lower. Negative y means downward: every drawing routine maps y to
    ''' sheet points as −y / Dtpp.
    ''' </summary>
    Private Sub OutSimpleBeam_Dwg(ByVal SorC As String) 'データを作図する
        Dim Xo, Yo As Double
        Dim ActiveSheet As Excel.Worksheet

        Globals.Sheet1.Select()
        ActiveSheet = Globals.ThisWorkbook.Application.ActiveSheet
        Xo = 42
        Yo = -318
        ' The load panel has no value labels; DwgLoad draws the load symbols and the dimension
        ' lines.
        DwgFrame(SorC, Xo, Yo)
        DwgLoad(Xo, Yo)
        Yo = Yo - 68.4
        DwgFrame(SorC, Xo, Yo)
        DwgLine("Qy", Xo, Yo)
        DwgMaxValue("Qy", Xo, Yo)
        DwgJntValue("Qy", Xo, Yo)
        Yo = Yo - 68.4
        DwgFrame(SorC, Xo, Yo)
        DwgLine("Mz", Xo, Yo)
        DwgMaxValue("Mz", Xo, Yo)
        DwgJntValue("Mz", Xo, Yo)
        If iDwgDisp = 0 Then Exit Sub
        Yo = Yo - 68.4
        DwgFrame(SorC, Xo, Yo)
        DwgLine("Disp", Xo, Yo)
        DwgMaxValue("Disp", Xo, Yo)
        DwgJntValue("Disp", Xo, Yo)
    End Sub

    ''' <summary>
    ''' Draws one panel's beam axis from Xo to Xo + SpanL / Scale(1), the support symbols at 2.3 mm
    ''' height, and a thin 129 × 60 mm border.
    ''' </summary>
    Private Sub DwgFrame(ByVal SorC As String, ByVal Xo As Double, ByVal Yo As Double)
        Dim i As Integer
        Dim X(2), Y(2) As Double
        Dim X1(4), Y1(4) As Single
        Dim ActiveSheet As Excel.Worksheet

        Globals.Sheet1.Select()
        ActiveSheet = Globals.ThisWorkbook.Application.ActiveSheet

        X(1) = Xo
        Y(1) = Yo '.... Sx1,Sy1

        X(2) = Xo + SpanL / Scale(1)
        Y(2) = Y(1) '.... Sx2,Sy2
        For i = 1 To 2
            X1(i) = X(i) / Dtpp
            Y1(i) = -Y(i) / Dtpp
        Next i
        ' The simple beam gets its two supports at the left and right ends. Otherwise one support
        ' of kind "F" is drawn at the right end, matching the Cal routines, which treat x = 0 as
        ' the free end.
        If SorC = "単純" Then
            DwgSupport("P", X(1), Y(1), 2.3)
            DwgSupport("R", X(2), Y(2), 2.3)
        Else
            DwgSupport("F", X(2), Y(2), 2.3)
        End If

        With ActiveSheet.Shapes.AddLine(X1(1), Y1(1), X1(2), Y1(2)).Line
            .Weight = 1
            .ForeColor.RGB = RGB(50, 50, 50)
        End With
        Dim X2(2), Y2(2) As Double
        X2(1) = -29
        Y2(1) = -37
        X2(2) = X2(1) + 129
        Y2(2) = Y2(1) + 60
        ' The border corners lie 29 mm left and 37 mm below the origin through to 100 mm right and
        ' 23 mm above it. Points are converted the same way as the axis.
        X1(1) = (Xo + X2(1)) / Dtpp
        Y1(1) = -(Yo + Y2(1)) / Dtpp
        X1(2) = (Xo + X2(2)) / Dtpp
        Y1(2) = Y1(1)
        X1(3) = X1(2)
        Y1(3) = -(Yo + Y2(2)) / Dtpp
        X1(4) = X1(1)
        Y1(4) = Y1(3)

        For i = 1 To 3
            With ActiveSheet.Shapes.AddLine(X1(i), Y1(i), X1(i + 1), Y1(i + 1)).Line
                .Weight = 0.25
                .ForeColor.RGB = RGB(0, 0, 0)
            End With
        Next i
        With ActiveSheet.Shapes.AddLine(X1(4), Y1(4), X1(1), Y1(1)).Line
            .Weight = 0.25
            .ForeColor.RGB = RGB(0, 0, 0)
        End With
    End Sub
    ''' <summary>
    ''' Builds the symbol's corner points in millimetres around (X, Y), with y upward, converts them
    ''' to sheet points, and draws them. "R" is a triangle over three small circles. "P" is a
    ''' triangle, a ground line and three hatch strokes. "F" is a filled square with the same ground
    ''' line and hatches. Any other code shows a message and draws nothing.
    ''' </summary>
    Private Sub DwgSupport(Sp As String, X As Double, Y As Double, H As Double) 'H:Hの19/6倍 / 0.3527777は1Dotpp =1/72inch=1/72*2.54cm
        Dim ActiveSheet As Excel.Worksheet
        Dim i As Integer
        Dim W, W1, H2, Hc As Single
        Dim Xbuf(10), Ybuf(10) As Double
        Dim X1(10), Y1(10) As Single

        Globals.Sheet1.Select()
        ActiveSheet = Globals.ThisWorkbook.Application.ActiveSheet
        ' The circle diameter Hc is 0.34·H; with H = 2.3 mm it is about 0.78 mm.
        Hc = 0.34 * H

        If Sp = "R" Then
            Xbuf(1) = X - H * 1.15 / 2 : Ybuf(1) = Y '....P1D1
            Xbuf(2) = Xbuf(1) : Ybuf(2) = Y - 1.1 * H '....P2D3
            Xbuf(3) = X - Hc / 2 : Ybuf(3) = Ybuf(2) '....P3
            Xbuf(4) = X + H * 1.15 / 2 - Hc : Ybuf(4) = Ybuf(2) '....P4
        ElseIf Sp = "P" Or Sp = "F" Then
            Xbuf(1) = X - H * 1.15 / 2 : Ybuf(1) = Y
            Xbuf(2) = X - H * 1.8 / 2 : Ybuf(2) = Y - 1.1 * H
            Xbuf(3) = X + H * 1.8 / 2 : Ybuf(3) = Ybuf(2)
            Xbuf(4) = X - H * 1.15 / 2 : Ybuf(4) = Ybuf(2)
            Xbuf(5) = Xbuf(4) - 0.25 * H : Ybuf(5) = Ybuf(4) - 0.45 * H
            Xbuf(6) = X : Ybuf(6) = Ybuf(2)
            Xbuf(7) = Xbuf(6) - 0.25 * H : Ybuf(7) = Ybuf(6) - 0.45 * H
            Xbuf(8) = X + H * 1.15 / 2 : Ybuf(8) = Ybuf(2)
            Xbuf(9) = Xbuf(8) - 0.25 * H : Ybuf(9) = Ybuf(8) - 0.45 * H
        Else : MessageBox.Show("In Sub DwgSupport:支持条件がありません。")
        End If

        ' Entries not set by the chosen kind stay 0 and are converted but not drawn.
        For i = 1 To 10
            X1(i) = Xbuf(i) / Dtpp
            Y1(i) = -Ybuf(i) / Dtpp
        Next i
        H2 = H / Dtpp
        Hc = Hc / Dtpp
        ' W sets the line weights, as a fraction of W for outlines and the full W for the ground
        ' and hatch lines.
        W = 1.2 * H / 2.2
        If Sp = "R" Then
            W1 = 1.15 * H / Dtpp
            With ActiveSheet.Shapes.AddShape(MsoAutoShapeType.msoShapeIsoscelesTriangle, X1(1), Y1(1), W1, H2)
                .Line.Weight = W / 6
                .Fill.ForeColor.RGB = RGB(5, 121, 69)
            End With
            For i = 2 To 4
                With ActiveSheet.Shapes.AddShape(MsoAutoShapeType.msoShapeOval, X1(i), Y1(i), Hc, Hc)
                    .Line.Weight = W / 6
                    .Fill.ForeColor.RGB = RGB(5, 121, 69)
                End With
            Next i
        ElseIf Sp = "P" Then
            W1 = 1.15 * H / Dtpp
            With ActiveSheet.Shapes.AddShape(MsoAutoShapeType.msoShapeIsoscelesTriangle, X1(1), Y1(1), W1, H2)
                .Line.Weight = W / 4
                .Fill.ForeColor.RGB = RGB(5, 121, 69)
            End With
            With ActiveSheet.Shapes.AddLine(X1(2), Y1(2), X1(3), Y1(3)).Line
                .Weight = W
                .ForeColor.RGB = RGB(5, 121, 69)
            End With
            For i = 4 To 8 Step 2
                With ActiveSheet.Shapes.AddLine(X1(i), Y1(i), X1(i + 1), Y1(i + 1)).Line
                    .Weight = W
                    .ForeColor.RGB = RGB(5, 121, 69)
                End With
            Next i

        ElseIf Sp = "F" Then
            W1 = H / Dtpp
            With ActiveSheet.Shapes.AddShape(MsoAutoShapeType.msoShapeRectangle, X1(1), Y1(1), W1, H2)
                .Line.Weight = W / 4
                .Fill.ForeColor.RGB = RGB(5, 121, 69)
            End With
            With ActiveSheet.Shapes.AddLine(X1(2), Y1(2), X1(3), Y1(3)).Line
                .Weight = W
                .ForeColor.RGB = RGB(5, 121, 69)
            End With
            For i = 4 To 8 Step 2
                With ActiveSheet.Shapes.AddLine(X1(i), Y1(i), X1(i + 1), Y1(i + 1)).Line
                    .Weight = W
                    .ForeColor.RGB = RGB(5, 121, 69)
                End With
            Next i
        End If
    End Sub

    ''' <summary>
    ''' Draws one diagram, chosen by Kd, as a polyline through every station. It adds a segment from
    ''' each end of the axis to the first and last station so that the shape is closed against the
    ''' baseline.
    ''' </summary>
    Private Sub DwgLine(ByVal Kd As String, ByVal Xo As Double, ByVal Yo As Double)
        Dim Xbuf(MaxPt) As Double
        Dim X1(MaxPt), X2(2) As Single
        Dim Ybuf(MaxPt) As Double
        Dim Y1(MaxPt), Y2(2) As Single
        Dim ActiveSheet As Excel.Worksheet
        Dim i As Integer

        Globals.Sheet1.Select()
        ActiveSheet = Globals.ThisWorkbook.Application.ActiveSheet

        For i = 1 To nPt
            Xbuf(i) = PtX(i) / Scale(1)
            If Kd = "Qy" Then
                Ybuf(i) = PtQy(i) / 1000 / Scale(3)
            ElseIf Kd = "Mz" Then
                ' Moments and deflections are negated so that positive values plot below the axis;
                ' positive shear plots above it.
                Ybuf(i) = -PtMz(i) / 1000000 / Scale(4)
            ElseIf Kd = "Disp" Then
                Ybuf(i) = -PtDisp(i) / Scale(5)
            End If
            X1(i) = (Xbuf(i) + Xo) / Dtpp
            Y1(i) = -(Ybuf(i) + Yo) / Dtpp
        Next i

        X2(1) = Xo / Dtpp
        Y2(1) = -Yo / Dtpp '...(Sx1,Sy1)

        X2(2) = (SpanL / Scale(1) + Xo) / Dtpp
        Y2(2) = -Yo / Dtpp '...(Sx2,Sy2)
        With ActiveSheet.Shapes.AddLine(X2(1), Y2(1), X1(1), Y1(1)).Line
            .Weight = 0.3
            .ForeColor.RGB = RGB(175, 0, 0)
        End With

        For i = 1 To nPt - 1
            With ActiveSheet.Shapes.AddLine(X1(i), Y1(i), X1(i + 1), Y1(i + 1)).Line
                .Weight = 0.3
                .ForeColor.RGB = RGB(175, 0, 0)
            End With
        Next i

        With ActiveSheet.Shapes.AddLine(X2(2), Y2(2), X1(nPt), Y1(nPt)).Line
            .Weight = 0.3
            .ForeColor.RGB = RGB(175, 0, 0)
        End With
    End Sub

    Private Sub DwgLoad(ByVal Xo As Double, ByVal Yo As Double)
        Dim Xs(2), Xc(2), Ys(2), Yc(2), Xcc(2), Ycc(2) As Single
        Dim Xcx As Single
        Dim Xx(MaxNod), Yy(MaxNod) As Double
        Dim X1(MaxNod), Y1(MaxNod), Yb1, Yb2, Yb As Single
        Dim ActiveSheet As Excel.Worksheet
        Dim i, j As Integer

        Globals.Sheet1.Select()
        ActiveSheet = Globals.ThisWorkbook.Application.ActiveSheet

        For j = 1 To nFld
            If nCFld(3, j) = 1 Then
                ' A point load is drawn as a vertical line of length F / 1000 / Scale(2) mm above
                ' the beam; 12 kN at a scale of 1.2 gives 10 mm.
                Xs(1) = (xFld(1, j) / Scale(1) + Xo) / Dtpp
                Ys(1) = (-Yo) / Dtpp
                Xs(2) = Xs(1)
                Yb2 = (Ys(1) - FFld(1, j) / 1000 / Scale(2) / Dtpp)
                With ActiveSheet.Shapes.AddLine(Xs(1), Ys(1), Xs(2), Yb2).Line
                    .Weight = 0.5
                    .ForeColor.RGB = RGB(175, 0, 0)
                End With

                ' A positive load gets a down-pointing arrowhead (the triangle rotated 180°) on
                ' the beam, with its label above the line. A negative load gets an upright
                ' triangle at the beam and a label placed higher.
                If FFld(1, j) > 0 Then
                    With ActiveSheet.Shapes.AddShape(MsoAutoShapeType.msoShapeIsoscelesTriangle, Xs(1) - 1.76, Ys(1) - 2.2, 4, 4)
                        .Line.Visible = MsoTriState.msoFalse
                        .Fill.ForeColor.RGB = RGB(175, 0, 0)
                        .Rotation = 180.0R
                    End With
                    With ActiveSheet.Shapes.AddTextbox(MsoTextOrientation.msoTextOrientationUpward, Xs(2), Yb2 - 15, 15, 40)
                        .TextFrame.Characters.Text = Str(FFld(1, j) / 1000) & " kN"
                        .TextEffect.FontSize = Scale(6) / Dtpp
                        .Line.Visible = MsoTriState.msoFalse
                        .Fill.Visible = MsoTriState.msoFalse
                    End With
                Else
                    With ActiveSheet.Shapes.AddShape(MsoAutoShapeType.msoShapeIsoscelesTriangle, Xs(1) - 1.5, Ys(1), 3, 5)
                        .Line.Visible = MsoTriState.msoFalse
                        .Fill.ForeColor.RGB = RGB(175, 0, 0)
                    End With
                    With ActiveSheet.Shapes.AddTextbox(MsoTextOrientation.msoTextOrientationUpward, Xs(2), Yb2 - 40, 15, 40)
                        .TextFrame.Characters.Text = Str(FFld(1, j) / 1000) & " kN"
                        .TextEffect.FontSize = Scale(6) / Dtpp
                        .Line.Visible = MsoTriState.msoFalse
                        .Fill.Visible = MsoTriState.msoFalse
                    End With
                End If
            ElseIf nCFld(3, j) = 2 Then
                ' A moment is drawn as a 10 mm circle around its position, with a dot at the
                ' centre. A white arc is drawn over one quarter of the circle's box, and an
                ' arrowhead is turned by the sign. The label shows kN.m.
                Xcx = (xFld(1, j) / Scale(1) + Xo) / Dtpp
                Yb2 = (-Yo) / Dtpp
                Yb = 10 / Dtpp

                With ActiveSheet.Shapes.AddShape(MsoAutoShapeType.msoShapeOval, Xcx - 0.5, Yb2 - 0.5, 1, 1)
                    .Line.Weight = 1
                    .Line.ForeColor.RGB = RGB(175, 0, 0)
                    .Fill.Visible = MsoTriState.msoTrue
                    .Fill.ForeColor.RGB = RGB(175, 0, 0)
                End With

                With ActiveSheet.Shapes.AddShape(MsoAutoShapeType.msoShapeOval, Xcx - Yb / 2, Yb2 - Yb / 2, Yb, Yb)
                    .Line.Weight = 0.5
                    .Line.ForeColor.RGB = RGB(175, 0, 0)
                    .Fill.Visible = MsoTriState.msoFalse
                End With
                With ActiveSheet.Shapes.AddShape(MsoAutoShapeType.msoShapeArc, Xcx, Yb2 - Yb / 2, Yb / 2, Yb / 2)
                    .Line.Weight = 0.8
                    .Line.ForeColor.RGB = RGB(255, 255, 255)
                    .Fill.Visible = MsoTriState.msoFalse
                End With
                If FFld(1, j) > 0 Then
                    With ActiveSheet.Shapes.AddShape(MsoAutoShapeType.msoShapeIsoscelesTriangle, Xcx - 1.76, Yb2 - Yb / 2 - 1.77, 4, 4)
                        .Line.Visible = MsoTriState.msoFalse
                        .Fill.ForeColor.RGB = RGB(175, 0, 0)
                        .Rotation = 90.0R
                    End With
                Else
                    With ActiveSheet.Shapes.AddShape(MsoAutoShapeType.msoShapeIsoscelesTriangle, Xcx + Yb / 2 - 1.76, Yb2, 4, 4)
                        .Line.Visible = MsoTriState.msoFalse
                        .Fill.ForeColor.RGB = RGB(175, 0, 0)
                        .Rotation = 0.0R
                    End With
                End If
                With ActiveSheet.Shapes.AddTextbox(MsoTextOrientation.msoTextOrientationHorizontal, Xcx, Yb2 - Yb, 60, 15)
                    .TextFrame.Characters.Text = Str(FFld(1, j) / 1000000) & " kN.m"
                    .TextEffect.FontSize = Scale(6) / Dtpp
                    .Line.Visible = MsoTriState.msoFalse
                    .Fill.Visible = MsoTriState.msoFalse
                End With

            ElseIf nCFld(3, j) = 3 Then     'Line Distributed Load
                ' JBuff picks the start intensity FFld(1) and the end intensity FFld(3). Each end
                ' gets a vertical line of its height, the tops are joined, and the labels show the
                ' intensities as entered, in kN/m.
                Dim JBuff(2) As Integer
                JBuff(1) = 1
                JBuff(2) = 3
                For i = 1 To 2
                    Xc(i) = (xFld(i, j) / Scale(1) + Xo) / Dtpp
                    Yc(i) = -Yo / Dtpp
                    Xcc(i) = Xc(i)
                    Ycc(i) = Yc(i) - FFld(JBuff(i), j) / Scale(2) / Dtpp
                Next i
                For i = 1 To 2
                    With ActiveSheet.Shapes.AddLine(Xc(i), Yc(i), Xcc(i), Ycc(i)).Line
                        .Weight = 0.5
                        .ForeColor.RGB = RGB(175, 0, 0)
                    End With
                    If i = 2 Then
                        With ActiveSheet.Shapes.AddLine(Xcc(1), Ycc(1), Xcc(2), Ycc(2)).Line
                            .Weight = 0.5
                            .ForeColor.RGB = RGB(175, 0, 0)
                        End With
                    End If

                    If FFld(JBuff(i), j) > 0 Then
                        With ActiveSheet.Shapes.AddShape(MsoAutoShapeType.msoShapeIsoscelesTriangle, Xc(i) - 1.76, Yc(i) - 2.2, 4, 4)
                            .Line.Visible = MsoTriState.msoFalse
                            .Fill.ForeColor.RGB = RGB(175, 0, 0)
                            .Rotation = 180.0R
                        End With
                        With ActiveSheet.Shapes.AddTextbox(MsoTextOrientation.msoTextOrientationUpward, Xcc(i), Ycc(i) - 10, 18, 40)
                            .TextFrame.Characters.Text = Str(FFld(JBuff(i), j)) & " kN/m"
                            .TextEffect.FontSize = Scale(6) / Dtpp
                            .Line.Visible = MsoTriState.msoFalse
                            .Fill.Visible = MsoTriState.msoFalse
                        End With
                    Else
                        ' An end with zero intensity gets no arrowhead but still gets its label.
                        If FFld(JBuff(i), j) <> 0 Then
                            With ActiveSheet.Shapes.AddShape(MsoAutoShapeType.msoShapeIsoscelesTriangle, Xc(i) - 1.5, Yc(i), 3, 5)
                                .Line.Visible = MsoTriState.msoFalse
                                .Fill.ForeColor.RGB = RGB(175, 0, 0)
                            End With
                        End If
                        With ActiveSheet.Shapes.AddTextbox(MsoTextOrientation.msoTextOrientationUpward, Xcc(i), Ycc(i) - 40, 18, 40)
                            .TextFrame.Characters.Text = Str(FFld(JBuff(i), j)) & " kN/m"
                            .TextEffect.FontSize = Scale(6) / Dtpp
                            .Line.Visible = MsoTriState.msoFalse
                            .Fill.Visible = MsoTriState.msoFalse
                        End With
                    End If
                Next i
            End If
        Next j

        ' The dimension lines sit below the beam: one line per section at 15 mm with its length,
        ' and the overall span at 20 mm. The end ticks reach the lower line and the interior ticks
        ' the upper one.
        For j = 1 To nNod
            Xx(j) = Xo + X(j) / Scale(1) : Yy(j) = Yo
            X1(j) = Xx(j) / Dtpp : Y1(j) = -Yy(j) / Dtpp
        Next j

        Yb1 = Y1(1) + 15 / Dtpp
        Yb2 = Y1(1) + 20 / Dtpp

        For j = 1 To nNod
            If j = 1 Or j = nNod Then
                With ActiveSheet.Shapes.AddLine(X1(j), Y1(j), X1(j), Yb2).Line
                    .Weight = 0.25
                    .ForeColor.RGB = RGB(0, 0, 170)
                End With
            Else
                With ActiveSheet.Shapes.AddLine(X1(j), Y1(j), X1(j), Yb1).Line
                    .Weight = 0.25
                    .ForeColor.RGB = RGB(0, 0, 170)
                End With
            End If
        Next j

        For j = 1 To nSec
            With ActiveSheet.Shapes.AddLine(X1(j), Yb1, X1(j + 1), Yb1).Line
                .Weight = 0.25
                .ForeColor.RGB = RGB(0, 0, 120)
            End With
            With ActiveSheet.Shapes.AddTextbox(MsoTextOrientation.msoTextOrientationHorizontal, (X1(j) + X1(j + 1)) / 2 - 20, Yb1 - 10, 60, 15)
                ' Int drops the fractional part of the lengths shown.
                .TextFrame.Characters.Text = "  " & Str(Int(X(j + 1) - X(j)))
                .TextEffect.FontSize = Scale(6) / Dtpp
                .Line.Visible = MsoTriState.msoFalse
                .Fill.Visible = MsoTriState.msoFalse
            End With
        Next j
        With ActiveSheet.Shapes.AddLine(X1(1), Yb2, X1(nNod), Yb2).Line
            .Weight = 0.25
            .ForeColor.RGB = RGB(0, 0, 120)
        End With
        With ActiveSheet.Shapes.AddTextbox(MsoTextOrientation.msoTextOrientationHorizontal, (X1(1) + X1(nNod)) / 2 - 20, Yb2 - 10, 60, 15)
            .TextFrame.Characters.Text = "  " & Str(Int(SpanL))
            .TextEffect.FontSize = Scale(6) / Dtpp
            .Line.Visible = MsoTriState.msoFalse
            .Fill.Visible = MsoTriState.msoFalse
        End With
    End Sub
    ''' <summary>
    ''' For the largest (j = 1) and smallest (j = 2) value of the diagram chosen by Kd, draws a
    ''' vertical line from the diagram down or up to the baseline and an upright label. Shear and
    ''' moment are rounded to whole kN and kN.m, and deflection to one decimal.
    ''' </summary>
    Private Sub DwgMaxValue(ByVal Kd As String, ByVal Xo As Double, ByVal Yo As Double)
        Dim ActiveSheet As Excel.Worksheet
        Dim i As Integer
        Dim Xbuf(2) As Double, X1(2) As Single
        Dim Ybuf(2) As Double, Y1(2) As Single

        Globals.Sheet1.Select()
        ActiveSheet = Globals.ThisWorkbook.Application.ActiveSheet

        For j As Integer = 1 To 2
            For i = 1 To 2
                If Kd = "Qy" Then
                    Xbuf(i) = PtX(MptQy(j)) / Scale(1)
                    Ybuf(i) = PtQy(MptQy(j)) / 1000 / Scale(3)
                ElseIf Kd = "Mz" Then
                    Xbuf(i) = PtX(MptMz(j)) / Scale(1)
                    Ybuf(i) = -PtMz(MptMz(j)) / 1000000 / Scale(4)
                ElseIf Kd = "Disp" Then
                    Xbuf(i) = PtX(MptDisp(j)) / Scale(1)

                    Ybuf(i) = -PtDisp(MptDisp(j)) / Scale(5)
                End If
                ' The second end of each line is moved onto the baseline, so the line spans from
                ' the diagram to the axis.
                If i = 2 Then
                    Ybuf(i) = 0
                End If
                X1(i) = (Xbuf(i) + Xo) / Dtpp
                Y1(i) = -(Ybuf(i) + Yo) / Dtpp
            Next i

            With ActiveSheet.Shapes.AddLine(X1(1), Y1(1), X1(2), Y1(2)).Line
                .Weight = 0.5
                .ForeColor.RGB = RGB(175, 0, 0)
            End With
            Dim Xbf, Ybf As Single
            ' The 40-point text box ends at the lower end of the line: the baseline when the value
            ' is drawn above it, the diagram point when it is drawn below it.
            If Ybuf(1) > 0 Then     '■19Jun2006......符号を合わせる
                Xbf = X1(j)
                Ybf = Y1(2)
            Else
                Xbf = X1(j)
                Ybf = Y1(1)
            End If
            With ActiveSheet.Shapes.AddTextbox(MsoTextOrientation.msoTextOrientationUpward, Xbf, Ybf - 40, 18, 40)
                If Kd = "Qy" Then
                    .TextFrame.Characters.Text = Str(Math.Round(PtQy(MptQy(j)) / 1000, 0))
                ElseIf Kd = "Mz" Then
                    .TextFrame.Characters.Text = Str(Math.Round(PtMz(MptMz(j)) / 1000000, 0))
                ElseIf Kd = "Disp" Then
                    .TextFrame.Characters.Text = Str(Math.Round(PtDisp(MptDisp(j)), 1))
                End If
                .TextEffect.FontSize = Scale(6) / Dtpp
                .Line.Visible = MsoTriState.msoFalse
                .Fill.Visible = MsoTriState.msoFalse
            End With
        Next j
    End Sub
    ''' <summary>
    ''' Marks the value at each interior node the same way DwgMaxValue marks the extremes, using the
    ''' station PtJoint chose for that node.
    ''' </summary>
    Private Sub DwgJntValue(ByVal Kd As String, ByVal Xo As Double, ByVal Yo As Double)
        Dim ActiveSheet As Excel.Worksheet
        Dim i, j As Integer
        Dim Xbuf(2) As Double, X1(2) As Single
        Dim Ybuf(2) As Double, Y1(2) As Single
        Dim Xbf, Ybf As Double

        Globals.Sheet1.Select()
        ActiveSheet = Globals.ThisWorkbook.Application.ActiveSheet

        For j = 1 To nSec - 1 'JointNo
            For i = 1 To 2
                If Kd = "Qy" Then
                    Xbuf(i) = PtX(PtJoint(j)) / Scale(1)
                    Ybuf(i) = PtQy(PtJoint(j)) / 1000 / Scale(3)
                ElseIf Kd = "Mz" Then
                    Xbuf(i) = PtX(PtJoint(j)) / Scale(1)
                    Ybuf(i) = -PtMz(PtJoint(j)) / 1000000 / Scale(4)
                ElseIf Kd = "Disp" Then
                    Xbuf(i) = PtX(PtJoint(j)) / Scale(1)
                    Ybuf(i) = -PtDisp(PtJoint(j)) / Scale(5)
                End If
                If i = 2 Then
                    Ybuf(i) = 0
                End If
                X1(i) = (Xbuf(i) + Xo) / Dtpp
                Y1(i) = -(Ybuf(i) + Yo) / Dtpp
            Next i
            With ActiveSheet.Shapes.AddLine(X1(1), Y1(1), X1(2), Y1(2)).Line
                .Weight = 0.5
                .ForeColor.RGB = RGB(175, 0, 0)
            End With
            If Ybuf(1) > 0 Then     '■19Jun2006......符号を合わせる
                Xbf = X1(2)
                Ybf = Y1(2)
            Else
                Xbf = X1(1)
                Ybf = Y1(1)
            End If
            With ActiveSheet.Shapes.AddTextbox(MsoTextOrientation.msoTextOrientationUpward, Xbf, Ybf - 40, 18, 40)
                If Kd = "Qy" Then
                    .TextFrame.Characters.Text = Str(Math.Round(PtQy(PtJoint(j)) / 1000, 0))
                ElseIf Kd = "Mz" Then
                    .TextFrame.Characters.Text = Str(Math.Round(PtMz(PtJoint(j)) / 1000000, 0))
                ElseIf Kd = "Disp" Then
                    .TextFrame.Characters.Text = Str(Math.Round(PtDisp(PtJoint(j)), 1))
                End If
                .TextEffect.FontSize = Scale(6) / Dtpp
                .Line.Visible = MsoTriState.msoFalse
                .Fill.Visible = MsoTriState.msoFalse
            End With
        Next j
    End Sub

    '-------------------------------------Utility Function----------------------
    Private Sub ISwap(ByRef A As Integer, ByRef B As Integer)
        Dim Buff As Integer
        Buff = B
        B = A
        A = Buff
    End Sub
    ''' <summary>
    ''' Exchanges two Doubles in place; the sort in DesisionPoint relies on it.
    ''' </summary>
    Private Sub DSwap(ByRef A As Double, ByRef B As Double)
        Dim Buff As Double
        Buff = B
        B = A
        A = Buff
    End Sub
    ''' <summary>
    ''' Sets Vo(i) to the sum over j of A(i, j)·Vi(j) for rows 1 to nr1 and columns 1 to nc1.
    ''' </summary>
    Private Sub MultiVct(ByRef A(,) As Double, ByRef Vi() As Double, ByRef Vo() As Double, ByVal nr1 As Integer, ByVal nc1 As Integer)
        Dim i, j As Integer
        Dim buff As Double
        For i = 1 To nr1
            buff = 0
            For j = 1 To nc1
                buff += A(i, j) * Vi(j)
            Next
            Vo(i) = buff
        Next
    End Sub
    ''' <summary>
    ''' Sets C = A·B over 1-based indices, with A being nr1 × nc1 and B being nc1 × nc2.
    ''' </summary>
    Private Sub MultiMat(ByRef A(,) As Double, ByRef B(,) As Double, ByRef C(,) As Double,
                         ByVal nr1 As Integer, ByVal nc1 As Integer, ByVal nc2 As Integer)
        Dim i, j, k As Integer
        Dim buff As Double
        For i = 1 To nr1
            For j = 1 To nc2
                buff = 0
                For k = 1 To nc1
                    buff += A(i, k) * B(k, j)
                Next
                C(i, j) = buff
            Next
        Next
    End Sub

    ''' <summary>
    ''' Copies slice m of a three-index array into a nLow × nCol matrix.
    ''' </summary>
    Private Sub SetMat3(ByVal m As Integer, ByRef Mat3D(,,) As Double, ByRef Mat2D(,) As Double,
                        ByVal nLow As Integer, ByVal nCol As Integer)
        Dim i, j As Integer
        For i = 1 To nCol
            For j = 1 To nLow
                Mat2D(j, i) = Mat3D(j, i, m)
            Next
        Next
    End Sub
    ''' <summary>
    ''' Copies the nLow × nCol block of MatI that starts at row sLow and column sCol into MatO from
    ''' (1, 1).
    ''' </summary>
    Private Sub SetMat2(ByRef MatI(,) As Double, ByRef MatO(,) As Double,
                        ByVal sLow As Integer, ByVal sCol As Integer,
                        ByVal nLow As Integer, ByVal nCol As Integer)
        Dim i, j As Integer
        For i = 1 To nCol
            For j = 1 To nLow
                MatO(j, i) = MatI(j + sLow - 1, i + sCol - 1)
            Next
        Next
    End Sub
    ''' <summary>
    ''' Copies nLow entries of VctI starting at sLow into VctO from index 1.
    ''' </summary>
    Private Sub SetMat1(ByRef VctI() As Double, ByRef VctO() As Double,
                        ByVal sLow As Integer, ByVal nLow As Integer)
        Dim i As Integer
        For i = 1 To nLow
            VctO(i) = VctI(i + sLow - 1)
        Next
    End Sub
    ''' <summary>
    ''' Copies column m of Mat2D into Vct.
    ''' </summary>
    Private Sub SetVct(ByVal m As Integer, ByRef Mat2D(,) As Double, ByRef Vct() As Double, ByVal nLow As Integer)
        Dim i As Integer
        For i = 1 To nLow
            Vct(i) = Mat2D(i, m)
        Next
    End Sub

    ''' <summary>
    ''' The Cla helpers set indices 1 to iE (and 1 to jE) to one value; index 0 is left untouched.
    ''' </summary>
    Private Sub CLaI1(ByRef IArry() As Integer, ByVal iE As Integer, ByVal IVal As Integer)
        Dim i As Integer
        For i = 1 To iE
            IArry(i) = IVal
        Next
    End Sub
    Private Sub ClaD1(ByRef DArray() As Double, ByVal iE As Integer, ByVal DVal As Double)
        Dim i As Integer
        For i = 1 To iE
            DArray(i) = DVal
        Next
    End Sub
    Private Sub ClaI2(ByRef IArry2(,) As Integer, ByVal iE As Integer, ByVal jE As Integer, ByVal IVal As Integer)
        Dim i, j As Integer
        For i = 1 To iE
            For j = 1 To jE
                IArry2(i, j) = IVal
            Next
        Next
    End Sub
    Private Sub ClaD2(ByRef Darry2(,) As Double, ByVal iE As Integer, ByVal jE As Integer, ByVal DVal As Double)
        Dim i, j As Integer
        For i = 1 To iE
            For j = 1 To jE
                Darry2(i, j) = DVal
            Next
        Next
    End Sub
    ''' <summary>
    ''' The DumpOut routines write only when iBug is non-zero. They leave Sheet2 selected, which is
    ''' why every routine that writes to Sheet1 selects it again first.
    ''' </summary>
    Private Sub DumpOutC(ByVal Msg As String)
        Dim ActiveSheet As Excel.Worksheet
        If iBug = 0 Then Exit Sub
        Globals.Sheet2.Select()
        ActiveSheet = Globals.ThisWorkbook.Application.ActiveSheet
        iRowDebug = iRowDebug + 2
        ActiveSheet.Cells(iRowDebug, 1).Value = "［　" & Msg & "　］"
    End Sub
    ''' <summary>
    ''' Each dump starts two rows below the previous one: a bracketed label in column A, a row of
    ''' indices from column C, then the values.
    ''' </summary>
    Private Sub DumpOut1I(ByVal Msg As String, ByRef A() As Integer, ByVal nC As Integer)
        Dim ActiveSheet As Excel.Worksheet
        If iBug = 0 Then Exit Sub
        Globals.Sheet2.Select()
        ActiveSheet = Globals.ThisWorkbook.Application.ActiveSheet
        iRowDebug = iRowDebug + 2
        ActiveSheet.Cells(iRowDebug, 1).Value = "［　" & Msg & "　］"
        iRowDebug = iRowDebug + 1
        For j As Integer = 1 To nC
            ActiveSheet.Cells(iRowDebug, j + 2).Value = j
        Next j
        iRowDebug = iRowDebug + 1
        For j As Integer = 1 To nC
            ActiveSheet.Cells(iRowDebug, j + 2).Value = A(j)
        Next j
    End Sub
    Private Sub DumpOut1D(ByVal Msg As String, ByRef A() As Double, ByVal nC As Integer)
        Dim ActiveSheet As Excel.Worksheet
        If iBug = 0 Then Exit Sub
        Globals.Sheet2.Select()
        ActiveSheet = Globals.ThisWorkbook.Application.ActiveSheet
        iRowDebug = iRowDebug + 2
        ActiveSheet.Cells(iRowDebug, 1).Value = "［　" & Msg & "　］"
        iRowDebug = iRowDebug + 1
        For j As Integer = 1 To nC
            ActiveSheet.Cells(iRowDebug, j + 2).Value = j
        Next j
        iRowDebug = iRowDebug + 1
        For j As Integer = 1 To nC
            ActiveSheet.Cells(iRowDebug, j + 2).Value = A(j)
        Next j
    End Sub
    ''' <summary>
    ''' The matrix dumps write the column indices once and then one row per i, with i in column B.
    ''' </summary>
    Private Sub DumpOut2I(ByVal Msg As String, ByRef A(,) As Integer, ByVal nR As Integer, ByVal nC As Integer)
        Dim ActiveSheet As Excel.Worksheet
        If iBug = 0 Then Exit Sub
        Globals.Sheet2.Select()
        ActiveSheet = Globals.ThisWorkbook.Application.ActiveSheet

        iRowDebug = iRowDebug + 2
        ActiveSheet.Cells(iRowDebug, 1).Value = "［　" & Msg & "　］"
        iRowDebug = iRowDebug + 1
        For j As Integer = 1 To nC
            ActiveSheet.Cells(iRowDebug, j + 2).Value = j
        Next j
        For i As Integer = 1 To nR
            iRowDebug = iRowDebug + 1
            ActiveSheet.Cells(iRowDebug, 2).Value = i
            For j As Integer = 1 To nC
                ActiveSheet.Cells(iRowDebug, j + 2).Value = A(i, j)
            Next j
        Next i
    End Sub
    Private Sub DumpOut2D(ByVal Msg As String, ByRef A(,) As Double, ByVal nR As Integer, ByVal nC As Integer)
        Dim ActiveSheet As Excel.Worksheet
        If iBug = 0 Then Exit Sub
        Globals.Sheet2.Select()
        ActiveSheet = Globals.ThisWorkbook.Application.ActiveSheet

        iRowDebug = iRowDebug + 2
        ActiveSheet.Cells(iRowDebug, 1).Value = "［　" & Msg & "　］"
        iRowDebug = iRowDebug + 1
        For j As Integer = 1 To nC
            ActiveSheet.Cells(iRowDebug, j + 2).Value = j
        Next j
        For i As Integer = 1 To nR
            iRowDebug = iRowDebug + 1
            ActiveSheet.Cells(iRowDebug, 2).Value = i
            For j As Integer = 1 To nC
                ActiveSheet.Cells(iRowDebug, j + 2).Value = A(i, j)
            Next j
        Next i
    End Sub

    ''' <summary>
    ''' Shows Msg in a MessageBox and counts the error, so that Beam writes and draws nothing after it.
    ''' </summary>
    Private Sub ErrMsg(ByVal Msg As String)
        MessageBox.Show(Msg)
        iErr = iErr + 1
    End Sub

    ''' <summary>
    ''' Marks an input cell: writes "NG" and Msg beside the row, turns the cell and both marks red,
    ''' and counts the error. Rows from 119 on use columns U and V; other rows use J and K, the
    ''' columns ResetSt clears.
    ''' </summary>
    Private Sub OutCellErr(ByVal iRow As Integer, ByVal jCol As Integer, ByVal Msg As String)
        Dim ActiveSheet As Excel.Worksheet
        Globals.Sheet1.Select()
        ActiveSheet = Globals.ThisWorkbook.Application.ActiveSheet

        Dim jj As Integer
        Dim jc As Integer
        If iRow >= 119 Then
            jj = 21
            jc = 22
        Else
            jj = 10
            jc = 11
        End If

        ActiveSheet.Cells(iRow, jj).Value = "NG " '.... Command display error
        ActiveSheet.Cells(iRow, jc).Value = Msg '.... Error Display
        ActiveSheet.Cells(iRow, jCol).Font.color = RGB(192, 0, 0)
        ActiveSheet.Cells(iRow, jj).Font.color = RGB(192, 0, 0)
        ActiveSheet.Cells(iRow, jc).Font.color = RGB(192, 0, 0)
        iErr = iErr + 1
    End Sub
End Class
