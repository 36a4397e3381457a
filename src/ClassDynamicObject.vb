Imports System.Reflection

Public Class ClassDynamicObject
    ''' <summary>
    ''' Late-bound read of a property on the object's runtime type. It fails if no readable property
    ''' has that name, and indexed properties fail because no index arguments are passed.
    ''' </summary>
    Public Function GetPropertyValue(ByVal mPropertyName As String, ByVal mObject As Object) As Object
        Dim mType As System.Type = mObject.GetType()
        Return mType.InvokeMember(mPropertyName, BindingFlags.GetProperty, Nothing, mObject, Nothing)
    End Function
    
    ''' <summary>
    ''' Names are joined with "#" and the trailing "#" is kept. For example, properties Id and Name
    ''' give "Id#Name#". A type with no public properties gives "".
    ''' </summary>
    Public Function GetAllProperties(ByVal mObject As Object) As String
        Dim mString As String = ""
        Dim mType As System.Type = mObject.GetType()
        Dim mPropertyInfo As PropertyInfo
        Dim Prop() As PropertyInfo = mType.GetProperties()
        For Each mPropertyInfo In Prop
            mString = mString & mPropertyInfo.Name & "#"
        Next
        Return mString
    End Function
    
    ''' <summary>
    ''' Each value is turned into text and followed by "#". A value that itself contains "#" shifts
    ''' the fields when the string is split. A property that cannot be read without an index, or
    ''' not at all, gives an empty value, so the values stay in line with GetAllProperties.
    ''' </summary>
    Public Function GetAllPropertyValues(ByVal mObject As Object) As String
        Dim mString As String = ""
        Dim mType As System.Type = mObject.GetType()
        Dim mPropertyInfo As PropertyInfo
        Dim Prop() As PropertyInfo = mType.GetProperties()
        For Each mPropertyInfo In Prop
            mString = mString & (If(mPropertyInfo.CanRead And mPropertyInfo.GetIndexParameters.Length = 0, GetPropertyValue(mPropertyInfo.Name, mObject), "") & "#")
        Next
        Return mString
    End Function
    
End Class
