' Provides a description attribute and a type converter that both work with values as text. The
' converter accepts String and Double sources and returns both as strings, a Double in its
' ToString form. Converting to String turns Nothing into an empty string. Every other type is
' passed to the base TypeConverter.
Imports System.ComponentModel
Imports System.ComponentModel.Design
Imports System.Drawing.Design
Imports System.Drawing.Printing

''' <summary>
''' Passes its text straight to DescriptionAttribute, so it reads as a plain description.
''' </summary>
Public Class PropName : Inherits DescriptionAttribute
    Public Sub New(ByVal description As String)
        MyBase.New(description)
    End Sub
End Class

Public Class C1ObjectConverter : Inherits TypeConverter

    Public Overloads Overrides Function CanConvertFrom(ByVal context As ITypeDescriptorContext, ByVal sourceType As Type) As Boolean
        If sourceType Is GetType(String) Then
            Return True
        ElseIf sourceType Is GetType(Double) Then
            Return True
        End If
        Return MyBase.CanConvertFrom(context, sourceType)
    End Function

    ''' <summary>
    ''' A String comes back unchanged, and a Double such as 2.5 comes back as its ToString text
    ''' rather than as a number.
    ''' </summary>
    Public Overloads Overrides Function ConvertFrom(ByVal context As ITypeDescriptorContext, ByVal culture As System.Globalization.CultureInfo, ByVal value As Object) As Object
        If TypeOf value Is String Then
            Return CType(value, String)
        ElseIf TypeOf value Is Double Then
            Return value.ToString
        End If
        Return MyBase.ConvertFrom(context, culture, value)
    End Function

    Public Overloads Overrides Function ConvertTo(ByVal context As ITypeDescriptorContext, ByVal culture As System.Globalization.CultureInfo, ByVal value As Object, ByVal destinationType As System.Type) As Object
        If destinationType Is GetType(String) Then
            Return If(value Is Nothing, String.Empty, value.ToString())
        End If
        Return MyBase.ConvertTo(context, culture, value, destinationType)
    End Function

End Class
