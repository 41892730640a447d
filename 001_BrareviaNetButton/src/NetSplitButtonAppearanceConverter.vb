''' <summary>
''' Lets the designer show <see cref="NetSplitButtonAppearance"/> as an expandable group of its
''' settings instead of one value.
''' </summary>
Public Class NetSplitButtonAppearanceConverter
    Inherits ExpandableObjectConverter

    ''' <summary>
    ''' The collapsed group shows no text, only its expandable settings.
    ''' </summary>
    Public Overrides Function ConvertTo(ByVal context As ITypeDescriptorContext, ByVal culture As Globalization.CultureInfo, ByVal value As Object, ByVal destinationType As Type) As Object
        If destinationType Is GetType(String) AndAlso TypeOf value Is NetSplitButtonAppearance Then Return String.Empty
        Return MyBase.ConvertTo(context, culture, value, destinationType)
    End Function

End Class
