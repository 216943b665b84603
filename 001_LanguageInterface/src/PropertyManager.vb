''' <summary>
''' Hierüber kann eine Eigenschaft über die Property ermittelt werden
''' </summary>
Public Class PropertyManager


    ''' <summary>
    ''' Looks up a public property by case-sensitive name on the runtime type of obj, so obj must
    ''' not be Nothing.
    ''' </summary>
    Public Shared Function HasProperty(ByVal obj As Object, ByVal propertyName As String) As Boolean
        HasProperty = obj.GetType().GetProperty(propertyName) IsNot Nothing
    End Function

    ''' <summary>
    ''' Reads the value by reflection and turns it into text with ToString; a missing property and a
    ''' Nothing value both give String.Empty.
    ''' </summary>
    Public Shared Function getProperty(ByVal obj As Object, ByVal propertyName As String) As String
        If HasProperty(obj, propertyName) Then
            Dim retVal As Object
            retVal = obj.GetType.GetProperty(propertyName).GetValue(obj, Nothing)
            If (Not retVal Is Nothing) Then
                Return retVal.ToString
            End If
        End If
        Return String.Empty
    End Function

    ''' <summary>
    ''' Does nothing when the property is missing; otherwise value must fit the property's type.
    ''' </summary>
    Public Shared Sub setProperty(ByVal obj As Object, ByVal propertyName As String, ByVal value As Object)
        If HasProperty(obj, propertyName) Then
            obj.GetType.GetProperty(propertyName).SetValue(obj, value, Nothing)
        End If
    End Sub

End Class
