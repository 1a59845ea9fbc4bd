' Reports through a binding whether a PC-DMIS application object can be obtained. Convert asks the
' connect helper for the instance, stores it in m_PCD and returns True when it is not Nothing,
' otherwise False.
Imports System.Globalization
Imports System.Windows
Imports System.Windows.Data

Public Class Converter_PCDToIsChecked__
    Implements IValueConverter

    Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.Convert
        Dim rValue As Object = False
        Try
            Dim tmp_Banner As String = ""
            Dim myWasPCDStarted As Boolean
            Dim myIsPCDBusy As Boolean
            ' This runs on every binding update, so each evaluation calls the helper again and
            ' overwrites m_PCD; the started, busy and banner outputs are ignored here.
            m_PCD = Common.PCDConnect.PCDConnect.Get_PCDMISInstanceIfPossibleAndMangeAllErrors(myWasPCDStarted, myIsPCDBusy, tmp_Banner)
            If m_PCD IsNot Nothing Then
                rValue = True
            End If
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Converter_PCDToIsChecked - Convert()", MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try
        Return rValue
    End Function

    Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.ConvertBack
        Return Binding.DoNothing
    End Function

End Class
