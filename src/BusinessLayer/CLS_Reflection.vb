Namespace BusinessLayer
Public Class CLS_Reflection
    ''' <summary>
    ''' Gives a new instance of the source's type with every public read/write property copied.
    ''' </summary>
    Public Shared Function CopyPropertyValues(ByVal Source As Object) As Object
        Dim Target As Object = Activator.CreateInstance(Source.GetType())
        For Each Prop As Reflection.PropertyInfo In Source.GetType().GetProperties()
            If Prop.CanRead AndAlso Prop.CanWrite AndAlso Prop.GetIndexParameters().Length = 0 Then
                Prop.SetValue(Target, Prop.GetValue(Source, Nothing), Nothing)
            End If
        Next
        Return Target
    End Function
End Class
End Namespace
