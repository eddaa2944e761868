Imports Newtonsoft.Json

Namespace BusinessLayer
''' <summary>
''' Thin wrappers over Newtonsoft's JsonConvert, using its default settings.
''' </summary>
Public Class CLS_Json
    Public Shared Function SerializeObject(ByVal Value As Object) As String
        Return JsonConvert.SerializeObject(Value)
    End Function

    ''' <summary>
    ''' The result is typed Object; callers cast it to ObjectType themselves.
    ''' </summary>
    Public Shared Function DeserializeObject(ByVal Json As String, ByVal ObjectType As Type) As Object
        Return JsonConvert.DeserializeObject(Json, ObjectType)
    End Function
End Class
End Namespace
