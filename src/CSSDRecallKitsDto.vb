Imports Cylaza.Sysatro.CAS.Core

Namespace Cylaza.Sysatro.CAS.Domain
    ''' <summary>
    ''' The rows that one save of the page sends to CssdBLL.
    ''' </summary>
    Public Class CSSDRecallKitsDto
        Public Property ItemList As List(Of CSSDRecallItems)
    End Class
End Namespace
