Namespace ViewModel
''' <summary>
''' These are shared settings for the whole process, so a change affects every view at once.
''' TresholdDistance is a strict upper bound for duplicate points. TresholdCADUpdate is multiplied
''' by 10 in UpdatePoint. FORMAT_COORD gives three decimals, so 12.3456 becomes "12.346".
''' FORMAT_VECTOR right-aligns six decimals in 12 characters, so 0.5 becomes four spaces followed by
''' "0.500000".
''' </summary>
Public Class SharedSettingsView

    ''' <summary>
    ''' Maximale Anzahl gültiger Treffer im CAD.
    ''' </summary>
    ''' <remarks>Hat Einfluss auf die Berechnigung</remarks>
    Public Shared Property CadHits() As Integer

    ''' <summary>
    ''' Deaktiviert des CAD-Lesen auf eine sinnvolle Menge.
    ''' </summary>
    ''' <remarks></remarks>
    Public Shared Property MaxCadSearch() As Double

    ''' <summary>
    ''' Wird bestimmt durch die Spezifikation, wobei jeweils 10% vor und 10% zurück gelesen wird
    ''' </summary>
    ''' <value>10.0 entspricht 10%</value>
    ''' <returns>10.0 entspricht 10%</returns>
    ''' <remarks></remarks>
    Public Shared Property MaxAngleDeviation() As Double = 10

    ''' <summary>
    ''' Wird bestimmt durch die Spezifikation, wobei jeweils 30% vor und 30% zurück gelesen wird
    ''' </summary>
    ''' <value>10.0 entspricht 10%</value>
    ''' <returns>10.0 entspricht 10%</returns>
    ''' <remarks></remarks>
    Public Shared Property MaxEdgeAngleDeviation() As Double = 30

    ''' <summary>
    ''' Wird bestimmt durch die Spezifikation, wobei jeweils 15% vor und 15% zurück gelesen wird
    ''' </summary>
    ''' <value>10.0 entspricht 10%</value>
    ''' <returns>10.0 entspricht 10%</returns>
    ''' <remarks></remarks>
    Public Shared Property MaxPlaneAngleDeviation() As Double = 15

    ''' <summary>
    ''' Wird bestimmt durch die Spezifikation, wobei jeweils 30% vor und 30% zurück gelesen wird
    ''' </summary>
    ''' <value>10.0 entspricht 10%</value>
    ''' <returns>10.0 entspricht 10%</returns>
    ''' <remarks></remarks>
    Public Shared Property MaxSurfaceAngleDeviation() As Double = 30

    ''' <summary>
    ''' Bei Abständen kleiner als diesem Treshold, wird die Zielposition beibehalten.
    ''' </summary>
    ''' <remarks></remarks>
    Public Shared Property TresholdDistance() As Double = 0.001

    ''' <summary>
    ''' Bei Abständen kleiner als diesem Treshold, wird die Zielposition beibehalten.
    ''' </summary>
    ''' <remarks></remarks>
    Public Shared Property TresholdCADUpdate() As Double = 0.1

    ''' <summary>
    ''' Wenn Winkel zwischen zwei Vektoren kleiner als Treshold, dann gleich.
    ''' </summary>
    ''' <value>Wert in ° (Grad)</value>
    ''' <returns>Wert in ° (Grad)</returns>
    ''' <remarks></remarks>
    Public Shared Property TresholdAngle() As Double = 0.001

    ''' <summary>
    ''' Wenn Winkel zwischen zwei Vektoren kleiner als Treshold, dann gleich.
    ''' </summary>
    ''' <value>Wert in ° (Grad)</value>
    ''' <returns>Wert in ° (Grad)</returns>
    ''' <remarks></remarks>
    Public Shared Property TresholdIsPlane() As Double = 0.3

    ''' <summary>
    ''' Format zum schreiben von Koordinaten.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Property FORMAT_COORD() As String = "{0:0.000}"

    ''' <summary>
    ''' Format zum schreiben von Vektoren.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Property FORMAT_VECTOR() As String = "{0,12:0.000000}"


    ''' <summary>
    ''' Regelt ob der Dialog angezeigt wird, um die Vektoren neu raufzubügeln!
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Property OpenESFDialog() As Boolean = True


End Class
End Namespace
