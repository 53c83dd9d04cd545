''' <summary>
''' Declares a public class with no members, data or behavior.
''' </summary>
Public Class Reporting

End Class
