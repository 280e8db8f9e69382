' Reflection helpers over a type's public properties: names and types come back as parallel arrays
' in the same order, and getPropertyValue reads a single property by name.
Imports System.Reflection

Partial Public Module moduleSysGeneral

#Region "properties"
    Public Function getPropertyNames(t As Type) As String()

        Dim props As PropertyInfo() = t.GetProperties()
        Dim anArray(props.Count - 1) As String

        For iTemp As Integer = 0 To props.Count - 1
            anArray(iTemp) = props(iTemp).Name
        Next

        Return anArray
    End Function

    Public Function getPropertyTypes(t As Type) As Type()

        Dim props As PropertyInfo() = t.GetProperties()
        Dim anArray(props.Count - 1) As Type

        For iTemp As Integer = 0 To props.Count - 1
            anArray(iTemp) = props(iTemp).PropertyType
        Next

        Return anArray
    End Function

    ''' <summary>
    ''' The name must match exactly, including case. A missing property gives Nothing, or
    ''' MissingFieldException when throwException is True, and obj must not be Nothing.
    ''' </summary>
    Public Function getPropertyValue(obj As Object, fieldName As String, Optional throwException As Boolean = False) As Object
        '-------------------------------------------------------------------------------------------------------------------
        'when found, returns any property value of an object
        Dim myType As Type = obj.GetType()
        Dim propertyItem As PropertyInfo = myType.GetProperty(fieldName)
        If IsNothing(propertyItem) Then
            If throwException Then Throw New MissingFieldException(myType.Name, fieldName)
            Return Nothing
        Else
            Return propertyItem.GetValue(obj)
        End If
    End Function

#End Region


End Module
