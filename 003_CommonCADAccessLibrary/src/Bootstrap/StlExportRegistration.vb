Imports System.Diagnostics.Trace
Imports System.Windows
Imports Common.PCDWrapper

Namespace Bootstrap
''' <summary>
''' Registriert den WPF-basierten STL-Export in der PCD-Wrapper-Bibliothek
''' </summary>
Module StlExportRegistration

    ' Flag, um sicherzustellen, dass die Registrierung nur einmal erfolgt
    Private Dim _isRegistered As Boolean

    ''' <summary>
    ''' Gibt an, ob der STL-Export-Delegate bereits registriert wurde
    ''' </summary>
    Public ReadOnly Property IsRegistered As Boolean
        Get
            Return _isRegistered
        End Get
    End Property

    ''' <summary>
    ''' Registriert die WPF-STL-Export-Implementierung in der PCD-Wrapper-Bibliothek
    ''' </summary>
    Public Sub Register()
        ' Any exception from the provider call is only traced and not rethrown, so IsRegistered
        ' keeps its previous value.
        Try
            ' Registriere in der PCD-Wrapper-Bibliothek
            ClsStlExportProvider.Register(
                Sub(points As IEnumerable(Of ClsWrapperCadPointOnSurface), path As String)
                    ' Erstelle eine 3D-Modellguppe für den Export
                    Dim modelGroup = New Media.Media3D.Model3DGroup()

                    ' Füge Punkte hinzu
                    For Each point In points
                        ' Each point becomes one yellow arrow at its vector point, drawn with the
                        ' fixed arguments 10 and 2; an empty sequence leaves the group empty
                        ' before export.
                        ClsHelixToolkitDrawing.DrawVectorPointAsArrow(point.VP, modelGroup, 10, 2, Media.Colors.Yellow)
                    Next

                    ' Exportiere die 3D-Gruppe als STL
                    ClsHelixToolkitDrawing.ExportToStl(modelGroup, path, "Model")

                    Trace.WriteLine($"{NameOf(StlExportRegistration)} - STL gespeichert: {path}")
                End Sub
            )

            ' This is reached only after the provider call returned without an exception.
            _isRegistered = True
            Trace.WriteLine($"{NameOf(StlExportRegistration)} - STL-Export-Delegate registriert.")
        Catch ex As Exception
            Trace.WriteLine($"{NameOf(StlExportRegistration)} - Registrierung fehlgeschlagen: {ex.Message}")
        End Try
    End Sub

End Module
End Namespace
