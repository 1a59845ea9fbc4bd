' Stand-in for the measuring program's automation library (host program, not rebuilt): CreateObject for its classes.
Imports System.Runtime.InteropServices

Public Module Automation
    ' The stand-in class whose ProgId (or full name) is ProgId, e.g. "PCDLRN.PointData" or "PCDLRN.DmisMatrix"; any other name goes
    ' to the system's CreateObject (COM). Files that import PCDLRN bind CreateObject here, before the project's Microsoft.VisualBasic.
    ' The application is the running program: every CreateObject hands back the same one, as the host's automation server does.
    Private ReadOnly Running As New Application()
    Public Function CreateObject(ProgId As String, Optional ServerName As String = "") As Object
        For Each t As Type In GetType(Automation).Assembly.GetTypes()
            If Not t.IsClass OrElse t.IsAbstract Then Continue For
            Dim a As ProgIdAttribute = CType(Attribute.GetCustomAttribute(t, GetType(ProgIdAttribute)), ProgIdAttribute)
            If String.Equals(If(a?.Value, t.FullName), ProgId, StringComparison.OrdinalIgnoreCase) Then Return If(t Is GetType(Application), Running, Activator.CreateInstance(t, True))
        Next
        Return Microsoft.VisualBasic.Interaction.CreateObject(ProgId, ServerName)
    End Function
End Module
