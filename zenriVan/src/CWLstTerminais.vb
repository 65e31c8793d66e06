' Carries an untyped Collection, created with each instance, alongside CWExpResult's inherited
' members.
Option Strict On
Public Class CWLstTerminais
    Inherits CWExpResult

    Public Property Lst As New Collection
End Class
