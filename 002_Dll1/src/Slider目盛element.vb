' Draws rows of small slider tick labels. Each sliderInfo tuple is one row: Item5 holds
' comma-separated labels, Item3 and Item4 the start point, and Item2.X less 14 the width the
' labels spread over. Editing the list does not itself trigger a redraw.
Imports System.Windows
Imports System.Windows.Media


''''' <summary>
''''' 目盛り移動されないデータにより作成されたもの
''''' </summary>
Public Class Slider目盛element : Inherits FrameworkElement
    Public Property sliderInfo As New List(Of Tuple(Of String, Point, Integer, Integer, String, Integer))
    '## WPf描画

    Protected Overrides Sub OnRender(drawingContext As DrawingContext)
        MyBase.OnRender(drawingContext)

        For i As Integer = 0 To sliderInfo.Count - 1
            '##目盛文字列描画
            If sliderInfo(i).Item5 Is Nothing Then Continue For
            Dim X As Integer
            Dim Y As Integer
            If sliderInfo(i).Item6 = 0 Then
                X = CType(CType(Me.Parent, Controls.Grid).ActualWidth * 0.4, Integer)
            Else
                X = 0
            End If
            ' Empty entries are kept, so "a,,b" gives three evenly spaced slots with a blank
            ' middle one.
            Dim 目盛ラインコンテイン() As String = sliderInfo(i).Item5.Split(","c)

            Dim X幅 As Integer = CType(sliderInfo(i).Item2.X - 14, Integer)
            Y = 0
            ' Y is each label's offset from the row start and stays an Integer, so a span of 100
            ' over four labels gives 0, 33, 66, 99.
            For ii As Integer = 0 To 目盛ラインコンテイン.Count - 1
                Dim textBrushes As Brush
                If sliderInfo(i).Item6 = 0 Then
                    textBrushes = Windows.Media.Brushes.Honeydew
                Else
                    textBrushes = Windows.Media.Brushes.Honeydew
                End If
                Dim formatedText As New FormattedText(目盛ラインコンテイン(ii), System.Globalization.CultureInfo.GetCultureInfo("en-us"), FlowDirection.LeftToRight, New Typeface("Verdana"), 8, textBrushes, 96)
                ' Labels centre on Item3 + 6 + Y, 22 below Item4: Item3 100, Y 50 and width 20
                ' give a left edge of 146.
                Dim pt() As Point = {New Point(Y + sliderInfo(i).Item3 + 6 - formatedText.Width / 2, sliderInfo(i).Item4 + 22)}

                drawingContext.DrawText(formatedText, pt(0))
                ' Step is the label span over the gaps: Item2.X 214 with five labels gives 200 / 4
                ' = 50, placing labels at 0, 50, 100, 150, 200. A single label has no step.
                If 目盛ラインコンテイン.Count > 1 Then Y = CType(Y + X幅 / (目盛ラインコンテイン.Count - 1), Integer)

            Next
        Next
    End Sub


End Class
