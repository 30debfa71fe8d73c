Namespace Application
    Public Class UnhandledExceptionFoundEventArgs

        'Declare local attributes
        Private _UnhandledException As System.Exception
        ''' <summary>
        ''' When set to True, ShowThreadExceptionForm skips the ApplicationErrorWindow.
        ''' </summary>
        Private _Handled As Boolean = False 'To facilitate creator's implementation
        ''' <summary>
        ''' ShowThreadExceptionForm reads this only after the handlers and any dialog have finished.
        ''' True calls Application.Exit.
        ''' </summary>
        Private _KillApplication As Boolean = False 'Determine whether the application is allowed to continue execution or not

        'Declare public properties with attributes

        Public Property Handled() As Boolean
            Get
                Return _Handled
            End Get
            Set(ByVal value As Boolean)
                _Handled = value
            End Set
        End Property

        Public Property KillApplication() As Boolean
            Get
                Return _KillApplication
            End Get
            Set(ByVal value As Boolean)
                _KillApplication = value
            End Set
        End Property

        Public ReadOnly Property UnhandledException() As System.Exception
            Get
                Return _UnhandledException
            End Get
        End Property

        ''' <summary>
        ''' Friend, so only this assembly creates these arguments.
        ''' </summary>
        Friend Sub New(ByVal UnhandledException As System.Exception)
            _UnhandledException = UnhandledException
        End Sub
    End Class
End Namespace
