Namespace Dialogs
    ''' <summary>
    ''' Lets the designer show a NetSplitButton's FlatAppearance as an expandable group of its
    ''' settings instead of one value.
    ''' </summary>
    Public Class NetSplitButtonAppearanceConverter
        Inherits System.ComponentModel.ExpandableObjectConverter

        ''' <summary>
        ''' The collapsed group shows no text, only its expandable settings.
        ''' </summary>
        Public Overrides Function ConvertTo(ByVal context As System.ComponentModel.ITypeDescriptorContext, ByVal culture As Globalization.CultureInfo, ByVal value As Object, ByVal destinationType As Type) As Object
            If destinationType Is GetType(String) AndAlso TypeOf value Is Brarevia.NetButton.NetSplitButtonAppearance Then Return String.Empty
            Return MyBase.ConvertTo(context, culture, value, destinationType)
        End Function

    End Class
End Namespace
