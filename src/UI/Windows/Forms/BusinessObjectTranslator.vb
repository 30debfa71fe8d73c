' Uses reflection to replace business objects held in one container's fields with objects held in
' another container's fields. For each translation pair, the destination object is read from the
' destination container's non-public fields and passed to the source object's copy calls. The
' destination object is then disposed, and the destination field is repointed at the source
' object. UnTranslateBusinessObjects later clears what the copy calls attached to the source
' objects. Objects are found by the last dot-separated segment of the names stored on each
' translation item.
Imports System.Reflection
Imports VelmeNex.StrataFrame.Business

Namespace UI.Windows.Forms
Public NotInheritable Class BusinessObjectTranslator

    ''' <summary>
    ''' The private constructor means the class exposes only shared members and cannot be created
    ''' from outside.
    ''' </summary>
    Private Sub New()
        MyBase.New()
    End Sub

#Region " GetBusinessObject "

    ''' <summary>
    ''' Tries a non-public instance field with a leading underscore first, then the bare name, so
    ''' "OrdersBO" tries "_OrdersBO" and then "OrdersBO". Private fields declared only on a base
    ''' type are not found. If neither name matches, it throws BusinessLayerException.
    ''' </summary>
    Private Shared Function GetBusinessObject(ByVal ParentControl As ContainerControl, ByVal BusinessObjectName As String) As BusinessLayer
        Dim info As FieldInfo

        info = ParentControl.GetType.GetField("_" & BusinessObjectName, BindingFlags.Instance Or BindingFlags.NonPublic)

        If info Is Nothing Then info = ParentControl.GetType.GetField(BusinessObjectName, BindingFlags.Instance Or BindingFlags.NonPublic)

        If info Is Nothing Then Throw New BusinessLayerException("The business object [" & BusinessObjectName & "] could not be located.  It is most likely this object was deleted or renamed.")

        Return DirectCast(info.GetValue(ParentControl), BusinessLayer)
    End Function

#End Region

#Region " SetBusinessObjectReference "

    ''' <summary>
    ''' Uses the same two-step field lookup as GetBusinessObject but writes SourceBusinessObject
    ''' into the field, so the destination container's code then works with that object.
    ''' </summary>
    Private Shared Sub SetBusinessObjectReference(ByVal ParentControl As ContainerControl, ByVal SourceBusinessObject As BusinessLayer, ByVal DestinationBusinessObjectName As String)
        Dim info As FieldInfo

        info = ParentControl.GetType.GetField("_" & DestinationBusinessObjectName, BindingFlags.Instance Or BindingFlags.NonPublic)

        If info Is Nothing Then info = ParentControl.GetType.GetField(DestinationBusinessObjectName, BindingFlags.Instance Or BindingFlags.NonPublic)

        If info Is Nothing Then Throw New BusinessLayerException("The business object [" & DestinationBusinessObjectName & "] could not be located.  It is most likely this object was deleted or renamed.")

        info.SetValue(ParentControl, SourceBusinessObject)
    End Sub

#End Region

#Region " TranslateBusinessObjects "

    Public Shared Sub TranslateBusinessObjects(ByVal Translations As BusinessObjectTranslationCollection, ByVal SourceContainer As ContainerControl, ByVal DestinationContainer As ContainerControl)
        Dim oTranslationItem As BusinessObjectTranslationItem
        Dim SourceBOInstance As String
        Dim DestinationBOInstance As String
        Dim SourceBO As BusinessLayer
        Dim DestinationBO As BusinessLayer

        For Each oTranslationItem In Translations
            ' Only the last segment is used, so "Forms.OrderForm.OrdersBO" becomes "OrdersBO", and
            ' a name without dots is used as it is.
            Dim TempArray As String() = oTranslationItem.SourceBusinessObject.Split("."c)

            SourceBOInstance = TempArray(TempArray.Length - 1)

            Dim TempArray2 As String() = oTranslationItem.DestinationBusinessObject.Split("."c)

            DestinationBOInstance = TempArray2(TempArray2.Length - 1)
            SourceBO = GetBusinessObject(SourceContainer, SourceBOInstance)
            DestinationBO = GetBusinessObject(DestinationContainer, DestinationBOInstance)
            ' Both copy calls take DestinationBO as an argument, so they must run before
            ' DestinationBO is disposed two lines below.
            SourceBO.CopyBoundControlsFrom(DestinationBO)
            SourceBO.CopyEventHandlersFrom(DestinationBO)
            DestinationBO.Dispose()
            SetBusinessObjectReference(DestinationContainer, SourceBO, DestinationBOInstance)
            ' Runs once for each translation item, so a source object that is translated into
            ' several containers is incremented once per item.
            SourceBO.IncrementIgnoreDispose()
            ' Both casts throw InvalidCastException if a container does not implement
            ' IContainerControl.
            DirectCast(SourceContainer, IContainerControl).RemoveObjectFromInitOnFormLoad(DestinationBO)
            DirectCast(DestinationContainer, IContainerControl).RemoveBusinessObject(DestinationBO)
            SourceBO.Refresh()
        Next
    End Sub

    ''' <summary>
    ''' Single-pair variant for callers that already hold both objects. It requires SourceContainer
    ''' to be a BaseForm and, unlike the collection overload, does not call RemoveBusinessObject on
    ''' the destination container.
    ''' </summary>
    Public Shared Sub TranslateBusinessObjects(ByVal SourceBusinessObject As BusinessLayer, ByVal DestinationBusinessObject As BusinessLayer, ByVal DestinationBOInstanceName As String, ByVal SourceContainer As ContainerControl, ByVal DestinationContainer As ContainerControl)
        SourceBusinessObject.CopyBoundControlsFrom(DestinationBusinessObject)
        SourceBusinessObject.CopyEventHandlersFrom(DestinationBusinessObject)
        DestinationBusinessObject.Dispose()
        SetBusinessObjectReference(DestinationContainer, SourceBusinessObject, DestinationBOInstanceName)
        SourceBusinessObject.IncrementIgnoreDispose()
        DirectCast(SourceContainer, BaseForm).RemoveObjectFromInitOnFormLoad(DestinationBusinessObject)
        SourceBusinessObject.Refresh()
    End Sub

#End Region

#Region " UnTranslateBusinessObjects "

    ''' <summary>
    ''' Looks only in ParentContainer. Each source object is found by its last name segment, has its
    ''' copied bound controls and event handlers cleared, and is refreshed. The destination
    ''' container's field still refers to the source object afterwards.
    ''' </summary>
    Public Shared Sub UnTranslateBusinessObjects(ByVal Translations As BusinessObjectTranslationCollection, ByVal ParentContainer As ContainerControl, ByVal ChildContainer As ContainerControl)
        Dim oTranslationItem As BusinessObjectTranslationItem
        Dim SourceBOInstance As String
        Dim DestinationBOInstance As String
        Dim SourceBO As BusinessLayer

        For Each oTranslationItem In Translations
            Dim TempArray As String() = oTranslationItem.SourceBusinessObject.Split("."c)

            SourceBOInstance = TempArray(TempArray.Length - 1)

            Dim TempArray2 As String() = oTranslationItem.DestinationBusinessObject.Split("."c)

            DestinationBOInstance = TempArray2(TempArray2.Length - 1)
            SourceBO = GetBusinessObject(ParentContainer, SourceBOInstance)
            SourceBO.ClearAllCopiedBoundControls()
            SourceBO.ClearAllCopiedEventHandlers()
            SourceBO.Refresh()
        Next
    End Sub

#End Region

End Class
End Namespace
