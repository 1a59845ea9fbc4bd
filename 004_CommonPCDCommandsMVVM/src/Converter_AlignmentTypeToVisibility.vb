' WPF value converters that turn bound PC-DMIS data into Visibility values, background brushes and
' images for the XAML view. The inputs are alignment type names, Command objects, rule strings,
' object type codes and view-model instances. Each Convert starts from a default result and
' replaces it only for matching input. Any exception is caught, shown in a warning box, and the
' result set so far is returned instead of the error propagating to the binding. The converters
' share no state, and all are one-way: ConvertBack returns Binding.DoNothing, or Nothing for the
' multi-value converters.
Imports System.Windows
Imports System.Globalization
Imports System.Windows.Data


<ValueConversion(GetType([Enum]), GetType(Visibility))>
Public Class Converter_AlignmentTypeToVisibility
    Implements IValueConverter


    Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.Convert
        ' Visible is the default, so only the two alignment names listed below collapse the
        ' element.
        Dim rValue As Object = Visibility.Visible

        Try

            ' The ?. operator turns a Nothing value into a Nothing string, which matches no Case
            ' and leaves the element visible; for an enum, ToString yields the member name, which
            ' is what the Cases compare against.
            Dim alignmenttype As String = value?.ToString()

            Select Case alignmenttype
                Case "TRANSOFF_ALIGN",
                     "TRANS_ALIGN"
                    rValue = Visibility.Collapsed
                Case Else
                    ' nothing changes
            End Select

        Catch ex As Exception
            MessageBox.Show(ex.Message, "Converter_PPToIsChecked - Convert()", MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try

        Return rValue
    End Function


    Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.ConvertBack
        Return Binding.DoNothing
    End Function

End Class


''' <summary>
''' Returns the bound value unchanged, including Nothing.
''' </summary>
Public Class Converter_Test
    Implements IValueConverter

    Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.Convert
        Dim rValue As Object = Nothing
        Try
            rValue = value

        Catch ex As Exception
            MessageBox.Show(ex.Message, "Converter_PPToIsChecked - Convert()", MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try

        Return rValue
    End Function

    Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.ConvertBack
        Return Binding.DoNothing
    End Function

End Class
Public Class Converter_Arm1AssignmentToVisibility
    Implements IValueConverter

    Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.Convert
        ' Hidden rather than Collapsed keeps the element's layout space when the command is not
        ' assigned to arm 1.
        Dim rValue As Object = Visibility.Hidden
        Try

            If value Is Nothing Then
                Exit Try
            End If
            ' The implicit conversion throws for a non-null value that is not a PCDLRN.Command;
            ' the catch then shows the warning and the result stays Hidden.
            Dim curCmd As PCDLRN.Command = value
            If curCmd Is Nothing Then
                Throw New Exception("curCmd Is Nothing")
            End If
            ' BothArms is tested first, so a command flagged for both arms shows regardless of
            ' MasterArm. Otherwise MasterArm alone decides: BothArms False and MasterArm True
            ' gives Visible, while both False gives Hidden.
            If curCmd.BothArms Then
                rValue = Visibility.Visible
                Exit Try
            End If
            If curCmd.MasterArm Then
                rValue = Visibility.Visible
            End If

        Catch ex As Exception
            MessageBox.Show(ex.Message, "Converter_Arm1AssignmentToVisibility - Convert()", MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try

        Return rValue
    End Function

    Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.ConvertBack
        Return Binding.DoNothing
    End Function


End Class

Public Class Converter_Arm2AssignmentToVisibility
    Implements IValueConverter

    Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.Convert
        ' Mirrors the arm 1 converter with SlaveArm in place of MasterArm: BothArms False and
        ' SlaveArm True gives Visible.
        Dim rValue As Object = Visibility.Hidden
        Try

            If value Is Nothing Then
                Exit Try
            End If
            Dim curCmd As PCDLRN.Command = value
            If curCmd Is Nothing Then
                Throw New Exception("curCmd Is Nothing")
            End If
            If curCmd.BothArms Then
                rValue = Visibility.Visible
                Exit Try
            End If
            If curCmd.SlaveArm Then
                rValue = Visibility.Visible
            End If

        Catch ex As Exception
            MessageBox.Show(ex.Message, "Converter_Arm2AssignmentToVisibility - Convert()", MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try

        Return rValue
    End Function

    Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.ConvertBack
        Return Binding.DoNothing
    End Function


End Class


Public Class Converter_ArmAssignmentToBackColorBrush
    Implements IValueConverter

    Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.Convert
        ' Transparent covers Nothing input and commands with none of the three arm flags set.
        Dim rValue As Object = Media.Brushes.Transparent
        Try

            If value Is Nothing Then
                Exit Try
            End If
            Dim curCmd As PCDLRN.Command = value

            ' The checks run MasterArm, SlaveArm, BothArms and stop at the first true flag, so the
            ' earlier flag wins when several are set: MasterArm and BothArms both True gives
            ' Tomato, not LightGoldenrodYellow.
            If curCmd.MasterArm Then
                rValue = Media.Brushes.Tomato
                Exit Try
            End If
            If curCmd.SlaveArm Then
                rValue = Media.Brushes.LightGreen
                Exit Try
            End If
            If curCmd.BothArms Then
                rValue = Media.Brushes.LightGoldenrodYellow
            End If

        Catch ex As Exception
            MessageBox.Show(ex.Message, "Converter_ArmAssignmentToBackColor - Convert()", MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try

        Return rValue
    End Function

    Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.ConvertBack
        Return Binding.DoNothing
    End Function


End Class

Public Class MultiValueConverter_SelectedTreeViewItemToContent
    Implements System.Windows.Data.IMultiValueConverter

    Public Function Convert(values() As Object, targetType As System.Type, parameter As Object, culture As System.Globalization.CultureInfo) As Object Implements System.Windows.Data.IMultiValueConverter.Convert

        Dim rResult As Object = Nothing
        Try

            ' The result depends on how many values the binding supplies. With one value, that
            ' value is returned; with two, only the second is returned and the first is ignored.
            ' Any other count, or a Nothing in the chosen slot, yields Nothing.
            Select Case values.Length

                Case 1
                    If values(0) IsNot Nothing Then
                        rResult = values(0)
                        Exit Try
                    End If

                Case 2
                    If values(1) IsNot Nothing Then
                        rResult = values(1)
                    End If

            End Select

        Catch ex As Exception
            MessageBox.Show(ex.Message, "MultiValueConverter_SelectedTreeViewItemToContent - Convert()", MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try

        Return rResult
    End Function

    Public Function ConvertBack(value As Object, targetTypes() As System.Type, parameter As Object, culture As System.Globalization.CultureInfo) As Object() Implements System.Windows.Data.IMultiValueConverter.ConvertBack

        Return Nothing
    End Function
End Class


Public Class Converter_ButtonVisibility
    Implements System.Windows.Data.IMultiValueConverter


    Public Function Convert(values() As Object, targetType As Type, parameter As Object, culture As Globalization.CultureInfo) As Object Implements System.Windows.Data.IMultiValueConverter.Convert
        Dim rValue As Object = Visibility.Visible
        Try

            ' values(1) is read before values(0), so a binding with fewer than two values throws
            ' here; the catch shows a warning and the button stays Visible. In the implicit
            ' conversion to Byte, Nothing becomes 0, and a value that cannot convert throws into
            ' the catch.
            Dim propertyType As Byte = values(1)  ' Level Vector
            ' A value of 2 collapses the button whatever the active flag says; only other values
            ' reach the active check.
            If propertyType = 2 Then
                rValue = Visibility.Collapsed
                Exit Try
            End If

            ' Nothing converts to False, so a missing flag collapses the button. For example,
            ' {True, 1} gives Visible, {False, 1} gives Collapsed and {True, 2} gives Collapsed.
            Dim isactive As Boolean = values(0)
            If isactive = False Then
                rValue = Visibility.Collapsed
            End If

        Catch ex As Exception
            MessageBox.Show(ex.Message, "Converter_ButtonVisibility - Convert()", MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try
        Return rValue
    End Function

    Public Function ConvertBack(value As Object, targetTypes() As Type, parameter As Object, culture As Globalization.CultureInfo) As Object() Implements System.Windows.Data.IMultiValueConverter.ConvertBack

        Return Nothing
    End Function

End Class

Public Class Converter_CommandTypeToVisibility
    Implements IValueConverter

    Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.Convert
        Dim rValue As Visibility = Visibility.Visible
        Try


            If value IsNot Nothing Then

                Dim tmpType As Type = value.GetType

                Dim curCmd As PCDLRN.Command = Nothing
                ' Matching uses the runtime type's exact Name, and NameOf reduces to its last
                ' identifier, so a subclass with another name is not unwrapped and the element
                ' stays Visible.
                Select Case tmpType.Name
                    Case NameOf(ViewModel_TreeView.ViewModel_PCDCommand_Base)
                        curCmd = CType(value, ViewModel_TreeView.ViewModel_PCDCommand_Base).wPCDCmd
                End Select

                If curCmd IsNot Nothing Then
                    Select Case curCmd.Type.ToString
                        Case "END_ALIGN",
                             "DIMENSION_END_LOCATION"
                            ' Hidden keeps the element's space in the layout, unlike the Collapsed
                            ' used by most other converters here.
                            rValue = Visibility.Hidden
                        Case Else
                            ' nothing changes
                    End Select
                End If

            End If

        Catch ex As Exception
            MessageBox.Show(ex.Message, "Converter_CommandTypeToVisibility - Convert()", MessageBoxButton.OK, MessageBoxImage.Error)
        End Try

        Return rValue
    End Function

    Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.ConvertBack
        Return Binding.DoNothing
    End Function

End Class


Public Class Converter_ERuleToVisibility
    Implements IValueConverter

    Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.Convert
        Dim rValue As Object = Visibility.Visible
        Try

            ' In the implicit conversion to String, Nothing stays Nothing, which VB compares equal
            ' to "" and not to "G", so it stays Visible; only the value "G" collapses the element.
            Dim erule As String = value
            Select Case erule
                Case "G"
                    rValue = Visibility.Collapsed
                Case Else
                    ' nothing changes
            End Select

        Catch ex As Exception
            MessageBox.Show(ex.Message, "Converter_ERuleToVisibility - Convert()", MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try

        Return rValue
    End Function

    Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.ConvertBack
        Return Binding.DoNothing
    End Function


End Class

Public Class Converter_PCDCommandToImage
    Implements IValueConverter

    Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As Globalization.CultureInfo) As Object Implements System.Windows.Data.IValueConverter.Convert
        ' Every path returns Binding.DoNothing, which tells WPF to leave the target property's
        ' current value in place.
        Dim rValue As Object = Binding.DoNothing
        Dim TitleString As String = String.Format("{0} - {1}", NameOf(Converter_PCDCommandToImage), NameOf(Convert))
        Try

            rValue = Binding.DoNothing

        Catch ex As Exception
            MessageBox.Show(ex.Message, TitleString, MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try

        Return rValue
    End Function

    Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As Globalization.CultureInfo) As Object Implements System.Windows.Data.IValueConverter.ConvertBack
        Return Binding.DoNothing
    End Function

End Class


Public Class Converter_IsDimensionToVisibility
    Implements IValueConverter

    Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.Convert
        Dim rValue As Object = Visibility.Visible
        Try

            ' Same rule as Converter_ERuleToVisibility: only "G" collapses the element; anything
            ' else, including Nothing, stays Visible.
            Dim erule As String = value
            Select Case erule
                Case "G"
                    rValue = Visibility.Collapsed
                Case Else
                    ' nothing changes
            End Select

        Catch ex As Exception
            MessageBox.Show(ex.Message, "Converter_IsDimensionToVisibility - Convert()", MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try

        Return rValue
    End Function

    Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.ConvertBack
        Return Binding.DoNothing
    End Function

End Class

Public Class Converter_IsNothingToVisibility
    Implements IValueConverter

    Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.Convert
        ' The result starts as Nothing, so a non-null value hands Nothing to the binding; only a
        ' Nothing input produces an explicit Collapsed.
        Dim rValue As Object = Nothing
        Try

            If value Is Nothing Then
                rValue = Visibility.Collapsed
            End If
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Converter_IsNothingToVisibility - Convert()", MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try

        Return rValue
    End Function

    Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.ConvertBack
        Return Binding.DoNothing
    End Function


End Class

Public Class Converter_ObtypeTo_SlotVector_Visibility
    Implements IValueConverter


    Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.Convert
        ' Collapsed is the default, so Nothing input and any object type outside the listed set
        ' keep the element collapsed.
        Dim rValue As Object = Visibility.Collapsed
        Try

            If value IsNot Nothing Then
                ' A value that cannot convert to PCDLRN.OBTYPE throws into the catch, leaving the
                ' result Collapsed.
                Dim obtype As PCDLRN.OBTYPE = value
                Select Case obtype
                    Case 208, 209,
                         506, 507, 508,
                         590, 591, 592,
                         618, 619,
                         651
                        rValue = Visibility.Visible
                End Select
            End If


        Catch ex As Exception
            MessageBox.Show(ex.Message, "Converter_ObtypeTo_SlotVector_Visibility - Convert()", MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try
        Return rValue
    End Function

    Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.ConvertBack
        Return Binding.DoNothing
    End Function

End Class

Public Class Converter_ViewModelToImage

    Implements IValueConverter
    Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As Globalization.CultureInfo) As Object Implements System.Windows.Data.IValueConverter.Convert
        Dim rValue As Object = Nothing

        Try

            Dim tmpDrawingImage As System.Windows.Media.DrawingImage = Nothing

            If value IsNot Nothing Then

                Dim vmtype As String = value.GetType.Name
                ' Like Converter_CommandTypeToVisibility, this matches on the exact runtime type
                ' name, so only the three listed view-model types get an image; any other type, or
                ' Nothing, returns Nothing.
                Select Case vmtype
                    Case NameOf(ViewModel_PropertyEditor.ViewModel_Property_X)
                        ' Assigning the resource to a DrawingImage variable requires the resource
                        ' to be one; a resource of another type throws, the catch shows a warning
                        ' and Nothing is returned.
                        tmpDrawingImage = Application.Current.Resources("DrawingImage_Property_X")

                    Case NameOf(ViewModel_PropertyEditor.ViewModel_Property_Y)
                        tmpDrawingImage = Application.Current.Resources("DrawingImage_Property_Y")

                    Case NameOf(ViewModel_PropertyEditor.ViewModel_Property_Z)
                        tmpDrawingImage = Application.Current.Resources("DrawingImage_Property_Z")

                End Select

                If tmpDrawingImage IsNot Nothing Then
                    rValue = tmpDrawingImage

                End If

            End If

        Catch ex As Exception
            Dim TitleString As String = String.Format("{0} - {1}", NameOf(Converter_ViewModelToImage), NameOf(Convert))
            MessageBox.Show(ex.Message, TitleString, MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try

        Return rValue
    End Function

    Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As Globalization.CultureInfo) As Object Implements System.Windows.Data.IValueConverter.ConvertBack
        Return Binding.DoNothing
    End Function

End Class
