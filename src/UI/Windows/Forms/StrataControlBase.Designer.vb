Option Strict On
Option Explicit On 

Namespace UI.Windows.Forms
    Partial Class StrataControlBase

        Protected Overrides Sub Dispose(ByVal disposing As Boolean)
            If (disposing) Then
                CleanUpBufferManager()
            End If
            MyBase.Dispose(disposing)
        End Sub

    End Class
End Namespace
