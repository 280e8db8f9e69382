' Maps each deserialized type name to the executing assembly, discarding the stream's recorded
' assembly name, so saved types resolve here.
Imports System.Reflection
Imports System.Runtime.Serialization

Public NotInheritable Class ObjectBinder
    Inherits Runtime.Serialization.SerializationBinder

    Public Overrides Function BindToType(assemblyName As String, typeName As String) As Type
        assemblyName = Assembly.GetExecutingAssembly().FullName

        Return Type.GetType(String.Format("{0}, {1}", typeName, assemblyName))
    End Function
End Class
