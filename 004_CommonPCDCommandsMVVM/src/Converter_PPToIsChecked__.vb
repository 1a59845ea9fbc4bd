' Returns True through a binding only when the connect helper both reports the started flag and
' returns an instance; in that case it also stores the active part program in m_PP.
Imports System.Globalization
Imports System.Windows
Imports System.Windows.Data

Public Class Converter_PPToIsChecked__
    Implements IValueConverter

    Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.Convert
        Dim rValue As Object = False
        Try
            Dim tmp_Banner As String = ""
            Dim myWasPCDStarted As Boolean
            Dim myIsPCDBusy As Boolean
            m_PCD = Common.PCDConnect.PCDConnect.Get_PCDMISInstanceIfPossibleAndMangeAllErrors(myWasPCDStarted, myIsPCDBusy, tmp_Banner)
            ' Unlike Converter_PCDToIsChecked__, a non-null instance is not enough here, because
            ' myWasPCDStarted must also be True.
            If myWasPCDStarted AndAlso
                    (m_PCD IsNot Nothing) Then
                ' m_PP is written only on this path, so a False result leaves whatever m_PP held
                ' before.
                m_PP = m_PCD.ActivePartProgram
                rValue = True
            End If
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Converter_PPToIsChecked__ - Convert()", MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try
        Return rValue
    End Function

    Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.ConvertBack
        Return Binding.DoNothing
    End Function

End Class
