Imports System.Globalization

''' <summary>
''' チェックボックスの状態をツールリボンのボタンの不透明度にする(チェック時1、それ以外0.3)
''' </summary>
Public Class MyConverter4
    Implements IValueConverter

    ''' <summary>
    ''' Anything other than a boxed Boolean True, such as Nothing or the string "True", gives the
    ''' dimmed value 0.3.
    ''' </summary>
    Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.Convert
        If TypeOf value Is Boolean AndAlso CBool(value) Then Return 1.0
        Return 0.3
    End Function

    Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.ConvertBack
        ' Opacity above 0.5 reads back as checked, so 1.0 gives True and 0.3 gives False.
        Return CDbl(value) > 0.5
    End Function
End Class
