Namespace Extensibility

    ''' <summary>
    ''' Marks a class that the framework's design-time tools (type pickers, item templates,
    ''' editors) leave out of the lists of types they offer: the framework's own internal forms,
    ''' wizards and business objects. It changes nothing at run time.
    ''' </summary>
    <AttributeUsage(AttributeTargets.Class, AllowMultiple:=False, Inherited:=False)> _
    Public NotInheritable Class HideFromExtensibilityAttribute
        Inherits Attribute

    End Class

End Namespace
