' Maps a count or a collection view to a Visibility for bindings, and the converter parameter
' chooses how the value is read. "RunoutPointsCollectionView" and "UpdateFeature" expect a
' ListCollectionView and show the element only when it has items. Any other parameter, or none,
' treats the value as an integer and shows it only when that number is above 0.
Imports System.Windows
Imports System.Windows.Data

Namespace Converter
''' <summary>
''' Umwandlung eines Zählers bzw. einer Auflistung in eine Sichtbarkeit
''' </summary>
''' <remarks></remarks>
Public Class Converter_CounterToVisibility
    Implements System.Windows.Data.IValueConverter

    Public Function Convert(ByVal value As Object, ByVal targetType As System.Type, ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Object _
        Implements System.Windows.Data.IValueConverter.Convert

        'Parameter UpdateFeature
        Const _ConstParameterUpdateFeature As String = "UpdateFeature"

        ' Hidden rather than Collapsed keeps the element's layout space; it is also the result for
        ' null values and for any conversion error.
        Dim _ResultVisibility As Object = Visibility.Hidden
        Try
            If value Is Nothing Then
                Return Visibility.Hidden
            End If

            Select Case CType(parameter, String)
                Case "SurfaceVectorView"
                    If CType(value, Integer) > 0 Then
                        _ResultVisibility = Visibility.Visible
                    End If

                Case "RunoutPointsCollectionView"
                    Dim _ListCollectionView = TryCast(value, ListCollectionView)
                    If _ListCollectionView IsNot Nothing AndAlso _ListCollectionView.Count > 0 Then
                        _ResultVisibility = Visibility.Visible
                    Else
                        _ResultVisibility = Visibility.Hidden
                    End If

                Case _ConstParameterUpdateFeature
                    Dim _ListCollectionView = TryCast(value, ListCollectionView)
                    If _ListCollectionView IsNot Nothing AndAlso _ListCollectionView.Count > 0 Then
                        _ResultVisibility = Visibility.Visible
                    Else
                        _ResultVisibility = Visibility.Hidden
                    End If

                Case Else
                    ' A value that cannot be converted to Integer, such as a collection, throws
                    ' here; the catch shows a message box and Hidden is returned.
                    If CType(value, Integer) > 0 Then
                        _ResultVisibility = Visibility.Visible
                    End If
            End Select


        Catch ex As Exception
            Windows.MessageBox.Show(ex.Message, "Converter_CountToVisibility - Convert()",
                                    MessageBoxButton.OK, MessageBoxImage.Exclamation)
        End Try


        Return _ResultVisibility
    End Function

    Public Function ConvertBack(ByVal value As Object, ByVal targetType As System.Type, ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Object _
          Implements System.Windows.Data.IValueConverter.ConvertBack
        ' Binding.DoNothing tells the binding engine to leave the source unchanged, so this
        ' converter only works from source to target.
        Return Binding.DoNothing
    End Function


End Class
End Namespace
